<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgConnect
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
        Me.optDescription = New System.Windows.Forms.RadioButton()
        Me.optVIDPID = New System.Windows.Forms.RadioButton()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.txtPID = New System.Windows.Forms.TextBox()
        Me.txtVID = New System.Windows.Forms.TextBox()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.optList = New System.Windows.Forms.RadioButton()
        Me.lvList = New System.Windows.Forms.ListView()
        Me.colDescription = New System.Windows.Forms.ColumnHeader()
        Me.colVID = New System.Windows.Forms.ColumnHeader()
        Me.colPID = New System.Windows.Forms.ColumnHeader()
        Me.lnkRefreshList = New System.Windows.Forms.LinkLabel()
        Me.pbLoading = New System.Windows.Forms.ProgressBar()
        Me.pnlLoading = New System.Windows.Forms.Panel()
        Me.lblLoading = New System.Windows.Forms.Label()
        Me.grpAdvanced = New System.Windows.Forms.GroupBox()
        Me.optLineFeedTerminator = New System.Windows.Forms.RadioButton()
        Me.optNullTerminator = New System.Windows.Forms.RadioButton()
        Me.chkHandshaking = New System.Windows.Forms.CheckBox()
        Me.pnlLoading.SuspendLayout()
        Me.grpAdvanced.SuspendLayout()
        Me.SuspendLayout()
        '
        'optDescription
        '
        Me.optDescription.AutoSize = True
        Me.optDescription.Checked = True
        Me.optDescription.Location = New System.Drawing.Point(12, 12)
        Me.optDescription.Name = "optDescription"
        Me.optDescription.Size = New System.Drawing.Size(78, 17)
        Me.optDescription.TabIndex = 0
        Me.optDescription.TabStop = True
        Me.optDescription.Text = "Description"
        Me.optDescription.UseVisualStyleBackColor = True
        '
        'optVIDPID
        '
        Me.optVIDPID.AutoSize = True
        Me.optVIDPID.Location = New System.Drawing.Point(12, 61)
        Me.optVIDPID.Name = "optVIDPID"
        Me.optVIDPID.Size = New System.Drawing.Size(66, 17)
        Me.optVIDPID.TabIndex = 2
        Me.optVIDPID.Text = "VID/PID"
        Me.optVIDPID.UseVisualStyleBackColor = True
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(209, 234)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(75, 20)
        Me.btnConnect.TabIndex = 10
        Me.btnConnect.Text = "Connect"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(128, 234)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 20)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'txtPID
        '
        Me.txtPID.Location = New System.Drawing.Point(76, 84)
        Me.txtPID.Name = "txtPID"
        Me.txtPID.Size = New System.Drawing.Size(40, 20)
        Me.txtPID.TabIndex = 4
        '
        'txtVID
        '
        Me.txtVID.Location = New System.Drawing.Point(30, 84)
        Me.txtVID.Name = "txtVID"
        Me.txtVID.Size = New System.Drawing.Size(40, 20)
        Me.txtVID.TabIndex = 3
        Me.txtVID.Text = "0403"
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(30, 35)
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(100, 20)
        Me.txtDescription.TabIndex = 1
        '
        'optList
        '
        Me.optList.AutoSize = True
        Me.optList.Location = New System.Drawing.Point(12, 110)
        Me.optList.Name = "optList"
        Me.optList.Size = New System.Drawing.Size(93, 17)
        Me.optList.TabIndex = 5
        Me.optList.Text = "Select from list"
        Me.optList.UseVisualStyleBackColor = True
        '
        'lvList
        '
        Me.lvList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colDescription, Me.colVID, Me.colPID})
        Me.lvList.FullRowSelect = True
        Me.lvList.HideSelection = False
        Me.lvList.Location = New System.Drawing.Point(30, 133)
        Me.lvList.MultiSelect = False
        Me.lvList.Name = "lvList"
        Me.lvList.Size = New System.Drawing.Size(254, 95)
        Me.lvList.TabIndex = 7
        Me.lvList.UseCompatibleStateImageBehavior = False
        Me.lvList.View = System.Windows.Forms.View.Details
        '
        'colDescription
        '
        Me.colDescription.Text = "Description"
        Me.colDescription.Width = 150
        '
        'colVID
        '
        Me.colVID.Text = "VID"
        Me.colVID.Width = 40
        '
        'colPID
        '
        Me.colPID.Text = "PID"
        Me.colPID.Width = 40
        '
        'lnkRefreshList
        '
        Me.lnkRefreshList.AutoSize = True
        Me.lnkRefreshList.Location = New System.Drawing.Point(225, 112)
        Me.lnkRefreshList.Name = "lnkRefreshList"
        Me.lnkRefreshList.Size = New System.Drawing.Size(59, 13)
        Me.lnkRefreshList.TabIndex = 6
        Me.lnkRefreshList.TabStop = True
        Me.lnkRefreshList.Text = "Refresh list"
        '
        'pbLoading
        '
        Me.pbLoading.Location = New System.Drawing.Point(5, 26)
        Me.pbLoading.MarqueeAnimationSpeed = 50
        Me.pbLoading.Name = "pbLoading"
        Me.pbLoading.Size = New System.Drawing.Size(242, 15)
        Me.pbLoading.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.pbLoading.TabIndex = 1
        '
        'pnlLoading
        '
        Me.pnlLoading.BackColor = System.Drawing.Color.White
        Me.pnlLoading.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlLoading.Controls.Add(Me.lblLoading)
        Me.pnlLoading.Controls.Add(Me.pbLoading)
        Me.pnlLoading.Location = New System.Drawing.Point(30, 133)
        Me.pnlLoading.Name = "pnlLoading"
        Me.pnlLoading.Size = New System.Drawing.Size(254, 95)
        Me.pnlLoading.TabIndex = 8
        '
        'lblLoading
        '
        Me.lblLoading.Location = New System.Drawing.Point(5, 6)
        Me.lblLoading.Name = "lblLoading"
        Me.lblLoading.Size = New System.Drawing.Size(242, 15)
        Me.lblLoading.TabIndex = 0
        Me.lblLoading.Text = "Updating list of connected devices"
        '
        'grpAdvanced
        '
        Me.grpAdvanced.Controls.Add(Me.optLineFeedTerminator)
        Me.grpAdvanced.Controls.Add(Me.optNullTerminator)
        Me.grpAdvanced.Controls.Add(Me.chkHandshaking)
        Me.grpAdvanced.Location = New System.Drawing.Point(142, 14)
        Me.grpAdvanced.Name = "grpAdvanced"
        Me.grpAdvanced.Size = New System.Drawing.Size(142, 91)
        Me.grpAdvanced.TabIndex = 11
        Me.grpAdvanced.TabStop = False
        Me.grpAdvanced.Text = "Advanced Settings"
        '
        'optLineFeedTerminator
        '
        Me.optLineFeedTerminator.AutoSize = True
        Me.optLineFeedTerminator.Location = New System.Drawing.Point(6, 42)
        Me.optLineFeedTerminator.Name = "optLineFeedTerminator"
        Me.optLineFeedTerminator.Size = New System.Drawing.Size(125, 17)
        Me.optLineFeedTerminator.TabIndex = 13
        Me.optLineFeedTerminator.Text = "Line Feed Terminator"
        Me.optLineFeedTerminator.UseVisualStyleBackColor = True
        '
        'optNullTerminator
        '
        Me.optNullTerminator.AutoSize = True
        Me.optNullTerminator.Checked = True
        Me.optNullTerminator.Location = New System.Drawing.Point(6, 19)
        Me.optNullTerminator.Name = "optNullTerminator"
        Me.optNullTerminator.Size = New System.Drawing.Size(96, 17)
        Me.optNullTerminator.TabIndex = 12
        Me.optNullTerminator.TabStop = True
        Me.optNullTerminator.Text = "Null Terminator"
        Me.optNullTerminator.UseVisualStyleBackColor = True
        '
        'chkHandshaking
        '
        Me.chkHandshaking.AutoSize = True
        Me.chkHandshaking.Checked = True
        Me.chkHandshaking.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkHandshaking.Location = New System.Drawing.Point(6, 65)
        Me.chkHandshaking.Name = "chkHandshaking"
        Me.chkHandshaking.Size = New System.Drawing.Size(89, 17)
        Me.chkHandshaking.TabIndex = 0
        Me.chkHandshaking.Text = "Handshaking"
        Me.chkHandshaking.UseVisualStyleBackColor = True
        '
        'dlgConnect
        '
        Me.AcceptButton = Me.btnConnect
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(296, 266)
        Me.ControlBox = False
        Me.Controls.Add(Me.grpAdvanced)
        Me.Controls.Add(Me.lnkRefreshList)
        Me.Controls.Add(Me.optList)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.txtVID)
        Me.Controls.Add(Me.txtPID)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.optVIDPID)
        Me.Controls.Add(Me.optDescription)
        Me.Controls.Add(Me.pnlLoading)
        Me.Controls.Add(Me.lvList)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "dlgConnect"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Connect"
        Me.pnlLoading.ResumeLayout(False)
        Me.grpAdvanced.ResumeLayout(False)
        Me.grpAdvanced.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents optDescription As System.Windows.Forms.RadioButton
    Friend WithEvents optVIDPID As System.Windows.Forms.RadioButton
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtPID As System.Windows.Forms.TextBox
    Friend WithEvents txtVID As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents optList As System.Windows.Forms.RadioButton
    Friend WithEvents lvList As System.Windows.Forms.ListView
    Friend WithEvents colDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents colVID As System.Windows.Forms.ColumnHeader
    Friend WithEvents colPID As System.Windows.Forms.ColumnHeader
    Friend WithEvents lnkRefreshList As System.Windows.Forms.LinkLabel
    Friend WithEvents pbLoading As System.Windows.Forms.ProgressBar
    Friend WithEvents pnlLoading As System.Windows.Forms.Panel
    Friend WithEvents lblLoading As System.Windows.Forms.Label
    Friend WithEvents grpAdvanced As System.Windows.Forms.GroupBox
    Friend WithEvents optLineFeedTerminator As System.Windows.Forms.RadioButton
    Friend WithEvents optNullTerminator As System.Windows.Forms.RadioButton
    Friend WithEvents chkHandshaking As System.Windows.Forms.CheckBox
End Class
