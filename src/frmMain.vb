Imports System.Threading
Imports System.IO
Imports System.Text

Public Class frmMain

	' USB device currently connected or being connected (start with default)
	Private m_oUSBDevice As New clsUSBDevice(0, True)
	' Holds the history text
	Private m_oHistory As New StringBuilder
	' List of commands sent in chronological order (used for recall)
	Private m_oCommandHistory As New List(Of String)
	' Marks last command in history that was recalled
	Private m_iCommandHistoryIndex As Integer = -1
	' Timer used to read from the device so we don't block the screen
	Private m_oTryReadTimer As New System.Threading.Timer(AddressOf TryReadCallback)

	Private Delegate Sub AddHistoryDelegate(ByVal text As String)
	Private Delegate Sub SetProgressDelegate(ByVal progress As Integer)
	Private Delegate Sub SendFileFinishedDelegate()

	Private Sub frmMain_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
		Me.Connect()
	End Sub

	Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuConnect.Click
		Me.Connect()
	End Sub

	Private Sub Connect()
		Dim oDialog = New dlgConnect
		Dim oDialogResult = oDialog.ShowDialog
		' Any other result, such as Cancel, leaves the current state unchanged.
		If oDialogResult = Windows.Forms.DialogResult.OK Then
			' The device connected before, if any, is closed before it is replaced.
			m_oUSBDevice.Close()
			m_oUSBDevice = oDialog.USBDevice
			Me.Connected = True
		ElseIf oDialogResult = Windows.Forms.DialogResult.Abort Then
			MessageBox.Show("Unable to connect to specified USB device.", "Could Not Connect", MessageBoxButtons.OK, MessageBoxIcon.Error)
			Me.Connected = False
		End If
	End Sub

	Private Sub mnuSendFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSendFile.Click
		Dim oDialog = New OpenFileDialog
		oDialog.CheckFileExists = True
		oDialog.DefaultExt = ".hex"
		oDialog.Filter = "HEX File (*.hex)|*.hex|Text File (*.txt)|*.txt|All Files (*.*)|*.*"
		If oDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
			' Disable UI temporarily
			Me.mnuMain.Enabled = False
			Me.pnlCommand.Visible = False
			' Enable progress bar
			Me.pbProgress.Visible = True
			' Queue send
			ThreadPool.QueueUserWorkItem(AddressOf SendFile, oDialog.FileName)
		End If
	End Sub

	Private Sub SendFile(ByVal state As Object)
		Dim sFileName = CStr(state)
		Try
			Dim oFileStream As New StreamReader(sFileName)
			Dim lFileSize As Long = oFileStream.BaseStream.Length
			' Only files under 1000 bytes are echoed line by line to the history.
			Dim bShowLines As Boolean = (lFileSize < 1000)
			Try
				Do
					Dim sLine As String = oFileStream.ReadLine()

					If sLine Is Nothing Then
						Exit Do
					End If

					If bShowLines Then
						' This runs on a pool thread, so control updates are marshalled to the UI
						' thread.
						Me.BeginInvoke(New AddHistoryDelegate(AddressOf AddHistory), sLine)
					End If
					m_oUSBDevice.Write(sLine)

					' Percentage of bytes consumed, e.g. position 500 of 2000 bytes gives 25. An
					' empty file leaves the loop before this line, so a size of 0 is never divided
					' by.
					Me.BeginInvoke(New SetProgressDelegate(AddressOf SetProgress), CInt(oFileStream.BaseStream.Position / lFileSize * 100))
				Loop
			Finally
				oFileStream.Close()
			End Try
		Catch ex As Exception
			MessageBox.Show("Could not open '" + sFileName + "'.", "Error Opening File", MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			' Runs even after an error, so the menu and command bar are always restored.
			Me.BeginInvoke(New SendFileFinishedDelegate(AddressOf SendFileFinished))
		End Try
	End Sub

	Private Sub AddHistory(ByVal text As String)
		' NUL characters are removed before the text is appended.
		m_oHistory.AppendLine(text.Replace(vbNullChar, ""))
		txtHistory.Text = m_oHistory.ToString
		txtHistory.Select(txtHistory.Text.Length, 0)
		txtHistory.ScrollToCaret()
	End Sub

	Private Sub SetProgress(ByVal progress As Integer)
		Me.pbProgress.Value = progress
	End Sub

	Private Sub SendFileFinished()
		Me.pbProgress.Visible = False
		Me.pnlCommand.Visible = True
		Me.mnuMain.Enabled = True
	End Sub

	Private Sub mnuDisconnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDisconnect.Click
		Me.Connected = False
	End Sub

	Private Sub mnuClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClear.Click
		m_oHistory = New StringBuilder
		txtHistory.Clear()
	End Sub

	Private Sub txtHistory_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtHistory.KeyDown
		If pnlCommand.Visible Then
			Dim oKey As Keys = e.KeyData
			' Shift is removed so the A-Z range test sees the bare key; any other modifier, such
			' as Ctrl, keeps the value outside the range.
			Dim bShiftPressed As Boolean = CBool(e.KeyData And Keys.Shift)
			If bShiftPressed Then
				oKey = oKey Xor Keys.Shift
			End If
			' If A-Z key, change text in command textbox and scroll it to the right so it shows the caret (last character typed)
			If oKey >= Keys.A AndAlso oKey <= Keys.Z Then
				txtCommand.Text += If(bShiftPressed, oKey.ToString.ToUpper, oKey.ToString.ToLower)
				txtCommand.Select(txtCommand.Text.Length, 0)
				txtCommand.ScrollToCaret()
				txtCommand.Focus()
			End If
		End If
	End Sub

	Private Sub txtCommand_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtCommand.KeyDown
		' Index -1 means nothing recalled; 0 is the newest command. Up moves to older entries and
		' stops at the oldest; Down stops at 0 and never returns to -1.
		If m_iCommandHistoryIndex + 1 < m_oCommandHistory.Count AndAlso e.KeyCode = Keys.Up Then
			m_iCommandHistoryIndex += 1
		ElseIf m_iCommandHistoryIndex > 0 AndAlso e.KeyCode = Keys.Down Then
			m_iCommandHistoryIndex -= 1
		Else
			Return
		End If
		e.Handled = True
		txtCommand.Text = m_oCommandHistory(m_iCommandHistoryIndex)
		txtCommand.Select(0, txtCommand.Text.Length)
		txtCommand.ScrollToCaret()
	End Sub

	Private Sub txtCommand_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCommand.KeyPress
		' Enter's key code (13) equals the carriage-return character.
		If Asc(e.KeyChar) = Keys.Enter Then
			Me.SendCommand()
		End If
	End Sub

	' Send a command to the device (resets command history reference, adds command to history, adds response to history if any, clears command text)
	Private Sub SendCommand()
		Dim sCommand = txtCommand.Text
		' Newest command goes first so Up recalls it, and recall restarts from the top.
		m_oCommandHistory.Insert(0, sCommand)
		m_iCommandHistoryIndex = -1
		Me.AddHistory(sCommand)
		Dim sResponse As String = m_oUSBDevice.SendCommand(sCommand, True)
		If sResponse IsNot Nothing Then
			Me.AddHistory(sResponse)
		End If
		txtCommand.Text = String.Empty
	End Sub

	' Set the "connected" state of the UI
	Private WriteOnly Property Connected() As Boolean
		Set(ByVal value As Boolean)
			If value Then
				' Enable features
				mnuSendFile.Enabled = True
				mnuDisconnect.Enabled = True
				' Allow commands to be entered by showing the command bar and focusing it
				pnlCommand.Visible = True
				txtCommand.Focus()
				' Start reading immediately
				m_oTryReadTimer.Change(0, 500)
			Else
				' Stop reading
				m_oTryReadTimer.Change(-1, -1)
				' Stopping the timer does not wait for a callback already running; pausing one
				' read period gives it time to finish before the device is closed.
				Thread.Sleep(500)
				' Close connection
				m_oUSBDevice.Close()
				' Disable features
				mnuSendFile.Enabled = False
				mnuDisconnect.Enabled = False
				' Disallow commands to be entered by hiding the command bar
				pnlCommand.Visible = False
			End If
		End Set
	End Property

	' Read from the device and write to history
	Private Sub TryReadCallback(ByVal state As Object)
		Dim sData = m_oUSBDevice.TryRead()
		If sData IsNot Nothing AndAlso sData.Length > 0 Then
			Me.BeginInvoke(New AddHistoryDelegate(AddressOf AddHistory), sData)
		End If
	End Sub

End Class
