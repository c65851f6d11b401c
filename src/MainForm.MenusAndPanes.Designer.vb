Partial Class MainForm
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Friend WithEvents bbiRemoveSelectedRow As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiPrevOpenExternal As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiPrevSaveAs As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiPrevCopyImage As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiPrevOpenFolder As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiPrevToggleZoom As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiPrevResetZoom As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiPrevOpenUrl As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiUrlCut As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiUrlCopy As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiUrlPaste As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiUrlSelectAll As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiUrlNormalize As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiUrlClear As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents popupGridMenu As DevExpress.XtraBars.PopupMenu
    Friend WithEvents popupPreviewMenu As DevExpress.XtraBars.PopupMenu
    Friend WithEvents popupUrlMenu As DevExpress.XtraBars.PopupMenu
    Friend WithEvents splitMain As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents tblLeftPane As TableLayoutPanel
    Friend WithEvents grpUrlInput As DevExpress.XtraEditors.GroupControl
    Friend WithEvents txtUrls As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents grpDevices As DevExpress.XtraEditors.GroupControl
    Friend WithEvents tblDevices As TableLayoutPanel
    Friend WithEvents chkPc As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkTablet As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkSmartphone As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents grpBaseline As DevExpress.XtraEditors.GroupControl
    Friend WithEvents txtBaselineFolder As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents splitRight As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents tabFilter As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents tpFilterAll As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents tpFilterDiff As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents tpFilterPc As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents tpFilterTablet As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents tpFilterSmartphone As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents tpFilterError As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents gridResults As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvResults As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colStatusText As DevExpress.XtraGrid.Columns.GridColumn
End Class
