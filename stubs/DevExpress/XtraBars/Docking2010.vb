' Stand-in for DevExpress WinForms (not served), built on Windows Forms: button style and click arguments of header buttons.
Imports DevExpress.XtraEditors.ButtonPanel

Namespace DevExpress.XtraBars.Docking2010

    Public Enum ButtonStyle
        PushButton
    End Enum

    Public Class BaseButtonEventArgs
        Inherits EventArgs

        Friend Sub New(button As IBaseButton)
            Me.Button = button
        End Sub

        Public ReadOnly Property Button As IBaseButton
    End Class

End Namespace
