' Stand-in for DevExpress WinForms (not served), built on Windows Forms: a read-only data grid (a DataGridView) with a find box above it.
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace DevExpress.XtraGrid

    ''' <summary>
    ''' Shows DataSource (a list; an IBindingList is followed through ListChanged) through MainView.
    ''' The DataGridView inside only draws: it holds empty rows whose text and colours come from the view while painting.
    ''' </summary>
    Public Class GridControl
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly _grid As New DataGridView()
        Private ReadOnly _findPanel As New Panel()
        Private ReadOnly _findBox As New TextBox()
        Private ReadOnly _findPrompt As New Label()
        Private _mainView As BaseView
        Private _dataSource As Object
        Private _boundList As IBindingList
        Private _syncing As Boolean

        Public Sub New()
            With _grid
                .Dock = DockStyle.Fill
                ' Cells stay read-only here whatever the view's OptionsBehavior.Editable says,
                ' whereas in DevExpress an editable view lets users edit cells in place.
                .ReadOnly = True
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .MultiSelect = False
                .RowHeadersVisible = False
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToResizeRows = False
                .AllowUserToOrderColumns = False
                .EditMode = DataGridViewEditMode.EditProgrammatically
                .BackgroundColor = SystemColors.Window
                .BorderStyle = BorderStyle.None
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
                .StandardTab = True
            End With
            AddHandler _grid.CellFormatting, AddressOf Grid_CellFormatting
            AddHandler _grid.CurrentCellChanged, AddressOf Grid_CurrentCellChanged
            AddHandler _grid.MouseUp, AddressOf Grid_MouseUp
            AddHandler _grid.DoubleClick, AddressOf Grid_DoubleClick

            _findBox.Location = New Point(4, 4)
            _findBox.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
            _findPanel.Dock = DockStyle.Top
            _findPanel.Height = _findBox.PreferredHeight + 8
            _findBox.Width = _findPanel.Width - 8
            _findPrompt.AutoSize = True
            _findPrompt.ForeColor = SystemColors.GrayText
            _findPrompt.BackColor = SystemColors.Window
            _findPrompt.Cursor = Cursors.IBeam
            _findPrompt.Location = New Point(8, 7)
            AddHandler _findBox.TextChanged, AddressOf FindBox_TextChanged
            AddHandler _findPrompt.Click, Sub() _findBox.Focus()
            _findPanel.Controls.Add(_findBox)
            _findPanel.Controls.Add(_findPrompt)
            _findPrompt.BringToFront()
            _findPanel.Visible = False

            ' The fill control is added first so the top panel docks before it.
            Controls.Add(_grid)
            Controls.Add(_findPanel)
        End Sub

        Public ReadOnly Property ViewCollection As New List(Of BaseView)
        ''' <summary>Kept for the designer (menus are shown by the program itself).</summary>
        Public Property MenuManager As Object
        ''' <summary>Kept for the designer.</summary>
        Public Property ToolTipController As Object

        Public Property MainView As BaseView
            Get
                Return _mainView
            End Get
            Set(value As BaseView)
                If _mainView Is value Then Return
                _mainView = value
                If value IsNot Nothing Then
                    value.GridControl = Me
                    value.OnGridControlChanged()
                End If
            End Set
        End Property

        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                If _boundList IsNot Nothing Then RemoveHandler _boundList.ListChanged, AddressOf Source_ListChanged
                _dataSource = value
                _boundList = TryCast(value, IBindingList)
                If _boundList IsNot Nothing Then AddHandler _boundList.ListChanged, AddressOf Source_ListChanged
                View?.UpdateRows()
            End Set
        End Property

        Private ReadOnly Property View As GridView
            Get
                Return TryCast(_mainView, GridView)
            End Get
        End Property

        ''' <summary>
        ''' Empty in this stub, and EndInit only makes the main view rebuild its columns and rows,
        ''' whereas DevExpress GridControl postpones its own initialization until EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            _mainView?.OnGridControlChanged()
        End Sub

        Friend Function GetSourceItems() As List(Of Object)
            Dim source = _dataSource
            If TypeOf source Is IListSource Then source = DirectCast(source, IListSource).GetList()
            Dim items As New List(Of Object)
            If TypeOf source Is IEnumerable AndAlso TypeOf source IsNot String Then
                For Each item In DirectCast(source, IEnumerable)
                    items.Add(item)
                Next
            End If
            Return items
        End Function

        Private Sub Source_ListChanged(sender As Object, e As ListChangedEventArgs)
            If InvokeRequired AndAlso IsHandleCreated Then
                BeginInvoke(New MethodInvoker(Sub() View?.UpdateRows()))
            Else
                View?.UpdateRows()
            End If
        End Sub

        ' ---- drawing side, driven by the view ----

        Friend Sub RebuildColumns()
            Dim v = View
            _syncing = True
            Try
                _grid.Rows.Clear()
                _grid.Columns.Clear()
                If v Is Nothing Then Return
                For Each c In v.VisibleColumns()
                    ' Programmatic sort mode with no header-click handler means clicking a header
                    ' never sorts here, whereas in DevExpress a click on a column header sorts by
                    ' that column unless sorting is turned off.
                    _grid.Columns.Add(New DataGridViewTextBoxColumn() With {
                        .Name = c.Name, .HeaderText = c.Caption, .Width = c.Width, .Tag = c,
                        .ReadOnly = True, .SortMode = DataGridViewColumnSortMode.Programmatic})
                Next
                _grid.AutoSizeColumnsMode = If(v.OptionsView.ColumnAutoWidth, DataGridViewAutoSizeColumnsMode.Fill, DataGridViewAutoSizeColumnsMode.None)
                _grid.ColumnHeadersDefaultCellStyle.WrapMode = If(v.OptionsView.ColumnHeaderAutoHeight = DefaultBoolean.True, DataGridViewTriState.True, DataGridViewTriState.False)
                _findPanel.Visible = v.OptionsFind.AlwaysVisible
                _findPrompt.Text = v.OptionsFind.FindNullPrompt
                UpdateSortGlyphs()
            Finally
                _syncing = False
            End Try
        End Sub

        Friend Sub UpdateSortGlyphs()
            For Each col As DataGridViewColumn In _grid.Columns
                Dim order = DirectCast(col.Tag, GridColumn).SortOrder
                col.HeaderCell.SortGlyphDirection = If(order = ColumnSortOrder.Ascending, SortOrder.Ascending, If(order = ColumnSortOrder.Descending, SortOrder.Descending, SortOrder.None))
            Next
        End Sub

        ''' <summary>Makes the DataGridView hold rowCount rows and puts its current row on the focused handle.</summary>
        Friend Sub ShowRows(rowCount As Integer, focusedHandle As Integer)
            _syncing = True
            Try
                If _grid.Columns.Count = 0 Then rowCount = 0
                If rowCount = 0 Then
                    _grid.Rows.Clear()
                ElseIf rowCount > _grid.Rows.Count Then
                    _grid.Rows.Add(rowCount - _grid.Rows.Count)
                End If
                While _grid.Rows.Count > rowCount
                    _grid.Rows.RemoveAt(_grid.Rows.Count - 1)
                End While
                ShowFocusCore(focusedHandle)
            Finally
                _syncing = False
            End Try
            _grid.Invalidate()
        End Sub

        Friend Sub ShowFocus(focusedHandle As Integer)
            _syncing = True
            Try
                ShowFocusCore(focusedHandle)
            Finally
                _syncing = False
            End Try
        End Sub

        Private Sub ShowFocusCore(handle As Integer)
            If handle >= 0 AndAlso handle < _grid.Rows.Count Then
                If _grid.CurrentCell Is Nothing OrElse _grid.CurrentCell.RowIndex <> handle Then
                    _grid.CurrentCell = _grid.Rows(handle).Cells(0)
                End If
                If Not _grid.Rows(handle).Selected Then _grid.Rows(handle).Selected = True
            Else
                _grid.CurrentCell = Nothing
                _grid.ClearSelection()
            End If
        End Sub

        ''' <summary>Row index under a point in this control's client coordinates (-1 if none) and the column there.</summary>
        Friend Function HitTestCell(pt As Point, ByRef column As GridColumn) As Integer
            column = Nothing
            Dim local = _grid.PointToClient(PointToScreen(pt))
            Dim hit = _grid.HitTest(local.X, local.Y)
            If hit.Type <> DataGridViewHitTestType.Cell OrElse hit.RowIndex < 0 Then Return -1
            column = TryCast(_grid.Columns(hit.ColumnIndex).Tag, GridColumn)
            Return hit.RowIndex
        End Function

        Private Sub Grid_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 OrElse View Is Nothing Then Return
            View.FormatCell(e.RowIndex, TryCast(_grid.Columns(e.ColumnIndex).Tag, GridColumn), e)
        End Sub

        Private Sub Grid_CurrentCellChanged(sender As Object, e As EventArgs)
            If _syncing OrElse _grid.CurrentCell Is Nothing Then Return
            View?.OnUserFocus(_grid.CurrentCell.RowIndex)
        End Sub

        Private Sub Grid_MouseUp(sender As Object, e As MouseEventArgs)
            If e.Button = MouseButtons.Right Then View?.RaisePopupMenuShowing(PointToClient(_grid.PointToScreen(e.Location)))
        End Sub

        Private Sub Grid_DoubleClick(sender As Object, e As EventArgs)
            View?.RaiseDoubleClick()
        End Sub

        ''' <summary>
        ''' The find text is applied on every keystroke and OptionsFind.FindMode is ignored, whereas
        ''' DevExpress follows FindMode and in its Auto mode starts the search only after a short
        ''' delay.
        ''' </summary>
        Private Sub FindBox_TextChanged(sender As Object, e As EventArgs)
            _findPrompt.Visible = _findBox.TextLength = 0
            View?.SetFindText(_findBox.Text)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso _boundList IsNot Nothing Then RemoveHandler _boundList.ListChanged, AddressOf Source_ListChanged
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
