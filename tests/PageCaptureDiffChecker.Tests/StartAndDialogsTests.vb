Imports System.Windows.Forms
Imports DevExpress.XtraEditors

''' <summary>The start (JOBS 1) and every window opening from the main window.</summary>
Public Class StartAndDialogsTests
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets its own GUID-named profile folder for the settings file.
    ''' </summary>
    Private ReadOnly _profile As String = Path.Combine(Path.GetTempPath(), "pcdc_profile_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' MainForm reads and writes settings through UserSettingsService, so pointing it here
        ' keeps the real settings file untouched.
        UserSettingsService.CustomSettingsFilePath = Path.Combine(_profile, "settings.json")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Restored before deleting, so no later code keeps writing into the removed folder.
        UserSettingsService.CustomSettingsFilePath = String.Empty
        Try
            Directory.Delete(_profile, True)
        Catch
        End Try
    End Sub

    <Fact>
    Public Sub Start_ShowsTheMainWindowReadyAndWritesSettingsAtClose()
        ' Written before the form exists, so its start loads these values.
        UserSettingsService.TrySave(New UserSettings With {.LastBaselineFolder = "/tmp/base-folder", .CaptureTablet = False, .ColorTolerance = 12,
                                                          .HasWindowBounds = True, .WindowLeft = 40, .WindowTop = 30, .WindowWidth = 1200, .WindowHeight = 800,
                                                          .MainSplitterPosition = 250, .RightSplitterPosition = 300})
        RunOnUiThread(
            Async Function()
                Dim form As New MainForm()
                form.Show()
                ' Loading is finished once the status shows the ready caption. The asserts before
                ' that could race the load.
                Await WaitUntil(Function() form.bsiStatus.Caption = "準備完了")
                Assert.Equal("/tmp/base-folder", form.txtBaselineFolder.Text)
                Assert.Equal(New Rectangle(40, 30, 1200, 800), form.Bounds)
                Assert.Equal(250, form.splitMain.SplitterPosition)
                Assert.Equal(300, form.splitRight.SplitterPosition)
                Assert.False(form.chkTablet.Checked)
                Assert.Equal("1. 対象URL一覧（0件）", form.grpUrlInput.Text)
                Assert.Equal(Of String)({"撮影・比較", "読込・出力", "プレビュー", "設定", "ヘルプ"}, form.rpHome.Groups.Select(Function(g) g.Text))
                ' These changes are made after loading and before Close. The asserts after
                ' RunOnUiThread prove they were saved at close.
                form.chkSmartphone.Checked = False
                form.Bounds = New Rectangle(60, 50, 1100, 760)
                form.splitMain.SplitterPosition = 240
                form.Close()
            End Function)

        ' With no argument, Load reads the custom path set in the constructor.
        Dim saved = UserSettingsService.Load()
        Assert.False(saved.CaptureSmartphone)
        Assert.Equal(12, saved.ColorTolerance)
        Assert.Equal("/tmp/base-folder", saved.LastBaselineFolder)
        Assert.Equal({60, 50, 1100, 760}, {saved.WindowLeft, saved.WindowTop, saved.WindowWidth, saved.WindowHeight})
        Assert.Equal(240, saved.MainSplitterPosition)
    End Sub

    <Fact>
    Public Sub EachDialog_OpensFromTheMainWindow()
        RunOnUiThread(
            Async Function()
                Dim form As New MainForm()
                form.Show()
                ' This gives the form time to finish showing before its items are clicked.
                Await Task.Delay(200)
                ' The poller records each modal window's caption, then closes it so the next click
                ' can proceed.
                Dim opened = AnswerDialogs(Sub(dialog) dialog.Close())
                ' ClickItem turns line breaks in item captions into spaces, so the third item is
                ' matched with a space while its dialog's title has none.
                For Each caption In {"バージョン情報", "詳細設定", "サイトマップ 読込"}
                    ClickItem(form, caption)
                Next
                ' The test waits for all three dialogs, since they open and close through the
                ' message loop rather than inside ClickItem.
                Await WaitUntil(Function() opened.Count = 3)
                form.Close()
                Assert.Equal({"バージョン情報", "詳細設定", "サイトマップ読込"}, opened)
            End Function)
    End Sub

End Class
