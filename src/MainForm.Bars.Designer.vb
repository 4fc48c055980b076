Imports DevExpress.XtraEditors.Repository

Partial Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents toolTipControllerMain As DevExpress.Utils.ToolTipController
    Friend WithEvents barManagerMain As DevExpress.XtraBars.BarManager
    Friend WithEvents barMainMenu As DevExpress.XtraBars.Bar
    Friend WithEvents barManageToolBar As DevExpress.XtraBars.Bar
    Friend WithEvents barActionToolBar As DevExpress.XtraBars.Bar
    Friend WithEvents barStatusBar As DevExpress.XtraBars.Bar
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents bsiFile As DevExpress.XtraBars.BarSubItem
    Friend WithEvents bbiFileOpen As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiBrowseOutput As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenOutputFolder As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiPlayOutputVideo As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenPosterImage As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiExit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bsiConvert As DevExpress.XtraBars.BarSubItem
    Friend WithEvents bbiStartConvert As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCancelConvert As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCopyHtml As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiRefreshPreview As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenSettings As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiShowLog As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiResetSettings As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiClearSource As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bsiTools As DevExpress.XtraBars.BarSubItem
    Friend WithEvents bbiEngineSetup As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bsiHelp As DevExpress.XtraBars.BarSubItem
    Friend WithEvents bbiOnlineManual As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiCheckUpdate As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiOpenOfficialSite As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiAbout As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiToolbarLog As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiToolbarSettings As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiToolbarOnlineManual As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bbiToolbarCheckUpdate As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents bsiStatusMessage As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents beiStatusProgress As DevExpress.XtraBars.BarEditItem
    Friend WithEvents riStatusProgress As RepositoryItemProgressBar
    Friend WithEvents bbiStatusCredit As DevExpress.XtraBars.BarButtonItem
End Class
