' Stand-in for DevExpress WinForms (not served), built on Windows Forms: the editors' settings objects ("Properties").
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>Settings of an editor. The editor applies them at EndInit and whenever a setting shown live changes.</summary>
    Public Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize

        Friend Event Changed As EventHandler

        Public Property Name As String

        Protected Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            OnChanged()
        End Sub
    End Class

    Public Class RepositoryItemTextEdit
        Inherits RepositoryItem

        Public Property NullValuePrompt As String
        Public Property NullValuePromptShowForEmptyValue As Boolean
    End Class

    Public Class RepositoryItemMemoEdit
        Inherits RepositoryItemTextEdit

        Public Property ScrollBars As ScrollBars = ScrollBars.Vertical
        Public Property WordWrap As Boolean = True
    End Class

    Public Class RepositoryItemButtonEdit
        Inherits RepositoryItemTextEdit

        Public ReadOnly Property Buttons As New List(Of EditorButton)()
    End Class

    Public Class RepositoryItemSpinEdit
        Inherits RepositoryItemButtonEdit

        Public Property Increment As Decimal = 1D
        Public Property IsFloatValue As Boolean = True
        ''' <summary>MinValue = MaxValue (both 0 by default) means no limits.</summary>
        Public Property MinValue As Decimal
        Public Property MaxValue As Decimal
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItemButtonEdit

        Private ReadOnly _owner As ComboBoxEdit

        Friend Sub New(owner As ComboBoxEdit)
            _owner = owner
        End Sub

        Public ReadOnly Property Items As ComboBox.ObjectCollection
            Get
                Return _owner.Items
            End Get
        End Property

        Public Property TextEditStyle As TextEditStyles
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem

        Public Property Caption As String
        Public Property AutoWidth As Boolean
    End Class

    ''' <summary>
    ''' Only EndInit and the SizeMode and ZoomPercent setters raise Changed. A later change to
    ''' BorderStyle or Appearance.BackColor therefore stays unseen until one of them runs, whereas
    ''' DevExpress refreshes the editor at once. ReadOnly and ShowScrollBars are kept, but
    ''' PictureEdit never reads them.
    ''' </summary>
    Public Class RepositoryItemPictureEdit
        Inherits RepositoryItem

        Private _sizeMode As PictureSizeMode = PictureSizeMode.Clip
        Private _zoomPercent As Double = 100

        Public ReadOnly Property Appearance As New AppearanceObject()
        Public Property BorderStyle As BorderStyles
        Public Property AllowScrollViaMouseDrag As Boolean
        Public Property AllowZoomOnMouseWheel As DefaultBoolean
        Public Property NullText As String
        Public Property PictureAlignment As ContentAlignment = ContentAlignment.MiddleCenter
        Public Property [ReadOnly] As Boolean
        Public Property ShowMenu As Boolean = True
        Public Property ShowScrollBars As Boolean

        Public Property SizeMode As PictureSizeMode
            Get
                Return _sizeMode
            End Get
            Set(value As PictureSizeMode)
                _sizeMode = value
                OnChanged()
            End Set
        End Property

        ''' <summary>Scale of the picture in Clip mode, in percent.</summary>
        Public Property ZoomPercent As Double
            Get
                Return _zoomPercent
            End Get
            Set(value As Double)
                _zoomPercent = Math.Max(1, value)
                OnChanged()
            End Set
        End Property
    End Class

    Public Class RepositoryItemProgressBar
        Inherits RepositoryItem

        Private _maximum As Integer = 100
        Private _showTitle As Boolean

        Public Property Minimum As Integer
        Public Property PercentView As Boolean = True

        Public Property Maximum As Integer
            Get
                Return _maximum
            End Get
            Set(value As Integer)
                _maximum = value
                OnChanged()
            End Set
        End Property

        Public Property ShowTitle As Boolean
            Get
                Return _showTitle
            End Get
            Set(value As Boolean)
                _showTitle = value
                OnChanged()
            End Set
        End Property
    End Class

End Namespace
