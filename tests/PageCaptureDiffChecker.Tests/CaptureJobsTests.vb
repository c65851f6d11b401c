Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms

''' <summary>
''' JOBS 4 (capture and compare), 5 (cancel), 6 (compare only), 7 (gallery) and 10 (recapture of a row),
''' driven through the main window on pages served on 127.0.0.1 and image folders in a temp folder.
''' </summary>
Public Class CaptureJobsTests
    Implements IDisposable

    ''' <summary>
    ''' The GUID makes _root unique to each test instance, so tests do not share folders. Dispose
    ''' deletes the whole tree, including output, baselines, settings, Chromium profiles and diff
    ''' images.
    ''' </summary>
    Private ReadOnly _root As String = Path.Combine(Path.GetTempPath(), "pcdc_capture_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The capture writes to the output folder "after"; its baselines sit in "before". Both start
    ''' empty for every test.
    ''' </summary>
    Private ReadOnly _output As String = Path.Combine(_root, "after")
    Private ReadOnly _baseline As String = Path.Combine(_root, "before")
    Private ReadOnly _server As New TestWebServer()
    ''' <summary>
    ''' The value from before the test is kept so Dispose can restore it; the constructor points
    ''' XDG_DATA_HOME under _root.
    ''' </summary>
    Private ReadOnly _dataHome As String = Environment.GetEnvironmentVariable("XDG_DATA_HOME")

    Public Sub New()
        Directory.CreateDirectory(_output)
        Directory.CreateDirectory(_baseline)
        ' From here on, both SaveSettings and what the program itself saves go to this file under
        ' _root. Test 2 reads it back after the window closes.
        UserSettingsService.CustomSettingsFilePath = Path.Combine(_root, "settings.json")
        ' The capture keeps its Chromium profile under LocalApplicationData; a folder of its own keeps
        ' this test's Chromium apart from a program started by hand (Chromium refuses a profile in use).
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(_root, "data"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The server is stopped first, then the settings path and XDG_DATA_HOME are restored, and
        ' only then is _root removed.
        _server.Dispose()
        UserSettingsService.CustomSettingsFilePath = String.Empty
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", _dataHome)
        ' Deletion is best effort: an error while removing the folder is swallowed, so it cannot
        ' fail a finished test.
        Try
            Directory.Delete(_root, True)
        Catch
        End Try
    End Sub

#Region "Helpers"

    ''' <summary>A page 1200 px tall: a blue block over a block of the given colour, 600 px each.</summary>
    Private Shared Function Page(lowerColor As String) As String
        ' A device-width viewport and zero margins make the page exactly two 600 px blocks, 1200
        ' px tall at any width. The shot-size check New Size(ViewportWidth, 1200) relies on this.
        Return "<!DOCTYPE html><html><head><meta name=""viewport"" content=""width=device-width,initial-scale=1"">" &
               "<style>html,body{margin:0}div{height:600px}</style></head><body>" &
               $"<div style=""background:#2980b9""></div><div style=""background:{lowerColor}""></div></body></html>"
    End Function

    ''' <summary>Writes the image Page(lowerColor) gives at this width, as a PNG (taller: the lower block is longer).</summary>
    Private Shared Sub WriteImage(filePath As String, width As Integer, lowerColor As String, Optional height As Integer = 1200)
        Directory.CreateDirectory(Path.GetDirectoryName(filePath))
        Using bmp As New Bitmap(width, height)
            Using g = Graphics.FromImage(bmp)
                ' The whole bitmap is cleared to the upper colour, then the rows from y=600 down
                ' are painted over. With height 6000 the lower block is 5400 px; with the default
                ' 1200 it is 600 px.
                g.Clear(ColorTranslator.FromHtml("#2980b9"))
                Using lower As New SolidBrush(ColorTranslator.FromHtml(lowerColor))
                    g.FillRectangle(lower, 0, 600, width, height - 600)
                End Using
            End Using
            bmp.Save(filePath, Imaging.ImageFormat.Png)
        End Using
    End Sub

    ''' <summary>The baseline image of url at a width, under the name the capture gives its shot.</summary>
    Private Sub WriteBaseline(url As String, deviceCode As String, width As Integer, lowerColor As String)
        ' The file name comes from the program's own SitemapService.BuildDeterministicFileName, so
        ' a capture of the same url and device code finds this file as its baseline.
        WriteImage(Path.Combine(_baseline, SitemapService.BuildDeterministicFileName(url, deviceCode, ".png")), width, lowerColor)
    End Sub

    Private Sub SaveSettings(Optional baseline As String = Nothing, Optional smartphone As Boolean = False, Optional jpg As Boolean = False)
        ' PC is on and tablet is off in every test; smartphone is optional. With jpg=True,
        ' OutputFormatIndex 1 is used, and the recapture test expects a .jpg shot from it.
        ' WaitAfterLoadMs is 0 and lazy-load scrolling is off.
        UserSettingsService.TrySave(New UserSettings With {
            .LastOutputFolder = _output, .LastBaselineFolder = If(baseline, _baseline),
            .CapturePc = True, .CaptureTablet = False, .CaptureSmartphone = smartphone,
            .OutputFormatIndex = If(jpg, 1, 0), .WaitAfterLoadMs = 0, .EnableLazyLoadScroll = False})
    End Sub

    Private Shared Async Function OpenMainFormAsync() As Task(Of MainForm)
        Dim form As New MainForm()
        form.Show()
        ' Tests touch the form only once its status caption starts with 準備完了.
        Await WaitUntil(Function() form.bsiStatus.Caption.StartsWith("準備完了"))
        Return form
    End Function

    Private Shared Function Rows(form As MainForm) As List(Of CaptureTask)
        ' Rows come back in the grid's display order through GetRow, so the order assertions check
        ' the grid's sorting, not the order the tasks were created in.
        Return Enumerable.Range(0, form.gvResults.RowCount).Select(Function(i) DirectCast(form.gvResults.GetRow(i), CaptureTask)).ToList()
    End Function

    Private Shared Function Kpi(form As MainForm) As String()
        ' The order is total, done, with differences, errors, matching the KPI arrays asserted
        ' below.
        Return {form.bsiKpiTotal.Caption, form.bsiKpiDone.Caption, form.bsiKpiDiff.Caption, form.bsiKpiError.Caption}
    End Function

    ''' <summary>Right-clicks a shown grid row: the grid raises PopupMenuShowing and the form opens its menu there.</summary>
    Private Shared Sub RightClickRow(form As MainForm, rowHandle As Integer)
        ' The first DataGridView inside gridResults is the grid that receives the click.
        Dim grid = AllControls(form.gridResults).OfType(Of DataGridView)().First()
        Dim cell = grid.GetCellDisplayRectangle(0, rowHandle, False)
        ' OnMouseUp is protected on Control, so it is invoked by reflection to deliver a
        ' right-button release 5 px inside the row's first cell.
        GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(grid, {New MouseEventArgs(MouseButtons.Right, 1, cell.X + 5, cell.Y + 5, 0)})
    End Sub

    ''' <summary>Whether a process runs whose command line names a path under folder (the capture's Chromium).</summary>
    Private Shared Function ProcessRunsUnder(folder As String) As Boolean
        ' On Linux, each /proc/<pid>/cmdline holds that process's arguments. A Chromium whose
        ' profile path lies under folder therefore matches.
        For Each procDir In Directory.GetDirectories("/proc")
            Try
                ' Processes can end between listing and reading, and some entries cannot be read;
                ' those failures are skipped.
                If File.ReadAllText(Path.Combine(procDir, "cmdline")).Contains(folder) Then Return True
            Catch
            End Try
        Next
        Return False
    End Function

    ''' <summary>Output folder with pc_/tb_/sp_ shots (and a text file), baseline with two of them, tb_top changed.</summary>
    Private Sub WriteComparedFolders()
        ' pc_top matches its baseline. tb_top has #f1c40f below y=600 against #27ae60, so 600 of
        ' its 1200 rows differ (about 50 %). sp_top has no baseline. notes.txt is not an image.
        WriteImage(Path.Combine(_output, "pc_top.png"), 1440, "#27ae60")
        WriteImage(Path.Combine(_output, "tb_top.png"), 768, "#f1c40f")
        WriteImage(Path.Combine(_output, "sp_top.png"), 390, "#27ae60")
        File.WriteAllText(Path.Combine(_output, "notes.txt"), "not an image")
        WriteImage(Path.Combine(_baseline, "pc_top.png"), 1440, "#27ae60")
        WriteImage(Path.Combine(_baseline, "tb_top.png"), 768, "#27ae60")
    End Sub

#End Region

#Region "4. Capture and compare"

    <Fact>
    Public Sub CaptureAndCompare_ShootsEachUrlAtEachWidthComparesAndListsRowsByDiffRate()
        _server.Pages("/same") = Page("#27ae60")
        _server.Pages("/changed") = Page("#f1c40f")
        ' missing is never added to _server.Pages; the test expects both of its rows to fail with
        ' HTTP 404.
        Dim same = _server.BaseUrl & "/same", changed = _server.BaseUrl & "/changed", missing = _server.BaseUrl & "/missing"
        ' Every baseline has #27ae60 below, so same matches its shots while changed differs in its
        ' lower half at both widths.
        For Each url In {same, changed}
            WriteBaseline(url, "pc", 1440, "#27ae60")
            WriteBaseline(url, "sp", 390, "#27ae60")
        Next
        ' PC and smartphone are on and tablet is off, so 3 URLs × 2 widths give the 6 tasks behind
        ' "1/6" and the progress value 6.
        SaveSettings(smartphone:=True)

        RunOnUiThread(
            Async Function()
                Dim form = Await OpenMainFormAsync()
                form.txtUrls.Text = String.Join(Environment.NewLine, {same, changed, missing})
                ClickItem(form, "撮影＆比較開始")
                Dim statuses As New HashSet(Of String)
                ' The predicate adds every caption it sees to statuses before testing for 完了, so
                ' the passing 撮影中 and 差分チェック中 captions can be asserted afterwards.
                Await WaitUntil(Function()
                                    statuses.Add(form.bsiStatus.Caption)
                                    Return form.bsiStatus.Caption.StartsWith("完了")
                                End Function, 120)

                ' The first task is the first URL at PC width.
                Assert.Contains(statuses, Function(s) s.StartsWith("撮影中 (1/6): [PC] " & same))
                Assert.Contains(statuses, Function(s) s.StartsWith("差分チェック中 ("))
                ' 4 shots come from same and changed at 2 widths each. The 2 differences are
                ' changed at pc and sp; the 2 errors are missing at both widths.
                Assert.Equal("完了（撮影: 4件 / 差分あり: 2件 / エラー: 2件）", form.bsiStatus.Caption)
                Assert.Equal(6, CInt(form.beiProgress.EditValue))

                ' Largest diff rate first; the failed rows (no rate) last.
                Dim shown = Rows(form)
                ' changed (about 50 %) sorts ahead of same (0 %). Within each URL, pc comes before
                ' sp.
                Assert.Equal({changed, changed, same, same, missing, missing}, shown.Select(Function(t) t.Url))
                Assert.Equal({"pc", "sp", "pc", "sp", "pc", "sp"}, shown.Select(Function(t) t.DeviceCode))
                For Each t In shown.Take(4)
                    Assert.Equal(CaptureTaskStatus.Completed, t.Status)
                    ' Each successful shot is saved in the output folder under the deterministic
                    ' name, prefixed with its device code, and covers the full page: viewport
                    ' width × 1200.
                    Assert.Equal(Path.Combine(_output, SitemapService.BuildDeterministicFileName(t.Url, t.DeviceCode, ".png")), t.OutputImagePath)
                    Assert.StartsWith(t.DeviceCode & "_", Path.GetFileName(t.OutputImagePath))
                    Using img = Image.FromFile(t.OutputImagePath)
                        Assert.Equal(New Size(t.ViewportWidth, 1200), img.Size)
                    End Using
                Next
                Assert.All(shown.Take(2), Sub(t)
                                              Assert.Equal(DiffSeverity.Major, t.Severity)
                                              ' 600 of 1200 rows differ, so the rate is near 50 %.
                                              ' The check accepts 45 to 55.
                                              Assert.InRange(t.DiffRatePercent.Value, 45.0, 55.0)
                                              ' Diff images go to <output>/diff as the shot's name
                                              ' without extension plus "_diff.png".
                                              Assert.Equal(Path.Combine(_output, "diff", Path.GetFileNameWithoutExtension(t.FileName) & "_diff.png"), t.DiffImagePath)
                                              Assert.True(File.Exists(t.DiffImagePath))
                                          End Sub)
                Assert.All(shown.Skip(2).Take(2), Sub(t) Assert.Equal(DiffSeverity.NoChange, t.Severity))
                Assert.All(shown.Skip(4), Sub(t)
                                              Assert.Equal("エラー", t.StatusText)
                                              Assert.Contains("HTTP 404：ページが見つかりません", t.ErrorMessage)
                                          End Sub)

                Assert.Equal({"対象: 6件", "完了: 4件", "差分あり: 2件", "エラー: 2件"}, Kpi(form))
                ' Each filter tab shows its count: PC 3 and smartphone 3 of the 6 rows, tablet 0
                ' because it was not captured.
                Assert.Equal({"すべて (6)", "差分あり (2)", "PC (3)", "タブレット (0)", "スマホ (3)", "エラー (2)"},
                             {form.tpFilterAll.Text, form.tpFilterDiff.Text, form.tpFilterPc.Text, form.tpFilterTablet.Text, form.tpFilterSmartphone.Text, form.tpFilterError.Text})
                ' The first row is shown in the previews: before, after and diff.
                Assert.NotNull(form.picBefore.Image)
                Assert.NotNull(form.picAfter.Image)
                Assert.NotNull(form.picDiff.Image)

                ' The Chromium the capture started ends with the window.
                Assert.True(ProcessRunsUnder(_root))
                form.Close()
                Await WaitUntil(Function() Not ProcessRunsUnder(_root), 15)
            End Function)
    End Sub

    <Fact>
    Public Sub Start_ChecksWidthsUrlsBaselineFolderBrowserAndSameFolderBeforeCapturing()
        _server.Pages("/a") = Page("#27ae60")
        ' The baseline folder named here does not exist, which produces the first dialog, 設定確認.
        SaveSettings(baseline:=Path.Combine(_root, "gone"))
        ' The answers are given in the order the dialogs appear: OK for 設定確認, No for the download
        ' offer, then No and Yes for the two new-folder offers.
        Dim answers As New Queue(Of String)({"OK", "No", "No", "Yes"})

        RunOnUiThread(
            Async Function()
                Dim form = Await OpenMainFormAsync()
                ' No URL, or no width: the start button is not offered.
                Assert.False(IsItemEnabled(form, "撮影＆比較開始"))
                ' A line that is not a URL does not stop the start button from being offered, as
                ' long as one valid URL is present.
                form.txtUrls.Text = "not a url" & Environment.NewLine & _server.BaseUrl & "/a"
                Assert.True(IsItemEnabled(form, "撮影＆比較開始"))
                ' PC is the only width turned on (SaveSettings turns tablet and smartphone off),
                ' so unchecking it leaves no width.
                form.chkPc.Checked = False
                Assert.False(IsItemEnabled(form, "撮影＆比較開始"))
                form.chkPc.Checked = True

                ' Each dialog that appears takes the next answer from the queue. captions gathers
                ' their titles for the check at the end.
                Dim captions = AnswerDialogs(Sub(box) ClickButton(box, answers.Dequeue()))
                ' The baseline folder is gone.
                ClickItem(form, "撮影＆比較開始")
                ' No browser: the WebView2 download page is offered (declined).
                form.txtBaselineFolder.Text = _baseline
                ' This points the stub's Chromium lookup at a missing file, so the browser check
                ' fails. Finally clears the variable so the later starts find Chromium again.
                Environment.SetEnvironmentVariable("WEBVIEW2_STUB_CHROMIUM", Path.Combine(_root, "no-chromium"))
                Try
                    ClickItem(form, "撮影＆比較開始")
                Finally
                    Environment.SetEnvironmentVariable("WEBVIEW2_STUB_CHROMIUM", Nothing)
                End Try
                ' Output folder = baseline folder (written another way): a new folder is offered; declined, then accepted.
                form.txtBaselineFolder.Text = _output & Path.DirectorySeparatorChar
                ClickItem(form, "撮影＆比較開始")
                ' After the first No, nothing has been captured, so the grid is still empty.
                Await WaitUntil(Function() captions.Count = 3)
                Assert.Equal(0, form.gvResults.RowCount)
                ' This time the answer is Yes, and the capture runs into a newly made folder.
                ClickItem(form, "撮影＆比較開始")
                Await WaitUntil(Function() form.bsiStatus.Caption.StartsWith("完了"), 90)

                Assert.Equal({"設定確認", "追加コンポーネントが必要です", "保存先フォルダの確認", "保存先フォルダの確認"}, captions)
                Dim shot = Rows(form).Single()
                Dim newFolder = Path.GetDirectoryName(shot.OutputImagePath)
                ' The new folder sits beside the output folder under _root and is named Capture_…;
                ' the original output folder receives no files.
                Assert.Equal(_root, Path.GetDirectoryName(newFolder))
                Assert.StartsWith("Capture_", Path.GetFileName(newFolder))
                Assert.True(File.Exists(shot.OutputImagePath))
                Assert.Empty(Directory.GetFileSystemEntries(_output))
                form.Close()
            End Function)

        ' Once the window is closed, the saved settings name the new Capture_ folder as the last
        ' output folder.
        Assert.StartsWith(Path.Combine(_root, "Capture_"), UserSettingsService.Load().LastOutputFolder)
    End Sub

#End Region

#Region "5. Cancel"

    <Fact>
    Public Sub Cancel_StopsTheRunningCaptureAndMarksUnfinishedRowsCancelled()
        _server.Pages("/a") = Page("#27ae60")
        SaveSettings(smartphone:=True)

        RunOnUiThread(
            Async Function()
                Dim form = Await OpenMainFormAsync()
                ' 2 URLs × PC and smartphone give the 4 tasks behind "1/4".
                form.txtUrls.Text = _server.BaseUrl & "/slow" & Environment.NewLine & _server.BaseUrl & "/a"
                ClickItem(form, "撮影＆比較開始")
                Await WaitUntil(Function() form.bsiStatus.Caption.StartsWith("撮影中 (1/4)"))
                ClickItem(form, "キャンセル")
                ' キャンセル is disabled as soon as it is clicked.
                Assert.False(IsItemEnabled(form, "キャンセル"))
                Await WaitUntil(Function() IsItemEnabled(form, "撮影＆比較開始"), 30)

                ' Cancelling during the first shot leaves nothing finished: all 4 rows show キャンセル,
                ' every counter but the total is 0, and the output folder has no file.
                Assert.Equal("キャンセルしました（完了: 0件 / 差分: 0件）", form.bsiStatus.Caption)
                Assert.Equal(4, form.gvResults.RowCount)
                Assert.All(Rows(form), Sub(t) Assert.Equal("キャンセル", t.StatusText))
                Assert.Equal({"対象: 4件", "完了: 0件", "差分あり: 0件", "エラー: 0件"}, Kpi(form))
                Assert.Empty(Directory.GetFiles(_output))
                form.Close()
            End Function)
    End Sub

    <Fact>
    Public Sub Cancel_AlsoStopsCompareOnlyAndSitemapLoad()
        ' Eight large pairs, so the comparison is still running when キャンセル is clicked.
        WriteImage(Path.Combine(_output, "pc_00.png"), 1440, "#f1c40f", 6000)
        WriteImage(Path.Combine(_baseline, "pc_00.png"), 1440, "#27ae60", 6000)
        For i = 1 To 7
            File.Copy(Path.Combine(_output, "pc_00.png"), Path.Combine(_output, $"pc_{i:00}.png"))
            File.Copy(Path.Combine(_baseline, "pc_00.png"), Path.Combine(_baseline, $"pc_{i:00}.png"))
        Next
        SaveSettings()

        RunOnUiThread(
            Async Function()
                Dim form = Await OpenMainFormAsync()
                ClickItem(form, "差分比較のみ")
                ' キャンセル is clicked once the first of the 8 comparisons has started.
                Await WaitUntil(Function() form.bsiStatus.Caption.StartsWith("差分比較中 (1/8)"))
                ClickItem(form, "キャンセル")
                Await WaitUntil(Function() IsItemEnabled(form, "差分比較のみ"), 30)
                Assert.Equal("差分チェックをキャンセルしました。", form.bsiStatus.Caption)
                Assert.Contains(Rows(form), Function(t) t.Status = CaptureTaskStatus.Cancelled)
                Dim diffFolder = Path.Combine(_output, "diff")
                ' Fewer than 8 diff images, or no diff folder at all, shows that some pairs were
                ' never compared.
                Assert.True(Not Directory.Exists(diffFolder) OrElse Directory.GetFiles(diffFolder).Length < 8)

                ' A sitemap that answers only after 10 s.
                Dim answered = AnswerDialogs(
                    Sub(dialog)
                        DirectCast(dialog, SitemapInputDialog).txtSitemapUrl.Text = _server.BaseUrl & "/slow-sitemap.xml"
                        ClickButton(dialog, "読み込む")
                    End Sub)
                ClickItem(form, "サイトマップ 読込")
                Await WaitUntil(Function() form.bsiStatus.Caption = "サイトマップを読み込んでいます...")
                ClickItem(form, "キャンセル")
                Await WaitUntil(Function() IsItemEnabled(form, "サイトマップ 読込"), 5)
                Assert.Equal("サイトマップの読み込みをキャンセルしました。", form.bsiStatus.Caption)
                ' The URL box is still empty, so nothing from the cancelled load was added.
                Assert.Equal("", form.txtUrls.Text)
                form.Close()
            End Function)
    End Sub

    <Fact>
    Public Sub Close_DuringACapture_AsksThenCancelsAndEndsChromium()
        SaveSettings()

        RunOnUiThread(
            Async Function()
                Dim form = Await OpenMainFormAsync()
                form.txtUrls.Text = _server.BaseUrl & "/slow"
                ClickItem(form, "撮影＆比較開始")
                Await WaitUntil(Function() form.bsiStatus.Caption.StartsWith("撮影中 (1/1)"))
                ' Only the 終了確認 box is answered Yes. Any other box is closed but still recorded,
                ' so the final check catches an unexpected dialog.
                Dim captions = AnswerDialogs(Sub(box) If box.Text = "終了確認" Then ClickButton(box, "Yes") Else box.Close())
                form.Close()
                Await WaitUntil(Function() form.IsDisposed OrElse Not form.Visible, 10)
                ' Closing during a capture must also end the capture's Chromium.
                Await WaitUntil(Function() Not ProcessRunsUnder(_root), 15)
                ' Nothing more is shown once the window has gone.
                Await Task.Delay(1500)
                ' During the 1.5 s pause no other dialog may appear; only the exit confirmation
                ' counts.
                Assert.Equal({"終了確認"}, captions)
            End Function, 1)
    End Sub

#End Region

#Region "6. Compare only, 7. Gallery"

    <Fact>
    Public Sub CompareOnly_RebuildsRowsFromTheOutputFolderAndComparesThemWithTheBaseline()
        WriteComparedFolders()
        SaveSettings()

        RunOnUiThread(
            Async Function()
                Dim form = Await OpenMainFormAsync()
                ClickItem(form, "差分比較のみ")
                Await WaitUntil(Function() form.bsiStatus.Caption.StartsWith("差分チェック完了"))

                Assert.Equal("差分チェック完了（比較: 3件 / 差分あり: 1件）", form.bsiStatus.Caption)
                Dim shown = Rows(form)
                ' The order is tb_top (about 50 %), then pc_top (0 %), then sp_top, which has no
                ' baseline and so no rate.
                Assert.Equal({"tb_top.png", "pc_top.png", "sp_top.png"}, shown.Select(Function(t) t.FileName))
                Assert.Equal({"tb", "pc", "sp"}, shown.Select(Function(t) t.DeviceCode))
                ' The widths match the images WriteComparedFolders wrote for each device prefix.
                Assert.Equal({768, 1440, 390}, shown.Select(Function(t) t.ViewportWidth))
                Assert.Equal({"要確認", "差分なし", "比較元なし"}, shown.Select(Function(t) t.DiffJudgment))
                ' 600 of 1200 rows differ, so the expected rate is 50.0; the third argument is the
                ' precision the comparison allows.
                Assert.Equal(50.0, shown(0).DiffRatePercent.Value, 1)
                Assert.True(File.Exists(Path.Combine(_output, "diff", "tb_top_diff.png")))
                ' notes.txt is not counted: only the 3 PNGs become rows.
                Assert.Equal({"対象: 3件", "完了: 3件", "差分あり: 1件", "エラー: 0件"}, Kpi(form))
                Assert.Equal("タブレット (1)", form.tpFilterTablet.Text)
                form.Close()
            End Function)
    End Sub

    <Fact>
    Public Sub CompareOnly_IsOfferedOnlyForTwoDistinctFoldersWithImages()
        WriteComparedFolders()
        SaveSettings()

        RunOnUiThread(
            Async Function()
                Dim form = Await OpenMainFormAsync()
                Assert.True(IsItemEnabled(form, "差分比較のみ"))
                ' The output folder itself, however it is written, is refused as baseline.
                For Each sameFolder In {_output, _output & Path.DirectorySeparatorChar, Path.Combine(_root, ".", "after")}
                    form.txtBaselineFolder.Text = sameFolder
                    Assert.False(IsItemEnabled(form, "差分比較のみ"), sameFolder)
                Next
                form.txtBaselineFolder.Text = Path.Combine(_root, "gone")
                Assert.False(IsItemEnabled(form, "差分比較のみ"))
                ' A baseline folder but no image in the output folder.
                For Each image In Directory.GetFiles(_output, "*.png")
                    File.Delete(image)
                Next
                form.txtBaselineFolder.Text = _baseline
                Assert.False(IsItemEnabled(form, "差分比較のみ"))
                form.Close()
            End Function)
    End Sub

    <Fact>
    Public Sub Gallery_WritesGalleryHtmlWithBaselineCopiesAndOffersToOpenIt()
        WriteComparedFolders()
        SaveSettings()

        RunOnUiThread(
            Async Function()
                Dim form = Await OpenMainFormAsync()
                ' The gallery is offered only after there are results.
                Assert.False(IsItemEnabled(form, "HTML ギャラリー"))
                ClickItem(form, "差分比較のみ")
                Await WaitUntil(Function() form.bsiStatus.Caption.StartsWith("差分チェック完了"))

                ' ギャラリー生成完了 is answered Yes and the next box with OK, so two captions are
                ' expected.
                Dim captions = AnswerDialogs(Sub(box) ClickButton(box, If(box.Text = "ギャラリー生成完了", "Yes", "OK")))
                ClickItem(form, "HTML ギャラリー")
                Await WaitUntil(Function() captions.Count = 2)
                ' Yes hands gallery.html to the shell, which Mono cannot do here: the program says so.
                Assert.Equal({"ギャラリー生成完了", "開けません"}, captions)
                Assert.Equal("HTMLギャラリーを生成しました。", form.bsiStatus.Caption)

                Dim html = File.ReadAllText(Path.Combine(_output, "gallery.html"))
                ' Both baseline images have a shot of the same name, and both are copied into
                ' baseline_ref.
                Assert.Equal({"pc_top.png", "tb_top.png"}, Directory.GetFiles(Path.Combine(_output, "baseline_ref")).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n))
                ' The HTML refers to shots, baseline copies and diff images by paths relative to
                ' the output folder.
                For Each name In {"pc_top.png", "tb_top.png", "sp_top.png", "baseline_ref/tb_top.png", "diff/tb_top_diff.png"}
                    Assert.Contains(name, html)
                Next

                ' In a browser: a shot opens the enlarged preview; a click on the dark area beside it closes it.
                Using view = New WebView2()
                    ' The environment runs a real Chromium with its profile in _root/browser.
                    ' Disposing the view at End Using closes its CoreWebView2, and with it that
                    ' Chromium.
                    Await view.EnsureCoreWebView2Async(Await CoreWebView2Environment.CreateAsync(Nothing, Path.Combine(_root, "browser"), Nothing))
                    Dim core = view.CoreWebView2
                    Dim loaded = New TaskCompletionSource(Of Boolean)()
                    AddHandler core.NavigationCompleted, Sub(sender, e) loaded.TrySetResult(e.IsSuccess)
                    core.Navigate(New Uri(Path.Combine(_output, "gallery.html")).AbsoluteUri)
                    ' The page must have loaded successfully before any script is run.
                    Assert.True(Await loaded.Task)
                    Const IsOpen = "document.getElementById('lightbox').classList.contains('open')"
                    ' ExecuteScriptAsync returns the last expression as JSON, so the open state
                    ' comes back as the string "true".
                    Assert.Equal("true", Await core.ExecuteScriptAsync("document.querySelector('.shot-img').click(); " & IsOpen))
                    For Each eventType In {"mousePressed", "mouseReleased"}
                        ' The press and release at x=5, y=300 are sent through DevTools as real
                        ' input rather than a scripted click, so they land on whatever element
                        ' lies under that point.
                        Await core.CallDevToolsProtocolMethodAsync("Input.dispatchMouseEvent", $"{{""type"":""{eventType}"",""x"":5,""y"":300,""button"":""left"",""clickCount"":1}}")
                    Next
                    Assert.Equal("false", Await core.ExecuteScriptAsync(IsOpen))
                End Using
                form.Close()
            End Function)
    End Sub

#End Region

#Region "10. Recapture"

    <Fact>
    Public Sub Recapture_CapturesAndComparesTheRightClickedRowAgainInPlace()
        ' The page's #f1c40f lower block against the #27ae60 baseline makes the first run a Major
        ' difference.
        _server.Pages("/a") = Page("#f1c40f")
        Dim url = _server.BaseUrl & "/a"
        WriteBaseline(url, "pc", 1440, "#27ae60")
        ' JPG output, so the recapture is expected to keep the same .jpg path.
        SaveSettings(jpg:=True)

        RunOnUiThread(
            Async Function()
                Dim form = Await OpenMainFormAsync()
                form.txtUrls.Text = url
                ClickItem(form, "撮影＆比較開始")
                Await WaitUntil(Function() form.bsiStatus.Caption.StartsWith("完了"), 90)
                Dim row = Rows(form).Single()
                Assert.Equal(DiffSeverity.Major, row.Severity)
                Assert.EndsWith(".jpg", row.OutputImagePath)
                Dim firstShot = row.OutputImagePath

                ' The page is mended; the row is taken again from its menu.
                _server.Pages("/a") = Page("#27ae60")
                RightClickRow(form, 0)
                ' The menu is the one the form opened from RightClickRow.
                ClickMenuItem(form.popupGridMenu.Menu, "選択行のみ再撮影・再比較")
                Await WaitUntil(Function() form.bsiStatus.Caption.StartsWith("再撮影完了"), 90)

                ' The same row object and the same file path show that the row was updated and its
                ' shot overwritten in place.
                Assert.Same(row, Rows(form).Single())
                Assert.Equal(firstShot, row.OutputImagePath)
                Assert.Equal(CaptureTaskStatus.Completed, row.Status)
                Assert.Equal(DiffSeverity.NoChange, row.Severity)
                Assert.Equal({"対象: 1件", "完了: 1件", "差分あり: 0件", "エラー: 0件"}, Kpi(form))
                ' With the page now matching its baseline, the row becomes NoChange, and the
                ' status caption reports it with the row's own rate text.
                Assert.Equal($"再撮影完了：[PC] {url}（差分率: {row.DiffRateDisplay}）", form.bsiStatus.Caption)
                form.Close()
            End Function)
    End Sub

    <Fact>
    Public Sub Recapture_IsNotOfferedForRowsRebuiltFromAFolder()
        WriteComparedFolders()
        SaveSettings()

        RunOnUiThread(
            Async Function()
                Dim form = Await OpenMainFormAsync()
                ClickItem(form, "差分比較のみ")
                Await WaitUntil(Function() form.bsiStatus.Caption.StartsWith("差分チェック完了"))
                RightClickRow(form, 0)
                Dim menu = form.popupGridMenu.Menu
                Await WaitUntil(Function() menu.Visible, 5)
                ' Rows rebuilt by compare-only come from files rather than a URL, and their
                ' recapture item is disabled.
                Dim recapture = menu.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = "選択行のみ再撮影・再比較")
                Assert.False(recapture.Enabled)
                ' The open menu is closed before the window is.
                menu.Close()
                form.Close()
            End Function)
    End Sub

#End Region

End Class
