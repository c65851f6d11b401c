Partial Class MainForm
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Friend WithEvents toolTipControllerMain As DevExpress.Utils.ToolTipController
    Friend WithEvents ribbonMain As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents rpHome As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents rpgCapture As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents rpgIo As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents rpgPreview As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents rpgSettings As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents rpgHelp As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents ribbonStatusBar As DevExpress.XtraBars.Ribbon.RibbonStatusBar
    Friend WithEvents repoProgressBar As DevExpress.XtraEditors.Repository.RepositoryItemProgressBar
    Friend WithEvents bbiStart As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCompareOnly As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCancel As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiLoadSitemap As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiGenerateGallery As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenOutput As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiToggleZoom As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenCurrent As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenDiff As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiSettings As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiHelpOpenManual As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiHelpCheckLatest As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiHelpOpenDalrilin As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiHelpAbout As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents beiProgress As DevExpress.XtraBars.BarEditItem
    Friend WithEvents bsiStatus As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents bsiKpiTotal As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents bsiKpiDone As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents bsiKpiDiff As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents bsiKpiError As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents bbiDalrilinCredit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiShowDiffDetail As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenAfter As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenDiffMenu As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenBefore As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenUrlInBrowser As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenFolder As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiSaveImageAs As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCopyUrl As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCopyFilePath As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiRecaptureSelected As DevExpress.XtraBars.BarButtonItem
End Class
