' Stand-in for DevExpress WinForms (not served), built on Windows Forms: the skinned form and message box as a plain Form and MessageBox.
Namespace DevExpress.XtraEditors

    ''' <summary>Arguments of XtraForm.DpiChanged (Mono's WinForms has no DpiChangedEventArgs).</summary>
    Public Class XtraFormDpiChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class XtraForm
        Inherits Form

        ''' <summary>Raised when the form moves to a monitor of another DPI; Mono never reports that, so it does not fire.</summary>
        Public Shadows Event DpiChanged As EventHandler(Of XtraFormDpiChangedEventArgs)

        ''' <summary>The DPI of the screen the form is on (Mono's WinForms has no Control.DeviceDpi).</summary>
        Public Shadows ReadOnly Property DeviceDpi As Integer
            Get
                Try
                    ' The screen's graphics until the form has a window, so that asking does not create one.
                    Using g = If(IsHandleCreated, CreateGraphics(), Graphics.FromHwnd(IntPtr.Zero))
                        If g.DpiX > 0 Then Return CInt(Math.Round(g.DpiX))
                    End Using
                Catch ex As Exception
                End Try
                Return 96
            End Get
        End Property
    End Class

    Public NotInheritable Class XtraMessageBox
        Private Sub New()
        End Sub

        Public Shared Function Show(owner As IWin32Window, text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            Return MessageBox.Show(owner, text, caption, buttons, icon)
        End Function

        Public Shared Function Show(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            Return MessageBox.Show(text, caption, buttons, icon)
        End Function
    End Class

    ''' <summary>Application-wide settings; the stand-in keeps them as values.</summary>
    Public NotInheritable Class WindowsFormsSettings
        Private Sub New()
        End Sub

        Public Shared Property DefaultFont As Font
        Public Shared Property CompactUIMode As DevExpress.Utils.DefaultBoolean

        Public Shared Sub SetDPIAware()
        End Sub
    End Class

End Namespace
