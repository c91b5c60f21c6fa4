Partial Class frmVIS
    Inherits System.Windows.Forms.Form
#Region "Private Sub InitializeComponent()"
#Region "Designer Accessible Variables...do not delete"
    Friend WithEvents pbPalette As System.Windows.Forms.PictureBox
    Friend WithEvents codOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents csdSave As System.Windows.Forms.SaveFileDialog
    Friend WithEvents mnuSave As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSaveAs As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOpen As System.Windows.Forms.MenuItem
    Friend WithEvents tbbSelect As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbPan As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbLineElements As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuView As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoomIn As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoomOut As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoomNormal As System.Windows.Forms.MenuItem
    Friend WithEvents cppdPreview As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents cpdPrint As System.Windows.Forms.PrintDialog
    Friend WithEvents mnuPrintLayout As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPrintProperties As System.Windows.Forms.MenuItem
    Friend WithEvents pdLayout As System.Drawing.Printing.PrintDocument
    Friend WithEvents pdProperties As System.Drawing.Printing.PrintDocument
    Friend WithEvents tbbRectLineElements As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnuSelectAll As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelpContents As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelpSep As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSepView As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOptions As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSepEdit2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSelectLikeCurrent As System.Windows.Forms.MenuItem
    Friend WithEvents mnuModelList As System.Windows.Forms.MenuItem
    Friend WithEvents pnlValidateTitle As System.Windows.Forms.Panel
    Friend WithEvents pnlValidateMain As System.Windows.Forms.Panel
    Friend WithEvents lstValidate As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pnlValidate As System.Windows.Forms.Panel
    Friend WithEvents cmdHideValidate As System.Windows.Forms.Button
    Friend WithEvents mnuSep2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSep As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSep1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuImport As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExport As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRefresh As System.Windows.Forms.MenuItem
    Friend WithEvents tbbTopSep4 As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbbBgimg As System.Windows.Forms.ToolBarButton
    Friend WithEvents mnu_backgnd As System.Windows.Forms.MenuItem
    Friend WithEvents munitem_manageimages As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCut As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCopy As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPaste As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExportLegacy As System.Windows.Forms.MenuItem
    Friend WithEvents pgProperties As OpenPGrid.OpenPGrid
    Friend WithEvents spnlMain As System.Windows.Forms.SplitContainer
    Friend WithEvents spnlValidate As System.Windows.Forms.SplitContainer
    Friend WithEvents spnlToolbox As System.Windows.Forms.SplitContainer
    Friend WithEvents mnuExportImage As System.Windows.Forms.MenuItem
#End Region
#End Region
End Class
