' Stand-in for DevExpress WinForms (not served), built on Windows Forms: the sort direction of a grid column.
Namespace DevExpress.Data

    Public Enum ColumnSortOrder
        None
        Ascending
        Descending
    End Enum

End Namespace
