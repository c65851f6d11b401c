' Compares a freshly captured page image against a stored baseline image pixel by pixel and writes
' a diff image that marks changed and non-overlapping areas. CompareTasksAsync drives the batch:
' for each capture task it resolves the baseline with FindBaselineImagePath and the diff target
' with GetDiffImageOutputPath, then runs CompareFiles on the thread pool. CompareFiles loads both
' files through LoadAs32bppArgbBitmap so they share one byte layout, copies their pixels out with
' ExtractBgraBytes, fills a diff buffer in parallel, and hands the buffer to SaveBgraBytesAsPng.
' Each outcome is returned as a DiffResult that the task absorbs, and a comparison error becomes a
' Failed status rather than stopping the batch.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports PageCaptureDiffChecker.Models

Namespace Services
    Public NotInheritable Class ImageDiffService

        ''' <summary>
        ''' Returns the full path of the baseline for a captured file, or an empty string when none
        ''' is found, which CompareFiles reads as "no baseline". The exact file name is tried first,
        ''' then the same base name with .png, .jpg and .jpeg in that order. For example, "top.jpg"
        ''' matches "top.png" in the baseline folder when no "top.jpg" exists there.
        ''' </summary>
        Public Shared Function FindBaselineImagePath(baselineFolder As String, currentFileName As String) As String
            If String.IsNullOrWhiteSpace(baselineFolder) OrElse String.IsNullOrWhiteSpace(currentFileName) Then
                Return String.Empty
            End If
            If Not Directory.Exists(baselineFolder) Then
                Return String.Empty
            End If

            Dim exactMatch As String = Path.Combine(baselineFolder, currentFileName)
            If File.Exists(exactMatch) Then
                Return exactMatch
            End If

            Dim baseName As String = Path.GetFileNameWithoutExtension(currentFileName)
            Dim alternativeExtensions() As String = {".png", ".jpg", ".jpeg"}
            For Each ext As String In alternativeExtensions
                Dim alternativePath As String = Path.Combine(baselineFolder, baseName & ext)
                If File.Exists(alternativePath) Then
                    Return alternativePath
                End If
            Next

            Return String.Empty
        End Function

        ''' <summary>
        ''' Builds the path only and creates no folder; CompareFiles creates the folder when it
        ''' saves. Example: folder "out" and "page1.jpg" give out\diff\page1_diff.png, so every diff
        ''' is a PNG whatever the source extension.
        ''' </summary>
        Public Shared Function GetDiffImageOutputPath(outputFolder As String, currentFileName As String) As String
            Dim diffRoot As String = Path.Combine(outputFolder, "diff")
            Dim baseName As String = Path.GetFileNameWithoutExtension(currentFileName)
            Return Path.Combine(diffRoot, baseName & "_diff.png")
        End Function

        ''' <summary>
        ''' The images are aligned at their top-left corners with no scaling. The diff canvas is the
        ''' union of both sizes, and every pixel outside the overlapping rectangle counts as a
        ''' difference. A missing current image yields an ErrorMessage. A missing baseline yields
        ''' HasBaseline = False and no error, so the caller treats it as a completed task with
        ''' nothing to compare.
        ''' </summary>
        Public Shared Function CompareFiles(baselinePath As String, currentPath As String, diffOutputPath As String, colorTolerance As Integer, saveDiffWhenZero As Boolean, cancellationToken As CancellationToken) As DiffResult
            cancellationToken.ThrowIfCancellationRequested()

            Dim result As New DiffResult()
            result.BaselineImagePath = If(baselinePath, String.Empty)

            If String.IsNullOrWhiteSpace(currentPath) OrElse Not File.Exists(currentPath) Then
                result.ErrorMessage = "比較対象の最新画像が見つかりません。"
                Return result
            End If

            If String.IsNullOrWhiteSpace(baselinePath) OrElse Not File.Exists(baselinePath) Then
                result.HasBaseline = False
                Return result
            End If

            result.HasBaseline = True

            ' Clamps the per-channel threshold to 0..50, so 80 becomes 50 and -5 becomes 0.
            Dim tolerance As Integer = Math.Max(0, Math.Min(50, colorTolerance))

            Using baselineBitmap As Bitmap = LoadAs32bppArgbBitmap(baselinePath)
            Using currentBitmap As Bitmap = LoadAs32bppArgbBitmap(currentPath)
                cancellationToken.ThrowIfCancellationRequested()

                Dim baselineWidth As Integer = baselineBitmap.Width
                Dim baselineHeight As Integer = baselineBitmap.Height
                Dim currentWidth As Integer = currentBitmap.Width
                Dim currentHeight As Integer = currentBitmap.Height

                result.BeforeWidth = baselineWidth
                result.BeforeHeight = baselineHeight
                result.AfterWidth = currentWidth
                result.AfterHeight = currentHeight
                ' Example: a 1000x800 baseline and a 1000x900 current give a 1000x900 canvas of
                ' 900000 pixels. The extra 100 rows add 100000 differing pixels, so the rate is at
                ' least 11.11% even when the shared area is identical.
                result.HasSizeChange = (baselineWidth <> currentWidth OrElse baselineHeight <> currentHeight)

                Dim diffWidth As Integer = Math.Max(baselineWidth, currentWidth)
                Dim diffHeight As Integer = Math.Max(baselineHeight, currentHeight)
                Dim totalPixelCount As Long = CLng(diffWidth) * CLng(diffHeight)
                result.TotalPixelCount = totalPixelCount

                ' Guards against division by zero in the rate calculation when either dimension of
                ' the union is zero.
                If totalPixelCount <= 0 Then
                    result.DiffPixelCount = 0
                    result.DiffRatePercent = 0
                    Return result
                End If

                Dim baselineStride As Integer = 0
                Dim currentStride As Integer = 0
                ' Each stride is the byte length of one locked row and is used for that image's
                ' row offsets. diffStride is computed separately because the diff buffer is packed
                ' at exactly width * 4.
                Dim baselinePixels() As Byte = ExtractBgraBytes(baselineBitmap, baselineStride)
                Dim currentPixels() As Byte = ExtractBgraBytes(currentBitmap, currentStride)

                cancellationToken.ThrowIfCancellationRequested()

                Dim diffStride As Integer = diffWidth * 4
                Dim diffPixels((diffStride * diffHeight) - 1) As Byte

                Dim minWidth As Integer = Math.Min(baselineWidth, currentWidth)
                Dim minHeight As Integer = Math.Min(baselineHeight, currentHeight)
                Dim totalDiffPixelCount As Long = 0L

                Dim loopOptions As New ParallelOptions() With {
                    .CancellationToken = cancellationToken
                }

                ' Each row writes only its own slice of diffPixels, so rows need no locking on the
                ' shared array. The thread-local count starts at 0 for each worker and is merged
                ' once per worker by Interlocked.Add. Cancelling through loopOptions makes
                ' Parallel.For throw OperationCanceledException.
                Parallel.For(
                    0,
                    diffHeight,
                    loopOptions,
                    Function() 0L,
                    Function(y As Integer, loopState As ParallelLoopState, localDiffCount As Long)
                        Dim rowIndex As Integer = y * diffStride
                        Dim isInBaselineRow As Boolean = (y < baselineHeight)
                        Dim isInCurrentRow As Boolean = (y < currentHeight)
                        ' Rows past an image's height get offset 0. They are never read, because
                        ' the branches below check isInBaselineRow and isInCurrentRow first.
                        Dim baselineRowIndex As Integer = If(isInBaselineRow, y * baselineStride, 0)
                        Dim currentRowIndex As Integer = If(isInCurrentRow, y * currentStride, 0)

                        ' Rows inside both images compare the overlapping columns, then handle the
                        ' columns that exist in only the wider image.
                        If y < minHeight Then
                            For x As Integer = 0 To minWidth - 1
                                Dim baseIndex As Integer = baselineRowIndex + (x * 4)
                                Dim currIndex As Integer = currentRowIndex + (x * 4)
                                Dim targetIndex As Integer = rowIndex + (x * 4)

                                ' The bytes are in B, G, R, A order because a 32bppArgb pixel is
                                ' stored little-endian in memory.
                                Dim bBlue As Integer = baselinePixels(baseIndex)
                                Dim bGreen As Integer = baselinePixels(baseIndex + 1)
                                Dim bRed As Integer = baselinePixels(baseIndex + 2)
                                Dim bAlpha As Integer = baselinePixels(baseIndex + 3)

                                Dim cBlue As Integer = currentPixels(currIndex)
                                Dim cGreen As Integer = currentPixels(currIndex + 1)
                                Dim cRed As Integer = currentPixels(currIndex + 2)
                                Dim cAlpha As Integer = currentPixels(currIndex + 3)

                                Dim diffR As Integer = Math.Abs(bRed - cRed)
                                Dim diffG As Integer = Math.Abs(bGreen - cGreen)
                                Dim diffB As Integer = Math.Abs(bBlue - cBlue)
                                Dim diffA As Integer = Math.Abs(bAlpha - cAlpha)

                                Dim maxDiff As Integer = diffR
                                If diffG > maxDiff Then maxDiff = diffG
                                If diffB > maxDiff Then maxDiff = diffB
                                If diffA > maxDiff Then maxDiff = diffA

                                ' A pixel differs when its largest single-channel difference,
                                ' alpha included, exceeds the tolerance. With tolerance 10, a
                                ' change of (5, 12, 0, 0) counts as a difference because 12 > 10.
                                If maxDiff > tolerance Then
                                    localDiffCount += 1
                                    ' Blends 44% of the current pixel with 56% of the fixed BGR
                                    ' color (28, 28, 185). A current pixel of (100, 100, 100)
                                    ' becomes (59, 59, 147).
                                    diffPixels(targetIndex) = CByte((cBlue * 44 + 28 * 56) \ 100)
                                    diffPixels(targetIndex + 1) = CByte((cGreen * 44 + 28 * 56) \ 100)
                                    diffPixels(targetIndex + 2) = CByte((cRed * 44 + 185 * 56) \ 100)
                                    diffPixels(targetIndex + 3) = 255
                                Else
                                    ' Unchanged pixels are shown as a faded gray: 30/59/11
                                    ' luminance weights, then 45% of that mixed with 55% of 248. A
                                    ' current pixel of (200, 200, 200) has luminance 200 and
                                    ' becomes 226.
                                    Dim gray As Byte = CByte((((cRed * 30 + cGreen * 59 + cBlue * 11) \ 100) * 45 + 248 * 55) \ 100)
                                    diffPixels(targetIndex) = gray
                                    diffPixels(targetIndex + 1) = gray
                                    diffPixels(targetIndex + 2) = gray
                                    diffPixels(targetIndex + 3) = 255
                                End If
                            Next

                            ' Columns that exist in only one image always count as differences.
                            ' The current image's pixels are tinted toward (28, 28, 185) at 40/60,
                            ' and the baseline's toward (27, 27, 153), so the reader can tell
                            ' which image has the extra area.
                            For x As Integer = minWidth To diffWidth - 1
                                localDiffCount += 1
                                Dim targetIndex As Integer = rowIndex + (x * 4)
                                If x < currentWidth Then
                                    Dim currIndex As Integer = currentRowIndex + (x * 4)
                                    diffPixels(targetIndex) = CByte((currentPixels(currIndex) * 40 + 28 * 60) \ 100)
                                    diffPixels(targetIndex + 1) = CByte((currentPixels(currIndex + 1) * 40 + 28 * 60) \ 100)
                                    diffPixels(targetIndex + 2) = CByte((currentPixels(currIndex + 2) * 40 + 185 * 60) \ 100)
                                    diffPixels(targetIndex + 3) = 255
                                ElseIf x < baselineWidth Then
                                    Dim baseIndex As Integer = baselineRowIndex + (x * 4)
                                    diffPixels(targetIndex) = CByte((baselinePixels(baseIndex) * 40 + 27 * 60) \ 100)
                                    diffPixels(targetIndex + 1) = CByte((baselinePixels(baseIndex + 1) * 40 + 27 * 60) \ 100)
                                    diffPixels(targetIndex + 2) = CByte((baselinePixels(baseIndex + 2) * 40 + 153 * 60) \ 100)
                                    diffPixels(targetIndex + 3) = 255
                                Else
                                    diffPixels(targetIndex) = 226
                                    diffPixels(targetIndex + 1) = 226
                                    diffPixels(targetIndex + 2) = 254
                                    diffPixels(targetIndex + 3) = 255
                                End If
                            Next
                        Else
                            ' Rows below the shorter image count every column as a difference. The
                            ' fixed color (226, 226, 254) fills columns that lie in neither image,
                            ' for example where the taller image is also the narrower one.
                            For x As Integer = 0 To diffWidth - 1
                                localDiffCount += 1
                                Dim targetIndex As Integer = rowIndex + (x * 4)
                                If isInCurrentRow AndAlso x < currentWidth Then
                                    Dim currIndex As Integer = currentRowIndex + (x * 4)
                                    diffPixels(targetIndex) = CByte((currentPixels(currIndex) * 40 + 28 * 60) \ 100)
                                    diffPixels(targetIndex + 1) = CByte((currentPixels(currIndex + 1) * 40 + 28 * 60) \ 100)
                                    diffPixels(targetIndex + 2) = CByte((currentPixels(currIndex + 2) * 40 + 185 * 60) \ 100)
                                    diffPixels(targetIndex + 3) = 255
                                ElseIf isInBaselineRow AndAlso x < baselineWidth Then
                                    Dim baseIndex As Integer = baselineRowIndex + (x * 4)
                                    diffPixels(targetIndex) = CByte((baselinePixels(baseIndex) * 40 + 27 * 60) \ 100)
                                    diffPixels(targetIndex + 1) = CByte((baselinePixels(baseIndex + 1) * 40 + 27 * 60) \ 100)
                                    diffPixels(targetIndex + 2) = CByte((baselinePixels(baseIndex + 2) * 40 + 153 * 60) \ 100)
                                    diffPixels(targetIndex + 3) = 255
                                Else
                                    diffPixels(targetIndex) = 226
                                    diffPixels(targetIndex + 1) = 226
                                    diffPixels(targetIndex + 2) = 254
                                    diffPixels(targetIndex + 3) = 255
                                End If
                            Next
                        End If

                        Return localDiffCount
                    End Function,
                    Sub(localDiff As Long)
                        Interlocked.Add(totalDiffPixelCount, localDiff)
                    End Sub
                )

                ' Checked again because Parallel.For can finish its last rows even if cancellation
                ' arrives right after it.
                cancellationToken.ThrowIfCancellationRequested()

                result.DiffPixelCount = totalDiffPixelCount
                ' The rate is a percentage of the union canvas, not of either image. Example: 4500
                ' differing pixels on a 300x300 canvas give 5.0.
                result.DiffRatePercent = (CDbl(totalDiffPixelCount) / CDbl(totalPixelCount)) * 100.0R

                ' When nothing differs and saveDiffWhenZero is False, no file is written and
                ' DiffImagePath keeps its default. An empty diffOutputPath also skips saving.
                If totalDiffPixelCount > 0 OrElse saveDiffWhenZero Then
                    If Not String.IsNullOrWhiteSpace(diffOutputPath) Then
                        Dim outputDir As String = Path.GetDirectoryName(diffOutputPath)
                        If Not String.IsNullOrEmpty(outputDir) AndAlso Not Directory.Exists(outputDir) Then
                            Directory.CreateDirectory(outputDir)
                        End If
                        SaveBgraBytesAsPng(diffPixels, diffWidth, diffHeight, diffStride, diffOutputPath)
                        result.DiffImagePath = diffOutputPath
                    End If
                End If
            End Using
            End Using

            Return result
        End Function

        ''' <summary>
        ''' Converts any readable image into a new 32bppArgb bitmap, so both sides of a comparison
        ''' share one byte layout and their stride arithmetic agrees. The caller owns and must
        ''' dispose the returned bitmap.
        ''' </summary>
        Public Shared Function LoadAs32bppArgbBitmap(filePath As String) As Bitmap
            ' The file is read fully into memory through
            ' ErrorMessageHelper.ExecuteWithFileLockRetry before decoding, so the file handle is
            ' not held while the image is in use.
            Dim bytes As Byte() = ErrorMessageHelper.ExecuteWithFileLockRetry(Function() File.ReadAllBytes(filePath), 2, 250)
            Using ms As New MemoryStream(bytes)
                Dim loaded As Image
                Try
                    ' Image.FromStream needs its stream open for as long as the image is used, so
                    ' the MemoryStream stays open until drawing finishes. The ArgumentException
                    ' that GDI+ raises for unreadable data is rethrown as InvalidDataException
                    ' together with the path.
                    loaded = Image.FromStream(ms, False, False)
                Catch ex As ArgumentException
                    Throw New InvalidDataException("画像ファイルを読み込めません（0バイト・破損、または PNG / JPG 以外の形式の可能性があります）：" & filePath, ex)
                End Try
                Using original As Image = loaded
                    Dim convertedBitmap As New Bitmap(original.Width, original.Height, PixelFormat.Format32bppArgb)
                    Try
                        Using canvas As Graphics = Graphics.FromImage(convertedBitmap)
                            ' SourceCopy copies alpha as-is instead of blending it onto the empty
                            ' canvas. NearestNeighbor avoids smoothing. Passing an explicit width
                            ' and height keeps source DPI from rescaling the drawing.
                            canvas.CompositingMode = CompositingMode.SourceCopy
                            canvas.InterpolationMode = InterpolationMode.NearestNeighbor
                            canvas.DrawImage(original, 0, 0, original.Width, original.Height)
                        End Using

                        Return convertedBitmap
                    Catch
                        ' Disposes the new bitmap only when conversion fails. On success,
                        ' ownership passes to the caller.
                        convertedBitmap.Dispose()
                        Throw
                    End Try
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Returns Size.Empty (0x0) on any failure instead of throwing. The share flags let the
        ''' file be opened while another process still holds it for writing or deletion.
        ''' </summary>
        Public Shared Function TryReadImageSize(filePath As String) As Size
            Try
                Using stream As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
                Using img As Image = Image.FromStream(stream, False, False)
                    Return New Size(img.Width, img.Height)
                End Using
                End Using
            Catch
                Return Size.Empty
            End Try
        End Function

        ''' <summary>
        ''' Copies the locked pixels into a managed array and reports the row length in bytes
        ''' through stride. The array holds stride * height bytes, so any row padding is included,
        ''' and offsets must use the stride rather than width * 4. UnlockBits runs even if the copy
        ''' throws.
        ''' </summary>
        Private Shared Function ExtractBgraBytes(bmp As Bitmap, ByRef stride As Integer) As Byte()
            Dim rect As New Rectangle(0, 0, bmp.Width, bmp.Height)
            Dim data As BitmapData = bmp.LockBits(rect, ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
            Try
                stride = Math.Abs(data.Stride)
                Dim byteCount As Integer = stride * bmp.Height
                Dim bytes(byteCount - 1) As Byte
                Marshal.Copy(data.Scan0, bytes, 0, byteCount)
                Return bytes
            Finally
                bmp.UnlockBits(data)
            End Try
        End Function

        ''' <summary>
        ''' Writes a packed BGRA buffer into a new bitmap and saves it as PNG. When the locked
        ''' stride equals the buffer stride, one block copy is enough. Otherwise rows are copied one
        ''' at a time, each limited to the shorter of the two row lengths.
        ''' </summary>
        Private Shared Sub SaveBgraBytesAsPng(bgraBytes() As Byte, width As Integer, height As Integer, stride As Integer, outputPath As String)
            Using outputBitmap As New Bitmap(width, height, PixelFormat.Format32bppArgb)
                Dim rect As New Rectangle(0, 0, width, height)
                Dim data As BitmapData = outputBitmap.LockBits(rect, ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
                Try
                    If data.Stride = stride Then
                        Marshal.Copy(bgraBytes, 0, data.Scan0, bgraBytes.Length)
                    Else
                        Dim copyPerRow As Integer = Math.Min(Math.Abs(data.Stride), stride)

                        For y As Integer = 0 To height - 1
                            Dim dstPtr As IntPtr = IntPtr.Add(data.Scan0, y * data.Stride)
                            Marshal.Copy(bgraBytes, y * stride, dstPtr, copyPerRow)
                        Next
                    End If
                Finally
                    outputBitmap.UnlockBits(data)
                End Try

                ' The save goes through the same file-lock retry helper used for reading, and it
                ' happens after UnlockBits because GDI+ cannot save a locked bitmap.
                ErrorMessageHelper.ExecuteWithFileLockRetry(Sub() outputBitmap.Save(outputPath, ImageFormat.Png), 2, 250)
            End Using
        End Sub

        ''' <summary>
        ''' Compares the tasks one at a time; only the pixel work of each comparison runs on the
        ''' thread pool. Tasks whose output image path is blank or missing on disk are skipped and
        ''' excluded from the progress total. Cancellation marks the current task Cancelled and
        ''' rethrows. Any other exception becomes a DiffResult with a readable error, so the batch
        ''' continues.
        ''' </summary>
        Public Shared Async Function CompareTasksAsync(tasks As IList(Of CaptureTask), baselineFolder As String, outputFolder As String, colorTolerance As Integer, saveDiffWhenZero As Boolean, progress As IProgress(Of CaptureProgressInfo), cancellationToken As CancellationToken) As Task
            If tasks Is Nothing OrElse tasks.Count = 0 Then
                Return
            End If

            Dim compareTargets = tasks.Where(Function(t) Not String.IsNullOrWhiteSpace(t.OutputImagePath) AndAlso File.Exists(t.OutputImagePath)).ToList()
            Dim totalCount As Integer = compareTargets.Count
            Dim completedCount As Integer = 0

            For Each targetTask As CaptureTask In compareTargets
                cancellationToken.ThrowIfCancellationRequested()
                ' A progress report goes out before and after each comparison. The first shows the
                ' 1-based position of the task being started, and the second the updated completed
                ' count.
                targetTask.Status = CaptureTaskStatus.Comparing

                progress?.Report(New CaptureProgressInfo() With {
                    .CompletedCount = completedCount,
                    .TotalCount = totalCount,
                    .CurrentTask = targetTask,
                    .StatusMessage = $"差分比較中 ({completedCount + 1}/{totalCount}): {targetTask.FileName}"
                })

                Dim baselinePath As String = FindBaselineImagePath(baselineFolder, targetTask.FileName)
                Dim diffOutputPath As String = GetDiffImageOutputPath(outputFolder, targetTask.FileName)

                Dim compareResult As DiffResult
                Try
                    compareResult = Await Task.Run(Function() CompareFiles(baselinePath, targetTask.OutputImagePath, diffOutputPath, colorTolerance, saveDiffWhenZero, cancellationToken), cancellationToken)
                Catch oce As OperationCanceledException
                    targetTask.Status = CaptureTaskStatus.Cancelled
                    Throw
                Catch ex As Exception
                    ' HasBaseline is inferred from whether a baseline path was resolved, because
                    ' CompareFiles never returned a result to report it.
                    compareResult = New DiffResult() With {
                        .HasBaseline = Not String.IsNullOrWhiteSpace(baselinePath),
                        .BaselineImagePath = baselinePath,
                        .ErrorMessage = ErrorMessageHelper.FormatFriendlyMessage(ex, "差分比較", targetTask.FileName)
                    }
                End Try

                targetTask.ApplyDiffResult(compareResult)
                ' A task is Failed only when its result carries an ErrorMessage. A missing
                ' baseline therefore still ends as Completed.
                targetTask.Status = If(String.IsNullOrEmpty(compareResult.ErrorMessage), CaptureTaskStatus.Completed, CaptureTaskStatus.Failed)

                completedCount += 1
                progress?.Report(New CaptureProgressInfo() With {
                    .CompletedCount = completedCount,
                    .TotalCount = totalCount,
                    .CurrentTask = targetTask,
                    .StatusMessage = $"差分比較完了 ({completedCount}/{totalCount}): {targetTask.FileName}"
                })
            Next
        End Function
    End Class
End Namespace
