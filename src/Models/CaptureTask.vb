Namespace Models

    ''' <summary>
    ''' 1 URL × 1 画面幅の撮影・比較タスク。結果一覧の 1 行。
    ''' </summary>
    Public Class CaptureTask
        ''' <summary>要確認（Major）とみなす差分率（%）。ギャラリーの「要確認(1%以上)」と同じ。</summary>
        Public Const MajorDiffRateThreshold As Double = 1.0R

        Public Property TaskId As Integer
        Public Property Url As String = String.Empty
        Public Property DeviceCode As String = String.Empty
        Public Property DeviceName As String = String.Empty
        Public Property DeviceShortLabel As String = String.Empty
        Public Property ViewportWidth As Integer
        Public Property FileName As String = String.Empty
        Public Property OutputImagePath As String = String.Empty
        Public Property BaselineImagePath As String = String.Empty
        Public Property DiffImagePath As String = String.Empty
        Public Property ImageWidth As Integer
        Public Property ImageHeight As Integer
        Public Property Status As CaptureTaskStatus = CaptureTaskStatus.Pending
        Public Property Severity As DiffSeverity = DiffSeverity.None
        Public Property ErrorMessage As String = String.Empty
        Public Property CapturedAt As Date?
        Public Property HasBaseline As Boolean
        Public Property DiffPixelCount As Long
        Public Property DiffRatePercent As Double?
        Public Property HasSizeChange As Boolean

        Public ReadOnly Property StatusText As String
            Get
                Select Case Status
                    Case CaptureTaskStatus.Capturing : Return "撮影中"
                    Case CaptureTaskStatus.Comparing : Return "比較中"
                    Case CaptureTaskStatus.Completed : Return "完了"
                    Case CaptureTaskStatus.Cancelled : Return "キャンセル"
                    Case CaptureTaskStatus.Failed : Return "エラー"
                    Case Else : Return "待機中"
                End Select
            End Get
        End Property

        Public ReadOnly Property DiffJudgment As String
            Get
                Select Case Severity
                    Case DiffSeverity.NoBaseline : Return "比較元なし"
                    Case DiffSeverity.NoChange : Return "差分なし"
                    Case DiffSeverity.Minor : Return "軽微な差分"
                    Case DiffSeverity.Major : Return "要確認"
                    Case DiffSeverity.Failed : Return "エラー"
                    Case Else : Return "-"
                End Select
            End Get
        End Property

        Public ReadOnly Property DiffRateDisplay As String
            Get
                Return If(DiffRatePercent.HasValue, DiffRatePercent.Value.ToString("0.00") & "%", "-")
            End Get
        End Property

        Public ReadOnly Property DimensionsText As String
            Get
                If ImageWidth <= 0 OrElse ImageHeight <= 0 Then Return "-"
                Return $"{ImageWidth:N0} x {ImageHeight:N0} px"
            End Get
        End Property

        Public ReadOnly Property DiffPixelText As String
            Get
                Return If(HasBaseline AndAlso DiffRatePercent.HasValue, $"{DiffPixelCount:N0} px", "-")
            End Get
        End Property

        ''' <summary>比較結果を反映する。ErrorMessage がある結果はタスクを失敗にする。</summary>
        Public Sub ApplyDiffResult(result As DiffResult)
            ClearDiffInfo()
            If result Is Nothing Then Return

            HasBaseline = result.HasBaseline
            BaselineImagePath = If(result.BaselineImagePath, String.Empty)
            If Not String.IsNullOrEmpty(result.ErrorMessage) Then
                ErrorMessage = result.ErrorMessage
                Status = CaptureTaskStatus.Failed
                Severity = DiffSeverity.Failed
                Return
            End If
            If Not result.HasBaseline Then
                BaselineImagePath = String.Empty
                Severity = DiffSeverity.NoBaseline
                Return
            End If

            DiffImagePath = If(result.DiffImagePath, String.Empty)
            DiffPixelCount = result.DiffPixelCount
            DiffRatePercent = result.DiffRatePercent
            HasSizeChange = result.HasSizeChange
            If result.AfterWidth > 0 Then
                ImageWidth = result.AfterWidth
                ImageHeight = result.AfterHeight
            End If
            If result.DiffRatePercent >= MajorDiffRateThreshold Then
                Severity = DiffSeverity.Major
            ElseIf result.DiffPixelCount > 0 Then
                Severity = DiffSeverity.Minor
            Else
                Severity = DiffSeverity.NoChange
            End If
        End Sub

        ''' <summary>前回の比較結果（基準・差分画像・差分率・判定）を消す。</summary>
        Public Sub ClearDiffInfo()
            HasBaseline = False
            BaselineImagePath = String.Empty
            DiffImagePath = String.Empty
            DiffPixelCount = 0
            DiffRatePercent = Nothing
            HasSizeChange = False
            Severity = DiffSeverity.None
        End Sub
    End Class

End Namespace
