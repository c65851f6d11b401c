' Stand-in for DevExpress WinForms (not served), built on Windows Forms: the ribbon form, pages, groups and ribbon settings.
Imports DevExpress.XtraEditors

Namespace DevExpress.XtraBars.Ribbon

    Public Enum RibbonControlStyle
        [Default]
        Office365
    End Enum

    Public Enum ShowPageHeadersMode
        [Default]
        ShowOnMultiplePages
    End Enum

    Public Enum RibbonQuickAccessToolbarLocation
        [Default]
        Hidden
    End Enum

    Public Enum RibbonPageGroupAlignment
        Near
        Far
    End Enum

    Public Enum RibbonItemStyles
        [Default]
        Large
        SmallWithText
    End Enum

    ''' <summary>An XtraForm that hosts a RibbonControl (docked top) and a RibbonStatusBar (docked bottom).</summary>
    Public Class RibbonForm
        Inherits XtraForm

        Public Property Ribbon As RibbonControl
        Public Property StatusBar As RibbonStatusBar
    End Class

    Public Class RibbonPage
        Public Property Name As String
        Public Property Text As String
        Public ReadOnly Property Groups As New List(Of RibbonPageGroup)()
    End Class

    Public Class RibbonPageGroup
        Public Property Name As String
        Public Property Text As String
        Public Property Alignment As RibbonPageGroupAlignment
        Public Property AllowMinimize As Boolean = True
        Public Property ShowCaptionButton As Boolean = True
        Public ReadOnly Property ItemLinks As New BarItemLinkCollection()
    End Class

End Namespace
