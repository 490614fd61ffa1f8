<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmPartSelection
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
	Public WithEvents chkSelectAllPart As System.Windows.Forms.CheckBox
	Public WithEvents grdPart As AxiGrid210_75B4A91C.AxiGrid
	Public WithEvents lblSelectAllPart As System.Windows.Forms.Label
    Public WithEvents FraPartNo As System.Windows.Forms.GroupBox
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents FraOKCancel As System.Windows.Forms.GroupBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmPartSelection))
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
        Me.FraPartNo = New System.Windows.Forms.GroupBox()
        Me.chkSelectAllPart = New System.Windows.Forms.CheckBox()
        Me.grdPart = New AxiGrid210_75B4A91C.AxiGrid()
        Me.lblSelectAllPart = New System.Windows.Forms.Label()
        Me.FraOKCancel = New System.Windows.Forms.GroupBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.FraPartNo.SuspendLayout()
        Me.FraOKCancel.SuspendLayout()
        Me.SuspendLayout()
        Me.ToolTip1.Active = True
        CType(Me.grdPart, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Text = "Part Selection"
        Me.ClientSize = New System.Drawing.Size(424, 239)
        Me.Location = New System.Drawing.Point(3, 29)
        Me.Icon = CType(resources.GetObject("frmPartSelection.Icon"), System.Drawing.Icon)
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
        Me.Name = "frmPartSelection"
        Me.FraPartNo.Size = New System.Drawing.Size(421, 181)
        Me.FraPartNo.Location = New System.Drawing.Point(0, 0)
        Me.FraPartNo.TabIndex = 3
        Me.FraPartNo.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FraPartNo.BackColor = System.Drawing.SystemColors.Control
        Me.FraPartNo.Enabled = True
        Me.FraPartNo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FraPartNo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FraPartNo.Visible = True
        Me.FraPartNo.Padding = New System.Windows.Forms.Padding(0)
        Me.FraPartNo.Name = "FraPartNo"
        Me.chkSelectAllPart.Size = New System.Drawing.Size(17, 19)
        Me.chkSelectAllPart.Location = New System.Drawing.Point(396, 156)
        Me.chkSelectAllPart.TabIndex = 4
        Me.chkSelectAllPart.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSelectAllPart.CheckAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.chkSelectAllPart.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.chkSelectAllPart.BackColor = System.Drawing.SystemColors.Control
        Me.chkSelectAllPart.Text = ""
        Me.chkSelectAllPart.CausesValidation = True
        Me.chkSelectAllPart.Enabled = True
        Me.chkSelectAllPart.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSelectAllPart.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSelectAllPart.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSelectAllPart.Appearance = System.Windows.Forms.Appearance.Normal
        Me.chkSelectAllPart.TabStop = True
        Me.chkSelectAllPart.CheckState = System.Windows.Forms.CheckState.Unchecked
        Me.chkSelectAllPart.Visible = True
        Me.chkSelectAllPart.Name = "chkSelectAllPart"
        Me.grdPart.OcxState = CType(resources.GetObject("grdPart.OcxState"), System.Windows.Forms.AxHost.State)
        Me.grdPart.Size = New System.Drawing.Size(403, 139)
        Me.grdPart.Location = New System.Drawing.Point(6, 12)
        Me.grdPart.TabIndex = 5
        Me.grdPart.Name = "grdPart"
        Me.lblSelectAllPart.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblSelectAllPart.Text = "Select All"
        Me.lblSelectAllPart.Size = New System.Drawing.Size(138, 13)
        Me.lblSelectAllPart.Location = New System.Drawing.Point(249, 158)
        Me.lblSelectAllPart.TabIndex = 6
        Me.lblSelectAllPart.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectAllPart.BackColor = System.Drawing.SystemColors.Control
        Me.lblSelectAllPart.Enabled = True
        Me.lblSelectAllPart.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSelectAllPart.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSelectAllPart.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSelectAllPart.UseMnemonic = True
        Me.lblSelectAllPart.Visible = True
        Me.lblSelectAllPart.AutoSize = True
        Me.lblSelectAllPart.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblSelectAllPart.Name = "lblSelectAllPart"
        Me.FraOKCancel.Size = New System.Drawing.Size(427, 55)
        Me.FraOKCancel.Location = New System.Drawing.Point(-6, 182)
        Me.FraOKCancel.TabIndex = 0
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
        Me.cmdCancel.Size = New System.Drawing.Size(73, 29)
        Me.cmdCancel.Location = New System.Drawing.Point(346, 14)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.CausesValidation = True
        Me.cmdCancel.Enabled = True
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.TabStop = True
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdOk.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cmdOk.Text = "OK"
        Me.AcceptButton = Me.cmdOk
        Me.cmdOk.Enabled = False
        Me.cmdOk.Size = New System.Drawing.Size(73, 29)
        Me.cmdOk.Location = New System.Drawing.Point(264, 14)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Font = New System.Drawing.Font("Arial", 8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.CausesValidation = True
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.TabStop = True
        Me.cmdOk.Name = "cmdOk"
        Me.Controls.Add(FraPartNo)
        Me.Controls.Add(FraOKCancel)
        Me.FraPartNo.Controls.Add(chkSelectAllPart)
        Me.FraPartNo.Controls.Add(grdPart)
        Me.FraPartNo.Controls.Add(lblSelectAllPart)
        Me.FraOKCancel.Controls.Add(cmdCancel)
        Me.FraOKCancel.Controls.Add(cmdOk)
        CType(Me.grdPart, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FraPartNo.ResumeLayout(False)
        Me.FraOKCancel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
#End Region 
End Class
