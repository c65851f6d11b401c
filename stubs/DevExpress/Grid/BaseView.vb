' Stand-in for DevExpress WinForms (not served), built on Windows Forms: the base of grid views and the event data they share.
Imports DevExpress.XtraGrid.Columns

Namespace DevExpress.XtraGrid.Views.Base

    ''' <summary>A view that a GridControl shows its data through.</summary>
    Public MustInherit Class BaseView
        Inherits Component
        Implements ISupportInitialize

        Private _gridControl As GridControl

        Public Property Name As String = String.Empty

        ''' <summary>True between BeginInit and EndInit (designer code).</summary>
        Protected Friend ReadOnly Property IsInitializing As Boolean
            Get
                Return _initCount > 0
            End Get
        End Property
        Private _initCount As Integer

        Public Property GridControl As GridControl
            Get
                Return _gridControl
            End Get
            Set(value As GridControl)
                If _gridControl Is value Then Return
                _gridControl = value
                If value IsNot Nothing AndAlso value.MainView Is Nothing Then value.MainView = Me
                OnGridControlChanged()
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initCount += 1
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If _initCount > 0 Then _initCount -= 1
            If _initCount = 0 Then OnGridControlChanged()
        End Sub

        ''' <summary>Called when the view is attached to a control, when its data source changes and after EndInit.</summary>
        Protected Friend MustOverride Sub OnGridControlChanged()
    End Class

    ''' <summary>Lets a handler replace the text a cell shows.</summary>
    Public Class CustomColumnDisplayTextEventArgs
        Inherits EventArgs

        Public ReadOnly Property Column As GridColumn
        Public ReadOnly Property Value As Object
        Public Property DisplayText As String

        Public Sub New(column As GridColumn, value As Object, displayText As String)
            Me.Column = column
            Me.Value = value
            Me.DisplayText = displayText
        End Sub
    End Class

    Public Class FocusedRowChangedEventArgs
        Inherits EventArgs

        Public ReadOnly Property FocusedRowHandle As Integer

        Public Sub New(focusedRowHandle As Integer)
            Me.FocusedRowHandle = focusedRowHandle
        End Sub
    End Class

End Namespace
