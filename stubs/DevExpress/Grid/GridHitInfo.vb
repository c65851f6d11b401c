' Stand-in for DevExpress WinForms (not served), built on Windows Forms: what lies under a point of the grid.
Namespace DevExpress.XtraGrid.Views.Grid.ViewInfo

    Public Class GridHitInfo
        ''' <summary>True when the point is over a data row.</summary>
        Public Property InRow As Boolean
        ''' <summary>True when the point is over a cell of a data row.</summary>
        Public Property InRowCell As Boolean
        ''' <summary>Handle (index among the shown rows) of the row under the point; an invalid handle otherwise.</summary>
        Public Property RowHandle As Integer = Global.DevExpress.XtraGrid.Views.Grid.GridView.InvalidHandle
        ''' <summary>Column under the point, or Nothing.</summary>
        Public Property Column As Global.DevExpress.XtraGrid.Columns.GridColumn
    End Class

End Namespace
