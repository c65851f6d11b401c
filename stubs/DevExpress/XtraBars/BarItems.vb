' Stand-in for DevExpress WinForms (not served), built on Windows Forms: bar items shown through ToolStrip items.
Imports System.Collections.ObjectModel
Imports DevExpress.Utils
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraBars

    Public Enum BarItemLinkAlignment
        [Default]
        Right
    End Enum

    Public Enum BarItemPaintStyle
        Standard
        CaptionGlyph
    End Enum

    Public Enum BarStaticItemSize
        None
        Spring
    End Enum

    ''' <summary>
    ''' Only Item is carried here; the DevExpress arguments also give the clicked Link.
    ''' </summary>
    Public Class ItemClickEventArgs
        Inherits EventArgs

        Friend Sub New(item As BarItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As BarItem
    End Class

    Public Class BarItemAppearances
        Public ReadOnly Property Normal As New AppearanceObject()
        Public ReadOnly Property Hovered As New AppearanceObject()
        Public ReadOnly Property Pressed As New AppearanceObject()
    End Class

    ''' <summary>A command shown by its links in a ribbon, a status bar or a popup menu; the shown links follow Caption, Enabled and SuperTip.</summary>
    Public Class BarItem
        Inherits Component

        Private _caption As String
        Private _enabled As Boolean = True
        Private _superTip As SuperToolTip

        Friend Event Changed As EventHandler
        Public Event ItemClick As EventHandler(Of ItemClickEventArgs)

        Public Property Name As String
        Public Property Id As Integer
        Public Property Hint As String
        Public Property Alignment As BarItemLinkAlignment
        Public Property PaintStyle As BarItemPaintStyle
        Public Property RibbonStyle As RibbonItemStyles
        Public ReadOnly Property ImageOptions As New ImageOptions()
        Public ReadOnly Property ItemAppearance As New BarItemAppearances()

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = value
                OnChanged()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
                OnChanged()
            End Set
        End Property

        Public Property SuperTip As SuperToolTip
            Get
                Return _superTip
            End Get
            Set(value As SuperToolTip)
                _superTip = value
                OnChanged()
            End Set
        End Property

        Friend ReadOnly Property ToolTipText As String
            Get
                Return If(_superTip Is Nothing, Hint, _superTip.DisplayText)
            End Get
        End Property

        Protected Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Friend Sub PerformClick()
            If _enabled Then RaiseEvent ItemClick(Me, New ItemClickEventArgs(Me))
        End Sub
    End Class

    Public Class BarButtonItem
        Inherits BarItem
    End Class

    Public Class BarStaticItem
        Inherits BarItem

        Public Property AutoSize As BarStaticItemSize
        Public Property Border As BorderStyles
        Public Property Width As Integer
    End Class

    ''' <summary>An item that shows a value through an editor (Edit); the stand-in shows RepositoryItemProgressBar values.</summary>
    Public Class BarEditItem
        Inherits BarItem

        Private _editValue As Object
        Private _editWidth As Integer = 100

        Public Property Edit As RepositoryItem
        Public Property CanOpenEdit As Boolean = True

        Public Property EditValue As Object
            Get
                Return _editValue
            End Get
            Set(value As Object)
                _editValue = value
                OnChanged()
            End Set
        End Property

        Public Property EditWidth As Integer
            Get
                Return _editWidth
            End Get
            Set(value As Integer)
                _editWidth = value
                OnChanged()
            End Set
        End Property
    End Class

    ''' <summary>One appearance of a BarItem in a ribbon group, status bar or menu.</summary>
    Public Class BarItemLink
        Friend Sub New(item As BarItem, beginGroup As Boolean)
            Me.Item = item
            Me.BeginGroup = beginGroup
        End Sub

        Public ReadOnly Property Item As BarItem
        Friend ReadOnly Property BeginGroup As Boolean
    End Class

    Public Class BarItemLinkCollection
        Inherits Collection(Of BarItemLink)

        Public Overloads Function Add(item As BarItem, Optional beginGroup As Boolean = False) As BarItemLink
            Dim link As New BarItemLink(item, beginGroup)
            Add(link)
            Return link
        End Function
    End Class

    Public Class LinkPersistInfo
        Public Sub New(item As BarItem, Optional beginGroup As Boolean = False)
            Me.Item = item
            Me.BeginGroup = beginGroup
        End Sub

        Public ReadOnly Property Item As BarItem
        Friend ReadOnly Property BeginGroup As Boolean
    End Class

    Public Class HighlightedLinkChangedEventArgs
        Inherits EventArgs

        Friend Sub New(link As BarItemLink)
            Me.Link = link
        End Sub

        Public ReadOnly Property Link As BarItemLink
    End Class

    ''' <summary>Reports which item link the mouse is over (Nothing when it is over none).</summary>
    Public Class BarManager
        Inherits Component

        Private _highlighted As BarItemLink

        Public Event HighlightedLinkChanged As EventHandler(Of HighlightedLinkChangedEventArgs)

        Friend Sub SetHighlightedLink(link As BarItemLink)
            If link Is _highlighted Then Return
            _highlighted = link
            RaiseEvent HighlightedLinkChanged(Me, New HighlightedLinkChangedEventArgs(link))
        End Sub
    End Class

    ''' <summary>
    ''' Keeps a ToolStrip item in step with a link's BarItem and reports its clicks and hovering. The item's font at
    ''' binding time is used where the item's appearance sets none.
    ''' </summary>
    Friend Module LinkViews

        Friend Sub Bind(link As BarItemLink, view As ToolStripItem, manager As Func(Of BarManager), singleLine As Boolean)
            Dim item = link.Item
            view.AutoToolTip = False
            Dim defaultFont = view.Font
            Dim defaultColor = view.ForeColor
            ' Only font and fore colour are applied in this stub; BackColor of the appearances is
            ' never used, while DevExpress paints items with it.
            Dim applyLook = Sub(look As AppearanceObject)
                                view.Font = If(look.Options.UseFont AndAlso look.Font IsNot Nothing, look.Font, defaultFont)
                                view.ForeColor = If(look.Options.UseForeColor, look.ForeColor, defaultColor)
                            End Sub
            Dim update = Sub()
                             Dim caption = If(item.Caption, "")
                             view.Text = If(singleLine, caption.Replace(vbCrLf, " "), caption)
                             view.Enabled = item.Enabled
                             view.ToolTipText = item.ToolTipText
                         End Sub
            update()
            applyLook(item.ItemAppearance.Normal)
            AddHandler item.Changed, Sub(s, e) update()
            AddHandler view.Click, Sub(s, e) item.PerformClick()
            ' ItemAppearance.Pressed is never applied in this stub, while DevExpress draws a
            ' pressed item with it.
            AddHandler view.MouseEnter,
                Sub(s, e)
                    If item.ItemAppearance.Hovered.Options.UseFont OrElse item.ItemAppearance.Hovered.Options.UseForeColor Then applyLook(item.ItemAppearance.Hovered)
                    manager()?.SetHighlightedLink(link)
                End Sub
            AddHandler view.MouseLeave,
                Sub(s, e)
                    applyLook(item.ItemAppearance.Normal)
                    manager()?.SetHighlightedLink(Nothing)
                End Sub
        End Sub

    End Module

End Namespace
