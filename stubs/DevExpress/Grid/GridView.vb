' Stand-in for DevExpress WinForms (not served), built on Windows Forms: the table view of a GridControl, with filter, find and sort.
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Namespace DevExpress.XtraGrid.Views.Grid

    ''' <summary>
    ''' Shows the items of the control's DataSource as rows, one cell per visible column (in VisibleIndex order).
    ''' Row handles are indexes into the rows currently shown, i.e. after the filter, the find text and the sort.
    ''' </summary>
    Public Class GridView
        Inherits BaseView

        Friend Const InvalidHandle As Integer = Integer.MinValue

        Private _rows As New List(Of Object)
        Private _focused As Integer = InvalidHandle
        Private _filterString As String = String.Empty
        Private _filter As FilterCriteria
        Private _findText As String = String.Empty
        Private _sortLock As Integer

        Public Sub New()
            Columns = New GridColumnCollection(Me)
            SortInfo = New GridColumnSortInfoCollection(Me)
        End Sub

        Public ReadOnly Property Columns As GridColumnCollection
        ''' <summary>Sort list, first entry sorted first; also changed through GridColumn.SortOrder.</summary>
        Public ReadOnly Property SortInfo As GridColumnSortInfoCollection
        Public ReadOnly Property OptionsBehavior As New GridOptionsBehavior()
        Public ReadOnly Property OptionsCustomization As New GridOptionsCustomization()
        Public ReadOnly Property OptionsFind As New GridOptionsFind()
        Public ReadOnly Property OptionsSelection As New GridOptionsSelection()
        Public ReadOnly Property OptionsView As New GridOptionsView()
        ''' <summary>Kept for the designer; rows always take the height their font needs.</summary>
        Public Property RowHeight As Integer = -1

        Public Event CustomColumnDisplayText As EventHandler(Of CustomColumnDisplayTextEventArgs)
        Public Event RowCellStyle As EventHandler(Of RowCellStyleEventArgs)
        Public Event FocusedRowChanged As EventHandler(Of FocusedRowChangedEventArgs)
        Public Event PopupMenuShowing As EventHandler(Of PopupMenuShowingEventArgs)
        Public Event DoubleClick As EventHandler

        ''' <summary>"[Field] op value" terms joined by And / Or; empty shows every row.</summary>
        Public Property ActiveFilterString As String
            Get
                Return _filterString
            End Get
            Set(value As String)
                _filter = FilterCriteria.Parse(value)
                _filterString = If(value, String.Empty)
                UpdateRows()
            End Set
        End Property

        Public ReadOnly Property RowCount As Integer
            Get
                Return _rows.Count
            End Get
        End Property

        Public Property FocusedRowHandle As Integer
            Get
                Return _focused
            End Get
            Set(value As Integer)
                If value <> InvalidHandle AndAlso (value < 0 OrElse value >= _rows.Count) Then Return
                SetFocused(value, True)
            End Set
        End Property

        Public Function GetRow(rowHandle As Integer) As Object
            If rowHandle < 0 OrElse rowHandle >= _rows.Count Then Return Nothing
            Return _rows(rowHandle)
        End Function

        Public Function GetFocusedRow() As Object
            Return GetRow(_focused)
        End Function

        ''' <summary>Re-reads the data source and applies filter, find and sort again; the focused item keeps the focus if still shown.</summary>
        Public Sub RefreshData()
            UpdateRows()
        End Sub

        Public Sub BeginSort()
            _sortLock += 1
        End Sub

        Public Sub EndSort()
            If _sortLock > 0 Then _sortLock -= 1
            If _sortLock = 0 Then OnSortChanged()
        End Sub

        Public Sub ClearSorting()
            SortInfo.Clear()
        End Sub

        ''' <summary>Hit test at a point in GridControl client coordinates.</summary>
        Public Function CalcHitInfo(pt As Point) As GridHitInfo
            Dim info As New GridHitInfo()
            If GridControl Is Nothing Then Return info
            Dim column As GridColumn = Nothing
            Dim row = GridControl.HitTestCell(pt, column)
            If row >= 0 AndAlso row < _rows.Count Then
                info.InRow = True
                info.InRowCell = column IsNot Nothing
                info.RowHandle = row
                info.Column = column
            End If
            Return info
        End Function

        ' ---- used by GridControl and the columns ----

        Friend Function VisibleColumns() As List(Of GridColumn)
            Return Columns.Where(Function(c) c.Visible).OrderBy(Function(c) c.VisibleIndex).ToList()
        End Function

        Friend Shared Function ReadField(item As Object, fieldName As String) As Object
            If item Is Nothing OrElse String.IsNullOrEmpty(fieldName) Then Return Nothing
            Dim prop = TypeDescriptor.GetProperties(item).Find(fieldName, False)
            If prop Is Nothing Then Return Nothing
            Dim value = prop.GetValue(item)
            Return If(value Is DBNull.Value, Nothing, value)
        End Function

        Friend Function GetDisplayText(item As Object, column As GridColumn) As String
            Dim value = ReadField(item, column.FieldName)
            Dim e As New CustomColumnDisplayTextEventArgs(column, value, If(value Is Nothing, String.Empty, Convert.ToString(value)))
            RaiseEvent CustomColumnDisplayText(Me, e)
            Return If(e.DisplayText, String.Empty)
        End Function

        ''' <summary>Fills in the text and colours of one shown cell.</summary>
        Friend Sub FormatCell(rowHandle As Integer, column As GridColumn, e As DataGridViewCellFormattingEventArgs)
            Dim item = GetRow(rowHandle)
            If item Is Nothing OrElse column Is Nothing Then Return
            e.Value = GetDisplayText(item, column)
            e.FormattingApplied = True

            Dim look As New AppearanceObject()
            Dim cellLook = column.AppearanceCell
            If cellLook.Options.UseFont AndAlso cellLook.Font IsNot Nothing Then look.Font = cellLook.Font
            If cellLook.Options.UseForeColor Then look.ForeColor = cellLook.ForeColor
            If cellLook.Options.UseBackColor Then look.BackColor = cellLook.BackColor
            If cellLook.Options.UseTextOptions Then
                look.TextOptions.HAlignment = cellLook.TextOptions.HAlignment
                look.TextOptions.VAlignment = cellLook.TextOptions.VAlignment
                look.Options.UseTextOptions = True
            End If
            RaiseEvent RowCellStyle(Me, New RowCellStyleEventArgs(rowHandle, column, look))

            If look.Options.UseBackColor AndAlso Not look.BackColor.IsEmpty Then
                e.CellStyle.BackColor = look.BackColor
            ElseIf OptionsView.EnableAppearanceEvenRow AndAlso rowHandle Mod 2 = 1 Then
                ' The tint here is a fixed colour on odd handles, whereas DevExpress draws
                ' alternate rows with the colours of the view's Appearance.EvenRow.
                e.CellStyle.BackColor = Color.FromArgb(244, 246, 250)
            End If
            If look.Options.UseForeColor AndAlso Not look.ForeColor.IsEmpty Then e.CellStyle.ForeColor = look.ForeColor
            If look.Options.UseFont AndAlso look.Font IsNot Nothing Then e.CellStyle.Font = look.Font
            If look.Options.UseTextOptions Then
                e.CellStyle.Alignment = CType(look.GetContentAlignment(), DataGridViewContentAlignment)
            End If
        End Sub

        ''' <summary>Rebuilds the shown rows from the data source: filter, find, sort, then restores the focus.</summary>
        Friend Sub UpdateRows()
            If IsInitializing OrElse _sortLock > 0 Then Return
            Dim prevHandle = _focused
            Dim prevRow = GetRow(prevHandle)

            Dim shownColumns = VisibleColumns()
            Dim rows As New List(Of Object)
            For Each item In If(GridControl Is Nothing, New List(Of Object), GridControl.GetSourceItems())
                If item Is Nothing Then Continue For
                If _filter IsNot Nothing AndAlso Not _filter.Matches(item) Then Continue For
                If _findText.Length > 0 AndAlso Not shownColumns.Any(Function(c) GetDisplayText(item, c).IndexOf(_findText, StringComparison.OrdinalIgnoreCase) >= 0) Then Continue For
                rows.Add(item)
            Next
            If SortInfo.Count > 0 Then rows = SortRows(rows)
            _rows = rows

            Dim newHandle = InvalidHandle
            If rows.Count > 0 Then
                newHandle = rows.FindIndex(Function(r) r Is prevRow)
                If newHandle < 0 Then newHandle = If(prevHandle < 0, 0, Math.Min(prevHandle, rows.Count - 1))
            End If
            _focused = newHandle
            If GridControl IsNot Nothing Then GridControl.ShowRows(rows.Count, newHandle)
            If newHandle <> prevHandle OrElse GetRow(newHandle) IsNot prevRow Then
                ' The event data here holds only the new handle, whereas DevExpress's
                ' FocusedRowChangedEventArgs also carries PrevFocusedRowHandle.
                RaiseEvent FocusedRowChanged(Me, New FocusedRowChangedEventArgs(newHandle))
            End If
        End Sub

        Private Function SortRows(rows As List(Of Object)) As List(Of Object)
            Dim sorts = SortInfo.ToList()
            Dim keyed = rows.Select(Function(r, i) Tuple.Create(r, i, sorts.Select(Function(s) ReadField(r, s.Column.FieldName)).ToArray())).ToList()
            keyed.Sort(Function(a, b)
                           For k = 0 To sorts.Count - 1
                               Dim c = CompareValues(a.Item3(k), b.Item3(k))
                               If c <> 0 Then Return If(sorts(k).SortOrder = ColumnSortOrder.Descending, -c, c)
                           Next
                           Return a.Item2.CompareTo(b.Item2)
                       End Function)
            Return keyed.Select(Function(t) t.Item1).ToList()
        End Function

        ' Nothing sorts before any value.
        Private Shared Function CompareValues(a As Object, b As Object) As Integer
            If a Is Nothing OrElse b Is Nothing Then Return If(a Is Nothing, If(b Is Nothing, 0, -1), 1)
            If a.GetType() Is b.GetType() AndAlso TypeOf a Is IComparable Then Return DirectCast(a, IComparable).CompareTo(b)
            If TypeOf a IsNot String AndAlso TypeOf b IsNot String AndAlso TypeOf a Is IConvertible AndAlso TypeOf b Is IConvertible Then
                Try
                    Return Convert.ToDouble(a).CompareTo(Convert.ToDouble(b))
                Catch ex As Exception
                End Try
            End If
            Return String.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCulture)
        End Function

        Private Sub SetFocused(handle As Integer, moveGridFocus As Boolean)
            If handle = _focused Then Return
            _focused = handle
            If moveGridFocus AndAlso GridControl IsNot Nothing Then GridControl.ShowFocus(handle)
            RaiseEvent FocusedRowChanged(Me, New FocusedRowChangedEventArgs(handle))
        End Sub

        Friend Sub OnUserFocus(rowIndex As Integer)
            If rowIndex >= 0 AndAlso rowIndex < _rows.Count Then SetFocused(rowIndex, False)
        End Sub

        Friend Sub SetFindText(text As String)
            text = If(text, String.Empty).Trim()
            If text = _findText Then Return
            _findText = text
            UpdateRows()
        End Sub

        Friend Sub OnColumnsChanged()
            If IsInitializing OrElse GridControl Is Nothing Then Return
            GridControl.RebuildColumns()
            UpdateRows()
        End Sub

        Friend Sub OnSortChanged()
            If _sortLock > 0 OrElse IsInitializing Then Return
            UpdateRows()
            If GridControl IsNot Nothing Then GridControl.UpdateSortGlyphs()
        End Sub

        Protected Friend Overrides Sub OnGridControlChanged()
            OnColumnsChanged()
        End Sub

        Friend Sub RaisePopupMenuShowing(pt As Point)
            ' Only the point is passed here, whereas DevExpress's PopupMenuShowingEventArgs also
            ' gives the menu type and hit information.
            RaiseEvent PopupMenuShowing(Me, New PopupMenuShowingEventArgs(pt))
        End Sub

        Friend Sub RaiseDoubleClick()
            RaiseEvent DoubleClick(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class GridOptionsBehavior
        Public Property Editable As Boolean = True
        Public Property [ReadOnly] As Boolean
    End Class

    Public Class GridOptionsCustomization
        Public Property AllowGroup As Boolean = True
    End Class

    ''' <summary>AlwaysVisible shows the find box above the rows; FindNullPrompt is its hint text. The rest is kept for the designer.</summary>
    Public Class GridOptionsFind
        Public Property AlwaysVisible As Boolean
        Public Property FindMode As DevExpress.XtraEditors.FindMode
        Public Property FindNullPrompt As String = String.Empty
        Public Property ShowClearButton As Boolean = True
        Public Property ShowCloseButton As Boolean = True
        Public Property ShowFindButton As Boolean = True
        Public Property ShowSearchNavButtons As Boolean = True
    End Class

    Public Class GridOptionsSelection
        ''' <summary>
        ''' Never read here, so the whole current row is highlighted with no separate look for the
        ''' focused cell, whereas DevExpress by default draws the focused cell apart from the rest
        ''' of its row.
        ''' </summary>
        Public Property EnableAppearanceFocusedCell As Boolean = True
    End Class

    ''' <summary>ColumnAutoWidth stretches the columns over the width; ColumnHeaderAutoHeight wraps header text; EnableAppearanceEvenRow tints every other row.</summary>
    Public Class GridOptionsView
        Public Property ColumnAutoWidth As Boolean = True
        Public Property ColumnHeaderAutoHeight As DefaultBoolean = DefaultBoolean.Default
        Public Property EnableAppearanceEvenRow As Boolean
        ''' <summary>
        ''' ShowGroupPanel and AllowGroup are never read here, so no group panel appears and rows
        ''' are never grouped, whereas DevExpress shows the group panel by default and lets users
        ''' group rows by dragging column headers onto it.
        ''' </summary>
        Public Property ShowGroupPanel As Boolean = True
    End Class

    Public Class RowCellStyleEventArgs
        Inherits EventArgs

        Public ReadOnly Property RowHandle As Integer
        Public ReadOnly Property Column As GridColumn
        ''' <summary>Set BackColor / ForeColor / Font here to style the cell.</summary>
        Public ReadOnly Property Appearance As AppearanceObject

        Public Sub New(rowHandle As Integer, column As GridColumn, appearance As AppearanceObject)
            Me.RowHandle = rowHandle
            Me.Column = column
            Me.Appearance = appearance
        End Sub
    End Class

    Public Class PopupMenuShowingEventArgs
        Inherits EventArgs

        ''' <summary>Where the right click happened, in GridControl client coordinates.</summary>
        Public ReadOnly Property Point As Point

        Public Sub New(point As Point)
            Me.Point = point
        End Sub
    End Class

End Namespace
