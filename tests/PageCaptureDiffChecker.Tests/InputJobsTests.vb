Imports System.Net
Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms

''' <summary>
''' The inputs of a run (JOBS 2, 3, 13, 14, 15): the URL list and its menu, the sitemap load, the settings dialog,
''' the baseline folder, the output folder and the help links.
''' </summary>
Public Class InputJobsTests
    Implements IDisposable

    ''' <summary>
    ''' Each xUnit test gets a new instance of this class, so the GUID, formatted without hyphens,
    ''' gives every test its own scratch folder under the temp directory.
    ''' </summary>
    Private ReadOnly _root As String = Path.Combine(Path.GetTempPath(), "pcdc_inputs_" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' Redirects the settings file into the scratch folder before any form is built, so every Load
    ''' and TrySave in these tests reads and writes there and never touches the user's real
    ''' settings.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(_root)
        UserSettingsService.CustomSettingsFilePath = Path.Combine(_root, "settings.json")
    End Sub

    ''' <summary>
    ''' Resets the shared static path first, so a later test is not left pointing into a folder that
    ''' is about to be deleted.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        UserSettingsService.CustomSettingsFilePath = String.Empty
        ' A failed delete, for example of a file still held open, is swallowed so that cleanup
        ' cannot turn a passing test into a failure.
        Try
            Directory.Delete(_root, True)
        Catch
        End Try
    End Sub

#Region "Helpers"

    ''' <summary>
    ''' Builds a sitemap urlset document with one url/loc entry per argument, in argument order; the
    ''' values go in as given, with no escaping, and repeats stay. For example, UrlSet("a", "b")
    ''' holds two url entries.
    ''' </summary>
    Private Shared Function UrlSet(ParamArray urls As String()) As String
        Return "<?xml version=""1.0"" encoding=""UTF-8""?><urlset xmlns=""http://www.sitemaps.org/schemas/sitemap/0.9"">" &
               String.Concat(urls.Select(Function(u) $"<url><loc>{u}</loc></url>")) & "</urlset>"
    End Function

    ''' <summary>
    ''' Same shape as UrlSet, but it builds a sitemap index whose sitemap/loc entries point at child
    ''' sitemaps rather than at pages.
    ''' </summary>
    Private Shared Function SitemapIndex(ParamArray children As String()) As String
        Return "<?xml version=""1.0"" encoding=""UTF-8""?><sitemapindex xmlns=""http://www.sitemaps.org/schemas/sitemap/0.9"">" &
               String.Concat(children.Select(Function(u) $"<sitemap><loc>{u}</loc></sitemap>")) & "</sitemapindex>"
    End Function

    ''' <summary>Right-clicks the URL list: opens its context menu over the editor.</summary>
    Private Shared Function OpenUrlMenu(form As MainForm) As ContextMenuStrip
        ' Uses the menu attached to the editor itself and shows it at a point relative to that
        ' control, so the item states the tests read are taken while the menu is open.
        Dim menu = form.txtUrls.ContextMenuStrip
        menu.Show(form.txtUrls, New Point(20, 20))
        Return menu
    End Function

    Private Shared Function MenuItemEnabled(menu As ContextMenuStrip, caption As String) As Boolean
        ' First throws when no item has the caption, so a renamed item fails the test instead of
        ' reading as disabled.
        Return menu.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = caption).Enabled
    End Function

    ''' <summary>Clicks a link of a LinkLabel as the mouse does.</summary>
    Private Shared Sub ClickLink(label As LinkLabel)
        ' OnLinkClicked is protected, so it is found by reflection and invoked with the label's
        ' first link; a label with no links would throw here.
        Dim onClicked = GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance)
        onClicked.Invoke(label, {New LinkLabelLinkClickedEventArgs(label.Links(0))})
    End Sub

    ''' <summary>
    ''' Picks a folder in Mono's folder browser window as a user does: opens Desktop, My Computer and the disk, then
    ''' each folder down to target, selects it and presses OK.
    ''' </summary>
    Private Shared Sub PickFolder(dialog As Form, target As String)
        ' Single requires exactly one tree view anywhere in the dialog's control tree, or the
        ' helper throws.
        Dim tree = AllControls(dialog).OfType(Of TreeView)().Single()
        ' RealPath is read from each node's runtime type through reflection, because the base
        ' TreeNode has no such member; matching on it avoids relying on display text for the fixed
        ' roots.
        Dim realPath = Function(n As TreeNode) CStr(n.GetType().GetProperty("RealPath", BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(n))
        Dim node = tree.Nodes(0)
        node.Expand()
        node = node.Nodes.Cast(Of TreeNode)().First(Function(n) realPath(n) = "MyComputer://")
        node.Expand()
        node = node.Nodes.Cast(Of TreeNode)().First(Function(n) realPath(n) = "/")
        ' An absolute path such as "/tmp/x/picked" is trimmed and split into "tmp", "x" and
        ' "picked", and each part is matched by node text after expanding its parent, so every
        ' segment must appear as a child node.
        For Each part In target.Trim("/"c).Split("/"c)
            node.Expand()
            node = node.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = part)
        Next
        ' The node is selected before OK so that the dialog returns this folder.
        tree.SelectedNode = node
        ClickButton(dialog, "OK")
    End Sub

