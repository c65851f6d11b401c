' Stand-in for DevExpress WinForms (not served), built on Windows Forms: tool tips shown through a WinForms ToolTip.
Namespace DevExpress.Utils

    Public Enum ToolTipType
        [Default]
        SuperTip
    End Enum

    Public Class ToolTipItem
        Public Property Text As String
    End Class

    Public Class SuperToolTipSetupArgs
        Public ReadOnly Property Title As New ToolTipItem()
        Public ReadOnly Property Contents As New ToolTipItem()
    End Class

    ''' <summary>A tool tip with a title line and a body, shown as plain text.</summary>
    Public Class SuperToolTip
        Private _title As String
        Private _contents As String

        Public Sub Setup(args As SuperToolTipSetupArgs)
            _title = args.Title.Text
            _contents = args.Contents.Text
        End Sub

        Friend ReadOnly Property DisplayText As String
            Get
                If String.IsNullOrEmpty(_title) Then Return _contents
                If String.IsNullOrEmpty(_contents) Then Return _title
                Return _title & Environment.NewLine & _contents
            End Get
        End Property
    End Class

    Public Class ToolTipController
        Inherits ToolTip

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            MyBase.New(container)
        End Sub

        Public Property AllowHtmlText As Boolean
        Public Property ToolTipType As ToolTipType

        ''' <summary>Shows the tip over the control and over the parts it is made of.</summary>
        Public Sub SetSuperTip(control As Control, superTip As SuperToolTip)
            Dim text = If(superTip Is Nothing, Nothing, superTip.DisplayText)
            SetToolTip(control, text)
            For Each child As Control In control.Controls
                SetToolTip(child, text)
            Next
        End Sub
    End Class

End Namespace
