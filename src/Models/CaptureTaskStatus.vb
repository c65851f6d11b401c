' Declares three enums: how large a difference a comparison found, the lifecycle state of a
' capture task, and the file format used to save screenshots.
Namespace Models

    ''' <summary>
    ''' 表示比较结果的差异等级。
    ''' </summary>
    Public Enum DiffSeverity
        None
        NoBaseline
        NoChange
        Minor
        Major
        Failed
    End Enum

    ''' <summary>
    ''' 表示捕获任务的状态。
    ''' </summary>
    Public Enum CaptureTaskStatus
        Pending
        Capturing
        Comparing
        Completed
        Cancelled
        Failed
    End Enum

    ''' <summary>
    ''' 表示截图保存文件类型
    ''' </summary>
    Public Enum ImageOutputFormat
        Png
        Jpg
    End Enum

End Namespace
