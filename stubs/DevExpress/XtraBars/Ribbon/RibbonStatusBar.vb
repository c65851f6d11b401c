' Stand-in for DevExpress WinForms (not served), built on Windows Forms: the ribbon status bar as a StatusStrip.
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraBars.Ribbon

    ''' <summary>
    ''' A bottom-docked StatusStrip showing its item links: static items and buttons as labels (Spring items take the
    ''' free width), a BarEditItem with a RepositoryItemProgressBar as a progress bar. The labels are made when it is
    ''' first shown; hovering reports to Ribbon.Manager.
    ''' </summary>
    Public Class RibbonStatusBar
        Inherits StatusStrip

        Private _built As Boolean

        Public Sub New()
            Dock = DockStyle.Bottom
            SizingGrip = False
            ShowItemToolTips = True
        End Sub

        Public ReadOnly Property ItemLinks As New BarItemLinkCollection()
        Public Property Ribbon As RibbonControl

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            If _built Then Return
            _built = True
            ' A ToolStrip defaults to the menu font; the status bar uses the form's font like the other controls.
            If Parent IsNot Nothing Then Font = Parent.Font
            For Each link In ItemLinks
                Dim view As ToolStripItem
                Dim editItem = TryCast(link.Item, BarEditItem)
                If editItem IsNot Nothing Then
                    Dim host As New ToolStripControlHost(New ProgressView(editItem)) With {.AutoSize = False, .Width = editItem.EditWidth}
                    AddHandler editItem.Changed, Sub(s, e)
                                                     host.Width = editItem.EditWidth
                                                     host.Control.Invalidate()
                                                 End Sub
                    If editItem.Edit IsNot Nothing Then AddHandler editItem.Edit.Changed, Sub(s, e) host.Control.Invalidate()
                    view = host
                Else
                    Dim label As New ToolStripStatusLabel() With {.TextAlign = ContentAlignment.MiddleLeft}
                    Dim staticItem = TryCast(link.Item, BarStaticItem)
                    label.Spring = staticItem IsNot Nothing AndAlso staticItem.AutoSize = BarStaticItemSize.Spring
                    view = label
                End If
                If link.BeginGroup Then
                    view.Margin = New Padding(view.Margin.Left + 6, view.Margin.Top, view.Margin.Right, view.Margin.Bottom)
                    Dim label = TryCast(view, ToolStripStatusLabel)
                    If label IsNot Nothing Then
                        label.BorderSides = ToolStripStatusLabelBorderSides.Left
                        label.BorderStyle = Border3DStyle.Etched
                    End If
                End If
                view.Font = Font
                Bind(link, view, Function() Ribbon?.Manager, True)
                Items.Add(view)
            Next
        End Sub
    End Class

    ''' <summary>Draws the item's EditValue as a bar between the progress bar's Minimum and Maximum, with the percentage when ShowTitle is set.</summary>
    Friend Class ProgressView
        Inherits Control

        Private ReadOnly _item As BarEditItem

        Public Sub New(item As BarEditItem)
            _item = item
            DoubleBuffered = True
            ResizeRedraw = True
            Height = 16
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim bar = TryCast(_item.Edit, RepositoryItemProgressBar)
            If bar Is Nothing Then Return
            Dim r = New Rectangle(0, 2, ClientSize.Width - 1, ClientSize.Height - 5)
            Dim range = Math.Max(1, bar.Maximum - bar.Minimum)
            Dim value As Double = 0
            If _item.EditValue IsNot Nothing AndAlso IsNumeric(_item.EditValue) Then value = CDbl(_item.EditValue)
            Dim fraction = Math.Max(0, Math.Min(1, (value - bar.Minimum) / range))
            e.Graphics.FillRectangle(SystemBrushes.Window, r)
            e.Graphics.FillRectangle(SystemBrushes.Highlight, r.X, r.Y, CInt(r.Width * fraction), r.Height)
            e.Graphics.DrawRectangle(SystemPens.ControlDark, r)
            If bar.ShowTitle Then
                Dim title = If(bar.PercentView, CInt(fraction * 100) & "%", value.ToString())
                TextRenderer.DrawText(e.Graphics, title, Font, r, ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            End If
        End Sub
    End Class

End Namespace
