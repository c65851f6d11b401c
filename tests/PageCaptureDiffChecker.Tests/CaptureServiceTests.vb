''' <summary>
''' CaptureService end to end: pages served on 127.0.0.1, captured through the WebView2 stand-in
''' (headless Chromium). Each body runs on the one WinForms UI thread of UiDriver, as in the
''' program; Mono WinForms needs a display, so run under xvfb-run.
''' </summary>
Public Class CaptureServiceTests

    ''' <summary>
    ''' Builds a page of stacked 600 px blocks, one per colour, each labelled with the title and its
    ''' 1-based position, such as "Tall page 2/5". Margins are zeroed and box-sizing keeps the
    ''' padding inside the 600 px, so the page is exactly 600 px times the number of colours tall.
    ''' </summary>
    Private Shared Function PageHtml(title As String, ParamArray blockColors As String()) As String
        Return "<!DOCTYPE html><html><head><meta name=""viewport"" content=""width=device-width,initial-scale=1"">" &
               "<style>html,body{margin:0}div{height:600px;padding:24px;box-sizing:border-box;color:#fff;font:bold 40px sans-serif}</style></head><body>" &
               String.Concat(blockColors.Select(Function(c, i) $"<div style=""background:{c}"">{title} {i + 1}/{blockColors.Length}</div>")) &
               "</body></html>"
    End Function

    ' Five 600 px blocks: 3000 px, taller than every viewport. The short page is one block.
    Private Shared ReadOnly TallColors As String() = {"#c0392b", "#27ae60", "#2980b9", "#8e44ad", "#d35400"}

    ''' <summary>
    ''' Sets no wait after load. The order of URLs and devices given here decides the order of the
    ''' tasks that RunBatchAsync builds.
    ''' </summary>
    Private Shared Function NewOptions(urls As IEnumerable(Of String), outputFolder As String, ParamArray devices As DevicePreset()) As CaptureOptions
        Dim options = New CaptureOptions With {.OutputFolder = outputFolder, .WaitAfterLoadMs = 0}
        options.Urls.AddRange(urls)
        options.Devices.AddRange(devices)
        Return options
    End Function

    ''' <summary>Builds the tasks and preset map as MainForm.StartCaptureAsync does and runs the batch.</summary>
    Private Shared Async Function RunBatchAsync(service As CaptureService, options As CaptureOptions,
                                                Optional cts As CancellationTokenSource = Nothing,
                                                Optional progress As IProgress(Of CaptureProgressInfo) = Nothing) As Task(Of List(Of CaptureTask))
        ' Keys are device codes compared without regard to case, so a later preset with the same
        ' code replaces an earlier one.
        Dim presetMap = New Dictionary(Of String, DevicePreset)(StringComparer.OrdinalIgnoreCase)
        For Each device In options.Devices
            presetMap(device.Code) = device
        Next
        ' URLs are the outer loop and presets the inner one. Two URLs with two presets give
        ' URL1/preset1, URL1/preset2, URL2/preset1, URL2/preset2, and the tests index tasks(0) and
        ' tasks(1) by this order.
        Dim tasks = New List(Of CaptureTask)()
        For Each url In options.Urls
            For Each device In options.Devices
                Dim fileName = SitemapService.BuildDeterministicFileName(url, device.Code, options.GetFileExtension())
                ' TaskId is read before Add, so ids run 1, 2, 3 and so on. Every task starts
                ' Pending, and its image path is the deterministic file name under the output
                ' folder.
                tasks.Add(New CaptureTask With {
                    .TaskId = tasks.Count + 1, .Url = url, .DeviceCode = device.Code, .DeviceName = device.DisplayName,
                    .DeviceShortLabel = device.ShortLabel, .ViewportWidth = device.ViewportWidth, .FileName = fileName,
                    .OutputImagePath = Path.Combine(options.OutputFolder, fileName), .Status = CaptureTaskStatus.Pending})
            Next
        Next
        ' With no token source the batch gets CancellationToken.None and cannot be cancelled. The
        ' same task objects are returned after the batch has filled in their status and results.
        Await service.ExecuteBatchAsync(tasks, presetMap, options, progress, If(cts?.Token, CancellationToken.None))
        Return tasks
    End Function

    ''' <summary>Runs body on the program's UI thread (UiDriver) with a web server and a temp folder.</summary>
    Private Shared Sub RunWithServer(body As Func(Of TestWebServer, String, Task))
        ' A fresh folder name per call keeps runs apart; the folder itself is not created here.
        Dim folder = Path.Combine(Path.GetTempPath(), "capture-tests-" & Guid.NewGuid().ToString("N"))
        Try
            Using server = New TestWebServer()
                ' The server stays open until the body's task has finished on the UI thread, and
                ' it is disposed before the folder is removed.
                RunOnUiThread(Function() body(server, folder))
            End Using
        Finally
            ' Runs even when the body throws, so a failed assertion still leaves no folder behind.
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs once per output format.
    ''' </summary>
    <Theory>
    <InlineData(ImageOutputFormat.Png)>
    <InlineData(ImageOutputFormat.Jpg)>
    Public Sub ExecuteBatch_WritesFullPageImageForEachUrlAndPreset(format As ImageOutputFormat)
        RunWithServer(
            Async Function(server, folder)
                server.Pages("/tall") = PageHtml("Tall page", TallColors)
                server.Pages("/short") = PageHtml("Short page", "#16a085")
                Dim pc = DevicePreset.CreatePcPreset(), phone = DevicePreset.CreateSmartphonePreset()
                Dim options = NewOptions({server.BaseUrl & "/tall", server.BaseUrl & "/short"}, folder, pc, phone)
                options.OutputFormat = format

                Using service = New CaptureService()
                    Dim tasks = Await RunBatchAsync(service, options)

                    ' Two URLs times two presets give four tasks.
                    Assert.Equal(4, tasks.Count)
                    For Each t In tasks
                        Assert.True(t.Status = CaptureTaskStatus.Completed, t.Url & " " & t.DeviceCode & ": " & t.ErrorMessage)
                        Assert.Equal(DiffSeverity.NoBaseline, t.Severity)
                        Dim preset = If(t.DeviceCode = pc.Code, pc, phone)
                        ' The tall page is five 600 px blocks, 3000 px in all, so its image must
                        ' hold the whole page rather than one viewport. The one-block page is
                        ' expected at exactly the viewport height.
                        Dim expectedHeight = If(t.Url.EndsWith("/tall"), 3000, preset.ViewportHeight)
                        Dim header = File.ReadAllBytes(t.OutputImagePath).Take(2).ToArray()
                        ' A PNG file starts with 0x89 0x50 and a JPEG file with 0xFF 0xD8, so this
                        ' checks the format actually written, not just the file extension.
                        Assert.Equal(If(format = ImageOutputFormat.Png, New Byte() {&H89, &H50}, New Byte() {&HFF, &HD8}), header)
                        Using img = Image.FromFile(t.OutputImagePath)
                            Assert.Equal(New Size(preset.ViewportWidth, expectedHeight), img.Size)
                        End Using
                        ' The sizes stored on the task must match the pixels actually written.
                        Assert.Equal(New Size(preset.ViewportWidth, expectedHeight), New Size(t.ImageWidth, t.ImageHeight))
                    Next
                End Using
            End Function)
    End Sub

    <Fact>
    Public Sub ExecuteBatch_WithBaselineFolder_FillsDiffRateSeverityAndDiffImage()
        RunWithServer(
            Async Function(server, folder)
                server.Pages("/tall") = PageHtml("Tall page", TallColors)
                server.Pages("/short") = PageHtml("Short page", "#16a085")
                Dim urls = {server.BaseUrl & "/tall", server.BaseUrl & "/short"}
                Dim baselineFolder = Path.Combine(folder, "before")
                Using service = New CaptureService()
                    ' The first run writes into the baseline folder. The second run uses the same
                    ' URLs and preset, so its file names match the ones already there.
                    Await RunBatchAsync(service, NewOptions(urls, baselineFolder, DevicePreset.CreatePcPreset()))

                    ' The second block of the tall page changes colour: 600 of 3000 rows differ.
                    server.Pages("/tall") = PageHtml("Tall page", TallColors.Select(Function(c, i) If(i = 1, "#f1c40f", c)).ToArray())
                    ' The same service instance serves both runs.
                    Dim options = NewOptions(urls, Path.Combine(folder, "after"), DevicePreset.CreatePcPreset())
                    options.BaselineFolder = baselineFolder
                    Dim tasks = Await RunBatchAsync(service, options)

                    Dim changed = tasks(0), unchanged = tasks(1)
                    Assert.True(changed.Status = CaptureTaskStatus.Completed, changed.ErrorMessage)
                    Assert.True(changed.HasBaseline)
                    ' 600 differing rows out of 3000 is 20%, so the rate must fall between 15 and
                    ' 25 percent and count as Major.
                    Assert.InRange(changed.DiffRatePercent.Value, 15.0, 25.0)
                    Assert.Equal(DiffSeverity.Major, changed.Severity)
                    Assert.True(File.Exists(changed.DiffImagePath), changed.DiffImagePath)

                    Assert.True(unchanged.Status = CaptureTaskStatus.Completed, unchanged.ErrorMessage)
                    ' The short page did not change between runs, so its rate is exactly zero.
                    Assert.Equal(0.0, unchanged.DiffRatePercent.Value)
                    Assert.Equal(DiffSeverity.NoChange, unchanged.Severity)
                End Using
            End Function)
    End Sub

    <Fact>
    Public Sub ExecuteBatch_MissingPageAndUnresolvableHost_FailWithFriendlyMessage()
        RunWithServer(
            Async Function(server, folder)
                ' The first URL is a path the server has no page for. The second uses the reserved
                ' .invalid domain, which never resolves. Both tasks must end Failed instead of
                ' throwing out of the batch.
                Dim options = NewOptions({server.BaseUrl & "/missing", "http://nonexistent.invalid/"}, folder, DevicePreset.CreatePcPreset())
                Using service = New CaptureService()
                    Dim tasks = Await RunBatchAsync(service, options)

                    Assert.All(tasks, Sub(t)
                                          Assert.Equal(CaptureTaskStatus.Failed, t.Status)
                                          Assert.Equal(DiffSeverity.Failed, t.Severity)
                                          ' Whatever the cause, each message must name the URL it
                                          ' failed on.
                                          Assert.Contains("対象：" & t.Url, t.ErrorMessage)
                                      End Sub)
                    Assert.Contains("HTTP 404：ページが見つかりません", tasks(0).ErrorMessage)
                    Assert.Contains("ドメイン名を解決できません", tasks(1).ErrorMessage)
                End Using
            End Function)
    End Sub

    <Fact>
    Public Sub ExecuteBatch_CancelledWhileLoading_MarksTasksCancelled()
        RunWithServer(
            Async Function(server, folder)
                server.Pages("/tall") = PageHtml("Tall page", TallColors)
                ' "/slow" has no entry in Pages. With two presets this gives four tasks, and the
                ' first of them is on that page.
                Dim options = NewOptions({server.BaseUrl & "/slow", server.BaseUrl & "/tall"}, folder,
                                         DevicePreset.CreatePcPreset(), DevicePreset.CreateSmartphonePreset())
                ' The Progress object is created on the UI thread, so its callback is posted back
                ' there. It cancels once, on the first report, and later reports do nothing.
                Using service = New CaptureService(), cts = New CancellationTokenSource()
                    ' The first progress report arrives while the slow page is loading.
                    Dim tasks = Await RunBatchAsync(service, options, cts, New Progress(Of CaptureProgressInfo)(Sub(p) If Not cts.IsCancellationRequested Then cts.Cancel()))

                    ' Every task, including those not yet started, must end Cancelled, and no
                    ' image may be left for the task interrupted while loading.
                    Assert.All(tasks, Sub(t) Assert.Equal(CaptureTaskStatus.Cancelled, t.Status))
                    Assert.False(File.Exists(tasks(0).OutputImagePath))
                End Using
            End Function)
    End Sub
End Class
