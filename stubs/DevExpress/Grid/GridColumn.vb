' Stand-in for DevExpress WinForms (not served), built on Windows Forms: grid columns and their sort settings.
Imports System.Collections.ObjectModel
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Grid

Namespace DevExpress.XtraGrid.Columns

    ''' <summary>A column of a GridView: shows the row object's property named FieldName.</summary>
    Public Class GridColumn
        Private _caption As String = String.Empty
        Private _visible As Boolean
        Private _visibleIndex As Integer = -1
        Private _width As Integer = 75
        Private _sortOrder As ColumnSortOrder = ColumnSortOrder.None

        Public Property Name As String = String.Empty
        Public Property FieldName As String = String.Empty
        Public ReadOnly Property AppearanceCell As New AppearanceObject()

        ''' <summary>The view the column belongs to (set when it is added to GridView.Columns).</summary>
        Friend Property View As GridView

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = If(value, String.Empty)
                Changed()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value
                If value AndAlso _visibleIndex < 0 Then
                    _visibleIndex = If(View Is Nothing, 0, Enumerable.Count(View.Columns, Function(c) c IsNot Me AndAlso c.Visible))
                ElseIf Not value Then
                    _visibleIndex = -1
                End If
                Changed()
            End Set
        End Property

        Public Property VisibleIndex As Integer
            Get
                Return _visibleIndex
            End Get
            Set(value As Integer)
                _visibleIndex = If(value < 0, -1, value)
                _visible = value >= 0
                Changed()
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(value As Integer)
                _width = Math.Max(1, value)
                Changed()
            End Set
        End Property

        Public Property SortOrder As ColumnSortOrder
            Get
                If View Is Nothing Then Return _sortOrder
                Dim info = View.SortInfo.FirstOrDefault(Function(s) s.Column Is Me)
                Return If(info Is Nothing, ColumnSortOrder.None, info.SortOrder)
            End Get
            Set(value As ColumnSortOrder)
                _sortOrder = value
                If View IsNot Nothing Then View.SortInfo.SetOrder(Me, value)
            End Set
        End Property

        ''' <summary>Sort order given before the column joined a view.</summary>
        Friend ReadOnly Property PendingSortOrder As ColumnSortOrder
            Get
                Return _sortOrder
            End Get
        End Property

        Private Sub Changed()
            If View IsNot Nothing Then View.OnColumnsChanged()
        End Sub
    End Class

    Public Class GridColumnCollection
        Inherits Collection(Of GridColumn)

        Private ReadOnly _view As GridView

        Friend Sub New(view As GridView)
            _view = view
        End Sub

        Public Sub AddRange(columns As GridColumn())
            For Each c In columns
                Add(c)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As GridColumn)
            MyBase.InsertItem(index, item)
            item.View = _view
            If item.PendingSortOrder <> ColumnSortOrder.None Then _view.SortInfo.SetOrder(item, item.PendingSortOrder)
            _view.OnColumnsChanged()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Dim item = Me(index)
            _view.SortInfo.SetOrder(item, ColumnSortOrder.None)
            item.View = Nothing
            MyBase.RemoveItem(index)
            _view.OnColumnsChanged()
        End Sub
    End Class

    ''' <summary>One entry of a view's sort list: a column and its direction.</summary>
    Public Class GridColumnSortInfo
        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property SortOrder As ColumnSortOrder

        Public Sub New(column As GridColumn, sortOrder As ColumnSortOrder)
            Me.Column = column
            Me.SortOrder = sortOrder
        End Sub
    End Class

    ''' <summary>The sort list of a view, first entry sorted first. A column appears at most once.</summary>
    Public Class GridColumnSortInfoCollection
        Inherits Collection(Of GridColumnSortInfo)

        Private ReadOnly _view As GridView

        Friend Sub New(view As GridView)
            _view = view
        End Sub

        Public Sub AddRange(infos As GridColumnSortInfo())
            For Each i In infos
                Add(i)
            Next
        End Sub

        Friend Sub SetOrder(column As GridColumn, order As ColumnSortOrder)
            Dim existing = Me.FirstOrDefault(Function(s) s.Column Is column)
            If existing IsNot Nothing AndAlso existing.SortOrder = order Then Return
            If existing Is Nothing AndAlso order = ColumnSortOrder.None Then Return
            If existing IsNot Nothing Then MyBase.RemoveItem(IndexOf(existing))
            If order <> ColumnSortOrder.None Then MyBase.InsertItem(Count, New GridColumnSortInfo(column, order))
            _view.OnSortChanged()
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As GridColumnSortInfo)
            Dim existing = Me.FirstOrDefault(Function(s) s.Column Is item.Column)
            If existing IsNot Nothing Then
                Dim at = IndexOf(existing)
                MyBase.RemoveItem(at)
                If at < index Then index -= 1
            End If
            If item.SortOrder <> ColumnSortOrder.None Then MyBase.InsertItem(index, item)
            _view.OnSortChanged()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            _view.OnSortChanged()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            _view.OnSortChanged()
        End Sub
    End Class

End Namespace
