Imports System.IO
Imports System.Text
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors

Namespace Services

    ''' <summary>
    ''' AppIconKey ごとの SVG アイコンをリボン項目・ボタンに設定する。
    ''' アイコンの図案は同梱されていないため、どのキーも空白のプレースホルダー画像を返す。
    ''' </summary>
    Public NotInheritable Class SvgIconProvider

        ''' <summary>
        ''' Every key yields this same empty 32 by 32 canvas; GetIcon parses it afresh on each call,
        ''' so each caller receives a separate SvgImage object.
        ''' </summary>
        Private Const BlankSvg As String = "<svg xmlns=""http://www.w3.org/2000/svg"" width=""32"" height=""32"" viewBox=""0 0 32 32""></svg>"

        Private Sub New()
        End Sub

        Public Shared Function GetIcon(key As AppIconKey) As SvgImage
            Using stream As New MemoryStream(Encoding.UTF8.GetBytes(BlankSvg))
                Return SvgImage.FromStream(stream)
            End Using
        End Function

        Public Shared Sub ApplyToBarItem(item As BarItem, key As AppIconKey, size As Integer)
            ' A Nothing item is ignored; the size argument sets both sides of the drawn icon, so
            ' 16 gives a 16 by 16 image.
            If item Is Nothing Then Return
            item.ImageOptions.SvgImage = GetIcon(key)
            item.ImageOptions.SvgImageSize = New Size(size, size)
        End Sub

        Public Shared Sub ApplyToButton(button As SimpleButton, key As AppIconKey, size As Integer)
            ' Same rule as for bar items: a Nothing button is skipped and size is used for both
            ' width and height.
            If button Is Nothing Then Return
            button.ImageOptions.SvgImage = GetIcon(key)
            button.ImageOptions.SvgImageSize = New Size(size, size)
        End Sub

    End Class

End Namespace
