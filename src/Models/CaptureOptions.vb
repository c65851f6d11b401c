Namespace Models

    ''' <summary>
    ''' 一括撮影の入力（URL・画面幅・保存先・比較元・画像形式・待機時間など）。
    ''' </summary>
    Public Class CaptureOptions
        Public Property Urls As New List(Of String)()
        Public Property Devices As New List(Of DevicePreset)()
        Public Property OutputFolder As String = String.Empty
        Public Property BaselineFolder As String = String.Empty
        Public Property OutputFormat As ImageOutputFormat = ImageOutputFormat.Png
        Public Property JpegQuality As Integer = 90
        Public Property WaitAfterLoadMs As Integer = 1000
        Public Property EnableLazyLoadScroll As Boolean = True
        Public Property ColorTolerance As Integer = 8
        Public Property PageTimeoutSeconds As Integer = 30
        Public Property SaveDiffImageWhenZero As Boolean

        ''' <summary>色誤差を ImageDiffService と同じ 0..50 に収める。</summary>
        Public Function GetSafeColorTolerance() As Integer
            Return Math.Max(0, Math.Min(50, ColorTolerance))
        End Function

        Public Function GetSafeJpegQuality() As Integer
            Return Math.Max(1, Math.Min(100, JpegQuality))
        End Function

        ''' <summary>0 以下は既定の 30 秒、上限は 300 秒。</summary>
        Public Function GetSafeTimeoutSeconds() As Integer
            If PageTimeoutSeconds <= 0 Then Return 30
            Return Math.Min(300, PageTimeoutSeconds)
        End Function

        Public Function GetFileExtension() As String
            Return If(OutputFormat = ImageOutputFormat.Jpg, ".jpg", ".png")
        End Function
    End Class

End Namespace
