Partial Class frmReadingData
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    Public WithEvents cmdScan As System.Windows.Forms.Button
	Public WithEvents PBarFileStatus As System.Windows.Forms.ProgressBar
	Public WithEvents lblServer As System.Windows.Forms.Label
	Public WithEvents lblArchivePathHrs As System.Windows.Forms.Label
	Public WithEvents lblDisplayHr As System.Windows.Forms.Label
	Public WithEvents lblNoCSVFile As System.Windows.Forms.Label
	Public WithEvents lblFileStatus As System.Windows.Forms.Label
	Public WithEvents lblFileName As System.Windows.Forms.Label
	Public WithEvents FraScan As System.Windows.Forms.GroupBox
	Public WithEvents grdFileStatus_0 As AxiGrid210_75B4A91C.AxiGrid
	Public WithEvents _SSTFileStatus_TabPage0 As System.Windows.Forms.TabPage
	Public WithEvents SSTFileStatus As System.Windows.Forms.TabControl
	Public WithEvents tmrBlink As System.Windows.Forms.Timer
	Public WithEvents FraGrid As System.Windows.Forms.GroupBox
	Public WithEvents grdFileStatus As AxiGridArray
    Public WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
#End Region 
End Class
