Imports System.Drawing.Imaging
Imports System.Reflection
Imports System.Windows.Forms
Imports DevExpress.XtraEditors.Controls

''' <summary>
''' The results grid (JOBS 8), its menu (JOBS 9), the preview (JOBS 11) and the diff detail dialog (JOBS 12), on rows
''' that 差分比較のみ builds from an output folder and a baseline folder made here; then the grid's filter, find and
''' sort rules.
''' </summary>
Public Class GridJobsTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh root per instance. xUnit creates a new instance for each test, so each test gets its
    ''' own folders, settings file and PATH change, all undone in Dispose.
    ''' </summary>
    Private ReadOnly _root As String = Path.Combine(Path.GetTempPath(), "pcdc_grid_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _out As String
    Private ReadOnly _base As String
    Private ReadOnly _explorerLog As String
    ''' <summary>
    ''' Kept so that Dispose can put PATH back as it was.
    ''' </summary>
    Private ReadOnly _oldPath As String = Environment.GetEnvironmentVariable("PATH")

    ' Rows in the order the grid sorts them (diff rate, largest first; rows without a rate last, in file order).
    Private Shared ReadOnly SortedNames As String() = {"sp_major.png", "tb_minor.png", "pc_same.png", "pc_nobase.png", "tb_bad.png"}

    ''' <summary>
    ''' Builds one output/baseline pair for each kind of row the grid shows: identical, slightly
    ''' changed, heavily changed with a size change, missing baseline, and unreadable output.
    ''' </summary>
    Public Sub New()
        _out = Directory.CreateDirectory(Path.Combine(_root, "out")).FullName
        _base = Directory.CreateDirectory(Path.Combine(_root, "base")).FullName
        ' identical
        MakePng(Path.Combine(_base, "pc_same.png"), 400, 300, Color.SkyBlue)
        ' A byte copy, so the pair is identical and its rate must be 0.00%.
        File.Copy(Path.Combine(_base, "pc_same.png"), Path.Combine(_out, "pc_same.png"))
        ' slightly different: 6x6 pixels of 300x400
        MakePng(Path.Combine(_base, "tb_minor.png"), 300, 400, Color.Honeydew)
        ' Only the 6x6 red mark differs. 36 of 300 x 400 = 120,000 pixels is 0.03%, the rate the
        ' grid shows for this row.
        MakePng(Path.Combine(_out, "tb_minor.png"), 300, 400, Color.Honeydew, New Rectangle(100, 300, 6, 6))
        ' very different, and taller
        MakePng(Path.Combine(_base, "sp_major.png"), 200, 400, Color.White)
        ' Different fill and 20 rows taller. The expected 92.38% agrees with 77,600 of 84,000
        ' pixels: the 200 x 420 area less the 160 x 40 green band that sits at the same place in
        ' both images.
        MakePng(Path.Combine(_out, "sp_major.png"), 200, 420, Color.Purple)
        ' no baseline
        MakePng(Path.Combine(_out, "pc_nobase.png"), 400, 300, Color.Lavender)
        ' unreadable output image with a baseline: an error row
        File.WriteAllText(Path.Combine(_out, "tb_bad.png"), "not an image")
        ' The baseline is a valid image, so the row's error comes from the output file alone.
        MakePng(Path.Combine(_base, "tb_bad.png"), 300, 400, Color.White)

        ' Points the settings at a file under the root before saving. The saved folders, and later
        ' the zoom mode, go there, and each window opened by a test starts on these two folders.
        UserSettingsService.CustomSettingsFilePath = Path.Combine(_root, "profile", "settings.json")
        UserSettingsService.TrySave(New UserSettings With {.LastOutputFolder = _out, .LastBaselineFolder = _base})

        ' explorer.exe /select,<file> is run from PATH; this one records what it was handed.
        Dim bin = Directory.CreateDirectory(Path.Combine(_root, "bin")).FullName
        _explorerLog = Path.Combine(_root, "explorer.log")
        Dim script = Path.Combine(bin, "explorer.exe")
        ' The script appends all of its arguments, as one line, to the log. A file must be
        ' executable to be run, hence the chmod. Putting bin first in PATH makes this script the
        ' one found under that name.
        File.WriteAllText(script, "#!/bin/sh" & vbLf & "printf '%s\n' ""$*"" >> '" & _explorerLog & "'" & vbLf)
        Process.Start("chmod", "+x " & script).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", bin & ":" & _oldPath)
    End Sub

    ''' <summary>
    ''' Restores PATH and clears the custom settings path. A failed delete is ignored so that
    ''' cleanup never fails a test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("PATH", _oldPath)
        UserSettingsService.CustomSettingsFilePath = String.Empty
        Try
            Directory.Delete(_root, True)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Every image gets a dark green band at (20, 20) that is the width minus 40 wide and 40 tall,
    ''' so images of equal width share those pixels. A non-empty mark adds a red rectangle. The
    ''' bitmap is saved as 32-bit ARGB PNG.
    ''' </summary>
    Private Shared Sub MakePng(filePath As String, width As Integer, height As Integer, fill As Color, Optional mark As Rectangle = Nothing)
        Using bmp As New Bitmap(width, height, PixelFormat.Format32bppArgb)
            Using g = Graphics.FromImage(bmp)
                g.Clear(fill)
                g.FillRectangle(Brushes.DarkGreen, 20, 20, width - 40, 40)
                If Not mark.IsEmpty Then g.FillRectangle(Brushes.Red, mark)
            End Using
            bmp.Save(filePath, ImageFormat.Png)
        End Using
    End Sub

    ' ---- driving the window ----

    ''' <summary>Opens the main window and presses 差分比較のみ; returns once the rows are built.</summary>
    Private Shared Async Function OpenWithRows() As Task(Of MainForm)
        Dim form As New MainForm()
        form.Show()
        ' The window counts as ready once the status reads 準備完了 or starts with it.
        Await WaitUntil(Function() form.bsiStatus.Caption = "準備完了" OrElse form.bsiStatus.Caption.StartsWith("準備完了"))
        ClickItem(form, "差分比較のみ")
        ' Returns only after the comparison has finished, when the status begins with 差分チェック完了.
        Await WaitUntil(Function() form.bsiStatus.Caption.StartsWith("差分チェック完了"))
        Return form
    End Function

    Private Shared Function GridTable(form As MainForm) As DataGridView
        ' The grid control must hold exactly one DataGridView; Single throws if it holds none or
        ' several.
        Return AllControls(form.gridResults).OfType(Of DataGridView)().Single()
    End Function

    ''' <summary>
    ''' Likewise there must be exactly one TextBox, the find box.
    ''' </summary>
    Private Shared Function FindBox(form As MainForm) As TextBox
        Return AllControls(form.gridResults).OfType(Of TextBox)().Single()
    End Function

    Private Shared Function ShownNames(form As MainForm) As String()
        ' Reads the rows the view shows after filtering and finding, in display order, so the
        ' result reflects the tab, the find text and the sort.
        Return Enumerable.Range(0, form.gvResults.RowCount).Select(Function(i) DirectCast(form.gvResults.GetRow(i), CaptureTask).FileName).ToArray()
    End Function

    Private Shared Function RowOf(form As MainForm, fileName As String) As Integer
        ' Gives -1 when the file name is not among the shown rows.
        Return Array.IndexOf(ShownNames(form), fileName)
    End Function

    ''' <summary>Clicks with the real pointer (xdotool) at a point of a control; button 1 left, 3 right.</summary>
    Private Shared Async Function PointerClick(target As Control, at As Point, button As Integer, Optional count As Integer = 1) As Task
        ' clicks closer than the double-click time would count as one double-click
        Await Task.Delay(600)
        ' at is in the target's client coordinates, while xdotool moves the real pointer in screen
        ' coordinates.
        Dim p = target.PointToScreen(at)
        ' click --repeat with an 80 ms delay turns a count of 2 into a double-click.
        ' UseShellExecute False runs xdotool directly.
        Using proc = Process.Start(New ProcessStartInfo("xdotool", $"mousemove {p.X} {p.Y} sleep 0.1 click --repeat {count} --delay 80 {button}") With {.UseShellExecute = False})
            ' Waits off the UI thread, so the window keeps handling the pointer events that
            ' xdotool generates.
            Await Task.Run(Sub() proc.WaitForExit())
        End Using
        ' Gives the form time to handle the click before the caller checks its effect.
        Await Task.Delay(300)
    End Function

    ''' <summary>
    ''' Returns the centre of the row's cell in column 3, in screen coordinates. Callers turn it
    ''' back into grid coordinates because PointerClick converts to screen coordinates again.
    ''' </summary>
    Private Shared Function CellCenter(form As MainForm, row As Integer) As Point
        Dim grid = GridTable(form)
        Dim rect = grid.GetCellDisplayRectangle(3, row, False)
        Return grid.PointToScreen(New Point(rect.X + rect.Width \ 2, rect.Y + rect.Height \ 2))
    End Function

    ''' <summary>Right-clicks the grid row showing fileName; the grid menu opens.</summary>
    Private Shared Async Function RightClickRow(form As MainForm, fileName As String) As Task
        Dim grid = GridTable(form)
        Await PointerClick(grid, grid.PointToClient(CellCenter(form, RowOf(form, fileName))), 3)
        ' Waits for the menu to show, so the menu click that follows finds it open.
        Await WaitUntil(Function() form.popupGridMenu.Menu.Visible, 10)
    End Function

    ''' <summary>Clicks the grid row showing fileName.</summary>
    Private Shared Async Function ClickRow(form As MainForm, fileName As String, Optional count As Integer = 1) As Task
        Dim grid = GridTable(form)
        Await PointerClick(grid, grid.PointToClient(CellCenter(form, RowOf(form, fileName))), 1, count)
    End Function

    Private Shared Function MenuItem(menu As ContextMenuStrip, caption As String) As ToolStripItem
        ' First throws when no item has that caption.
        Return menu.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = caption)
    End Function

    ' =====================================================================================
    ' JOBS 8: results grid
    ' =====================================================================================

    <Fact>
    Public Sub ResultsGrid_FiltersColoursAndPreviewsTheRows()
        RunOnUiThread(
            Async Function()
                Dim form = Await OpenWithRows()
                ' The tab captions count each group: 5 in all, 2 with differences (sp_major and
                ' tb_minor), 2 each for codes pc and tb, 1 for sp and 1 error (tb_bad).
                Assert.Equal(SortedNames, ShownNames(form))
                Assert.Equal({"すべて (5)", "差分あり (2)", "PC (2)", "タブレット (2)", "スマホ (1)", "エラー (1)"},
                             form.tabFilter.TabPages.Cast(Of TabPage)().Select(Function(p) p.Text))

                ' rate column: 0.00% form or "-"; colours by severity
                Dim grid = GridTable(form)
                Dim styles As New Dictionary(Of Integer, Color)
                ' The handler must be in place before FormattedValue is read. Reading it raises
                ' CellFormatting, and that is when the row's back colour is recorded.
                AddHandler grid.CellFormatting, Sub(s, e) If e.ColumnIndex = 1 Then styles(e.RowIndex) = e.CellStyle.BackColor
                Dim rates = Enumerable.Range(0, 5).Select(Function(i) CStr(grid.Rows(i).Cells(1).FormattedValue)).ToArray()
                ' The rows without a rate, the one with no baseline and the error row, show "-".
                Assert.Equal({"92.38%", "0.03%", "0.00%", "-", "-"}, rates)
                ' Rows 0 and 4, the major change and the error row, share one colour. Row 3, which
                ' has no baseline, is not checked.
                Assert.Equal(Color.FromArgb(254, 242, 242).ToArgb(), styles(0).ToArgb())
                Assert.Equal(Color.FromArgb(255, 251, 235).ToArgb(), styles(1).ToArgb())
                Assert.Equal(Color.FromArgb(240, 253, 250).ToArgb(), styles(2).ToArgb())
                Assert.Equal(Color.FromArgb(254, 242, 242).ToArgb(), styles(4).ToArgb())

                ' the first row's previews are shown after the run
                Assert.NotNull(form.picBefore.Image)
                Assert.NotNull(form.picAfter.Image)
                Assert.NotNull(form.picDiff.Image)
                ' The summary names the first row's file and gives its rate with the severity
                ' label.
                Assert.Contains("sp_major.png", form.lblPreviewSummary.Text)
                Assert.Contains("92.38% (要確認)", form.lblPreviewSummary.Text)

                ' clicking a row shows its previews
                Await ClickRow(form, "pc_same.png")
                Await WaitUntil(Function() form.lblPreviewSummary.Text.Contains("pc_same.png"), 10)
                Assert.Contains("0.00% (差分なし)", form.lblPreviewSummary.Text)
                Assert.NotNull(form.picBefore.Image)
                Assert.NotNull(form.picAfter.Image)
                ' An identical pair has no diff image to show.
                Assert.Null(form.picDiff.Image)

                ' tabs and find box
                form.tabFilter.SelectedTabPage = form.tpFilterDiff
                ' The diff tab keeps the two rows that have a baseline and differing pixels, in
                ' the grid's order.
                Assert.Equal({"sp_major.png", "tb_minor.png"}, ShownNames(form))
                form.tabFilter.SelectedTabPage = form.tpFilterError
                Assert.Equal({"tb_bad.png"}, ShownNames(form))
                form.tabFilter.SelectedTabPage = form.tpFilterAll
                FindBox(form).Text = "tb_"
                ' Here the find box applies within the All tab; both of these names contain "tb_".
                Assert.Equal({"tb_minor.png", "tb_bad.png"}, ShownNames(form))
                ' Cleared so that the next click finds its row.
                FindBox(form).Text = ""

                ' double-click opens the detail dialog of that row
                Dim opened = AnswerDialogs(Sub(d) d.Close())
                Await ClickRow(form, "tb_minor.png", 2)
                Await WaitUntil(Function() opened.Count = 1, 10)
                ' The title names the row that was double-clicked.
                Assert.Equal("差分詳細・画像比較 - [タブレット] tb_minor.png", opened(0))
                form.Close()
            End Function)
    End Sub

    ' =====================================================================================
    ' JOBS 9: grid menu
    ' =====================================================================================

    <Fact>
    Public Sub GridMenu_ActsOnTheRightClickedRow()
        ' The path used to answer the save dialog.
        Dim savedAs = Path.Combine(_root, "saved.png")
        RunOnUiThread(
            Async Function()
                Dim form = Await OpenWithRows()
                Dim boxTexts As New List(Of String)
                ' Dialogs open here in a fixed order: three message boxes, then the save dialog at
                ' index 3 and the detail dialog at index 4. The save dialog is answered rather
                ' than closed, and its text is not added to boxTexts.
                Dim answered = AnswerDialogs(
                    Sub(d)
                        If d.Text = "画像を名前を付けて保存" Then
                            ' the file dialog offers the diff image's name; answer it with another path
                            Dim nameBox = AllControls(d).OfType(Of ComboBox)().Single(Function(c) c.Text = "tb_minor_diff.png")
                            nameBox.Text = savedAs
                            ClickButton(d, "Save")
                            Return
                        End If
                        boxTexts.Add(MessageText(d))
                        d.Close()
                    End Sub)
                ' The same menu object is reused. Each item click closes it, so the row is
                ' right-clicked again before every item.
                Dim menu = form.popupGridMenu.Menu

                Await RightClickRow(form, "tb_minor.png")
                ' Right-clicking also moves the focus to that row.
                Assert.Equal("tb_minor.png", DirectCast(form.gvResults.GetFocusedRow(), CaptureTask).FileName)
                ' a row built from a folder has no URL (its file name stands in): the URL items and recapture are off
                Dim offItems = {"対象URLをブラウザで開く", "対象URLをクリップボードへコピー", "選択行のみ再撮影・再比較"}
                For Each item As ToolStripItem In menu.Items
                    If TypeOf item Is ToolStripSeparator Then Continue For
                    ' Every item other than those three must be enabled.
                    Assert.True(item.Enabled = Not offItems.Contains(item.Text), item.Text)
                Next

                ' the three images are handed to the shell (Mono then fails on them: 「開けません」 names the target)
                ClickMenuItem(menu, "更新後画像を外部ビューアで開く")
                Await RightClickRow(form, "tb_minor.png")
                ClickMenuItem(menu, "差分ハイライト画像を外部ビューアで開く")
                Await RightClickRow(form, "tb_minor.png")
                ClickMenuItem(menu, "更新前（基準）画像を外部ビューアで開く")
                ' Each open produces one message box, three in all.
                Await WaitUntil(Function() answered.Count = 3, 10)
                Assert.Equal({"開けません", "開けません", "開けません"}, answered)
                ' In the order clicked, the boxes name the output image, the diff image in the
                ' output folder's diff subfolder, and the baseline image.
                Assert.Contains("対象：" & Path.Combine(_out, "tb_minor.png"), boxTexts(0))
                Assert.Contains("対象：" & Path.Combine(_out, "diff", "tb_minor_diff.png"), boxTexts(1))
                Assert.Contains("対象：" & Path.Combine(_base, "tb_minor.png"), boxTexts(2))

                ' explorer /select with the row's file
                Await RightClickRow(form, "tb_minor.png")
                ClickMenuItem(menu, "保存先フォルダをエクスプローラーで開く")
                Await WaitUntil(Function() File.Exists(_explorerLog), 10)
                ' The log holds a single line, so one call was made, with /select, followed by the
                ' row's output file.
                Assert.Equal("/select," & Path.Combine(_out, "tb_minor.png"), File.ReadAllText(_explorerLog).Trim())

                ' save as: the diff image is written where the dialog was answered
                Await RightClickRow(form, "tb_minor.png")
                ClickMenuItem(menu, "差分画像（なければ撮影画像）を名前を付けて保存...")
                Await WaitUntil(Function() File.Exists(savedAs), 10)
                ' Byte equality shows the written file is the diff image itself.
                Assert.Equal(File.ReadAllBytes(Path.Combine(_out, "diff", "tb_minor_diff.png")), File.ReadAllBytes(savedAs))

                ' copy the file path
                Await RightClickRow(form, "tb_minor.png")
                ClickMenuItem(menu, "保存ファイルパスをクリップボードへコピー")
                Assert.Equal("保存ファイルパスをコピーしました。", form.bsiStatus.Caption)
                ' The copied path is the output image, not the diff image.
                Assert.Equal(Path.Combine(_out, "tb_minor.png"), Clipboard.GetText())

                ' the detail dialog of that row
                Await RightClickRow(form, "tb_minor.png")
                ClickMenuItem(menu, "差分詳細・画像比較を表示...")
                Await WaitUntil(Function() answered.Count = 5, 10)
                ' Index 4, because the three message boxes and the save dialog came first.
                Assert.Equal("差分詳細・画像比較 - [タブレット] tb_minor.png", answered(4))

                ' remove the row: counts follow
                Await RightClickRow(form, "tb_minor.png")
                ClickMenuItem(menu, "選択行を結果一覧から削除")
                ' Removing a row keeps the others in order and updates every count that included
                ' it: all 4, diff 1, tpFilterTablet 1, and the total in the status bar.
                Assert.Equal({"sp_major.png", "pc_same.png", "pc_nobase.png", "tb_bad.png"}, ShownNames(form))
                Assert.Equal("すべて (4)", form.tpFilterAll.Text)
                Assert.Equal("差分あり (1)", form.tpFilterDiff.Text)
                Assert.Equal("タブレット (1)", form.tpFilterTablet.Text)
                Assert.Equal("対象: 4件", form.bsiKpiTotal.Caption)
                form.Close()
            End Function)
    End Sub

    ' =====================================================================================
    ' JOBS 11: preview
    ' =====================================================================================

    <Fact>
    Public Sub Preview_ZoomToggleIsRememberedAndTheMenuActsOnTheRightClickedImage()
        Dim savedAs = Path.Combine(_root, "preview.png")
        ' The diff image of the first row, sp_major, which the preview shows after the run.
        Dim diffPath = Path.Combine(_out, "diff", "sp_major_diff.png")
        RunOnUiThread(
            Async Function()
                Dim form = Await OpenWithRows()
                Dim boxTexts As New List(Of String)
                ' Handled as in the menu test: message texts are kept, and the save dialog is
                ' answered with savedAs.
                Dim answered = AnswerDialogs(
                    Sub(d)
                        If d.Text = "画像を名前を付けて保存" Then
                            AllControls(d).OfType(Of ComboBox)().Single(Function(c) c.Text = "sp_major_diff.png").Text = savedAs
                            ClickButton(d, "Save")
                            Return
                        End If
                        boxTexts.Add(MessageText(d))
                        d.Close()
                    End Sub)
                ' Every preview on the form, small and large, must follow the zoom mode together.
                Dim previews = {form.picBefore, form.picAfter, form.picDiff, form.picLargeDiff, form.picLargeAfter, form.picLargeBefore}

                ' ribbon: fit -> actual size, saved at once
                ClickItem(form, "全体フィット")
                ' The caption names the mode now in effect. After the click the previews clip at
                ' actual size and the caption becomes 等倍スクロール.
                Assert.Equal("等倍スクロール", form.bbiToggleZoom.Caption)
                Assert.All(previews, Sub(p) Assert.Equal(PictureSizeMode.Clip, p.Properties.SizeMode))
                ' Load reads the settings file back, so the change is saved at the click and not
                ' at close.
                Assert.False(UserSettingsService.Load().IsPreviewFitMode)

                ' ribbon: open the current / diff image of the selected row
                ClickItem(form, "更新後を開く")
                ClickItem(form, "差分画像を開く")
                ' Each ribbon open fails on Mono with a message box. The first names the row's
                ' output image, the second its diff image.
                Await WaitUntil(Function() answered.Count = 2, 10)
                Assert.Contains("対象：" & Path.Combine(_out, "sp_major.png"), boxTexts(0))
                Assert.Contains("対象：" & diffPath, boxTexts(1))

                ' Ctrl+wheel zooms the diff preview; its right-click menu resets the zoom
                Dim menu = form.popupPreviewMenu.Menu
                ' The centre of the diff preview in its own coordinates, reused for every
                ' right-click below.
                Dim center = New Point(form.picDiff.Width \ 2, form.picDiff.Height \ 2)
                Dim p0 = form.picDiff.PointToScreen(center)
                Await Task.Delay(600)
                ' The left click comes first so the preview has focus. X11 button 4 is one wheel
                ' step up, sent here with Ctrl held.
                Using proc = Process.Start(New ProcessStartInfo("xdotool", $"mousemove {p0.X} {p0.Y} sleep 0.1 click 1 sleep 0.1 keydown ctrl click 4 keyup ctrl") With {.UseShellExecute = False})
                    Await Task.Run(Sub() proc.WaitForExit())
                End Using
                ' Any zoom above 100% shows that the Ctrl+wheel reached the preview.
                Await WaitUntil(Function() form.picDiff.Properties.ZoomPercent > 100, 10)
                Await PointerClick(form.picDiff, center, 3)
                Await WaitUntil(Function() menu.Visible, 10)
                ' A folder row has no URL, so the URL item in the preview menu is off as well.
                Assert.False(MenuItem(menu, "対象URLをブラウザで開く").Enabled)
                ClickMenuItem(menu, "ズームを100%にリセット")
                Assert.Equal(100, form.picDiff.Properties.ZoomPercent)

                ' copy the image (Mono's clipboard tells it holds an image but hands none back in-process)
                Clipboard.SetText("before")
                ' Text is put on the clipboard first, so ContainsImage turning true below can only
                ' come from the copy.
                Assert.False(Clipboard.ContainsImage())
                Await PointerClick(form.picDiff, center, 3)
                ClickMenuItem(menu, "この画像をクリップボードへコピー")
                Assert.Equal("プレビュー画像をコピーしました。", form.bsiStatus.Caption)
                Assert.True(Clipboard.ContainsImage())

                ' open externally, open folder, save as: all on the diff image
                Await PointerClick(form.picDiff, center, 3)
                ClickMenuItem(menu, "この画像を外部ビューアで開く")
                ' The third message box, after the two from the ribbon.
                Await WaitUntil(Function() answered.Count = 3, 10)
                Assert.Contains("対象：" & diffPath, boxTexts(2))
                Await PointerClick(form.picDiff, center, 3)
                ClickMenuItem(menu, "画像の保存フォルダをエクスプローラーで開く")
                Await WaitUntil(Function() File.Exists(_explorerLog), 10)
                ' /select points at the diff image that was right-clicked, not at the row's output
                ' file.
                Assert.Equal("/select," & diffPath, File.ReadAllText(_explorerLog).Trim())
                Await PointerClick(form.picDiff, center, 3)
                ClickMenuItem(menu, "この画像を名前を付けて保存...")
                Await WaitUntil(Function() File.Exists(savedAs), 10)
                Assert.Equal(File.ReadAllBytes(diffPath), File.ReadAllBytes(savedAs))

                ' the menu's toggle goes back to fit
                Await PointerClick(form.picDiff, center, 3)
                ClickMenuItem(menu, "表示切替：全体フィット / 等倍スクロール")
                ' The menu toggle flips the mode back to fit. The caption, every preview and the
                ' saved setting all follow.
                Assert.Equal("全体フィット", form.bbiToggleZoom.Caption)
                Assert.All(previews, Sub(p) Assert.Equal(PictureSizeMode.Zoom, p.Properties.SizeMode))
                Assert.True(UserSettingsService.Load().IsPreviewFitMode)

                ' remembered at the next start
                ClickItem(form, "全体フィット")
                ' The mode is switched to clip before closing, so the new window can show clip
                ' only if it read the saved setting.
                form.Close()
                Dim again As New MainForm()
                again.Show()
                ' A second window starts in the saved mode.
                Assert.Equal("等倍スクロール", again.bbiToggleZoom.Caption)
                Assert.Equal(PictureSizeMode.Clip, again.picAfter.Properties.SizeMode)
                again.Close()
            End Function)
    End Sub

    ''' <summary>
    ''' Closes the detail dialog with its 閉じる button and lets its modal loop end before going on (the test body runs
    ''' inside that loop while the dialog is open).
    ''' </summary>
    Private Shared Async Function CloseDetail(detail As DiffDetailDialog) As Task
        ' The button is found by its caption.
        ClickButton(detail, "閉じる")
        ' Waits until the dialog is hidden or disposed; the short delay then lets its modal loop
        ' return.
        Await WaitUntil(Function() detail.IsDisposed OrElse Not detail.Visible, 10)
        Await Task.Delay(100)
    End Function

    ' =====================================================================================
    ' JOBS 12: diff detail dialog
    ' =====================================================================================

    <Fact>
    Public Sub DiffDetailDialog_ShowsTheRowAndOpensItsFiles()
        RunOnUiThread(
            Async Function()
                Dim form = Await OpenWithRows()
                ' Set by the dialog handler below. The handler leaves this dialog open so its
                ' controls can be checked.
                Dim detail As DiffDetailDialog = Nothing
                Dim boxTexts As New List(Of String)
                Dim answered = AnswerDialogs(
                    Sub(d)
                        ' The detail dialog is kept open. Any other dialog, here the message boxes
                        ' from the open buttons, has its text recorded and is closed.
                        If TypeOf d Is DiffDetailDialog Then
                            detail = DirectCast(d, DiffDetailDialog)
                        Else
                            boxTexts.Add(MessageText(d))
                            d.Close()
                        End If
                    End Sub)

                ' From here on, the body runs inside the detail dialog's modal loop whenever that
                ' dialog is open.
                Try
                Await ClickRow(form, "sp_major.png", 2)
                Await WaitUntil(Function() detail IsNot Nothing, 10)
                Dim row = DirectCast(form.gvResults.GetFocusedRow(), CaptureTask)
                Assert.Equal("sp_major.png", detail.lblTitleUrl.Text)
                ' The capture time shown is the output file's last write time, in the given
                ' pattern.
                Assert.Equal($"画面幅：スマホ (390px)  |  状態：完了  |  撮影日時：{File.GetLastWriteTime(Path.Combine(_out, "sp_major.png")):yyyy/MM/dd HH:mm:ss}", detail.lblMetaLine.Text)
                Assert.Equal("要確認 (92.38%)", detail.lblBadge.Text)
                Assert.Equal($"{row.DiffPixelCount:N0} px", detail.lblDiffPixelsValue.Text)
                ' 420 differs from the baseline's 400, so the size change is flagged.
                Assert.Equal("200 x 420 px 【ページサイズ変化あり】", detail.lblSizeValue.Text)
                Assert.Equal(Path.Combine(_out, "sp_major.png"), detail.lblAfterPathValue.Text)
                Assert.Equal(Path.Combine(_base, "sp_major.png"), detail.lblBeforePathValue.Text)
                Assert.False(detail.lblErrorValue.Visible)
                Assert.Equal(New Size(200, 400), detail.picBefore.Image.Size)
                Assert.Equal(New Size(200, 420), detail.picAfter.Image.Size)
                Assert.NotNull(detail.picDiff.Image)
                detail.tabPreview.SelectedTabPage = detail.tpLargeDiff
                ' The large tab shows the same image objects as the small previews.
                Assert.Same(detail.picDiff.Image, detail.picLargeDiff.Image)
                Assert.Same(detail.picAfter.Image, detail.picLargeAfter.Image)
                Assert.Same(detail.picBefore.Image, detail.picLargeBefore.Image)

                ' zoom toggle
                ClickButton(detail, "表示：全体フィット")
                ' As with the ribbon toggle, the button shows the mode in effect after the click.
                Assert.Equal("表示：等倍スクロール", detail.btnToggleZoom.Text)
                Assert.Equal(PictureSizeMode.Clip, detail.picLargeDiff.Properties.SizeMode)

                ' the files go to the shell; the folder to explorer /select; a folder row has no URL to open
                Assert.False(detail.btnOpenUrl.Enabled)
                ' Each open fails on Mono with a message box naming its target, in the order
                ' clicked.
                ClickButton(detail, "差分を開く")
                ClickButton(detail, "更新後を開く")
                ClickButton(detail, "更新前を開く")
                Await WaitUntil(Function() boxTexts.Count = 3, 10)
                Assert.Contains("対象：" & Path.Combine(_out, "diff", "sp_major_diff.png"), boxTexts(0))
                Assert.Contains("対象：" & Path.Combine(_out, "sp_major.png"), boxTexts(1))
                Assert.Contains("対象：" & Path.Combine(_base, "sp_major.png"), boxTexts(2))
                ClickButton(detail, "フォルダを開く")
                Await WaitUntil(Function() File.Exists(_explorerLog), 10)
                Assert.Equal("/select," & Path.Combine(_out, "sp_major.png"), File.ReadAllText(_explorerLog).Trim())
                Await CloseDetail(detail)

                ' an error row shows its error; a row without baseline says so
                detail = Nothing
                Await ClickRow(form, "tb_bad.png", 2)
                Await WaitUntil(Function() detail IsNot Nothing, 10)
                ' An unreadable output gives an error badge with no rate, no after image and no
                ' diff to open.
                Assert.Equal("エラー (-)", detail.lblBadge.Text)
                Assert.True(detail.lblErrorValue.Visible)
                Assert.Contains("tb_bad.png", detail.lblErrorValue.Text)
                Assert.Null(detail.picAfter.Image)
                Assert.False(detail.btnOpenDiff.Enabled)
                ' Closed before the next double-click, which must reach the grid and not the
                ' dialog.
                Await CloseDetail(detail)
                detail = Nothing
                Await ClickRow(form, "pc_nobase.png", 2)
                Await WaitUntil(Function() detail IsNot Nothing, 10)
                ' With no baseline there is no pixel count and no before image to open.
                Assert.Equal("比較元なし", detail.lblBadge.Text)
                Assert.Equal("（未指定・基準なし）", detail.lblBeforePathValue.Text)
                Assert.Equal("-", detail.lblDiffPixelsValue.Text)
                Assert.False(detail.btnOpenBefore.Enabled)
                Await CloseDetail(detail)
                Finally
                    ' a failed check must not leave the test inside the dialog's modal loop
                    If detail IsNot Nothing AndAlso Not detail.IsDisposed AndAlso detail.Visible Then detail.Close()
                End Try
                ' Reached only after every detail dialog has closed.
                form.Close()
            End Function)
    End Sub

    ' =====================================================================================
    ' Rules of the grid: filter tabs, find box, sort by diff rate
    ' =====================================================================================

    <Fact>
    Public Sub FilterTabsAndFindBox_ShowJustTheRowsTheyName()
        RunOnUiThread(
            Async Function()
                Dim form = Await OpenWithRows()
                ' Each tab's rule, written out from task fields, to compare with what the view
                ' shows.
                Dim rules As New Dictionary(Of TabPage, Func(Of CaptureTask, Boolean)) From {
                    {form.tpFilterAll, Function(t) True},
                    {form.tpFilterDiff, Function(t) t.HasBaseline AndAlso t.DiffPixelCount > 0},
                    {form.tpFilterPc, Function(t) t.DeviceCode = "pc"},
                    {form.tpFilterTablet, Function(t) t.DeviceCode = "tb"},
                    {form.tpFilterSmartphone, Function(t) t.DeviceCode = "sp"},
                    {form.tpFilterError, Function(t) t.Status = CaptureTaskStatus.Failed}}
                ' Taken from the All tab at the start, so it holds every row in sorted order.
                Dim all = ShownNames(form).Select(Function(n) DirectCast(form.gvResults.GetRow(RowOf(form, n)), CaptureTask)).ToList()
                ' each tab shows the rows its rule picks, as many as its caption counts
                For Each page In rules.Keys
                    form.tabFilter.SelectedTabPage = DirectCast(page, DevExpress.XtraTab.XtraTabPage)
                    ' Where keeps the sorted order, so the check covers order as well as which
                    ' rows appear.
                    Dim expected = all.Where(rules(page)).Select(Function(t) t.FileName).ToArray()
                    Assert.Equal(expected, ShownNames(form))
                    ' The caption's count must match the number of rows shown.
                    Assert.EndsWith($"({expected.Length})", page.Text)
                Next

                ' the find box works inside the chosen tab, on the shown texts, ignoring case
                form.tabFilter.SelectedTabPage = form.tpFilterPc
                FindBox(form).Text = "NOBASE"
                ' "NOBASE" matches pc_nobase even though the case differs.
                Assert.Equal({"pc_nobase.png"}, ShownNames(form))
                FindBox(form).Text = "sp_"
                ' sp_major is not on the PC tab, so nothing shows.
                Assert.Empty(ShownNames(form))
                form.tabFilter.SelectedTabPage = form.tpFilterAll
                ' The find text stays in force when the tab changes.
                Assert.Equal({"sp_major.png"}, ShownNames(form))
                FindBox(form).Text = "要確認"
                ' 要確認 is the severity label shown for sp_major and is in no file name, so the
                ' search covers the shown texts.
                Assert.Equal({"sp_major.png"}, ShownNames(form))
                FindBox(form).Text = "0.03%"
                ' Matches tb_minor's formatted rate text; the preview follows the only row left.
                Assert.Equal({"tb_minor.png"}, ShownNames(form))
                Assert.Contains("tb_minor.png", form.lblPreviewSummary.Text)

                ' nothing found: no row, the previews are cleared
                FindBox(form).Text = "no such page"
                Assert.Empty(ShownNames(form))
                ' With no row left, the previews are emptied, the summary returns to its bare
                ' prefix and the open item is disabled.
                Assert.Null(form.picAfter.Image)
                Assert.StartsWith("プレビュー：", form.lblPreviewSummary.Text)
                Assert.False(IsItemEnabled(form, "更新後を開く"))

                ' cleared: every row again
                FindBox(form).Text = ""
                ' All five rows return, in sorted order.
                Assert.Equal(SortedNames, ShownNames(form))
                form.Close()
            End Function)
    End Sub

    <Fact>
    Public Sub SortByDiffRate_LargestFirstTiesInFileOrderAndRedoneByEachCompare()
        ' a second unchanged page: a tie at 0.00% with pc_same
        File.Copy(Path.Combine(_base, "pc_same.png"), Path.Combine(_base, "sp_same.png"))
        ' Both copies are made before the window opens, so the first compare already sees sp_same.
        File.Copy(Path.Combine(_base, "pc_same.png"), Path.Combine(_out, "sp_same.png"))
        RunOnUiThread(
            Async Function()
                Dim form = Await OpenWithRows()
                ' Ties at 0.00% keep file order, so pc_same comes before sp_same.
                Assert.Equal({"sp_major.png", "tb_minor.png", "pc_same.png", "sp_same.png", "pc_nobase.png", "tb_bad.png"}, ShownNames(form))
                ' After a compare, the first row has the focus.
                Assert.Equal(0, form.gvResults.FocusedRowHandle)

                ' pc_same changes a lot; the next compare puts it first, on the diff tab too, and shows it
                form.tabFilter.SelectedTabPage = form.tpFilterDiff
                ' A larger image of a different colour replaces the unchanged output; the
                ' assertions below expect it to sort above sp_major.
                MakePng(Path.Combine(_out, "pc_same.png"), 800, 600, Color.Black)
                ClickItem(form, "差分比較のみ")
                ' Waits first for the caption to leave 差分チェック完了, so the old caption is not taken
                ' for the end of the new compare.
                Await WaitUntil(Function() Not form.bsiStatus.Caption.StartsWith("差分チェック完了"), 10)
                Await WaitUntil(Function() form.bsiStatus.Caption.StartsWith("差分チェック完了"))
                ' The compare keeps the diff tab, which now has three rows with pc_same first, and
                ' focuses and previews that row.
                Assert.Equal({"pc_same.png", "sp_major.png", "tb_minor.png"}, ShownNames(form))
                Assert.Equal("差分あり (3)", form.tpFilterDiff.Text)
                Assert.Equal(0, form.gvResults.FocusedRowHandle)
                Assert.Contains("pc_same.png", form.lblPreviewSummary.Text)
                Assert.NotNull(form.picDiff.Image)
                form.Close()
            End Function)
    End Sub

End Class
