Namespace Models

    ''' <summary>
    ''' 一括撮影・差分比較の進捗通知。
    ''' </summary>
    Public Class CaptureProgressInfo
        Public Property CompletedCount As Integer
        Public Property TotalCount As Integer
        Public Property CurrentTask As CaptureTask
        Public Property StatusMessage As String = String.Empty
    End Class

End Namespace
