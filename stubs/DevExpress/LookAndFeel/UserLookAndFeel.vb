' Stand-in for DevExpress WinForms (not served), built on Windows Forms: skins are not drawn, so choosing one changes nothing.
Namespace DevExpress.LookAndFeel

    Public Class UserLookAndFeel
        Public Shared ReadOnly Property [Default] As New UserLookAndFeel()

        Public Sub SetSkinStyle(skinName As String)
        End Sub
    End Class

End Namespace
