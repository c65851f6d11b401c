Imports System.Drawing.Imaging
Imports System.Net.Http

''' <summary>The services behind capture, compare, gallery, settings and sitemap, on input the tests make.</summary>
Public Class ServicesTests
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets its own temp folder, made unique by a 32-digit GUID without hyphens, so
    ''' the fixed names used below such as "out", "base" and "a.png" never clash between tests.
    ''' </summary>
    Private ReadOnly _root As String = Path.Combine(Path.GetTempPath(), "pcdc_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' Only the root is created here; MakePng creates any subfolder it writes into.
        Directory.CreateDirectory(_root)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The delete is recursive, and any failure, for example a file still held open, is
        ' swallowed so cleanup never fails a test.
        Try
            Directory.Delete(_root, True)
        Catch
        End Try
    End Sub

    ''' <summary>A white PNG of the given size with an optional black block in the top-left corner.</summary>
    Private Function MakePng(folder As String, name As String, width As Integer, height As Integer, Optional blockSize As Integer = 0, Optional colour As Color = Nothing) As String
        Directory.CreateDirectory(folder)
        Dim filePath = Path.Combine(folder, name)
        Using bmp As New Bitmap(width, height)
            Using g = Graphics.FromImage(bmp)
                ' An omitted colour arrives as the default Color value, which selects white.
                g.Clear(If(colour = Nothing, Color.White, colour))
                ' The block covers blockSize × blockSize pixels from the origin, so 20 gives 400
                ' black pixels.
                If blockSize > 0 Then g.FillRectangle(Brushes.Black, 0, 0, blockSize, blockSize)
            End Using
            bmp.Save(filePath, ImageFormat.Png)
        End Using
        Return filePath
    End Function

    <Fact>
    Public Async Function CompareTasksAsync_ComparesEachOutputImageWithItsBaseline() As Task
        Dim output = Path.Combine(_root, "out")
        Dim baseline = Path.Combine(_root, "base")
        MakePng(baseline, "pc_same.png", 100, 100)
        MakePng(baseline, "pc_changed.png", 100, 100)
        ' The tasks cover three cases. The first is identical to its baseline. The second has a
        ' 20×20 block, which is 400 of 10,000 pixels, or 4%. The third has no file in the baseline
        ' folder.
        Dim tasks As New List(Of CaptureTask) From {
            New CaptureTask With {.FileName = "pc_same.png", .OutputImagePath = MakePng(output, "pc_same.png", 100, 100)},
            New CaptureTask With {.FileName = "pc_changed.png", .OutputImagePath = MakePng(output, "pc_changed.png", 100, 100, 20)},
            New CaptureTask With {.FileName = "pc_new.png", .OutputImagePath = MakePng(output, "pc_new.png", 100, 100)}
        }

        Await ImageDiffService.CompareTasksAsync(tasks, baseline, output, 8, False, Nothing, CancellationToken.None)

        ' Identical images give NoChange, a 0% rate and an empty diff path, so no diff image is
        ' expected for them.
        Assert.Equal(DiffSeverity.NoChange, tasks(0).Severity)
        Assert.Equal(0.0R, tasks(0).DiffRatePercent.Value)
        Assert.Equal("", tasks(0).DiffImagePath)
        ' 400 / 10,000 = 4.0%, which the test expects to grade as Major.
        Assert.Equal(DiffSeverity.Major, tasks(1).Severity)
        Assert.Equal(4.0R, tasks(1).DiffRatePercent.Value, 6)
        Assert.Equal(400L, tasks(1).DiffPixelCount)
        ' The diff image goes under the output folder's "diff" subfolder, with "_diff" added
        ' before the extension.
        Assert.Equal(Path.Combine(output, "diff", "pc_changed_diff.png"), tasks(1).DiffImagePath)
        Assert.True(File.Exists(tasks(1).DiffImagePath))
        ' A missing baseline is reported by severity and HasBaseline. The next assert shows it
        ' does not fail the task.
        Assert.Equal(DiffSeverity.NoBaseline, tasks(2).Severity)
        Assert.False(tasks(2).HasBaseline)
        Assert.All(tasks, Sub(t) Assert.Equal(CaptureTaskStatus.Completed, t.Status))
    End Function

    <Fact>
    Public Sub CompareFiles_CountsSizeChangesAndRespectsTheToleranceEdge()
        Dim baselinePath = MakePng(Path.Combine(_root, "b"), "a.png", 100, 200)
        Dim tallerPath = MakePng(Path.Combine(_root, "c"), "a.png", 100, 250)
        ' The baseline is 100×200 and the current image is 100×250.
        Dim sized = ImageDiffService.CompareFiles(baselinePath, tallerPath, Path.Combine(_root, "d1.png"), 0, False, CancellationToken.None)
        Assert.True(sized.HasSizeChange)
        Assert.Equal(25000L, sized.TotalPixelCount)
        ' The total is the larger area, 100×250 = 25,000. Both images are plain white, so the
        ' 5,000 differing pixels are exactly the 100×50 extra rows. 5,000 / 25,000 gives 20%.
        Assert.Equal(5000L, sized.DiffPixelCount)
        Assert.Equal(20.0R, sized.DiffRatePercent, 6)

        ' A channel difference equal to the tolerance is no difference; one more is.
        Dim grey = MakePng(Path.Combine(_root, "e"), "g.png", 10, 10, colour:=Color.FromArgb(245, 245, 245))
        Dim white = MakePng(Path.Combine(_root, "f"), "g.png", 10, 10)
        ' 255 − 245 = 10 on each channel, so tolerance 10 leaves all 100 pixels of the 10×10 image
        ' equal, while tolerance 9 counts every one of them.
        Assert.Equal(0L, ImageDiffService.CompareFiles(white, grey, "", 10, False, CancellationToken.None).DiffPixelCount)
        Assert.Equal(100L, ImageDiffService.CompareFiles(white, grey, "", 9, False, CancellationToken.None).DiffPixelCount)

        ' A missing current image comes back as an ErrorMessage in the result rather than as an
        ' exception.
        Dim missing = ImageDiffService.CompareFiles(white, Path.Combine(_root, "none.png"), "", 9, False, CancellationToken.None)
        Assert.False(String.IsNullOrEmpty(missing.ErrorMessage))
    End Sub

    <Fact>
    Public Sub ApplyDiffResult_GradesSeverityAndFailsOnError()
        Dim task As New CaptureTask()
        ' 0.99% grades as Minor and 1.0% as Major, so the Major band starts at 1%. The display
        ' shows two decimals with a percent sign.
        task.ApplyDiffResult(New DiffResult With {.HasBaseline = True, .DiffPixelCount = 5, .DiffRatePercent = 0.99R})
        Assert.Equal(DiffSeverity.Minor, task.Severity)
        Assert.Equal("0.99%", task.DiffRateDisplay)
        task.ApplyDiffResult(New DiffResult With {.HasBaseline = True, .DiffPixelCount = 9, .DiffRatePercent = 1.0R})
        Assert.Equal(DiffSeverity.Major, task.Severity)
        ' The error outranks HasBaseline: the task turns Failed, its status text becomes the error
        ' label, and the rate display becomes "-".
        task.ApplyDiffResult(New DiffResult With {.HasBaseline = True, .ErrorMessage = "broken"})
        Assert.Equal(CaptureTaskStatus.Failed, task.Status)
        Assert.Equal("エラー", task.StatusText)
        Assert.Equal("-", task.DiffRateDisplay)
    End Sub

    <Fact>
    Public Sub GenerateGalleryHtml_WritesOneCardPerUrlWithBeforeAndDiffImages()
        Dim output = Path.Combine(_root, "out")
        Dim baseline = Path.Combine(_root, "base")
        Dim tasks As New List(Of CaptureTask)
        ' Both devices capture the same URL. Each capture gets a 10×10 block on 40×40, so 100 of
        ' 1,600 pixels differ, a 6.25% diff against a plain baseline.
        For Each code In {"pc", "sp"}
            Dim name = code & "_top.png"
            Dim task As New CaptureTask With {
                .Url = "http://127.0.0.1/top", .DeviceCode = code, .DeviceName = code, .FileName = name,
                .OutputImagePath = MakePng(output, name, 40, 40, 10), .Status = CaptureTaskStatus.Completed}
            MakePng(baseline, name, 40, 40)
            task.ApplyDiffResult(ImageDiffService.CompareFiles(Path.Combine(baseline, name), task.OutputImagePath,
                                                               ImageDiffService.GetDiffImageOutputPath(output, name), 8, False, CancellationToken.None))
            tasks.Add(task)
        Next
        ' The /about page has no baseline and no diff result. The failed task has no image at all.
        tasks.Add(New CaptureTask With {.Url = "http://127.0.0.1/about", .DeviceCode = "pc", .FileName = "pc_about.png",
                                        .OutputImagePath = MakePng(output, "pc_about.png", 40, 40), .Status = CaptureTaskStatus.Completed})
        tasks.Add(New CaptureTask With {.Url = "http://127.0.0.1/failed", .DeviceCode = "pc", .Status = CaptureTaskStatus.Failed})

        ' The generator is expected to write gallery.html straight into the output folder.
        Dim galleryPath = GalleryReportService.GenerateGalleryHtml(tasks, output)

        Assert.Equal(Path.Combine(output, "gallery.html"), galleryPath)
        Dim html = File.ReadAllText(galleryPath)
        ' Splitting on the card's opening tag gives one more piece than there are cards. Two cards
        ' means one each for /top and /about: the pc and sp captures share a card, and the failed
        ' task gets none.
        Assert.Equal(2, html.Split({"<section class=""url-card"""}, StringSplitOptions.None).Length - 1)
        ' Image references are relative to the output folder.
        Assert.Contains("data-before=""baseline_ref/pc_top.png""", html)
        Assert.Contains("data-diff=""diff/pc_top_diff.png""", html)
        ' The baseline is expected to be present under output/baseline_ref, so the gallery does
        ' not depend on the baseline folder.
        Assert.True(File.Exists(Path.Combine(output, "baseline_ref", "sp_top.png")))
        Assert.DoesNotContain("/failed", html)
    End Sub

    <Fact>
    Public Sub UserSettings_SaveAndLoadRoundTrip_CorruptFileGivesDefaults()
        ' The "profile" folder is not created beforehand, so TrySave has to create it to return
        ' True.
        Dim settingsPath = Path.Combine(_root, "profile", "settings.json")
        Dim saved As New UserSettings With {.LastOutputFolder = "/tmp/out", .ColorTolerance = 20, .CaptureTablet = False, .WindowWidth = 1300}
        Assert.True(UserSettingsService.TrySave(saved, settingsPath))
        Dim loaded = UserSettingsService.Load(settingsPath)
        Assert.Equal("/tmp/out", loaded.LastOutputFolder)
        Assert.Equal(20, loaded.ColorTolerance)
        Assert.False(loaded.CaptureTablet)
        Assert.Equal(1300, loaded.WindowWidth)

        ' Corrupt JSON must yield the defaults (tolerance 8, tablet on) instead of an exception.
        File.WriteAllText(settingsPath, "{ not json")
        Dim defaults = UserSettingsService.Load(settingsPath)
        Assert.Equal(8, defaults.ColorTolerance)
        Assert.True(defaults.CaptureTablet)
    End Sub

    <Fact>
    Public Async Function LoadUrlsFromSitemap_ReadsAUrlset() As Task
        Dim sitemap = Path.Combine(_root, "sitemap.xml")
        ' The loc values test several rules. One has surrounding spaces, one repeats an earlier
        ' URL, and one is not a URL.
        File.WriteAllText(sitemap, "<?xml version=""1.0""?><urlset xmlns=""http://www.sitemaps.org/schemas/sitemap/0.9"">" &
                          "<url><loc> http://127.0.0.1/a </loc></url><url><loc>http://127.0.0.1/b</loc></url>" &
                          "<url><loc>http://127.0.0.1/a</loc></url><url><loc>not a url</loc></url></urlset>")
        Dim failures As New List(Of String)
        Dim urls = Await SitemapService.LoadUrlsFromSitemapAsync(New Uri(sitemap).AbsoluteUri, CancellationToken.None, 3, 2000, failures)
        ' Trimmed, deduplicated and invalid-free, in document order.
        Assert.Equal({"http://127.0.0.1/a", "http://127.0.0.1/b"}, urls)
        Assert.Empty(failures)
        ' A plain file path works as well as a file URI. With 1 in place of 2000, exactly one URL
        ' comes back.
        Assert.Single(Await SitemapService.LoadUrlsFromSitemapAsync(sitemap, CancellationToken.None, 3, 1, failures))
    End Function

    <Fact>
    Public Async Function LoadUrlsFromSitemap_FollowsAnIndexAndReportsAFailingChild() As Task
        Dim child = Path.Combine(_root, "child.xml")
        File.WriteAllText(child, "<urlset><url><loc>https://127.0.0.1/x</loc></url></urlset>")
        Dim missingChild = New Uri(Path.Combine(_root, "missing.xml")).AbsoluteUri
        Dim index = Path.Combine(_root, "index.xml")
        ' The missing child is listed first, so reading it fails before the good child is read.
        File.WriteAllText(index, $"<sitemapindex><sitemap><loc>{missingChild}</loc></sitemap><sitemap><loc>{New Uri(child).AbsoluteUri}</loc></sitemap></sitemapindex>")
        Dim failures As New List(Of String)

        Dim urls = Await SitemapService.LoadUrlsFromSitemapAsync(index, CancellationToken.None, 3, 2000, failures)

        Assert.Equal({"https://127.0.0.1/x"}, urls)
        ' The failing child is reported by its loc text in failures, and the next child is still
        ' read.
        Assert.Equal({missingChild}, failures)
        ' Loading the missing file directly, rather than through an index, throws instead of
        ' reporting.
        Await Assert.ThrowsAnyAsync(Of Exception)(Function() SitemapService.LoadUrlsFromSitemapAsync(missingChild, CancellationToken.None, 3, 2000, failures))
    End Function

    <Fact>
    Public Sub ParseUrlLines_TrimsDropsInvalidAndRepeatedLines()
        ' The text mixes CRLF, LF and CR endings and includes a blank line. It also has an ftp
        ' URL, a non-URL and a repeated URL.
        Dim text = "  https://127.0.0.1/a  " & vbCrLf & "ftp://127.0.0.1/f" & vbLf & vbLf & "hello" & vbCr & "https://127.0.0.1/a" & vbLf & "http://127.0.0.1/b"
        Assert.Equal({"https://127.0.0.1/a", "http://127.0.0.1/b"}, SitemapService.ParseUrlLines(text))
    End Sub

    <Fact>
    Public Sub BuildDeterministicFileName_IsStableSafeAndStartsWithTheDeviceCode()
        Dim name = SitemapService.BuildDeterministicFileName("https://127.0.0.1:8080/a b/c?q=1", "TB", ".jpg")
        Assert.Equal(name, SitemapService.BuildDeterministicFileName("https://127.0.0.1:8080/a b/c?q=1", "TB", ".jpg"))
        ' Only the query differs, yet the name changes, so the query takes part in the name.
        Assert.NotEqual(name, SitemapService.BuildDeterministicFileName("https://127.0.0.1:8080/a b/c?q=2", "TB", ".jpg"))
        ' The device code is lowercased and followed by an underscore.
        Assert.StartsWith("tb_", name)
        Assert.EndsWith(".jpg", name)
        ' On Unix, GetInvalidFileNameChars lists only '/' and NUL, so ':' and '?' are checked
        ' separately.
        Assert.True(name.IndexOfAny(Path.GetInvalidFileNameChars()) < 0 AndAlso Not name.Contains(":") AndAlso Not name.Contains("?"))
    End Sub

    <Fact>
    Public Sub FormatFriendlyMessage_ClassifiesAccessMissingFolderAndTimeout()
        ' Each cause sits one level down in an inner exception, so classification has to look past
        ' the outer exception. The third argument is shown on the target line.
        Dim access = ErrorMessageHelper.FormatFriendlyMessage(New IOException("wrap", New UnauthorizedAccessException()), "保存", "/x")
        Assert.Contains("アクセスが拒否されました", access)
        Assert.Contains("対象：/x", access)
        Dim missing = ErrorMessageHelper.FormatFriendlyMessage(New AggregateException(New DirectoryNotFoundException()), "読込")
        Assert.Contains("見つかりませんでした", missing)
        Dim timeout = ErrorMessageHelper.FormatFriendlyMessage(New HttpRequestException("outer", New TimeoutException()), "撮影")
        Assert.Contains("タイムアウト", timeout)
    End Sub

End Class
