' Stand-in for DevExpress WinForms (not served), built on Windows Forms: the ribbon as a top-docked panel of captioned ToolStrip groups.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraBars.Ribbon

    ''' <summary>
    ''' Shows the groups of its first page side by side (Far-aligned groups at the right end while there is room), each
    ''' as a ToolStrip of captioned buttons above the group caption. The controls are made when the ribbon is first shown.
    ''' </summary>
    Public Class RibbonControl
        Inherits Panel
        Implements ISupportInitialize

        Private _built As Boolean

        Public Sub New()
            Dock = DockStyle.Top
            Height = 128
            Padding = New Padding(0, 0, 0, 1)
            BackColor = SystemColors.Control
        End Sub

        Public ReadOnly Property Items As New List(Of BarItem)()
        Public ReadOnly Property Pages As New List(Of RibbonPage)()
        Public ReadOnly Property RepositoryItems As New List(Of RepositoryItem)()
        Public ReadOnly Property ExpandCollapseItem As New BarButtonItem()
        Public ReadOnly Property Manager As New BarManager()

        Public Property AllowMinimizeRibbon As Boolean = True
        Public Property MaxItemId As Integer
        Public Property RibbonStyle As RibbonControlStyle
        Public Property ShowApplicationButton As DefaultBoolean
        Public Property ShowDisplayOptionsMenuButton As DefaultBoolean
        Public Property ShowExpandCollapseButton As DefaultBoolean
        Public Property ShowPageHeadersMode As ShowPageHeadersMode
        Public Property ShowToolbarCustomizeItem As Boolean = True
        Public Property StatusBar As RibbonStatusBar
        Public Property ToolbarLocation As RibbonQuickAccessToolbarLocation
        Public Property ToolTipController As ToolTipController

        ''' <summary>Makes the popup menu the control's right-click menu.</summary>
        Public Sub SetPopupContextMenu(control As Control, menu As PopupMenu)
            control.ContextMenuStrip = menu.Menu
        End Sub

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            If _built OrElse Pages.Count = 0 Then Return
            _built = True
            For Each group In Pages(0).Groups
                Dim view As New RibbonGroupView(group, Manager, Font)
                Controls.Add(view)
                ' Bringing each view to the front docks it after the ones before it, keeping the declared order.
                view.BringToFront()
                AddHandler view.SizeChanged, Sub(s, e) PerformLayout()
            Next
        End Sub

        ''' <summary>Far groups go to the right end while all groups fit; otherwise they follow the others and are cut off at the right.</summary>
        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            Dim views = Controls.OfType(Of RibbonGroupView)().ToList()
            Dim fits = views.Sum(Function(v) v.Width) <= ClientSize.Width
            For Each view In views
                Dim dock = If(view.IsFar AndAlso fits, DockStyle.Right, DockStyle.Left)
                If view.Dock <> dock Then view.Dock = dock
            Next
            MyBase.OnLayout(levent)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.DrawLine(SystemPens.ControlDark, 0, ClientSize.Height - 1, ClientSize.Width, ClientSize.Height - 1)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>
    ''' One ribbon group: its item links as ToolStrip buttons above the group caption. The strip flows top-down, so a
    ''' Large item takes a whole column and other items stack three to a column; the group is as wide as its columns.
    ''' </summary>
    Friend Class RibbonGroupView
        Inherits Panel

        Private ReadOnly _strip As New ToolStrip() With {.GripStyle = ToolStripGripStyle.Hidden, .Dock = DockStyle.Fill, .CanOverflow = False, .AutoSize = False,
                                                          .ShowItemToolTips = True, .LayoutStyle = ToolStripLayoutStyle.Flow,
                                                          .Padding = Padding.Empty, .Renderer = New FlatStripRenderer()}
        Private ReadOnly _caption As New Label() With {.Dock = DockStyle.Bottom, .Height = 18, .TextAlign = ContentAlignment.MiddleCenter,
                                                        .ForeColor = SystemColors.GrayText}
        Private ReadOnly _large As New HashSet(Of ToolStripItem)()

        Public ReadOnly Property IsFar As Boolean

        Public Sub New(group As RibbonPageGroup, manager As BarManager, font As Font)
            IsFar = group.Alignment = RibbonPageGroupAlignment.Far
            Dock = DockStyle.Left
            Padding = New Padding(3, 3, 5, 1)
            _strip.Font = font
            _caption.Font = font
            _caption.Text = group.Text
            DirectCast(_strip.LayoutSettings, FlowLayoutSettings).FlowDirection = FlowDirection.TopDown
            For Each link In group.ItemLinks
                Dim large = link.Item.RibbonStyle = RibbonItemStyles.Large
                Dim view As New ToolStripButton() With {.DisplayStyle = ToolStripItemDisplayStyle.Text, .AutoSize = False, .Margin = New Padding(1), .Font = font,
                                                        .TextAlign = If(large, ContentAlignment.MiddleCenter, ContentAlignment.MiddleLeft)}
                If large Then _large.Add(view)
                Bind(link, view, Function() manager, False)
                AddHandler link.Item.Changed, Sub(s, e) FitItems()
                _strip.Items.Add(view)
            Next
            Controls.Add(_strip)
            Controls.Add(_caption)
            AddHandler _strip.SizeChanged, Sub(s, e) FitItems()
            FitItems()
        End Sub

        ''' <summary>Sizes the buttons to their captions and the column height, and the group to its columns.</summary>
        Private Sub FitItems()
            Dim height = _strip.DisplayRectangle.Height
            Dim x = 0, row = 0, column = 0
            For Each item As ToolStripItem In _strip.Items
                ' Measured here: Mono reports the set size, not the text's, once AutoSize is off.
                Dim textWidth = TextRenderer.MeasureText(If(item.Text, ""), item.Font).Width + 14
                If _large.Contains(item) Then
                    x += column
                    row = 0
                    column = 0
                    item.Size = New Size(Math.Max(textWidth, 52), Math.Max(1, height - item.Margin.Vertical))
                    x += item.Width + item.Margin.Horizontal
                Else
                    item.Size = New Size(textWidth, Math.Max(1, height \ 3 - item.Margin.Vertical))
                    column = Math.Max(column, item.Width + item.Margin.Horizontal)
                    row += 1
                    If row = 3 Then
                        x += column
                        row = 0
                        column = 0
                    End If
                End If
            Next
            x += column
            Dim w = Math.Max(x, TextRenderer.MeasureText(_caption.Text, _caption.Font).Width + 12) + Padding.Horizontal
            If Width <> w Then Width = w
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.DrawLine(SystemPens.ControlDark, ClientSize.Width - 1, 6, ClientSize.Width - 1, ClientSize.Height - 6)
        End Sub
    End Class

    ''' <summary>The system look without the strip's bottom border line.</summary>
    Friend Class FlatStripRenderer
        Inherits ToolStripSystemRenderer

        Protected Overrides Sub OnRenderToolStripBorder(e As ToolStripRenderEventArgs)
        End Sub
    End Class

End Namespace
