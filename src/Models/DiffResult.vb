Namespace Models

    ''' <summary>
    ''' ImageDiffService.CompareFiles の比較結果。
    ''' </summary>
    Public Class DiffResult
        ''' <summary>
        ''' The three strings below start as String.Empty rather than Nothing, so a result that is
        ''' not filled in still reads as empty text.
        ''' </summary>
        Public Property HasBaseline As Boolean
        Public Property BaselineImagePath As String = String.Empty
        Public Property DiffImagePath As String = String.Empty
        Public Property ErrorMessage As String = String.Empty
        Public Property BeforeWidth As Integer
        Public Property BeforeHeight As Integer
        Public Property AfterWidth As Integer
        Public Property AfterHeight As Integer
        Public Property HasSizeChange As Boolean
        ''' <summary>
        ''' Both pixel counts are Long, so a width times height product larger than Integer.MaxValue
        ''' still fits.
        ''' </summary>
        Public Property TotalPixelCount As Long
        Public Property DiffPixelCount As Long
        Public Property DiffRatePercent As Double
    End Class

End Namespace
