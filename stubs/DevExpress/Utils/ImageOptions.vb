' Stand-in for DevExpress WinForms (not served), built on Windows Forms: image settings kept as plain values.
Imports DevExpress.Utils.Svg

Namespace DevExpress.Utils

    Public Enum GroupElementLocation
        [Default]
        AfterText
    End Enum

    Public Enum SvgImageColorizationMode
        [Default]
    End Enum

    ''' <summary>Image settings of an item or a button; the stand-in does not draw SVG images.</summary>
    Public Class ImageOptions
        Public Property SvgImage As SvgImage
        Public Property SvgImageSize As Size
    End Class

End Namespace