#End Region

    ' ---- JOBS 2: the URL list ----

    <Fact>
    Public Sub UrlList_CountFollowsTypingAndTheMenuAndHeaderButtonEditIt()
        RunOnUiThread(
            Async Function()
                Dim form As New MainForm()
                form.Show()
                Await Task.Delay(100)
                ' The list's group box holds exactly one button, the header clear button, which
                ' starts disabled while the list is empty.
                Dim header = AllControls(form.grpUrlInput).OfType(Of Button)().Single()
                Assert.False(header.Enabled)

                ' Four lines give a count of 2: the padded and plain forms of a.example count
                ' once, "not a url" is not counted, and b.example/x is the second.
                form.txtUrls.Text = "  https://a.example/  " & vbCrLf & "not a url" & vbCrLf & "https://a.example/" & vbCrLf & "https://b.example/x"
                Assert.Equal("1. 対象URL一覧（2件）", form.grpUrlInput.Text)
                Assert.True(header.Enabled)

                ' Nothing selected: cut and copy are off, select all, normalize and clear are on.
                form.txtUrls.Select(0, 0)
                Dim menu = OpenUrlMenu(form)
                Assert.False(MenuItemEnabled(menu, "切り取り"))
                Assert.False(MenuItemEnabled(menu, "コピー"))
                Assert.True(MenuItemEnabled(menu, "URLを正規化・重複整理"))
                ' Selecting everything gives cut and copy a selection, which the next menu opening
                ' checks.
                ClickMenuItem(menu, "すべて選択")
                Assert.Equal(form.txtUrls.Text, form.txtUrls.SelectedText)

                ' Kept to compare with the clipboard after cutting and the editor after pasting;
                ' this reads and writes the real system clipboard.
                Dim typed = form.txtUrls.Text
                menu = OpenUrlMenu(form)
                Assert.True(MenuItemEnabled(menu, "コピー"))
                ClickMenuItem(menu, "切り取り")
                Assert.Equal("", form.txtUrls.Text)
                Assert.Equal("1. 対象URL一覧（0件）", form.grpUrlInput.Text)
                Assert.Equal(typed, Clipboard.GetText())

                menu = OpenUrlMenu(form)
                ' With the editor empty, the clear item is disabled.
                Assert.False(MenuItemEnabled(menu, "対象URL一覧をクリア"))
                ClickMenuItem(menu, "貼り付け")
                Assert.Equal(typed, form.txtUrls.Text)

                ' Normalizing trims, drops the non-URL line and the duplicate, and joins with
                ' Environment.NewLine rather than the vbCrLf that was typed.
                ClickMenuItem(OpenUrlMenu(form), "URLを正規化・重複整理")
                Assert.Equal("https://a.example/" & Environment.NewLine & "https://b.example/x", form.txtUrls.Text)
                Assert.Equal("対象URL一覧を整理しました（有効URL 2件）。", form.bsiStatus.Caption)

                ClickMenuItem(OpenUrlMenu(form), "対象URL一覧をクリア")
                Assert.Equal("", form.txtUrls.Text)

                form.txtUrls.Text = "https://c.example/"
                ' The header button clears the list, resets the count to 0 and then disables
                ' itself again.
                header.PerformClick()
                Assert.Equal("", form.txtUrls.Text)
                Assert.Equal("1. 対象URL一覧（0件）", form.grpUrlInput.Text)
                Assert.False(header.Enabled)
                form.Close()
            End Function)
    End Sub

    ' ---- JOBS 3: sitemap ----

    <Fact>
    Public Sub Sitemap_FollowsAnIndexOverHttpAppendsNewUrlsAndReportsTheSkippedChild()
        ' The server lives for the whole Using block, so the sitemap load below reaches it over
        ' HTTP.
        Using site As New TestWebServer()
            Dim page = Function(name As String) site.BaseUrl & "/" & name
            ' The index names one child the server serves and one it does not, so one child fails
            ' and the partial-skip box opens.
            site.Pages("/index.xml") = SitemapIndex(page("child.xml"), page("missing.xml"))
            ' p1 appears twice and the mailto entry is not a page, so only 2 URLs are retrieved
            ' from this child.
            site.Pages("/child.xml") = UrlSet(page("p1.html"), page("p2.html"), page("p1.html"), "mailto:x@example.com")
            RunOnUiThread(
                Async Function()
                    Dim form As New MainForm()
                    form.Show()
                    Await Task.Delay(100)
                    ' The list already holds p1, so of the 2 retrieved only p2 is new: 1 added, 3
                    ' in total.
                    form.txtUrls.Text = "https://kept.example/" & vbCrLf & page("p1.html")
                    ' Starts as Nothing, so Assert.False further down also fails if the handler
                    ' never saw the sitemap dialog.
                    Dim okWhileEmpty As Boolean? = Nothing
                    Dim skippedText = ""
                    ' The handler branches on the dialog's type: the sitemap dialog is filled in
                    ' and submitted, and any other dialog is read and dismissed with OK.
                    Dim opened = AnswerDialogs(
                        Sub(dialog)
                            Dim sitemapDialog = TryCast(dialog, SitemapInputDialog)
                            If sitemapDialog IsNot Nothing Then
                                okWhileEmpty = sitemapDialog.btnOk.Enabled
                                sitemapDialog.txtSitemapUrl.Text = page("index.xml")
                                ClickButton(dialog, "読み込む")
                            Else
                                skippedText = MessageText(dialog)
                                ClickButton(dialog, "OK")
                            End If
                        End Sub)
                    ClickItem(form, "サイトマップ 読込")
                    ' Waits for both dialogs and for the load item to be enabled again, which
                    ' marks the end of the load.
                    Await WaitUntil(Function() opened.Count = 2 AndAlso form.bbiLoadSitemap.Enabled)

                    Assert.Equal({"サイトマップ読込", "サイトマップ読込（一部スキップ）"}, opened)
                    Assert.False(okWhileEmpty)
                    Assert.Contains("・" & page("missing.xml"), skippedText)
                    Assert.Equal({"https://kept.example/", page("p1.html"), page("p2.html")}, form.txtUrls.Lines)
                    Assert.Equal("1. 対象URL一覧（3件）", form.grpUrlInput.Text)
                    Assert.StartsWith("サイトマップから 2件取得しました（新規追加 1件 / 合計 3件）。", form.bsiStatus.Caption)
                    form.Close()
                End Function)
            ' Read after the form has closed, this shows that the URL that was asked for was
            ' persisted.
            Assert.Equal(page("index.xml"), UserSettingsService.Load().LastSitemapUrl)
        End Using
    End Sub

    <Fact>
    Public Sub Sitemap_ReadsFilePathsAndFileUrlsAndReportsMissingOrEmptySitemaps()
        Dim local = Path.Combine(_root, "local.xml")
        File.WriteAllText(local, UrlSet("https://one.example/", "https://two.example/"))
        Dim index = Path.Combine(_root, "index.xml")
        File.WriteAllText(index, SitemapIndex(New Uri(local).AbsoluteUri))
        Dim empty = Path.Combine(_root, "empty.xml")
        File.WriteAllText(empty, UrlSet("ftp://not-a-page.example/"))
        RunOnUiThread(
            Async Function()
                Dim form As New MainForm()
                form.Show()
                Await Task.Delay(100)
                ' Shared with the handler, which types this value into the dialog each time it
                ' opens.
                Dim answer As String = Nothing
                Dim prefilled As New List(Of String)
                Dim lastMessage = ""
                Dim opened = AnswerDialogs(
                    Sub(dialog)
                        Dim sitemapDialog = TryCast(dialog, SitemapInputDialog)
                        If sitemapDialog IsNot Nothing Then
                            prefilled.Add(sitemapDialog.txtSitemapUrl.Text)
                            ' Whitespace alone keeps OK disabled before the real answer is typed.
                            sitemapDialog.txtSitemapUrl.Text = "   "
                            Assert.False(sitemapDialog.btnOk.Enabled)
                            sitemapDialog.txtSitemapUrl.Text = answer
                            ClickButton(dialog, "読み込む")
                        Else
                            lastMessage = MessageText(dialog)
                            ClickButton(dialog, "OK")
                        End If
                    End Sub)
                ' Each call waits until the running dialog count reaches the total given: 1 after
                ' the index (no message box), 3 after the missing file (the dialog plus the error
                ' box), 5 after the empty sitemap (the dialog plus the result box).
                Dim load = Async Function(input As String, dialogs As Integer) As Task
                               answer = input
                               ClickItem(form, "サイトマップ 読込")
                               Await WaitUntil(Function() opened.Count = dialogs AndAlso form.bbiLoadSitemap.Enabled)
                           End Function

                ' A file path of a sitemap index leads to the file:// child.
                Await load(index, 1)
                Assert.Equal({"https://one.example/", "https://two.example/"}, form.txtUrls.Lines)

                ' A missing file: the error box names it and the list stays as it was.
                Await load(Path.Combine(_root, "none.xml"), 3)
                Assert.Equal("サイトマップ読込エラー", opened(2))
                Assert.Contains(Path.Combine(_root, "none.xml"), lastMessage)
                Assert.Equal("サイトマップの読み込みに失敗しました。", form.bsiStatus.Caption)

                ' No page URL in it: 読込結果, list unchanged.
                Await load(New Uri(empty).AbsoluteUri, 5)
                Assert.Equal("読込結果", opened(4))
                Assert.Equal("サイトマップからURLを取得できませんでした。", form.bsiStatus.Caption)
                ' The two URLs from the first load are still there.
                Assert.Equal(2, form.txtUrls.Lines.Length)
                ' Each opening offers the last sitemap asked for.
                Assert.Equal({"", index, Path.Combine(_root, "none.xml")}, prefilled)
                form.Close()
            End Function)
    End Sub

    ' ---- JOBS 13: settings dialog ----

    <Fact>
    Public Sub Settings_AreSavedAndTheNextCaptureWritesJpgIntoTheChosenFolder()
        Dim output = Path.Combine(_root, "shots")
        Directory.CreateDirectory(output)
        ' The capture's browser profile goes under the test's folder, away from any other running copy.
        Dim dataHome = Environment.GetEnvironmentVariable("XDG_DATA_HOME")
        ' The variable is process-wide, so the old value is saved above and put back in Finally.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(_root, "data"))
        Try
            Using site As New TestWebServer()
                ' A tall page, so that the capture covers more than one screen height.
                site.Pages("/page.html") = "<html><body style='margin:0;background:#def'><div style='height:1500px'>page</div></body></html>"
                RunOnUiThread(
                    Async Function()
                        Dim form As New MainForm()
                        form.Show()
                        Await Task.Delay(100)
                        form.txtUrls.Text = site.BaseUrl & "/page.html"
                        ' With tablet and smartphone off, one page gives exactly one capture,
                        ' which the completion count checks.
                        form.chkTablet.Checked = False
                        form.chkSmartphone.Checked = False
                        Dim opened = AnswerDialogs(
                            Sub(dialog)
                                Dim settings = TryCast(dialog, SettingsDialog)
                                If settings Is Nothing Then
                                    ClickButton(dialog, "OK")
                                    Return
                                End If
                                ' Format index 1 is the choice that the file checks after the run
                                ' expect to give a .jpg file.
                                settings.cboFormat.SelectedIndex = 1
                                settings.spnWaitMs.Value = 0
                                settings.chkLazyScroll.Checked = False
                                settings.txtOutputFolder.Text = output
                                settings.spnTolerance.Value = 20
                                ClickButton(dialog, "OK")
                            End Sub)
                        ClickItem(form, "詳細設定")
                        ' The status caption is the signal that the dialog closed with OK and the
                        ' settings were saved.
                        Await WaitUntil(Function() form.bsiStatus.Caption = "詳細設定を保存しました。")

                        Dim saved = UserSettingsService.Load()
                        Assert.Equal(1, saved.OutputFormatIndex)
                        Assert.Equal(0, saved.WaitAfterLoadMs)
                        Assert.False(saved.EnableLazyLoadScroll)
                        Assert.Equal(output, saved.LastOutputFolder)
                        Assert.Equal(20, saved.ColorTolerance)

                        ClickItem(form, "撮影＆比較開始")
                        ' The capture run gets a separate wait limit of 120, passed to WaitUntil.
                        Await WaitUntil(Function() form.bsiStatus.Caption.StartsWith("完了"), 120)
                        Assert.Equal("完了（撮影: 1件 / 差分あり: 0件 / エラー: 0件）", form.bsiStatus.Caption)
                        ' Only the settings dialog opened, so neither the save nor the capture
                        ' raised a message box.
                        Assert.Equal({"詳細設定"}, opened)
                        form.Close()
                    End Function)
            End Using
        Finally
            ' Restored even when the test fails, so later tests in the process see the original
            ' profile location.
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", dataHome)
        End Try

        ' Single requires the chosen folder to hold exactly one file.
        Dim shot = Directory.GetFiles(output).Single()
        ' The file name begins with "pc_" and then the loopback host that the test server runs on.
        Assert.StartsWith("pc_127.0.0.1", Path.GetFileName(shot))
        Assert.Equal(".jpg", Path.GetExtension(shot))
        Dim head = File.ReadAllBytes(shot).Take(2).ToArray()
        ' FF D8 is the JPEG start-of-image marker, which shows the content is a JPEG and not only
        ' the file name.
        Assert.Equal(New Byte() {&HFF, &HD8}, head)
    End Sub

    <Fact>
    Public Sub SettingsDialog_BrowsesForTheFolderRefusesAnEmptyOneBoundsItsNumbersAndCancelKeepsTheOldValues()
        Dim picked = Path.Combine(_root, "picked")
        Directory.CreateDirectory(picked)
        ' Known values are saved first, so that Cancel can be shown to leave them unchanged.
        UserSettingsService.TrySave(New UserSettings With {.LastOutputFolder = _root, .WaitAfterLoadMs = 1000, .ColorTolerance = 8})
        RunOnUiThread(
            Async Function()
                Dim form As New MainForm()
                form.Show()
                Await Task.Delay(100)
                Dim seen As New List(Of String)
                Dim opened = AnswerDialogs(
                    Sub(dialog)
                        Dim settings = TryCast(dialog, SettingsDialog)
                        If settings Is Nothing Then
                            ' Any dialog other than the settings dialog here is the folder browser
                            ' opened by the browse button.
                            PickFolder(dialog, picked)
                            Return
                        End If
                        ' Driven after this handler returns, so the folder browser it opens is answered by the same poll.
                        settings.BeginInvoke(
                            Sub()
                                seen.Add(settings.txtOutputFolder.Text)
                                ' The only button inside the output-folder box is its browse
                                ' button; the first seen value is the saved folder and the second
                                ' is the one picked.
                                AllControls(settings.txtOutputFolder).OfType(Of Button)().Single().PerformClick()
                                seen.Add(settings.txtOutputFolder.Text)
                                Assert.True(settings.btnOk.Enabled)
                                settings.txtOutputFolder.Text = "   "
                                Assert.False(settings.btnOk.Enabled)
                                ' Typed numbers beyond the ranges are brought back to 15000 and 50.
                                settings.spnWaitMs.Text = "20000"
                                settings.spnTolerance.Text = "99"
                                ' Records the values as the dialog exposes them after the typed
                                ' text, which shows the clamping.
                                seen.Add($"{settings.WaitAfterLoadMs}/{settings.ColorTolerance}")
                                ClickButton(settings, "キャンセル")
                            End Sub)
                    End Sub)
                ClickItem(form, "詳細設定")
                ' The folder browser is recorded after the settings dialog, in the order they
                ' opened.
                Assert.Equal({"詳細設定", "Browse For Folder"}, opened)
                Assert.Equal({_root, picked, "15000/50"}, seen)
                ' Cancel must not report a save.
                Assert.NotEqual("詳細設定を保存しました。", form.bsiStatus.Caption)
                form.Close()
            End Function)
        ' The file still holds the values saved before the form opened.
        Dim saved = UserSettingsService.Load()
        Assert.Equal(_root, saved.LastOutputFolder)
        Assert.Equal(1000, saved.WaitAfterLoadMs)
        Assert.Equal(8, saved.ColorTolerance)
    End Sub

    ' ---- JOBS 14: baseline folder ----

    <Fact>
    Public Sub BaselineFolder_BrowseSetsItAndClearEmptiesIt_BothSaved()
        Dim pictures = Path.Combine(_root, "pictures")
        Dim baseline = Path.Combine(pictures, "before")
        Directory.CreateDirectory(baseline)
        RunOnUiThread(
            Async Function()
                Dim form As New MainForm()
                form.Show()
                Await Task.Delay(100)
                ' Every dialog that opens in this test is treated as the folder browser and
                ' answered with the baseline folder.
                Dim opened = AnswerDialogs(Sub(dialog) PickFolder(dialog, baseline))
                ' The … button, then the × button.
                Dim buttons = AllControls(form.txtBaselineFolder).OfType(Of Button)().ToList()
                Assert.Equal(2, buttons.Count)
                ' The first button browses; it both fills the text box and saves the folder at
                ' once.
                buttons(0).PerformClick()
                Assert.Equal({"Browse For Folder"}, opened)
                Assert.Equal(baseline, form.txtBaselineFolder.Text)
                Assert.Equal(baseline, UserSettingsService.Load().LastBaselineFolder)

                ' The second button clears the box and saves the empty value too.
                buttons(1).PerformClick()
                Assert.Equal("", form.txtBaselineFolder.Text)
                Assert.Equal("", UserSettingsService.Load().LastBaselineFolder)
                form.Close()
            End Function)
    End Sub

    ' ---- JOBS 15: output folder, help and About ----

    <Fact>
    Public Sub OutputFolderHelpAndAbout_HandTheirTargetsToTheShell()
        Dim output = Path.Combine(_root, "out")
        Directory.CreateDirectory(output)
        ' Saved before the form opens, so the open-output-folder item hands this folder to the
        ' shell.
        UserSettingsService.TrySave(New UserSettings With {.LastOutputFolder = output})
        RunOnUiThread(
            Async Function()
                Dim form As New MainForm()
                form.Show()
                Await Task.Delay(100)
                Dim messages As New List(Of String)
                Dim version = ""
                Dim opened = AnswerDialogs(
                    Sub(dialog)
                        Dim about = TryCast(dialog, AboutForm)
                        If about Is Nothing Then
                            messages.Add(MessageText(dialog))
                            ClickButton(dialog, "OK")
                            Return
                        End If
                        version = about.lblVersion.Text
                        ' Clicked after this handler returns: the message boxes they raise are answered by the same poll.
                        about.BeginInvoke(
                            Sub()
                                ClickLink(about.lnkLatestVersion)
                                ClickLink(about.lnkDalrilinSite)
                                ClickButton(about, "閉じる")
                            End Sub)
                    End Sub)
                ' Six items: five each raise one message box, and the last opens the About form,
                ' whose two links raise two more, for 7 in all.
                For Each caption In {"保存先を開く", "オンライン マニュアル", "最新版を確認", "DALRILIN2公式サイト",
                                     "提供：HP作成ソフト DALRILIN2（https://hp-software.example/）", "バージョン情報"}
                    ClickItem(form, caption)
                Next
                ' Waits for all seven boxes, including the two raised from the About form's links.
                Await WaitUntil(Function() messages.Count = 7)
                form.Close()

                ' Each box has a line that starts with the three-character target prefix;
                ' stripping that prefix leaves the path or URL handed to the shell, in click
                ' order.
                Dim shellTargets = messages.Select(Function(m) m.Split({vbCrLf, vbLf}, StringSplitOptions.None).
                                                           First(Function(line) line.StartsWith("対象：")).Substring(3)).ToList()
                Assert.Equal({output,
                              "https://www.vendor.example/help/page-capture-diff.html",
                              "https://www.vendor.example/freesoft/",
                              "https://www.vendor.example/",
                              "https://www.vendor.example/",
                              "https://dalrilin2-web.example/freesoft/",
                              "https://dalrilin2-web.example/"}, shellTargets)
                ' All seven boxes share the cannot-open caption, and each names its target in the
                ' line read above.
                Assert.Equal(7, opened.Where(Function(c) c = "開けません").Count())
                Assert.Contains("バージョン情報", opened)
                ' The About label shows Major.Minor.Build of the assembly, leaving out the
                ' revision.
                Dim asm = GetType(MainForm).Assembly.GetName().Version
                Assert.Equal($"バージョン {asm.Major}.{asm.Minor}.{asm.Build}", version)
            End Function)
    End Sub

End Class
