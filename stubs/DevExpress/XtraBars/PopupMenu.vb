' Stand-in for DevExpress WinForms (not served), built on Windows Forms: a popup menu shown as a ContextMenuStrip.
Imports DevExpress.XtraBars.Ribbon

Namespace DevExpress.XtraBars

    ''' <summary>A ContextMenuStrip made from LinksPersistInfo; BeforePopup is raised before it opens.</summary>
    Public Class PopupMenu
        Inherits Component
        Implements ISupportInitialize

        Private _menu As ContextMenuStrip

        Public Event BeforePopup As CancelEventHandler

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Property Name As String
        Public Property Ribbon As RibbonControl
        Public ReadOnly Property LinksPersistInfo As New List(Of LinkPersistInfo)()

        Friend ReadOnly Property Menu As ContextMenuStrip
            Get
                If _menu Is Nothing Then
                    _menu = New ContextMenuStrip()
                    For Each info In LinksPersistInfo
                        If info.BeginGroup AndAlso _menu.Items.Count > 0 Then _menu.Items.Add(New ToolStripSeparator())
                        Dim view As New ToolStripMenuItem()
                        Bind(New BarItemLink(info.Item, info.BeginGroup), view, Function() Ribbon?.Manager, True)
                        _menu.Items.Add(view)
                    Next
                    AddHandler _menu.Opening, Sub(s, e) RaiseEvent BeforePopup(Me, e)
                End If
                Return _menu
            End Get
        End Property

        ''' <summary>Opens the menu at a point in screen coordinates.</summary>
        Public Sub ShowPopup(point As Point)
            Menu.Show(point)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso _menu IsNot Nothing Then _menu.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
