Partial Class frmReadingData
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
      Me.components = New System.ComponentModel.Container
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReadingData))
      Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
      Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer
      Me.shpGreen = New Microsoft.VisualBasic.PowerPacks.RectangleShape
      Me.shpYellow = New Microsoft.VisualBasic.PowerPacks.RectangleShape
      Me.shpRed = New Microsoft.VisualBasic.PowerPacks.RectangleShape
      Me.tmrToFillGrid = New System.Windows.Forms.Timer(Me.components)
      Me.fraLegend = New System.Windows.Forms.GroupBox
      Me.btnStopBuzzer = New System.Windows.Forms.Button
      Me.ChkBuzzer = New System.Windows.Forms.CheckBox
      Me.cmdFurnaceStop = New System.Windows.Forms.Button
      Me.lblWithinControl = New System.Windows.Forms.Label
      Me.lblOutOfControl = New System.Windows.Forms.Label
      Me.lblOutOfSpec = New System.Windows.Forms.Label
      Me.FLstCSV = New Microsoft.VisualBasic.Compatibility.VB6.FileListBox
      Me.tmrSFrequency = New System.Windows.Forms.Timer(Me.components)
      Me.FraScan = New System.Windows.Forms.GroupBox
      Me.txtArchPath = New System.Windows.Forms.TextBox
      Me.txtDisplayHr = New System.Windows.Forms.TextBox
      Me.cmdClose = New System.Windows.Forms.Button
      Me.cmdScan = New System.Windows.Forms.Button
      Me.PBarFileStatus = New System.Windows.Forms.ProgressBar
      Me.lblServer = New System.Windows.Forms.Label
      Me.lblArchivePathHrs = New System.Windows.Forms.Label
      Me.lblDisplayHr = New System.Windows.Forms.Label
      Me.lblNoCSVFile = New System.Windows.Forms.Label
      Me.lblFileStatus = New System.Windows.Forms.Label
      Me.lblFileName = New System.Windows.Forms.Label
      Me.FraGrid = New System.Windows.Forms.GroupBox
      Me.SSTFileStatus = New System.Windows.Forms.TabControl
      Me._SSTFileStatus_TabPage0 = New System.Windows.Forms.TabPage
      Me.grdFileStatus_0 = New AxiGrid210_75B4A91C.AxiGrid
      Me.grdReadings = New AxiGrid210_75B4A91C.AxiGrid
      Me.tmrBlink = New System.Windows.Forms.Timer(Me.components)
      Me.fraLegend.SuspendLayout()
      Me.FraScan.SuspendLayout()
      Me.FraGrid.SuspendLayout()
      Me.SSTFileStatus.SuspendLayout()
      Me._SSTFileStatus_TabPage0.SuspendLayout()
      CType(Me.grdFileStatus_0, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.grdReadings, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.SuspendLayout()
      '
      'ShapeContainer1
      '
      Me.ShapeContainer1.Location = New System.Drawing.Point(0, 13)
      Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
      Me.ShapeContainer1.Name = "ShapeContainer1"
      Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.shpGreen, Me.shpYellow, Me.shpRed})
      Me.ShapeContainer1.Size = New System.Drawing.Size(993, 42)
      Me.ShapeContainer1.TabIndex = 22
      Me.ShapeContainer1.TabStop = False
      '
      'shpGreen
      '
      Me.shpGreen.BackColor = System.Drawing.SystemColors.Window
      Me.shpGreen.BorderColor = System.Drawing.SystemColors.WindowText
      Me.shpGreen.FillColor = System.Drawing.Color.Green
      Me.shpGreen.FillStyle = Microsoft.VisualBasic.PowerPacks.FillStyle.Solid
      Me.shpGreen.Location = New System.Drawing.Point(22, 2)
      Me.shpGreen.Name = "shpGreen"
      Me.shpGreen.Size = New System.Drawing.Size(25, 17)
      '
      'shpYellow
      '
      Me.shpYellow.BackColor = System.Drawing.SystemColors.Window
      Me.shpYellow.BorderColor = System.Drawing.SystemColors.WindowText
      Me.shpYellow.FillColor = System.Drawing.Color.Yellow
      Me.shpYellow.FillStyle = Microsoft.VisualBasic.PowerPacks.FillStyle.Solid
      Me.shpYellow.Location = New System.Drawing.Point(256, 3)
      Me.shpYellow.Name = "shpYellow"
      Me.shpYellow.Size = New System.Drawing.Size(25, 17)
      '
      'shpRed
      '
      Me.shpRed.BackColor = System.Drawing.SystemColors.Window
      Me.shpRed.BorderColor = System.Drawing.SystemColors.WindowText
      Me.shpRed.FillColor = System.Drawing.Color.Red
      Me.shpRed.FillStyle = Microsoft.VisualBasic.PowerPacks.FillStyle.Solid
      Me.shpRed.Location = New System.Drawing.Point(498, 5)
      Me.shpRed.Name = "shpRed"
      Me.shpRed.Size = New System.Drawing.Size(25, 17)
      '
      'tmrToFillGrid
      '
      Me.tmrToFillGrid.Interval = 500
      '
      'fraLegend
      '
      Me.fraLegend.BackColor = System.Drawing.SystemColors.Control
      Me.fraLegend.Controls.Add(Me.btnStopBuzzer)
      Me.fraLegend.Controls.Add(Me.ChkBuzzer)
      Me.fraLegend.Controls.Add(Me.cmdFurnaceStop)
      Me.fraLegend.Controls.Add(Me.lblWithinControl)
      Me.fraLegend.Controls.Add(Me.lblOutOfControl)
      Me.fraLegend.Controls.Add(Me.lblOutOfSpec)
      Me.fraLegend.Controls.Add(Me.ShapeContainer1)
      Me.fraLegend.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.fraLegend.ForeColor = System.Drawing.SystemColors.ControlText
      Me.fraLegend.Location = New System.Drawing.Point(5, 476)
      Me.fraLegend.Name = "fraLegend"
      Me.fraLegend.Padding = New System.Windows.Forms.Padding(0)
      Me.fraLegend.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.fraLegend.Size = New System.Drawing.Size(993, 55)
      Me.fraLegend.TabIndex = 8
      Me.fraLegend.TabStop = False
      '
      'btnStopBuzzer
      '
      Me.btnStopBuzzer.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.btnStopBuzzer.Location = New System.Drawing.Point(752, 16)
      Me.btnStopBuzzer.Name = "btnStopBuzzer"
      Me.btnStopBuzzer.Size = New System.Drawing.Size(94, 29)
      Me.btnStopBuzzer.TabIndex = 24
      Me.btnStopBuzzer.Text = "Stop [F12]"
      Me.btnStopBuzzer.UseVisualStyleBackColor = True
      '
      'ChkBuzzer
      '
      Me.ChkBuzzer.AutoSize = True
      Me.ChkBuzzer.Checked = True
      Me.ChkBuzzer.CheckState = System.Windows.Forms.CheckState.Checked
      Me.ChkBuzzer.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.ChkBuzzer.Location = New System.Drawing.Point(684, 22)
      Me.ChkBuzzer.Name = "ChkBuzzer"
      Me.ChkBuzzer.Size = New System.Drawing.Size(62, 19)
      Me.ChkBuzzer.TabIndex = 23
      Me.ChkBuzzer.Text = "Buzzer"
      Me.ChkBuzzer.UseVisualStyleBackColor = True
      '
      'cmdFurnaceStop
      '
      Me.cmdFurnaceStop.BackColor = System.Drawing.SystemColors.Control
      Me.cmdFurnaceStop.Cursor = System.Windows.Forms.Cursors.Default
      Me.cmdFurnaceStop.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.cmdFurnaceStop.ForeColor = System.Drawing.SystemColors.ControlText
      Me.cmdFurnaceStop.Location = New System.Drawing.Point(892, 16)
      Me.cmdFurnaceStop.Name = "cmdFurnaceStop"
      Me.cmdFurnaceStop.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.cmdFurnaceStop.Size = New System.Drawing.Size(94, 29)
      Me.cmdFurnaceStop.TabIndex = 21
      Me.cmdFurnaceStop.Text = "Stop Furnace"
      Me.cmdFurnaceStop.UseVisualStyleBackColor = False
      Me.cmdFurnaceStop.Visible = False
      '
      'lblWithinControl
      '
      Me.lblWithinControl.AutoSize = True
      Me.lblWithinControl.BackColor = System.Drawing.SystemColors.Control
      Me.lblWithinControl.Cursor = System.Windows.Forms.Cursors.Default
      Me.lblWithinControl.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.lblWithinControl.ForeColor = System.Drawing.Color.Black
      Me.lblWithinControl.Location = New System.Drawing.Point(52, 17)
      Me.lblWithinControl.Name = "lblWithinControl"
      Me.lblWithinControl.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.lblWithinControl.Size = New System.Drawing.Size(126, 16)
      Me.lblWithinControl.TabIndex = 11
      Me.lblWithinControl.Text = " Within Control Limit"
      '
      'lblOutOfControl
      '
      Me.lblOutOfControl.AutoSize = True
      Me.lblOutOfControl.BackColor = System.Drawing.SystemColors.Control
      Me.lblOutOfControl.Cursor = System.Windows.Forms.Cursors.Default
      Me.lblOutOfControl.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.lblOutOfControl.ForeColor = System.Drawing.Color.Black
      Me.lblOutOfControl.Location = New System.Drawing.Point(286, 18)
      Me.lblOutOfControl.Name = "lblOutOfControl"
      Me.lblOutOfControl.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.lblOutOfControl.Size = New System.Drawing.Size(127, 16)
      Me.lblOutOfControl.TabIndex = 10
      Me.lblOutOfControl.Text = " Out Of Control Limit"
      '
      'lblOutOfSpec
      '
      Me.lblOutOfSpec.AutoSize = True
      Me.lblOutOfSpec.BackColor = System.Drawing.SystemColors.Control
      Me.lblOutOfSpec.Cursor = System.Windows.Forms.Cursors.Default
      Me.lblOutOfSpec.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.lblOutOfSpec.ForeColor = System.Drawing.Color.Black
      Me.lblOutOfSpec.Location = New System.Drawing.Point(530, 20)
      Me.lblOutOfSpec.Name = "lblOutOfSpec"
      Me.lblOutOfSpec.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.lblOutOfSpec.Size = New System.Drawing.Size(128, 16)
      Me.lblOutOfSpec.TabIndex = 9
      Me.lblOutOfSpec.Text = " Out Of Specification"
      '
      'FLstCSV
      '
      Me.FLstCSV.BackColor = System.Drawing.SystemColors.Window
      Me.FLstCSV.Cursor = System.Windows.Forms.Cursors.Default
      Me.FLstCSV.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.FLstCSV.ForeColor = System.Drawing.SystemColors.WindowText
      Me.FLstCSV.FormattingEnabled = True
      Me.FLstCSV.Location = New System.Drawing.Point(18, 98)
      Me.FLstCSV.Name = "FLstCSV"
      Me.FLstCSV.Pattern = "*.*"
      Me.FLstCSV.Size = New System.Drawing.Size(81, 32)
      Me.FLstCSV.TabIndex = 7
      '
      'tmrSFrequency
      '
      Me.tmrSFrequency.Interval = 3500
      '
      'FraScan
      '
      Me.FraScan.BackColor = System.Drawing.SystemColors.Control
      Me.FraScan.Controls.Add(Me.txtArchPath)
      Me.FraScan.Controls.Add(Me.txtDisplayHr)
      Me.FraScan.Controls.Add(Me.cmdClose)
      Me.FraScan.Controls.Add(Me.cmdScan)
      Me.FraScan.Controls.Add(Me.PBarFileStatus)
      Me.FraScan.Controls.Add(Me.lblServer)
      Me.FraScan.Controls.Add(Me.lblArchivePathHrs)
      Me.FraScan.Controls.Add(Me.lblDisplayHr)
      Me.FraScan.Controls.Add(Me.lblNoCSVFile)
      Me.FraScan.Controls.Add(Me.lblFileStatus)
      Me.FraScan.Controls.Add(Me.lblFileName)
      Me.FraScan.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.FraScan.ForeColor = System.Drawing.SystemColors.ControlText
      Me.FraScan.Location = New System.Drawing.Point(5, 0)
      Me.FraScan.Name = "FraScan"
      Me.FraScan.Padding = New System.Windows.Forms.Padding(0)
      Me.FraScan.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.FraScan.Size = New System.Drawing.Size(995, 55)
      Me.FraScan.TabIndex = 2
      Me.FraScan.TabStop = False
      '
      'txtArchPath
      '
      Me.txtArchPath.AcceptsReturn = True
      Me.txtArchPath.BackColor = System.Drawing.SystemColors.Window
      Me.txtArchPath.Cursor = System.Windows.Forms.Cursors.IBeam
      Me.txtArchPath.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.txtArchPath.ForeColor = System.Drawing.SystemColors.WindowText
      Me.txtArchPath.Location = New System.Drawing.Point(964, 10)
      Me.txtArchPath.MaxLength = 0
      Me.txtArchPath.Name = "txtArchPath"
      Me.txtArchPath.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.txtArchPath.Size = New System.Drawing.Size(23, 20)
      Me.txtArchPath.TabIndex = 19
      '
      'txtDisplayHr
      '
      Me.txtDisplayHr.AcceptsReturn = True
      Me.txtDisplayHr.BackColor = System.Drawing.SystemColors.Window
      Me.txtDisplayHr.Cursor = System.Windows.Forms.Cursors.IBeam
      Me.txtDisplayHr.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.txtDisplayHr.ForeColor = System.Drawing.SystemColors.WindowText
      Me.txtDisplayHr.Location = New System.Drawing.Point(444, 28)
      Me.txtDisplayHr.MaxLength = 0
      Me.txtDisplayHr.Name = "txtDisplayHr"
      Me.txtDisplayHr.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.txtDisplayHr.Size = New System.Drawing.Size(25, 20)
      Me.txtDisplayHr.TabIndex = 17
      '
      'cmdClose
      '
      Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
      Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
      Me.cmdClose.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
      Me.cmdClose.Location = New System.Drawing.Point(140, 14)
      Me.cmdClose.Name = "cmdClose"
      Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.cmdClose.Size = New System.Drawing.Size(69, 29)
      Me.cmdClose.TabIndex = 13
      Me.cmdClose.Text = "Close"
      Me.cmdClose.UseVisualStyleBackColor = False
      '
      'cmdScan
      '
      Me.cmdScan.BackColor = System.Drawing.SystemColors.Control
      Me.cmdScan.Cursor = System.Windows.Forms.Cursors.Default
      Me.cmdScan.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.cmdScan.ForeColor = System.Drawing.SystemColors.ControlText
      Me.cmdScan.Location = New System.Drawing.Point(14, 14)
      Me.cmdScan.Name = "cmdScan"
      Me.cmdScan.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.cmdScan.Size = New System.Drawing.Size(113, 29)
      Me.cmdScan.TabIndex = 12
      Me.cmdScan.Text = "Scan CSV File"
      Me.cmdScan.UseVisualStyleBackColor = False
      '
      'PBarFileStatus
      '
      Me.PBarFileStatus.Location = New System.Drawing.Point(542, 28)
      Me.PBarFileStatus.Name = "PBarFileStatus"
      Me.PBarFileStatus.Size = New System.Drawing.Size(155, 19)
      Me.PBarFileStatus.Style = System.Windows.Forms.ProgressBarStyle.Continuous
      Me.PBarFileStatus.TabIndex = 5
      Me.PBarFileStatus.Visible = False
      '
      'lblServer
      '
      Me.lblServer.AutoSize = True
      Me.lblServer.BackColor = System.Drawing.SystemColors.Control
      Me.lblServer.Cursor = System.Windows.Forms.Cursors.Default
      Me.lblServer.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.lblServer.ForeColor = System.Drawing.SystemColors.ControlText
      Me.lblServer.Location = New System.Drawing.Point(978, 34)
      Me.lblServer.Name = "lblServer"
      Me.lblServer.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.lblServer.Size = New System.Drawing.Size(0, 14)
      Me.lblServer.TabIndex = 20
      Me.lblServer.TextAlign = System.Drawing.ContentAlignment.TopRight
      '
      'lblArchivePathHrs
      '
      Me.lblArchivePathHrs.BackColor = System.Drawing.SystemColors.Control
      Me.lblArchivePathHrs.Cursor = System.Windows.Forms.Cursors.Default
      Me.lblArchivePathHrs.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.lblArchivePathHrs.ForeColor = System.Drawing.SystemColors.ControlText
      Me.lblArchivePathHrs.Location = New System.Drawing.Point(734, 14)
      Me.lblArchivePathHrs.Name = "lblArchivePathHrs"
      Me.lblArchivePathHrs.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.lblArchivePathHrs.Size = New System.Drawing.Size(223, 13)
      Me.lblArchivePathHrs.TabIndex = 18
      Me.lblArchivePathHrs.Text = "Read data reduced from Current Time (In Min.)"
      Me.lblArchivePathHrs.TextAlign = System.Drawing.ContentAlignment.TopRight
      '
      'lblDisplayHr
      '
      Me.lblDisplayHr.AutoSize = True
      Me.lblDisplayHr.BackColor = System.Drawing.SystemColors.Control
      Me.lblDisplayHr.Cursor = System.Windows.Forms.Cursors.Default
      Me.lblDisplayHr.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.lblDisplayHr.ForeColor = System.Drawing.SystemColors.ControlText
      Me.lblDisplayHr.Location = New System.Drawing.Point(216, 32)
      Me.lblDisplayHr.Name = "lblDisplayHr"
      Me.lblDisplayHr.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.lblDisplayHr.Size = New System.Drawing.Size(237, 14)
      Me.lblDisplayHr.TabIndex = 16
      Me.lblDisplayHr.Text = "Display minutes to be reduced from current time"
      Me.lblDisplayHr.TextAlign = System.Drawing.ContentAlignment.TopRight
      '
      'lblNoCSVFile
      '
      Me.lblNoCSVFile.AutoSize = True
      Me.lblNoCSVFile.BackColor = System.Drawing.SystemColors.Control
      Me.lblNoCSVFile.Cursor = System.Windows.Forms.Cursors.Default
      Me.lblNoCSVFile.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.lblNoCSVFile.ForeColor = System.Drawing.SystemColors.ControlText
      Me.lblNoCSVFile.Location = New System.Drawing.Point(224, 14)
      Me.lblNoCSVFile.Name = "lblNoCSVFile"
      Me.lblNoCSVFile.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.lblNoCSVFile.Size = New System.Drawing.Size(0, 14)
      Me.lblNoCSVFile.TabIndex = 6
      '
      'lblFileStatus
      '
      Me.lblFileStatus.AutoSize = True
      Me.lblFileStatus.BackColor = System.Drawing.SystemColors.Control
      Me.lblFileStatus.Cursor = System.Windows.Forms.Cursors.Default
      Me.lblFileStatus.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.lblFileStatus.ForeColor = System.Drawing.SystemColors.ControlText
      Me.lblFileStatus.Location = New System.Drawing.Point(550, 12)
      Me.lblFileStatus.Name = "lblFileStatus"
      Me.lblFileStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.lblFileStatus.Size = New System.Drawing.Size(0, 14)
      Me.lblFileStatus.TabIndex = 4
      '
      'lblFileName
      '
      Me.lblFileName.AutoSize = True
      Me.lblFileName.BackColor = System.Drawing.SystemColors.Control
      Me.lblFileName.Cursor = System.Windows.Forms.Cursors.Default
      Me.lblFileName.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.lblFileName.ForeColor = System.Drawing.SystemColors.ControlText
      Me.lblFileName.Location = New System.Drawing.Point(706, 32)
      Me.lblFileName.Name = "lblFileName"
      Me.lblFileName.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.lblFileName.Size = New System.Drawing.Size(0, 14)
      Me.lblFileName.TabIndex = 3
      '
      'FraGrid
      '
      Me.FraGrid.BackColor = System.Drawing.SystemColors.Control
      Me.FraGrid.Controls.Add(Me.SSTFileStatus)
      Me.FraGrid.Controls.Add(Me.grdReadings)
      Me.FraGrid.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.FraGrid.ForeColor = System.Drawing.SystemColors.ControlText
      Me.FraGrid.Location = New System.Drawing.Point(5, 54)
      Me.FraGrid.Name = "FraGrid"
      Me.FraGrid.Padding = New System.Windows.Forms.Padding(0)
      Me.FraGrid.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.FraGrid.Size = New System.Drawing.Size(993, 421)
      Me.FraGrid.TabIndex = 0
      Me.FraGrid.TabStop = False
      '
      'SSTFileStatus
      '
      Me.SSTFileStatus.Controls.Add(Me._SSTFileStatus_TabPage0)
      Me.SSTFileStatus.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.SSTFileStatus.ItemSize = New System.Drawing.Size(42, 18)
      Me.SSTFileStatus.Location = New System.Drawing.Point(5, 274)
      Me.SSTFileStatus.Name = "SSTFileStatus"
      Me.SSTFileStatus.SelectedIndex = 0
      Me.SSTFileStatus.Size = New System.Drawing.Size(983, 137)
      Me.SSTFileStatus.TabIndex = 14
      '
      '_SSTFileStatus_TabPage0
      '
      Me._SSTFileStatus_TabPage0.Controls.Add(Me.grdFileStatus_0)
      Me._SSTFileStatus_TabPage0.Location = New System.Drawing.Point(4, 22)
      Me._SSTFileStatus_TabPage0.Name = "_SSTFileStatus_TabPage0"
      Me._SSTFileStatus_TabPage0.Size = New System.Drawing.Size(975, 111)
      Me._SSTFileStatus_TabPage0.TabIndex = 0
      Me._SSTFileStatus_TabPage0.Text = "ShareFolder"
      '
      'grdFileStatus_0
      '
      Me.grdFileStatus_0.Enabled = True
      Me.grdFileStatus_0.Location = New System.Drawing.Point(16, 80)
      Me.grdFileStatus_0.Name = "grdFileStatus_0"
      Me.grdFileStatus_0.OcxState = CType(resources.GetObject("grdFileStatus_0.OcxState"), System.Windows.Forms.AxHost.State)
      Me.grdFileStatus_0.Size = New System.Drawing.Size(760, 32)
      Me.grdFileStatus_0.TabIndex = 15
      '
      'grdReadings
      '
      Me.grdReadings.Enabled = True
      Me.grdReadings.Location = New System.Drawing.Point(8, 16)
      Me.grdReadings.Name = "grdReadings"
      Me.grdReadings.OcxState = CType(resources.GetObject("grdReadings.OcxState"), System.Windows.Forms.AxHost.State)
      Me.grdReadings.Size = New System.Drawing.Size(976, 256)
      Me.grdReadings.TabIndex = 18
      '
      'tmrBlink
      '
      Me.tmrBlink.Interval = 1000
      '
      'frmReadingData
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.AutoSize = True
      Me.BackColor = System.Drawing.SystemColors.Control
      Me.ClientSize = New System.Drawing.Size(999, 533)
      Me.Controls.Add(Me.fraLegend)
      Me.Controls.Add(Me.FLstCSV)
      Me.Controls.Add(Me.FraScan)
      Me.Controls.Add(Me.FraGrid)
      Me.Cursor = System.Windows.Forms.Cursors.Default
      Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
      Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
      Me.Location = New System.Drawing.Point(4, 30)
      Me.MaximizeBox = False
      Me.Name = "frmReadingData"
      Me.RightToLeft = System.Windows.Forms.RightToLeft.No
      Me.Text = "Read CSV File Data"
      Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
      Me.fraLegend.ResumeLayout(False)
      Me.fraLegend.PerformLayout()
      Me.FraScan.ResumeLayout(False)
      Me.FraScan.PerformLayout()
      Me.FraGrid.ResumeLayout(False)
      Me.SSTFileStatus.ResumeLayout(False)
      Me._SSTFileStatus_TabPage0.ResumeLayout(False)
      CType(Me.grdFileStatus_0, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.grdReadings, System.ComponentModel.ISupportInitialize).EndInit()
      Me.ResumeLayout(False)

    End Sub
End Class
