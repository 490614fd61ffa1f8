<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FrmFurnace
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	Public WithEvents FraOKCancel As System.Windows.Forms.GroupBox
	Public WithEvents txtFurStartRemarks As System.Windows.Forms.TextBox
	Public WithEvents DTPFurStartDate As AxMSComCtl2.AxDTPicker
	Public WithEvents DTPFurStartTime As AxMSComCtl2.AxDTPicker
	Public WithEvents lblFurStartRemarks As System.Windows.Forms.Label
	Public WithEvents lblFurnaceStartDtTm As System.Windows.Forms.Label
	Public WithEvents FraFurnaceStart As System.Windows.Forms.GroupBox
	Public WithEvents txtFurStopRemarks As System.Windows.Forms.TextBox
	Public WithEvents DTPFurStopDate As AxMSComCtl2.AxDTPicker
	Public WithEvents DTPFurStopTime As AxMSComCtl2.AxDTPicker
	Public WithEvents lblFurStopRemarks As System.Windows.Forms.Label
	Public WithEvents lblFurnaceStopDtTm As System.Windows.Forms.Label
	Public WithEvents FraFurnaceStop As System.Windows.Forms.GroupBox
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FrmFurnace))
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.FraOKCancel = New System.Windows.Forms.GroupBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.FraFurnaceStart = New System.Windows.Forms.GroupBox
        Me.txtFurStartRemarks = New System.Windows.Forms.TextBox
        Me.DTPFurStartDate = New AxMSComCtl2.AxDTPicker
        Me.DTPFurStartTime = New AxMSComCtl2.AxDTPicker
        Me.lblFurStartRemarks = New System.Windows.Forms.Label
        Me.lblFurnaceStartDtTm = New System.Windows.Forms.Label
        Me.FraFurnaceStop = New System.Windows.Forms.GroupBox
        Me.txtFurStopRemarks = New System.Windows.Forms.TextBox
        Me.DTPFurStopDate = New AxMSComCtl2.AxDTPicker
        Me.DTPFurStopTime = New AxMSComCtl2.AxDTPicker
        Me.lblFurStopRemarks = New System.Windows.Forms.Label
        Me.lblFurnaceStopDtTm = New System.Windows.Forms.Label
        Me.FraOKCancel.SuspendLayout()
        Me.FraFurnaceStart.SuspendLayout()
        Me.FraFurnaceStop.SuspendLayout()
        Me.SuspendLayout()
        Me.ToolTip1.Active = True
        CType(Me.DTPFurStartDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DTPFurStartTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DTPFurStopDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DTPFurStopTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Text = "Furnace Stop-Start Entry"
        Me.ClientSize = New System.Drawing.Size(403, 241)
        Me.Location = New System.Drawing.Point(3, 29)
        Me.Icon = CType(resources.GetObject("FrmFurnace.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ControlBox = True
        Me.Enabled = True
        Me.KeyPreview = False
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = True
        Me.HelpButton = False
        Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        Me.Name = "FrmFurnace"
        Me.FraOKCancel.Size = New System.Drawing.Size(399, 55)
        Me.FraOKCancel.Location = New System.Drawing.Point(2, 184)
        Me.FraOKCancel.TabIndex = 12
        Me.FraOKCancel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FraOKCancel.BackColor = System.Drawing.SystemColors.Control
        Me.FraOKCancel.Enabled = True
        Me.FraOKCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FraOKCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FraOKCancel.Visible = True
        Me.FraOKCancel.Padding = New System.Windows.Forms.Padding(0)
        Me.FraOKCancel.Name = "FraOKCancel"
        Me.cmdCancel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CancelButton = Me.cmdCancel
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.Size = New System.Drawing.Size(95, 29)
        Me.cmdCancel.Location = New System.Drawing.Point(296, 16)
        Me.cmdCancel.TabIndex = 7
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.CausesValidation = True
        Me.cmdCancel.Enabled = True
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.TabStop = True
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdOK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdOK.Text = "OK"
        Me.cmdOK.Size = New System.Drawing.Size(71, 29)
        Me.cmdOK.Location = New System.Drawing.Point(204, 16)
        Me.cmdOK.TabIndex = 6
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.CausesValidation = True
        Me.cmdOK.Enabled = True
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.TabStop = True
        Me.cmdOK.Name = "cmdOK"
        Me.FraFurnaceStart.Size = New System.Drawing.Size(399, 93)
        Me.FraFurnaceStart.Location = New System.Drawing.Point(2, 92)
        Me.FraFurnaceStart.TabIndex = 11
        Me.FraFurnaceStart.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FraFurnaceStart.BackColor = System.Drawing.SystemColors.Control
        Me.FraFurnaceStart.Enabled = True
        Me.FraFurnaceStart.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FraFurnaceStart.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FraFurnaceStart.Visible = True
        Me.FraFurnaceStart.Padding = New System.Windows.Forms.Padding(0)
        Me.FraFurnaceStart.Name = "FraFurnaceStart"
        Me.txtFurStartRemarks.AutoSize = False
        Me.txtFurStartRemarks.Size = New System.Drawing.Size(215, 41)
        Me.txtFurStartRemarks.Location = New System.Drawing.Point(175, 42)
        Me.txtFurStartRemarks.Multiline = True
        Me.txtFurStartRemarks.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtFurStartRemarks.TabIndex = 5
        Me.txtFurStartRemarks.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFurStartRemarks.AcceptsReturn = True
        Me.txtFurStartRemarks.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtFurStartRemarks.BackColor = System.Drawing.SystemColors.Window
        Me.txtFurStartRemarks.CausesValidation = True
        Me.txtFurStartRemarks.Enabled = True
        Me.txtFurStartRemarks.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFurStartRemarks.HideSelection = True
        Me.txtFurStartRemarks.ReadOnly = False
        Me.txtFurStartRemarks.Maxlength = 0
        Me.txtFurStartRemarks.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFurStartRemarks.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFurStartRemarks.TabStop = True
        Me.txtFurStartRemarks.Visible = True
        Me.txtFurStartRemarks.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.txtFurStartRemarks.Name = "txtFurStartRemarks"
        Me.DTPFurStartDate.OcxState = CType(resources.GetObject("DTPFurStartDate.OcxState"), System.Windows.Forms.AxHost.State)
        Me.DTPFurStartDate.Size = New System.Drawing.Size(106, 23)
        Me.DTPFurStartDate.Location = New System.Drawing.Point(175, 14)
        Me.DTPFurStartDate.TabIndex = 3
        Me.DTPFurStartDate.Name = "DTPFurStartDate"
        Me.DTPFurStartTime.OcxState = CType(resources.GetObject("DTPFurStartTime.OcxState"), System.Windows.Forms.AxHost.State)
        Me.DTPFurStartTime.Size = New System.Drawing.Size(106, 23)
        Me.DTPFurStartTime.Location = New System.Drawing.Point(285, 14)
        Me.DTPFurStartTime.TabIndex = 4
        Me.DTPFurStartTime.Name = "DTPFurStartTime"
        Me.lblFurStartRemarks.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblFurStartRemarks.Text = "Start Remarks"
        Me.lblFurStartRemarks.Size = New System.Drawing.Size(108, 13)
        Me.lblFurStartRemarks.Location = New System.Drawing.Point(62, 44)
        Me.lblFurStartRemarks.TabIndex = 14
        Me.lblFurStartRemarks.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFurStartRemarks.BackColor = System.Drawing.SystemColors.Control
        Me.lblFurStartRemarks.Enabled = True
        Me.lblFurStartRemarks.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFurStartRemarks.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFurStartRemarks.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFurStartRemarks.UseMnemonic = True
        Me.lblFurStartRemarks.Visible = True
        Me.lblFurStartRemarks.AutoSize = False
        Me.lblFurStartRemarks.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblFurStartRemarks.Name = "lblFurStartRemarks"
        Me.lblFurnaceStartDtTm.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblFurnaceStartDtTm.Text = "Furnace Start Date - Time"
        Me.lblFurnaceStartDtTm.Size = New System.Drawing.Size(164, 13)
        Me.lblFurnaceStartDtTm.Location = New System.Drawing.Point(6, 18)
        Me.lblFurnaceStartDtTm.TabIndex = 13
        Me.lblFurnaceStartDtTm.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFurnaceStartDtTm.BackColor = System.Drawing.SystemColors.Control
        Me.lblFurnaceStartDtTm.Enabled = True
        Me.lblFurnaceStartDtTm.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFurnaceStartDtTm.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFurnaceStartDtTm.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFurnaceStartDtTm.UseMnemonic = True
        Me.lblFurnaceStartDtTm.Visible = True
        Me.lblFurnaceStartDtTm.AutoSize = False
        Me.lblFurnaceStartDtTm.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblFurnaceStartDtTm.Name = "lblFurnaceStartDtTm"
        Me.FraFurnaceStop.Size = New System.Drawing.Size(399, 93)
        Me.FraFurnaceStop.Location = New System.Drawing.Point(2, -2)
        Me.FraFurnaceStop.TabIndex = 8
        Me.FraFurnaceStop.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FraFurnaceStop.BackColor = System.Drawing.SystemColors.Control
        Me.FraFurnaceStop.Enabled = True
        Me.FraFurnaceStop.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FraFurnaceStop.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FraFurnaceStop.Visible = True
        Me.FraFurnaceStop.Padding = New System.Windows.Forms.Padding(0)
        Me.FraFurnaceStop.Name = "FraFurnaceStop"
        Me.txtFurStopRemarks.AutoSize = False
        Me.txtFurStopRemarks.Size = New System.Drawing.Size(215, 41)
        Me.txtFurStopRemarks.Location = New System.Drawing.Point(174, 42)
        Me.txtFurStopRemarks.Multiline = True
        Me.txtFurStopRemarks.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtFurStopRemarks.TabIndex = 2
        Me.txtFurStopRemarks.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFurStopRemarks.AcceptsReturn = True
        Me.txtFurStopRemarks.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtFurStopRemarks.BackColor = System.Drawing.SystemColors.Window
        Me.txtFurStopRemarks.CausesValidation = True
        Me.txtFurStopRemarks.Enabled = True
        Me.txtFurStopRemarks.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFurStopRemarks.HideSelection = True
        Me.txtFurStopRemarks.ReadOnly = False
        Me.txtFurStopRemarks.Maxlength = 0
        Me.txtFurStopRemarks.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFurStopRemarks.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFurStopRemarks.TabStop = True
        Me.txtFurStopRemarks.Visible = True
        Me.txtFurStopRemarks.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.txtFurStopRemarks.Name = "txtFurStopRemarks"
        Me.DTPFurStopDate.OcxState = CType(resources.GetObject("DTPFurStopDate.OcxState"), System.Windows.Forms.AxHost.State)
        Me.DTPFurStopDate.Size = New System.Drawing.Size(106, 23)
        Me.DTPFurStopDate.Location = New System.Drawing.Point(174, 14)
        Me.DTPFurStopDate.TabIndex = 0
        Me.DTPFurStopDate.Name = "DTPFurStopDate"
        Me.DTPFurStopTime.OcxState = CType(resources.GetObject("DTPFurStopTime.OcxState"), System.Windows.Forms.AxHost.State)
        Me.DTPFurStopTime.Size = New System.Drawing.Size(106, 23)
        Me.DTPFurStopTime.Location = New System.Drawing.Point(284, 14)
        Me.DTPFurStopTime.TabIndex = 1
        Me.DTPFurStopTime.Name = "DTPFurStopTime"
        Me.lblFurStopRemarks.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblFurStopRemarks.Text = "Stop Remarks"
        Me.lblFurStopRemarks.Size = New System.Drawing.Size(108, 13)
        Me.lblFurStopRemarks.Location = New System.Drawing.Point(61, 44)
        Me.lblFurStopRemarks.TabIndex = 10
        Me.lblFurStopRemarks.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFurStopRemarks.BackColor = System.Drawing.SystemColors.Control
        Me.lblFurStopRemarks.Enabled = True
        Me.lblFurStopRemarks.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFurStopRemarks.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFurStopRemarks.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFurStopRemarks.UseMnemonic = True
        Me.lblFurStopRemarks.Visible = True
        Me.lblFurStopRemarks.AutoSize = False
        Me.lblFurStopRemarks.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblFurStopRemarks.Name = "lblFurStopRemarks"
        Me.lblFurnaceStopDtTm.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblFurnaceStopDtTm.Text = "Furnace Stop Date - Time"
        Me.lblFurnaceStopDtTm.Size = New System.Drawing.Size(164, 13)
        Me.lblFurnaceStopDtTm.Location = New System.Drawing.Point(5, 18)
        Me.lblFurnaceStopDtTm.TabIndex = 9
        Me.lblFurnaceStopDtTm.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFurnaceStopDtTm.BackColor = System.Drawing.SystemColors.Control
        Me.lblFurnaceStopDtTm.Enabled = True
        Me.lblFurnaceStopDtTm.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFurnaceStopDtTm.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFurnaceStopDtTm.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFurnaceStopDtTm.UseMnemonic = True
        Me.lblFurnaceStopDtTm.Visible = True
        Me.lblFurnaceStopDtTm.AutoSize = False
        Me.lblFurnaceStopDtTm.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblFurnaceStopDtTm.Name = "lblFurnaceStopDtTm"
        Me.Controls.Add(FraOKCancel)
        Me.Controls.Add(FraFurnaceStart)
        Me.Controls.Add(FraFurnaceStop)
        Me.FraOKCancel.Controls.Add(cmdCancel)
        Me.FraOKCancel.Controls.Add(cmdOK)
        Me.FraFurnaceStart.Controls.Add(txtFurStartRemarks)
        Me.FraFurnaceStart.Controls.Add(DTPFurStartDate)
        Me.FraFurnaceStart.Controls.Add(DTPFurStartTime)
        Me.FraFurnaceStart.Controls.Add(lblFurStartRemarks)
        Me.FraFurnaceStart.Controls.Add(lblFurnaceStartDtTm)
        Me.FraFurnaceStop.Controls.Add(txtFurStopRemarks)
        Me.FraFurnaceStop.Controls.Add(DTPFurStopDate)
        Me.FraFurnaceStop.Controls.Add(DTPFurStopTime)
        Me.FraFurnaceStop.Controls.Add(lblFurStopRemarks)
        Me.FraFurnaceStop.Controls.Add(lblFurnaceStopDtTm)
        CType(Me.DTPFurStopTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DTPFurStopDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DTPFurStartTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DTPFurStartDate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FraOKCancel.ResumeLayout(False)
        Me.FraFurnaceStart.ResumeLayout(False)
        Me.FraFurnaceStop.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
#End Region
End Class
