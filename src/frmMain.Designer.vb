<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
		Me.txtHistory = New System.Windows.Forms.TextBox()
		Me.txtCommand = New System.Windows.Forms.TextBox()
		Me.mnuMain = New System.Windows.Forms.MenuStrip()
		Me.mnuConnect = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuSendFile = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuDisconnect = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuClear = New System.Windows.Forms.ToolStripMenuItem()
		Me.pnlCommand = New System.Windows.Forms.Panel()
		Me.lblPrompt = New System.Windows.Forms.Label()
		Me.pbProgress = New System.Windows.Forms.ProgressBar()
		Me.mnuMain.SuspendLayout()
		Me.pnlCommand.SuspendLayout()
		Me.SuspendLayout()
		'
		'txtHistory
		'
		Me.txtHistory.BackColor = System.Drawing.Color.Black
		Me.txtHistory.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.txtHistory.Dock = System.Windows.Forms.DockStyle.Fill
		Me.txtHistory.ForeColor = System.Drawing.Color.Lime
		Me.txtHistory.Location = New System.Drawing.Point(0, 24)
		Me.txtHistory.Multiline = True
		Me.txtHistory.Name = "txtHistory"
		Me.txtHistory.ReadOnly = True
		Me.txtHistory.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.txtHistory.Size = New System.Drawing.Size(524, 263)
		Me.txtHistory.TabIndex = 1
		Me.txtHistory.TabStop = False
		'
		'txtCommand
		'
		Me.txtCommand.BackColor = System.Drawing.Color.Black
		Me.txtCommand.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.txtCommand.Dock = System.Windows.Forms.DockStyle.Fill
		Me.txtCommand.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtCommand.ForeColor = System.Drawing.Color.Lime
		Me.txtCommand.Location = New System.Drawing.Point(14, 0)
		Me.txtCommand.Name = "txtCommand"
		Me.txtCommand.Size = New System.Drawing.Size(510, 13)
		Me.txtCommand.TabIndex = 0
		'
		'mnuMain
		'
		Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuConnect, Me.mnuSendFile, Me.mnuDisconnect, Me.mnuClear})
		Me.mnuMain.Location = New System.Drawing.Point(0, 0)
		Me.mnuMain.Name = "mnuMain"
		Me.mnuMain.Size = New System.Drawing.Size(524, 24)
		Me.mnuMain.TabIndex = 4
		Me.mnuMain.Text = "MenuStrip1"
		'
		'mnuConnect
		'
		Me.mnuConnect.Name = "mnuConnect"
		Me.mnuConnect.Size = New System.Drawing.Size(73, 20)
		Me.mnuConnect.Text = "Connect..."
		'
		'mnuSendFile
		'
		Me.mnuSendFile.Enabled = False
		Me.mnuSendFile.Name = "mnuSendFile"
		Me.mnuSendFile.Size = New System.Drawing.Size(75, 20)
		Me.mnuSendFile.Text = "Send File..."
		'
		'mnuDisconnect
		'
		Me.mnuDisconnect.Enabled = False
		Me.mnuDisconnect.Name = "mnuDisconnect"
		Me.mnuDisconnect.Size = New System.Drawing.Size(78, 20)
		Me.mnuDisconnect.Text = "Disconnect"
		'
		'mnuClear
		'
		Me.mnuClear.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
		Me.mnuClear.Name = "mnuClear"
		Me.mnuClear.Size = New System.Drawing.Size(46, 20)
		Me.mnuClear.Text = "Clear"
		'
		'pnlCommand
		'
		Me.pnlCommand.Controls.Add(Me.txtCommand)
		Me.pnlCommand.Controls.Add(Me.lblPrompt)
		Me.pnlCommand.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.pnlCommand.Location = New System.Drawing.Point(0, 287)
		Me.pnlCommand.Name = "pnlCommand"
		Me.pnlCommand.Size = New System.Drawing.Size(524, 13)
		Me.pnlCommand.TabIndex = 3
		Me.pnlCommand.Visible = False
		'
		'lblPrompt
		'
		Me.lblPrompt.AutoSize = True
		Me.lblPrompt.BackColor = System.Drawing.Color.Black
		Me.lblPrompt.Dock = System.Windows.Forms.DockStyle.Left
		Me.lblPrompt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblPrompt.ForeColor = System.Drawing.Color.Lime
		Me.lblPrompt.Location = New System.Drawing.Point(0, 0)
		Me.lblPrompt.Name = "lblPrompt"
		Me.lblPrompt.Size = New System.Drawing.Size(14, 13)
		Me.lblPrompt.TabIndex = 2
		Me.lblPrompt.Text = ">"
		'
		'pbProgress
		'
		Me.pbProgress.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.pbProgress.Location = New System.Drawing.Point(0, 300)
		Me.pbProgress.Name = "pbProgress"
		Me.pbProgress.Size = New System.Drawing.Size(524, 13)
		Me.pbProgress.TabIndex = 5
		Me.pbProgress.Visible = False
		'
		'frmMain
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(524, 313)
		Me.Controls.Add(Me.txtHistory)
		Me.Controls.Add(Me.pnlCommand)
		Me.Controls.Add(Me.mnuMain)
		Me.Controls.Add(Me.pbProgress)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MainMenuStrip = Me.mnuMain
		Me.Name = "frmMain"
		Me.Text = "FTermDI"
		Me.mnuMain.ResumeLayout(False)
		Me.mnuMain.PerformLayout()
		Me.pnlCommand.ResumeLayout(False)
		Me.pnlCommand.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents txtHistory As System.Windows.Forms.TextBox
	Friend WithEvents txtCommand As System.Windows.Forms.TextBox
	Friend WithEvents mnuMain As System.Windows.Forms.MenuStrip
	Friend WithEvents mnuConnect As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuDisconnect As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents pnlCommand As System.Windows.Forms.Panel
	Friend WithEvents lblPrompt As System.Windows.Forms.Label
	Friend WithEvents mnuClear As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuSendFile As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents pbProgress As System.Windows.Forms.ProgressBar

End Class
