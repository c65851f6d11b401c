' Stand-in for DevExpress WinForms (not served), built on Windows Forms: the editors' enumerations.
Namespace DevExpress.XtraEditors

    Public Enum LabelAutoSizeMode
        [Default]
        None
        Horizontal
        Vertical
    End Enum

    Public Enum FindMode
        [Default]
        Always
    End Enum

    Public Enum SplitFixedPanel
        None
        Panel1
    End Enum

End Namespace

Namespace DevExpress.XtraEditors.Controls

    ''' <summary>
    ''' DevExpress has more border styles than these three.
    ''' </summary>
    Public Enum BorderStyles
        [Default]
        NoBorder
        Simple
    End Enum

    Public Enum ButtonPredefines
        Combo
        Ellipsis
        Delete
    End Enum

    Public Enum PictureSizeMode
        Clip
        Zoom
    End Enum

    Public Enum TextEditStyles
        Standard
        HideTextEditor
    End Enum

End Namespace
