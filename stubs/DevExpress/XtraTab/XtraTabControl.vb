' Stand-in for DevExpress WinForms (not served), built on Windows Forms: tab control and pages on TabControl and TabPage.
Namespace DevExpress.XtraTab

    Public Class XtraTabPage
        Inherits TabPage
    End Class

    ''' <summary>
    ''' Carries only the new page. DevExpress's TabPageChangedEventArgs also gives the previous one
    ''' as PrevPage.
    ''' </summary>
    Public Class TabPageChangedEventArgs
        Inherits EventArgs

        Friend Sub New(page As XtraTabPage)
            Me.Page = page
        End Sub

        Public ReadOnly Property Page As XtraTabPage
    End Class

    Public Class XtraTabControl
        Inherits TabControl
        Implements ISupportInitialize

        Private _current As XtraTabPage
        Private _pending As XtraTabPage

        Public Event SelectedPageChanged As EventHandler(Of TabPageChangedEventArgs)

        ''' <summary>The selected page; a page not yet added is selected once it is added.</summary>
        Public Property SelectedTabPage As XtraTabPage
            Get
                Return TryCast(SelectedTab, XtraTabPage)
            End Get
            Set(value As XtraTabPage)
                If value IsNot Nothing AndAlso Not TabPages.Contains(value) Then
                    _pending = value
                Else
                    SelectedTab = value
                End If
            End Set
        End Property

        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            If e.Control Is _pending Then
                _pending = Nothing
                SelectedTab = DirectCast(e.Control, TabPage)
            End If
            NotifySelection()
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            NotifySelection()
        End Sub

        Private Sub NotifySelection()
            Dim page = SelectedTabPage
            If page Is _current Then Return
            _current = page
            RaiseEvent SelectedPageChanged(Me, New TabPageChangedEventArgs(page))
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
