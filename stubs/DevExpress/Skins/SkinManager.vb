' Stand-in for DevExpress WinForms (not served), built on Windows Forms: forms keep the plain WinForms look.
Namespace DevExpress.Skins

    Public Class SkinManager
        Public Shared Sub EnableFormSkins()
        End Sub

        Public Shared Sub EnableMdiFormSkins()
        End Sub
    End Class

End Namespace
