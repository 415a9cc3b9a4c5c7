Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the terminal does, run through the main window and the Connect dialog against the driver
''' stand-in, whose devices echo what they are sent.
''' </summary>
Public Class TerminalTests
    Implements IDisposable

    ''' <summary>
    ''' The main window opened by the current test; Dispose closes it after each test.
    ''' </summary>
    Private m_oMain As frmMain

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A test that fails before Start returns leaves the field Nothing.
        If m_oMain Is Nothing Then Return
        ' Disconnect runs only when enabled, so the device is closed before the next test lists or
        ' opens it.
        If m_oMain.mnuDisconnect.Enabled Then m_oMain.mnuDisconnect.PerformClick()
        m_oMain.Dispose()
    End Sub

    Private Function History() As String
        Return m_oMain.txtHistory.Text
    End Function

    ''' <summary>
    ''' The main window is connected, and of the two devices only the one at index is open.
    ''' </summary>
    Private Sub AssertConnectedTo(index As Integer)
        Assert.True(m_oMain.pnlCommand.Visible)
        Assert.True(m_oMain.mnuSendFile.Enabled)
        Assert.True(IsOpen(index))
        ' 1 - index names the other of the first two devices, so this check only suits index 0 or
        ' 1.
        Assert.False(IsOpen(1 - index))
    End Sub

    <Fact>
    Public Sub StartShowsTheMainWindowAndTheConnectDialog()
        m_oMain = New frmMain
        Assert.NotNull(m_oMain.Icon)
        Assert.Equal({"Connect...", "Send File...", "Disconnect", "Clear"}, m_oMain.mnuMain.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text))
        Assert.Equal(Drawing.Color.Black, m_oMain.txtHistory.BackColor)
        Dim shown As Boolean
        ' The handler is registered before Show so its timer is already running when the dialog
        ' appears, and it fires inside the dialog's modal loop.
        WhenShown("Connect", Sub(dialog)
                                 shown = dialog.Modal
                                 CType(dialog, dlgConnect).btnCancel.PerformClick()
                             End Sub)
        m_oMain.Show()
        Pump(Function() shown)
        ' After Cancel the window stays unconnected, with the command bar hidden.
        Assert.False(m_oMain.pnlCommand.Visible)
    End Sub

    <Fact>
    Public Sub ConnectDialogListsTheDevicesAndRefreshesThem()
        m_oMain = Start(Sub(dialog)
                            Pump(Function() Not dialog.pnlLoading.Visible)
                            Dim rows = dialog.lvList.Items.Cast(Of ListViewItem).Select(Function(row) String.Join("|", row.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text)))
                            ' Each row joins description, VID and PID. For example, the device
                            ' field 04036001 in UI.Devices splits into 0403 and 6001, and the rows
                            ' keep that list's order.
                            Assert.Equal({"USB Serial Converter|0403|6001", "Dual RS232-HS A|0403|6010", "Other Vendor|9AC4|6001"}, rows)
                            ' LinkLabel has no PerformClick, so OnLinkClicked is raised directly.
                            ' The loading panel shows at once, and the reload finishes later.
                            Raise(dialog.lnkRefreshList, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(dialog.lnkRefreshList.Links(0)))
                            Assert.True(dialog.pnlLoading.Visible)
                            Pump(Function() Not dialog.pnlLoading.Visible)
                            Assert.Equal(3, dialog.lvList.Items.Count)
                            dialog.btnCancel.PerformClick()
                        End Sub)
    End Sub

    <Fact>
    Public Sub ConnectByDescriptionOpensTheDeviceAndTurnsConnected()
        m_oMain = Start(ByDescription())
        AssertConnectedTo(0)
    End Sub

    <Fact>
    Public Sub ConnectByVIDPIDOpensTheDeviceWithThatID()
        m_oMain = Start(Connect(Sub(dialog)
                                    dialog.txtVID.Text = "0403"
                                    dialog.txtPID.Text = "6010"
                                End Sub))
        ' VID 0403 with PID 6010 matches only the second device, index 1.
        AssertConnectedTo(1)

        ' A VID of 8000 or more is found too, and an empty PID connects to nothing.
        Dim message = WhenCouldNotConnect()
        WhenShown("Connect", Sub(dialog) Connect(Sub(d)
                                                     d.txtVID.Text = "9AC4"
                                                     d.txtPID.Text = "6001"
                                                 End Sub)(CType(dialog, dlgConnect)))
        m_oMain.mnuConnect.PerformClick()
        ' AssertConnectedTo only handles indexes 0 and 1, so the third device is checked directly.
        Assert.True(IsOpen(2))
        WhenShown("Connect", Sub(dialog) Connect(Sub(d) d.optVIDPID.Checked = True)(CType(dialog, dlgConnect)))
        m_oMain.mnuConnect.PerformClick()
        Assert.True(message())
    End Sub

    <Fact>
    Public Sub ConnectByListChoiceOpensTheChosenRow()
        ' Row 1 is Dual RS232-HS A, the device at index 1.
        m_oMain = Start(Connect(Sub(dialog) dialog.lvList.Items(1).Selected = True))
        AssertConnectedTo(1)
    End Sub

    <Fact>
    Public Sub LineFeedTerminatorEndsCommandsAndReplies()
        m_oMain = Start(Connect(Sub(dialog)
                                    dialog.optLineFeedTerminator.Checked = True
                                    ' Turning handshaking off makes clsUSBDevice.SetUp choose
                                    ' FT_FLOW_NONE instead of RTS/CTS.
                                    dialog.chkHandshaking.Checked = False
                                    dialog.txtDescription.Text = "USB Serial Converter"
                                End Sub))
        Type(m_oMain, "hi")
        ' The echo comes back as "hi" plus the line-feed terminator. The history therefore ends in
        ' two line feeds, one more than in CommandAndReplyGoIntoTheHistory.
        Assert.Equal("hi" & vbLf & "hi" & vbLf & vbLf, History)
    End Sub

    <Fact>
    Public Sub CancelLeavesTheStateAndAFailedConnectDisconnects()
        m_oMain = Start(ByDescription())
        WhenShown("Connect", Sub(dialog) CType(dialog, dlgConnect).btnCancel.PerformClick())
        m_oMain.mnuConnect.PerformClick()
        Assert.True(m_oMain.pnlCommand.Visible)
        ' Cancelling a second Connect dialog keeps the device already open.
        Assert.True(IsOpen(0))

        Dim message = WhenCouldNotConnect()
        ' A failed connect closes the earlier device too, not just the attempt.
        WhenShown("Connect", Sub(dialog) ByDescription("No Such Device")(CType(dialog, dlgConnect)))
        m_oMain.mnuConnect.PerformClick()
        Assert.True(message())
        Assert.False(m_oMain.pnlCommand.Visible)
        Assert.False(IsOpen(0))
    End Sub

    <Fact>
    Public Sub CommandAndReplyGoIntoTheHistory()
        m_oMain = Start(ByDescription())
        Type(m_oMain, "hello")
        Assert.Equal("hello" & vbLf & "hello" & vbLf, History)
        ' Sending empties the command bar.
        Assert.Equal("", m_oMain.txtCommand.Text)
    End Sub

    <Fact>
    Public Sub LettersTypedInTheHistoryGoOnAtTheEndOfTheCommandBar()
        m_oMain = Start(ByDescription())
        m_oMain.txtCommand.Text = "ab"
        ' Shift with C arrives as an uppercase letter. The digit key that follows is not appended,
        ' as "abC" shows.
        Raise(m_oMain.txtHistory, "OnKeyDown", New KeyEventArgs(Keys.C Or Keys.Shift))
        Raise(m_oMain.txtHistory, "OnKeyDown", New KeyEventArgs(Keys.D1))
        Assert.Equal("abC", m_oMain.txtCommand.Text)
        ' The caret sits after the last character: 3 is the length of "abC".
        Assert.Equal(3, m_oMain.txtCommand.SelectionStart)
        Assert.Equal(0, m_oMain.txtCommand.SelectionLength)
    End Sub

    <Fact>
    Public Sub UpAndDownRecallTheCommandsSent()
        m_oMain = Start(ByDescription())
        For Each sCommand In {"one", "two", "three"}
            Type(m_oMain, sCommand)
        Next
        Dim recalled As New List(Of String)
        For Each key In {Keys.Up, Keys.Up, Keys.Up, Keys.Up, Keys.Down}
            Raise(m_oMain.txtCommand, "OnKeyDown", New KeyEventArgs(key))
            recalled.Add(m_oMain.txtCommand.Text)
        Next
        ' Up walks from the newest command to the oldest and stops at "one", and Down then steps
        ' forward to "two".
        Assert.Equal({"three", "two", "one", "one", "two"}, recalled)
    End Sub

    <Fact>
    Public Sub DataFromTheDeviceIsShownByTheTimer()
        Dim device As clsUSBDevice = Nothing
        m_oMain = Start(Sub(dialog)
                            ByDescription()(dialog)
                            device = dialog.USBDevice
                        End Sub)
        ' Writing past the form means no SendCommand is waiting for this reply. Only the form's
        ' own polling can bring the echo into the history, and the sent text itself is not added
        ' there.
        device.Write("ping")
        Pump(Function() History() = "ping" & vbLf)
    End Sub

    <Fact>
    Public Sub SendFileWritesEachLineAndEchoesSmallFiles()
        Dim file = Path.GetTempFileName()
        IO.File.WriteAllText(file, "line one" & vbLf & "line two" & vbLf)
        m_oMain = Start(ByDescription())
        WhenShown("Open", Sub(dialog)
                              ' The open dialog's file-name box is found as its only editable
                              ' combo box.
                              dialog.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                              dialog.Controls.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                          End Sub)
        m_oMain.mnuSendFile.PerformClick()
        ' The send has finished once the menu is enabled again and the command bar is back.
        Pump(Function() m_oMain.mnuMain.Enabled AndAlso m_oMain.pnlCommand.Visible)
        Assert.Equal(100, m_oMain.pbProgress.Value)
        Assert.False(m_oMain.pbProgress.Visible)
        ' Each line is echoed, and comes back from the device with its terminator.
        Pump(Function() History.Replace(vbLf, "").Length = 32)
        ' Keeping only lines of length 8 picks out the echoed lines. This matches only while the
        ' device replies do not form 8-character lines of their own.
        Assert.Equal({"line one", "line two"}, History.Split(CChar(vbLf)).Where(Function(l) l.Length = 8))
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub DisconnectClosesTheDeviceAndHidesTheCommandBar()
        m_oMain = Start(ByDescription())
        m_oMain.mnuDisconnect.PerformClick()
        Assert.False(m_oMain.pnlCommand.Visible)
        Assert.False(m_oMain.mnuDisconnect.Enabled)
        ' The device's open flag is cleared, not just the window's state.
        Assert.False(IsOpen(0))
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheHistory()
        m_oMain = Start(ByDescription())
        Type(m_oMain, "old")
        m_oMain.mnuClear.PerformClick()
        Assert.Equal("", History)
        Type(m_oMain, "new")
        ' After Clear, new history starts from empty, with nothing left from "old".
        Assert.Equal("new" & vbLf & "new" & vbLf, History)
    End Sub
End Class
