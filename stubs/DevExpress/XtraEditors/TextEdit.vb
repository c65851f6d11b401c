' Stand-in for DevExpress WinForms (not served), built on Windows Forms: text editors on TextBox (ButtonEdit: a panel holding a TextBox and buttons).
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors

    ''' <summary>A single-line TextBox that shows Properties.NullValuePrompt in grey while it is empty and not focused.</summary>
    Public Class TextEdit
        Inherits TextBox

        Private ReadOnly _properties As RepositoryItemTextEdit
        Private ReadOnly _prompt As New Label() With {.ForeColor = SystemColors.GrayText, .Visible = False, .Cursor = Cursors.IBeam}

        Public Event EditValueChanged As EventHandler

        Public Sub New()
            Me.New(New RepositoryItemTextEdit())
        End Sub

        Protected Friend Sub New(properties As RepositoryItemTextEdit)
            _properties = properties
            AddHandler properties.Changed, Sub(s, e) ApplyProperties()
            AddHandler _prompt.MouseDown, Sub(s, e) Focus()
            Controls.Add(_prompt)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemTextEdit
            Get
                Return _properties
            End Get
        End Property

        Public Property ToolTipController As ToolTipController

        ''' <summary>Pushes the settings onto the TextBox; called at Properties.EndInit and when the control is created.</summary>
        Protected Overridable Sub ApplyProperties()
            _prompt.Text = _properties.NullValuePrompt
            UpdatePrompt()
        End Sub

        Private Sub UpdatePrompt()
            _prompt.BackColor = BackColor
            _prompt.Font = Font
            ' Leave the scroll bars of a multi-line box uncovered.
            Dim bars = If(Multiline, ScrollBars, ScrollBars.None)
            Dim w = ClientSize.Width - 2 - If(bars = ScrollBars.Vertical OrElse bars = ScrollBars.Both, SystemInformation.VerticalScrollBarWidth, 0)
            Dim h = ClientSize.Height - 2 - If(bars = ScrollBars.Horizontal OrElse bars = ScrollBars.Both, SystemInformation.HorizontalScrollBarHeight, 0)
            _prompt.Bounds = New Rectangle(1, 1, Math.Max(0, w), Math.Max(0, h))
            ' The prompt shows for any empty text, whatever NullValuePromptShowForEmptyValue says.
            ' In DevExpress, with that option off, an empty string shows no prompt; only a null
            ' value does.
            _prompt.Visible = Not String.IsNullOrEmpty(_prompt.Text) AndAlso TextLength = 0 AndAlso Not Focused
        End Sub

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            ApplyProperties()
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            UpdatePrompt()
            RaiseEvent EditValueChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            UpdatePrompt()
        End Sub

        Protected Overrides Sub OnLostFocus(e As EventArgs)
            MyBase.OnLostFocus(e)
            UpdatePrompt()
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            UpdatePrompt()
        End Sub

        ''' <summary>A right-click menu given to the editor replaces Mono's built-in Cut/Copy/Paste menu.</summary>
        Protected Overrides Sub OnContextMenuStripChanged(e As EventArgs)
            MyBase.OnContextMenuStripChanged(e)
            If ContextMenuStrip IsNot Nothing Then ContextMenu = Nothing
            _prompt.ContextMenuStrip = ContextMenuStrip
        End Sub
    End Class

    ''' <summary>A multi-line TextEdit.</summary>
    Public Class MemoEdit
        Inherits TextEdit

        Public Sub New()
            MyBase.New(New RepositoryItemMemoEdit())
            Multiline = True
            AcceptsReturn = True
        End Sub

        Public Shadows ReadOnly Property Properties As RepositoryItemMemoEdit
            Get
                Return DirectCast(MyBase.Properties, RepositoryItemMemoEdit)
            End Get
        End Property

        Protected Overrides Sub ApplyProperties()
            ScrollBars = Properties.ScrollBars
            WordWrap = Properties.WordWrap
            MyBase.ApplyProperties()
        End Sub
    End Class

    ''' <summary>
    ''' A text box with small buttons (Properties.Buttons) on its right. Mono's TextBox does not show child controls,
    ''' so this is a panel holding a TextEdit and the buttons; Text, TextChanged and focus go to the text box.
    ''' </summary>
    Public Class ButtonEdit
        Inherits Panel

        Private ReadOnly _properties As New RepositoryItemButtonEdit()
        Private ReadOnly _text As TextEdit
        Private ReadOnly _buttonViews As New List(Of SmallButton)()
        Private ReadOnly _tip As New ToolTip()

        Public Event ButtonClick As EventHandler(Of ButtonPressedEventArgs)
        Public Event EditValueChanged As EventHandler

        Public Sub New()
            _text = New TextEdit(_properties) With {.Dock = DockStyle.Fill}
            AddHandler _text.TextChanged, Sub(s, e) OnTextChanged(e)
            AddHandler _text.EditValueChanged, Sub(s, e) RaiseEvent EditValueChanged(Me, e)
            ' Buttons are rebuilt only when Changed fires, which these settings raise only at
            ' EndInit, so buttons added afterwards never appear. A new DevExpress ButtonEdit also
            ' starts with one ellipsis button, while this list starts empty.
            AddHandler _properties.Changed, Sub(s, e) BuildButtons()
            Controls.Add(_text)
            Height = _text.PreferredHeight
        End Sub

        Public ReadOnly Property Properties As RepositoryItemButtonEdit
            Get
                Return _properties
            End Get
        End Property

        Public Property ToolTipController As ToolTipController

        Public Overrides Property Text As String
            Get
                Return _text.Text
            End Get
            Set(value As String)
                _text.Text = value
            End Set
        End Property

        Public Overrides Function GetPreferredSize(proposedSize As Size) As Size
            Return New Size(Width, _text.PreferredHeight)
        End Function

        Private Sub BuildButtons()
            For Each view In _buttonViews
                Controls.Remove(view)
                view.Dispose()
            Next
            _buttonViews.Clear()
            ' Controls added later are docked first, so the last button ends up at the far right.
            For Each editorButton In _properties.Buttons
                Dim button = editorButton
                Dim view As New SmallButton(button.Glyph) With {.Dock = DockStyle.Right, .Width = 24, .TabStop = False}
                AddHandler view.Click, Sub(s, e) RaiseEvent ButtonClick(Me, New ButtonPressedEventArgs(button))
                AddHandler view.MouseEnter, Sub(s, e) _tip.SetToolTip(view, button.ToolTip)
                _buttonViews.Add(view)
                Controls.Add(view)
            Next
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            _text.Focus()
        End Sub

        Protected Overrides Sub OnFontChanged(e As EventArgs)
            MyBase.OnFontChanged(e)
            Height = _text.PreferredHeight
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then _tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Controls

    Public Class EditorButton
        Public Sub New(kind As ButtonPredefines)
            Me.Kind = kind
        End Sub

        Public Property Kind As ButtonPredefines
        Public Property ToolTip As String

        ''' <summary>The sign drawn on the button for its kind.</summary>
        Friend ReadOnly Property Glyph As String
            Get
                Select Case Kind
                    Case ButtonPredefines.Ellipsis : Return "..."
                    Case ButtonPredefines.Delete : Return ChrW(&H2715)
                    ' Every kind other than Ellipsis and Delete shows this same sign here, while
                    ' DevExpress draws a distinct glyph for each kind, such as plus, minus or
                    ' search.
                    Case Else : Return ChrW(&H25BC)
                End Select
            End Get
        End Property
    End Class

    Public Class ButtonPressedEventArgs
        Inherits EventArgs

        Friend Sub New(button As EditorButton)
            Me.Button = button
        End Sub

        Public ReadOnly Property Button As EditorButton
    End Class

End Namespace
