''' <summary>
''' A dialog that lets the user choose an FTDI USB device by description text, by hex VID and PID,
''' or by picking a row from a list, and then opens a clsUSBDevice. The device list is built on a
''' thread-pool thread and sent back to the UI thread to fill the ListView. Typing in a field or
''' selecting a row checks the matching option, and that option sets ConnectBy. The connect button
''' reads ConnectBy to choose how to connect. The dialog result is OK only when the connection
''' succeeds, and the caller then reads USBDevice.
''' </summary>
Public Class dlgConnect

    Private m_oUSBDevice As clsUSBDevice

    Public ReadOnly Property USBDevice() As clsUSBDevice
        Get
            Return m_oUSBDevice
        End Get
    End Property

    Private m_iConnectBy As ConnectByEnum = ConnectByEnum.Description
    Private Property ConnectBy() As ConnectByEnum
        Get
            Return m_iConnectBy
        End Get
        Set(ByVal value As ConnectByEnum)
            m_iConnectBy = value
            Select Case m_iConnectBy
                Case ConnectByEnum.Description
                Case ConnectByEnum.ID
                Case ConnectByEnum.Index
            End Select
        End Set
    End Property

    Private Enum ConnectByEnum
        Description
        ID
        Index
    End Enum

    ''' <summary>
    ''' Becomes True only in Load, so TextChanged and SelectedIndexChanged events raised while the
    ''' controls are first set up do not check an option.
    ''' </summary>
    Private m_loaded As Boolean

    Private Sub dlgConnect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Device enumeration runs off the UI thread so the form can appear before it finishes.
        Threading.ThreadPool.QueueUserWorkItem(New Threading.WaitCallback(AddressOf RefreshDeviceList))
        m_loaded = True
    End Sub

    Private Sub lnkRefreshList_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkRefreshList.LinkClicked
        lvList.Items.Clear()
        ' The loading panel stays shown until PopulateDeviceList hides it on the UI thread.
        pnlLoading.Visible = True
        Threading.ThreadPool.QueueUserWorkItem(New Threading.WaitCallback(AddressOf RefreshDeviceList))
    End Sub

    Private Delegate Sub PopulateDeviceListDelegate(ByVal devices() As FTDIUSBDevice.FT_DEVICE_INFO)
    Private Sub RefreshDeviceList(ByVal state As Object)
        ' GetDeviceInfoList runs on the pool thread, and BeginInvoke passes its array to
        ' PopulateDeviceList on the UI thread, because only that thread may touch lvList.
        Me.BeginInvoke(New PopulateDeviceListDelegate(AddressOf PopulateDeviceList), New Object() {FTDIUSBDevice.GetDeviceInfoList()})
    End Sub

    Private Sub PopulateDeviceList(ByVal devices() As FTDIUSBDevice.FT_DEVICE_INFO)
        ' Cleared here too, so that rows from an earlier refresh that ended first are not kept.
        lvList.Items.Clear()
        For Each device As FTDIUSBDevice.FT_DEVICE_INFO In devices
            With lvList.Items.Add(device.Description)
                ' ID holds the VID in its upper 16 bits and the PID in its lower 16, so an ID of
                ' &H12345678 shows as "1234" and "5678".
                .SubItems.AddRange({Hex(device.ID \ &H10000).PadLeft(4, "0"c), Hex(device.ID Mod &H10000).PadLeft(4, "0"c)})
                ' The list is cleared and filled in array order, so each row's Index equals its
                ' position in devices; ConnectByIndex later receives this value.
                .Tag = .Index
            End With
        Next
        pnlLoading.Visible = False
    End Sub

    Private Sub txtDescription_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDescription.TextChanged
        If Not m_loaded Then Exit Sub
        optDescription.Checked = True
    End Sub

    Private Sub optDescription_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDescription.CheckedChanged
        ' CheckedChanged also fires on the option being unchecked, so only the newly checked
        ' option changes ConnectBy.
        If Not optDescription.Checked Then Exit Sub
        ConnectBy = ConnectByEnum.Description
    End Sub

    Private Sub txtVIDPID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtVID.TextChanged, txtPID.TextChanged
        If Not m_loaded Then Exit Sub
        optVIDPID.Checked = True
    End Sub

    Private Sub optVIDPID_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optVIDPID.CheckedChanged
        If Not optVIDPID.Checked Then Exit Sub
        ConnectBy = ConnectByEnum.ID
    End Sub

    Private Sub lvList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvList.SelectedIndexChanged
        If Not m_loaded Then Exit Sub
        optList.Checked = True
    End Sub

    Private Sub optList_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optList.CheckedChanged
        If Not optList.Checked Then Exit Sub
        ConnectBy = ConnectByEnum.Index
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        ' The result starts as Abort. A failed attempt, or an early exit, leaves it as Abort; only
        ' a successful connection changes it to OK.
        Me.DialogResult = Windows.Forms.DialogResult.Abort
        ' The terminator byte is 10 when the line-feed option is checked, otherwise 0.
        m_oUSBDevice = New clsUSBDevice(If(optLineFeedTerminator.Checked, CByte(10), CByte(0)), chkHandshaking.Checked)
        If optNullTerminator.Checked Then m_oUSBDevice.CommandTerminator = 0
        Dim connected As Boolean
        Select Case ConnectBy
            Case ConnectByEnum.Description
                connected = m_oUSBDevice.ConnectByDescription(txtDescription.Text)
            Case ConnectByEnum.ID
                ' VID and PID are read as 16-bit hex and packed as in the list; the shift keeps a VID
                ' of 8000 or more from overflowing Integer. Empty or non-hex text connects to nothing.
                Dim vid, pid As UShort
                If UShort.TryParse(txtVID.Text, Globalization.NumberStyles.HexNumber, Nothing, vid) AndAlso UShort.TryParse(txtPID.Text, Globalization.NumberStyles.HexNumber, Nothing, pid) Then
                    connected = m_oUSBDevice.ConnectByVIDPID(CInt(vid) << 16 Or pid)
                End If
            Case ConnectByEnum.Index
                ' A connection is tried only when exactly one row is selected.
                If lvList.SelectedItems.Count = 1 Then
                    connected = m_oUSBDevice.ConnectByIndex(CInt(lvList.SelectedItems(0).Tag))
                Else
                    Exit Sub
                End If
        End Select
        If connected Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            ' A failed device is closed, but USBDevice still returns it, so callers must check for
            ' OK first.
            m_oUSBDevice.Close()
        End If
    End Sub

End Class
