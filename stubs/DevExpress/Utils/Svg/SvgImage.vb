' Stand-in for DevExpress WinForms (not served), built on Windows Forms: an SVG document kept as text.
Imports System.IO

Namespace DevExpress.Utils.Svg

    Public Class SvgImage
        Friend ReadOnly Property Xml As String

        Private Sub New(xml As String)
            Me.Xml = xml
        End Sub

        Public Shared Function FromStream(stream As Stream) As SvgImage
            Using reader As New StreamReader(stream)
                Return New SvgImage(reader.ReadToEnd())
            End Using
        End Function
    End Class

End Namespace
