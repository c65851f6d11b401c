' Stand-in for DevExpress WinForms (not served), built on Windows Forms: header buttons of a GroupControl.
Imports DevExpress.Utils
Imports DevExpress.XtraBars.Docking2010
Imports DevExpress.XtraEditors.ButtonPanel

Namespace DevExpress.XtraEditors.ButtonPanel

    ''' <summary>A button shown in a control's header.</summary>
    Public Interface IBaseButton
        ReadOnly Property Properties As ButtonProperties
    End Interface

    ''' <summary>State of a header button; the shown button follows Enabled.</summary>
    Public Class ButtonProperties
        Private _enabled As Boolean

        Friend Event Changed As EventHandler

        Friend Sub New(caption As String, toolTip As String, enabled As Boolean, visible As Boolean)
            Me.Caption = caption
            Me.ToolTip = toolTip
            _enabled = enabled
            Me.Visible = visible
        End Sub

        Friend ReadOnly Property Caption As String
        Friend ReadOnly Property ToolTip As String
        Friend ReadOnly Property Visible As Boolean

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors.ButtonsPanelControl

    Public Class ButtonImageOptions
        Inherits ImageOptions

        Public Property SvgImageColorizationMode As SvgImageColorizationMode
    End Class

    ''' <summary>A push button in the caption header of a GroupControl.</summary>
    Public Class GroupBoxButton
        Implements IBaseButton

        ''' <summary>The order of the arguments follows the designer's call; the stand-in uses the caption, image options, tool tips, enabled and visible.</summary>
        Public Sub New(caption As String, useCaption As Boolean, imageOptions As ButtonImageOptions, style As ButtonStyle, toolTip As String,
                       width As Integer, checked As Boolean, superTip As SuperToolTip, enabled As Boolean, isLeft As Boolean,
                       visible As Boolean, tag As Object, groupIndex As Integer)
            Properties = New ButtonProperties(caption, toolTip, enabled, visible)
            Me.ImageOptions = If(imageOptions, New ButtonImageOptions())
            Me.SuperTip = superTip
        End Sub

        Public ReadOnly Property Properties As ButtonProperties Implements IBaseButton.Properties
        Public Property ImageOptions As ButtonImageOptions
        Public Property SuperTip As SuperToolTip
    End Class

End Namespace
