' Stand-in for DevExpress WinForms (not served), built on Windows Forms: panels, group box, label, button and splitter on their WinForms counterparts.
Imports DevExpress.Utils
Imports DevExpress.XtraBars.Docking2010
Imports DevExpress.XtraEditors.ButtonPanel
Imports DevExpress.XtraEditors.ButtonsPanelControl
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors

    ''' <summary>A Panel with a single-line border unless BorderStyle is NoBorder.</summary>
    Public Class PanelControl
        Inherits Panel
        Implements ISupportInitialize

        Private _borderStyle As BorderStyles

        Public Sub New()
            MyBase.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        End Sub

        Public Shadows Property BorderStyle As BorderStyles
            Get
                Return _borderStyle
            End Get
            Set(value As BorderStyles)
                _borderStyle = value
                MyBase.BorderStyle = If(value = BorderStyles.NoBorder, System.Windows.Forms.BorderStyle.None, System.Windows.Forms.BorderStyle.FixedSingle)
            End Set
        End Property

        ''' <summary>Height of a caption header above the content (none for a plain panel).</summary>
        Protected Overridable ReadOnly Property HeaderHeight As Integer
            Get
                Return 0
            End Get
        End Property

        ''' <summary>Controls drawn in the header rather than laid out in the content.</summary>
        Protected Overridable Function IsHeaderControl(control As Control) As Boolean
            Return False
        End Function

        Public Overrides ReadOnly Property DisplayRectangle As Rectangle
            Get
                Dim r = MyBase.DisplayRectangle
                Return New Rectangle(r.X, r.Y + HeaderHeight, r.Width, Math.Max(0, r.Height - HeaderHeight))
            End Get
        End Property

        ''' <summary>For AutoSize: the docked children stacked, plus padding, header and border.</summary>
        Public Overrides Function GetPreferredSize(proposedSize As Size) As Size
            Dim chrome = New Size(Width - ClientSize.Width + Padding.Horizontal, Height - ClientSize.Height + Padding.Vertical + HeaderHeight)
            Dim inner = If(proposedSize.Width > 0 AndAlso proposedSize.Width < Integer.MaxValue \ 2, proposedSize.Width, Width) - chrome.Width
            Dim w = 0, h = 0
            For Each child As Control In Controls
                If Not child.Visible OrElse IsHeaderControl(child) Then Continue For
                Dim size = If(child.AutoSize, child.GetPreferredSize(New Size(Math.Max(1, inner), 0)), child.Size)
                If child.Dock = DockStyle.None Then
                    w = Math.Max(w, child.Left + size.Width)
                    h = Math.Max(h, child.Top + size.Height)
                Else
                    w = Math.Max(w, size.Width)
                    h += size.Height
                End If
            Next
            Return New Size(w + chrome.Width, h + chrome.Height)
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Overridable Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A PanelControl with a caption header (Text) and optional header buttons.</summary>
    Public Class GroupControl
        Inherits PanelControl

        Private ReadOnly _headerViews As New List(Of SmallButton)()
        Private ReadOnly _tip As New ToolTip()

        Public Event CustomButtonClick As EventHandler(Of BaseButtonEventArgs)

        Public Sub New()
            AddHandler AppearanceCaption.Changed, Sub(s, e) RefreshHeader()
        End Sub

        Public ReadOnly Property AppearanceCaption As New AppearanceObject()
        Public ReadOnly Property CustomHeaderButtons As New List(Of IBaseButton)()
        Public Property CustomHeaderButtonsLocation As GroupElementLocation
        ''' <summary>
        ''' Not read anywhere in this stub, since header tips come from its own ToolTip; a
        ''' DevExpress GroupControl shows them through an assigned ToolTipController.
        ''' </summary>
        Public Property ToolTipController As ToolTipController

        Private ReadOnly Property CaptionFont As Font
            Get
                Return If(AppearanceCaption.Options.UseFont AndAlso AppearanceCaption.Font IsNot Nothing, AppearanceCaption.Font, Font)
            End Get
        End Property

        Protected Overrides ReadOnly Property HeaderHeight As Integer
            Get
                Return CaptionFont.Height + 10
            End Get
        End Property

        Protected Overrides Function IsHeaderControl(control As Control) As Boolean
            Return _headerViews.Contains(TryCast(control, SmallButton))
        End Function

        Private Sub RefreshHeader()
            PerformLayout()
            Invalidate()
        End Sub

        Public Overrides Sub EndInit()
            BuildHeaderButtons()
        End Sub

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            BuildHeaderButtons()
        End Sub

        Private Sub BuildHeaderButtons()
            For Each view In _headerViews
                Controls.Remove(view)
                view.Dispose()
            Next
            _headerViews.Clear()
            For Each button In CustomHeaderButtons
                Dim props = button.Properties
                If Not props.Visible Then Continue For
                Dim source = button
                ' Only the caption is shown. The button's ImageOptions image is never drawn here,
                ' unlike DevExpress, which shows it in the header.
                Dim view As New SmallButton(props.Caption) With {.Enabled = props.Enabled, .TabStop = False, .Font = Font}
                view.Width = TextRenderer.MeasureText(If(props.Caption, ""), Font).Width + 14
                AddHandler props.Changed, Sub(s, e) view.Enabled = props.Enabled
                AddHandler view.Click, Sub(s, e) RaiseEvent CustomButtonClick(Me, New BaseButtonEventArgs(source))
                AddHandler view.MouseEnter,
                    Sub(s, e)
                        Dim superTip = TryCast(source, GroupBoxButton)?.SuperTip
                        _tip.SetToolTip(view, If(superTip Is Nothing, props.ToolTip, superTip.DisplayText))
                    End Sub
                _headerViews.Add(view)
                Controls.Add(view)
            Next
            RefreshHeader()
        End Sub

        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            ' Header buttons sit right after the caption (AfterText) or at the right end of the header.
            Dim height = HeaderHeight - 4
            Dim x = If(CustomHeaderButtonsLocation = GroupElementLocation.AfterText,
                       8 + TextRenderer.MeasureText(If(Text, ""), CaptionFont).Width + 6,
                       ClientSize.Width - 4 - _headerViews.Sum(Function(v) v.Width + 2))
            For Each view In _headerViews
                Dim bounds = New Rectangle(x, 2, view.Width, height)
                If view.Bounds <> bounds Then view.Bounds = bounds
                x += view.Width + 2
            Next
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            RefreshHeader()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim header = New Rectangle(0, 0, ClientSize.Width, HeaderHeight)
            Using back As New SolidBrush(SystemColors.ControlLight)
                e.Graphics.FillRectangle(back, header)
            End Using
            e.Graphics.DrawLine(SystemPens.ControlDark, 0, header.Bottom - 1, header.Right, header.Bottom - 1)
            Dim color = If(AppearanceCaption.Options.UseForeColor, AppearanceCaption.ForeColor, ForeColor)
            TextRenderer.DrawText(e.Graphics, Text, CaptionFont, New Rectangle(8, 0, header.Width - 8, header.Height), color,
                                  TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>
    ''' A Label whose Appearance sets font, colours and alignment. AutoSizeMode Vertical keeps the width and grows the
    ''' height to the wrapped text; the other modes size the label to its text (None too: the designer code gives
    ''' these labels no size of their own).
    ''' </summary>
    Public Class LabelControl
        Inherits Label

        Private _autoSizeMode As LabelAutoSizeMode

        Public Sub New()
            AutoSize = True
            AddHandler Appearance.Changed, Sub(s, e) ApplyAppearance()
        End Sub

        Public ReadOnly Property Appearance As New AppearanceObject()

        Public Property AutoSizeMode As LabelAutoSizeMode
            Get
                Return _autoSizeMode
            End Get
            Set(value As LabelAutoSizeMode)
                _autoSizeMode = value
                AutoSize = value <> LabelAutoSizeMode.Vertical
                FitHeight()
            End Set
        End Property

        Private Sub ApplyAppearance()
            If Appearance.Options.UseFont AndAlso Appearance.Font IsNot Nothing Then Font = Appearance.Font
            If Appearance.Options.UseForeColor Then ForeColor = Appearance.ForeColor
            If Appearance.Options.UseBackColor Then BackColor = Appearance.BackColor
            TextAlign = If(Appearance.Options.UseTextOptions, Appearance.GetContentAlignment(), ContentAlignment.TopLeft)
        End Sub

        Private Sub FitHeight()
            If _autoSizeMode <> LabelAutoSizeMode.Vertical OrElse Width <= Padding.Horizontal Then Return
            Dim text = TextRenderer.MeasureText(If(Me.Text, ""), Font, New Size(Width - Padding.Horizontal, Integer.MaxValue), TextFormatFlags.WordBreak)
            Dim h = Math.Max(MinimumSize.Height, text.Height + Padding.Vertical)
            ' A filling label may be made taller by its row; only growing it keeps the two from undoing each other.
            If Height <> h AndAlso (Dock <> DockStyle.Fill OrElse Height < h) Then Height = h
        End Sub

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            ApplyAppearance()
            FitHeight()
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            FitHeight()
        End Sub

        Protected Overrides Sub OnSizeChanged(e As EventArgs)
            MyBase.OnSizeChanged(e)
            FitHeight()
        End Sub
    End Class

    ''' <summary>A Button that draws its caption itself: Mono's Button leaves out text taller than the button.</summary>
    Friend Class SmallButton
        Inherits Button

        Private ReadOnly _caption As String

        Public Sub New(caption As String)
            _caption = caption
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            TextRenderer.DrawText(e.Graphics, _caption, Font, ClientRectangle, If(Enabled, ForeColor, SystemColors.GrayText),
                                  TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.NoClipping)
        End Sub
    End Class

    Public Class SimpleButtonImageOptions
        Inherits ImageOptions

        Public Property Image As Image
        Public Property ImageToTextIndent As Integer
    End Class

    Public Class SimpleButton
        Inherits Button

        Public Sub New()
            ' Only the appearance font is applied. Appearance colours are ignored here, unlike a
            ' DevExpress SimpleButton, which paints with them.
            AddHandler Appearance.Changed, Sub(s, e) If Appearance.Options.UseFont AndAlso Appearance.Font IsNot Nothing Then Font = Appearance.Font
        End Sub

        Public ReadOnly Property Appearance As New AppearanceObject()
        ''' <summary>
        ''' This stub never draws the image set here, unlike a DevExpress SimpleButton, which shows
        ''' it beside the caption.
        ''' </summary>
        Public ReadOnly Property ImageOptions As New SimpleButtonImageOptions()
    End Class

    ''' <summary>One side of a SplitContainerControl; MinSize is the smallest size the splitter leaves it.</summary>
    Public Class SplitGroupPanel
        Inherits Panel

        Private ReadOnly _owner As SplitContainerControl
        Private _minSize As Integer

        Friend Sub New(owner As SplitContainerControl)
            _owner = owner
            Dock = DockStyle.Fill
        End Sub

        Public Property MinSize As Integer
            Get
                Return _minSize
            End Get
            Set(value As Integer)
                _minSize = value
                _owner.ApplyMinSizes()
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A SplitContainer whose Panel1/Panel2 are SplitGroupPanels; Horizontal = True puts them side by side.
    ''' SplitterPosition is the size of Panel1.
    ''' </summary>
    Public Class SplitContainerControl
        Inherits SplitContainer
        Implements ISupportInitialize

        Private ReadOnly _panel1 As SplitGroupPanel
        Private ReadOnly _panel2 As SplitGroupPanel
        Private _fixedPanel As SplitFixedPanel

        Public Event SplitterPositionChanged As EventHandler

        Public Sub New()
            _panel1 = New SplitGroupPanel(Me)
            _panel2 = New SplitGroupPanel(Me)
            MyBase.Panel1.Controls.Add(_panel1)
            MyBase.Panel2.Controls.Add(_panel2)
            Horizontal = True
        End Sub

        Public Shadows ReadOnly Property Panel1 As SplitGroupPanel
            Get
                Return _panel1
            End Get
        End Property

        Public Shadows ReadOnly Property Panel2 As SplitGroupPanel
            Get
                Return _panel2
            End Get
        End Property

        Public Property Horizontal As Boolean
            Get
                Return Orientation = Orientation.Vertical
            End Get
            Set(value As Boolean)
                Orientation = If(value, Orientation.Vertical, Orientation.Horizontal)
            End Set
        End Property

        Public Shadows Property FixedPanel As SplitFixedPanel
            Get
                Return _fixedPanel
            End Get
            Set(value As SplitFixedPanel)
                _fixedPanel = value
                MyBase.FixedPanel = If(value = SplitFixedPanel.Panel1, System.Windows.Forms.FixedPanel.Panel1, System.Windows.Forms.FixedPanel.None)
            End Set
        End Property

        Private ReadOnly Property Extent As Integer
            Get
                Return If(Horizontal, Width, Height)
            End Get
        End Property

        Public Property SplitterPosition As Integer
            Get
                Return SplitterDistance
            End Get
            Set(value As Integer)
                Dim max = Extent - SplitterWidth - _panel2.MinSize
                If max >= _panel1.MinSize Then value = Math.Max(_panel1.MinSize, Math.Min(value, max))
                If value = SplitterDistance OrElse value <= 0 OrElse value >= Extent - SplitterWidth Then Return
                ' Moving the splitter raises SplitterMoved, which reports SplitterPositionChanged.
                SplitterDistance = value
            End Set
        End Property

        ''' <summary>Hands the panels' MinSize to the SplitContainer once both fit.</summary>
        Friend Sub ApplyMinSizes()
            If _panel1.MinSize + _panel2.MinSize + SplitterWidth > Extent Then Return
            Try
                Panel1MinSize = _panel1.MinSize
                Panel2MinSize = _panel2.MinSize
            Catch ex As ArgumentException
            Catch ex As InvalidOperationException
            End Try
        End Sub

        Protected Overrides Sub OnSizeChanged(e As EventArgs)
            MyBase.OnSizeChanged(e)
            ApplyMinSizes()
        End Sub

        Private Sub HandleSplitterMoved(sender As Object, e As SplitterEventArgs) Handles Me.SplitterMoved
            RaiseEvent SplitterPositionChanged(Me, EventArgs.Empty)
        End Sub

        Public Shadows Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Shadows Sub EndInit() Implements ISupportInitialize.EndInit
            ApplyMinSizes()
        End Sub
    End Class

End Namespace
