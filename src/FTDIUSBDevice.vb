Imports System.Runtime.InteropServices
Imports System.Text

''' <summary>
''' FTDI USB device base class.
''' </summary>
''' <remarks>
''' Requires the FTDI Windows Drivers to be installed.
''' </remarks>
<CLSCompliant(False)>
Public MustInherit Class FTDIUSBDevice
    ' FT_STATUS
    ''' <summary>
    ''' Status codes returned by every driver call. FT_Status holds the most recent one.
    ''' </summary>
    Protected Const FT_OK As UInteger = 0
    Protected Const FT_INVALID_HANDLE As UInteger = 1
    Protected Const FT_DEVICE_NOT_FOUND As UInteger = 2
    Protected Const FT_DEVICE_NOT_OPENED As UInteger = 3
    Protected Const FT_IO_ERROR As UInteger = 4
    Protected Const FT_INSUFFICIENT_RESOURCES As UInteger = 5
    Protected Const FT_INVALID_PARAMETER As UInteger = 6
    Protected Const FT_INVALID_BAUD_RATE As UInteger = 7
    Protected Const FT_DEVICE_NOT_OPENED_FOR_ERASE As UInteger = 8
    Protected Const FT_DEVICE_NOT_OPENED_FOR_WRITE As UInteger = 9
    Protected Const FT_FAILED_TO_WRITE_DEVICE As UInteger = 10
    Protected Const FT_EEPROM_READ_FAILED As UInteger = 11
    Protected Const FT_EEPROM_WRITE_FAILED As UInteger = 12
    Protected Const FT_EEPROM_ERASE_FAILED As UInteger = 13
    Protected Const FT_EEPROM_NOT_PRESENT As UInteger = 14
    Protected Const FT_EEPROM_NOT_PROGRAMMED As UInteger = 15
    Protected Const FT_INVALID_ARGS As UInteger = 16
    Protected Const FT_NOT_SUPPORTED As UInteger = 17
    Protected Const FT_OTHER_ERROR As UInteger = 18

    Protected Const FT_OPEN_BY_SERIAL_NUMBER As UInteger = 1
    Protected Const FT_OPEN_BY_DESCRIPTION As UInteger = 2

    Protected Const FT_BITS_8 As Byte = 8
    Protected Const FT_BITS_7 As Byte = 7
    Protected Const FT_STOP_BITS_1 As Byte = 0
    ''' <summary>
    ''' The code for two stop bits is 2, not 1.
    ''' </summary>
    Protected Const FT_STOP_BITS_2 As Byte = 2
    Protected Const FT_PARITY_NONE As Byte = 0
    Protected Const FT_PARITY_ODD As Byte = 1
    Protected Const FT_PARITY_EVEN As Byte = 2
    Protected Const FT_PARITY_MARK As Byte = 3
    Protected Const FT_PARITY_SPACE As Byte = 4
    Protected Const FT_FLOW_NONE As UShort = 0
    ''' <summary>
    ''' Flow modes are separate bits (&amp;H100, &amp;H200, &amp;H400) passed in one UShort.
    ''' </summary>
    Protected Const FT_FLOW_RTS_CTS As UShort = 256
    Protected Const FT_FLOW_DTR_DSR As UShort = 512
    Protected Const FT_FLOW_XON_XOFF As UShort = 1024

    Protected Const FT_PURGE_RX As UInt32 = 1
    Protected Const FT_PURGE_TX As UInt32 = 2

    Protected Const FT_FLAGS_OPENED As Integer = &H1

    Public Structure FT_DEVICE_INFO
        Public Index As UInteger
        Public Flags As UInteger
        Public Type As UInteger
        Public ID As UInteger
        Public Loc As UInteger
        Public SerialNumber As String
        Public Description As String
        Public ftHandle As ULong 'handle
    End Structure

    ''' <summary>
    ''' USB Handle.
    ''' </summary>
    Protected FT_Handle As ULong 'handle

    ''' <summary>
    ''' FT USB Function Input Buffer. Default to 1 MByte.
    ''' </summary>
    Protected FT_In_Buffer() As Byte = New Byte(0 To 1048575) {}
    ''' <summary>
    ''' FT USB Function Output Buffer.  Default to 1 MByte.
    ''' </summary>
    Protected FT_Out_Buffer() As Byte = New Byte(0 To 1048576) {}

    ''' <summary>
    ''' Serial Number.
    ''' </summary>
    Protected FT_Serial_Number As String

    ''' <summary>
    ''' Common Return Status.
    ''' </summary>
    Protected FT_Status As UInteger

    ''' <summary>
    ''' Serializes GetDeviceInfoList across all instances and threads.
    ''' </summary>
    Private Shared SharedFunctionLockObject As New Object

#Region "Internal Direct DLL Calls"
    <DllImport("FTD2XX.DLL", EntryPoint:="FT_Close", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function FT_Close(lngHandle As ULong) As UInteger
    End Function
    <DllImport("FTD2XX.DLL", EntryPoint:="FT_CreateDeviceInfoList", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function FT_CreateDeviceInfoList(ByRef dwNumDevs As UInteger) As UInteger
    End Function
    ''' <summary>
    ''' Ansi with ExactSpelling, so serial number and description come back as single-byte text.
    ''' </summary>
    <DllImport("FTD2XX.DLL", EntryPoint:="FT_GetDeviceInfoDetail", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
    Private Shared Function FT_GetDeviceInfoDetail(dwIndex As UInteger, ByRef dwFlags As UInteger, ByRef dwType As UInteger, ByRef dwID As UInteger, ByRef dwLocId As UInteger, pcSerialNumber As IntPtr, pcDescription As IntPtr, ByRef ftHandle As ULong) As UInteger
    End Function
    <DllImport("FTD2XX.DLL", EntryPoint:="FT_GetQueueStatus", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function FT_GetQueueStatus(ftHandle As ULong, ByRef dwAmountInRxQueue As UInteger) As UInteger
    End Function
    <DllImport("FTD2XX.DLL", EntryPoint:="FT_Open", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function FT_Open(iDevice As Integer, ByRef ftHandle As ULong) As UInteger
    End Function
    <DllImport("FTD2XX.DLL", EntryPoint:="FT_OpenEx", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function FT_OpenEx(<MarshalAs(UnmanagedType.LPStr)> pvArg1 As String, dwFlags As UInteger, ByRef ftHandle As ULong) As UInteger
    End Function
    <DllImport("FTD2XX.DLL", EntryPoint:="FT_Purge", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function FT_Purge(ftHandle As ULong, dwMask As UInteger) As UInteger
    End Function
    <DllImport("FTD2XX.DLL", EntryPoint:="FT_Read", CharSet:=CharSet.Auto, SetLastError:=True)>
    Protected Shared Function FT_Read(ftHandle As ULong, lpBuffer As IntPtr, dwBytesToRead As UInteger, ByRef dwBytesReturned As UInteger) As UInteger
    End Function
    <DllImport("FTD2XX.DLL", EntryPoint:="FT_ResetDevice", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function FT_ResetDevice(ftHandle As ULong) As UInteger
    End Function
    <DllImport("FTD2XX.DLL", EntryPoint:="FT_SetBaudRate", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function FT_SetBaudRate(ftHandle As ULong, dwBaudRate As UInteger) As UInteger
    End Function
    <DllImport("FTD2XX.DLL", EntryPoint:="FT_SetDataCharacteristics", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function FT_SetDataCharacteristics(ftHandle As ULong, uWordLength As Byte, uStopBits As Byte, uParity As Byte) As UInteger
    End Function
    <DllImport("FTD2XX.DLL", EntryPoint:="FT_SetFlowControl", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function FT_SetFlowControl(ftHandle As ULong, usFlowControl As UShort, uXon As Byte, uXoff As Byte) As UInteger
    End Function
    <DllImport("FTD2XX.DLL", EntryPoint:="FT_Write", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function FT_Write(ftHandle As ULong, lpBuffer As IntPtr, dwBytesToWrite As UInteger, ByRef dwBytesWritten As UInteger) As UInteger
    End Function
    ''' <summary>
    ''' Overload that marshals a String as a null-terminated ANSI buffer.
    ''' </summary>
    <DllImport("FTD2XX.DLL", EntryPoint:="FT_Write", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function FT_Write(ftHandle As ULong, <MarshalAs(UnmanagedType.LPStr)> lpBuffer As String, dwBytesToWrite As UInteger, ByRef dwBytesWritten As UInteger) As UInteger
    End Function
#End Region

#Region "Construction/Destruction"
    Protected Sub New()

    End Sub
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Returns 'true' if the most recently called function returned FT_OK.
    ''' </summary>
    ''' <returns>
    ''' Boolean: True or False.
    ''' </returns>
    Public Function StatusIsOK() As Boolean
        ' Reflects only the last call made on this instance, because every method overwrites
        ' FT_Status.
        Return FT_Status = FT_OK
    End Function
    ''' <summary>
    ''' Close an FTDI USB device.
    ''' </summary>
    ''' <returns>Boolean: True = Success / False = unsuccessful.</returns>
    Public Overridable Function Close() As Boolean
        FT_Status = FT_Close(FT_Handle)
        Return FT_Status = FT_OK
    End Function
    ''' <summary>
    ''' Returns the number of bytes in the queue ready to be read from the FTDI USB Output End Point Buffer.
    ''' </summary>
    ''' <returns>UInteger: number of bytes</returns>
    Protected Function Get_USB_Device_Queue_Status() As UInteger
        Dim qstat As UInteger

        FT_Status = FT_GetQueueStatus(FT_Handle, qstat)
        ' On failure the function falls through and returns 0, the same as an empty queue. Use
        ' StatusIsOK to tell the two apart.
        If FT_Status = FT_OK Then Return qstat
    End Function
    ''' <summary>
    ''' Open an FTDI USB device by Index.
    ''' </summary>
    ''' <param name="DeviceIndex">Integer: DeviceIndex</param>
    ''' <returns>Boolean: True = Success / False = unsuccessful.</returns>
    Public Overridable Function OpenByIndex(DeviceIndex As Integer) As Boolean
        FT_Status = FT_Open(DeviceIndex, FT_Handle)
        Return FT_Status = FT_OK
    End Function
    ''' <summary>
    ''' Open an FTDI USB device by its description string
    ''' </summary>
    ''' <param name="Description">String: Description String</param>
    ''' <returns>Boolean: True = Success / False = unsuccessful.</returns>
    Public Overridable Function OpenByDescription(Description As String) As Boolean
        FT_Status = FT_OpenEx(Description, FT_OPEN_BY_DESCRIPTION, FT_Handle)
        Return FT_Status = FT_OK
    End Function
    ''' <summary>
    ''' Open an FTDI USB device by serial number.
    ''' </summary>
    ''' <param name="SerialNumber">String: Serial Number</param>
    ''' <returns>Boolean: True = Success / False = unsuccessful.</returns>
    Protected Function OpenBySerialNumber(SerialNumber As String) As Boolean
        FT_Status = FT_OpenEx(SerialNumber, FT_OPEN_BY_SERIAL_NUMBER, FT_Handle)
        Return FT_Status = FT_OK
    End Function
    ''' <summary>
    ''' Open an FTDI USB device by VID + PID, optionally on the channel whose serial number ends with the given text.
    ''' </summary>
    ''' <param name="vidpid"></param>
    ''' <param name="channel">Serial number suffix of the channel, or Nothing for the first match</param>
    ''' <returns></returns>
    Public Function OpenByVIDPID(vidpid As Integer, Optional channel As String = Nothing) As Boolean
        ' FT_Status reads as not found when nothing matches or enumeration throws.
        Dim StatusCopy As UInteger = FT_DEVICE_NOT_FOUND
        Try
            Dim devinfos As FT_DEVICE_INFO() = GetDeviceInfoList()
            ' The first device in enumeration order that matches is opened.
            For i = 0 To devinfos.Count - 1
                ' ID is the value the driver reports for the device, compared with vidpid's 32 bits,
                ' so a VID of 8000 or more, which makes vidpid negative, matches too.
                If devinfos(i).ID = (vidpid And &HFFFFFFFFL) Then
                    ' For example, channel "A" picks the device whose serial number ends in A.
                    ' Nothing accepts any match.
                    If channel Is Nothing OrElse devinfos(i).SerialNumber.EndsWith(channel) Then
                        Dim result As Boolean = OpenByIndex(devinfos(i).Index)
                        ' Saved so the Finally block leaves OpenByIndex's status in FT_Status
                        ' rather than replacing it.
                        StatusCopy = FT_Status
                        Return result
                    End If
                End If
            Next
        Finally
            FT_Status = StatusCopy
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Purge receive and transmit buffers.
    ''' </summary>
    ''' <returns>Boolean: True = Success / False = unsuccessful.</returns>
    Public Function Purge() As Boolean
        ' Mask 1 Or 2 = 3 clears both receive and transmit buffers.
        FT_Status = FT_Purge(FT_Handle, FT_PURGE_RX Or FT_PURGE_TX)
        Return FT_Status = FT_OK
    End Function
    ''' <summary>
    ''' Read bytes from the FTDI USB Output End Point Buffer.
    ''' </summary>
    ''' <param name="Read_Count">UInteger: Number of bytes to be read from the end point</param>
    ''' <returns>UInteger: Number of bytes read</returns>
    ''' <remarks>
    ''' Use the Get_USB_Device_Queue_Status function to determine the number of bytes available in
    ''' the USB Output End Point Buffer.
    ''' Read data will be found in the FT_In_Buffer array.
    ''' </remarks>
    Protected Function Read_Data_Bytes(Read_Count As UInteger) As UInteger
        Dim BytesReturned As UInteger = 0

        ' Pinned so the GC cannot move the buffer while the driver writes into it. Read_Count must
        ' not exceed FT_In_Buffer's 1,048,576 bytes.
        Using pin = New PinPtr(Of Byte())(FT_In_Buffer)
            FT_Status = FT_Read(FT_Handle, pin.Ptr, Read_Count, BytesReturned)
        End Using
        ' On failure the function falls through and returns 0, the same as reading nothing.
        If FT_Status = FT_OK Then Return BytesReturned
    End Function
    ''' <summary>
    ''' ResetDevice
    ''' </summary>
    ''' <returns></returns>
    Public Function ResetDevice() As Boolean
        FT_Status = FT_ResetDevice(FT_Handle)
        Return FT_Status = FT_OK
    End Function
    ''' <summary>
    ''' SetBaudRate
    ''' </summary>
    ''' <param name="baudRate"></param>
    ''' <returns></returns>
    Protected Function SetBaudRate(baudRate As UInteger) As Boolean
        FT_Status = FT_SetBaudRate(FT_Handle, baudRate)
        Return FT_Status = FT_OK
    End Function
    ''' <summary>
    ''' SetDataCharacteristics
    ''' </summary>
    ''' <param name="dataBits"></param>
    ''' <param name="stopBits"></param>
    ''' <param name="parity"></param>
    ''' <returns></returns>
    Protected Function SetDataCharacteristics(dataBits As Byte, stopBits As Byte, parity As Byte) As Boolean
        FT_Status = FT_SetDataCharacteristics(FT_Handle, dataBits, stopBits, parity)
        Return FT_Status = FT_OK
    End Function
    ''' <summary>
    ''' SetFlowControl
    ''' </summary>
    ''' <param name="flowControl"></param>
    ''' <returns></returns>
    Protected Function SetFlowControl(flowControl As UShort) As Boolean
        ' &H11 and &H13 are the ASCII XON and XOFF characters (DC1, DC3) used by FT_FLOW_XON_XOFF.
        FT_Status = FT_SetFlowControl(FT_Handle, flowControl, &H11, &H13)
        Return FT_Status = FT_OK
    End Function
    ''' <summary>
    ''' Write bytes to the FTDI USB Input End Point Buffer.
    ''' </summary>
    ''' <param name="Write_Count">Integer: Number of bytes to write</param>
    ''' <returns>UInteger: Number of bytes written</returns>
    Protected Function Write_Data_Bytes(Write_Count As Integer) As UInteger
        Dim BytesWritten As UInteger

        Using pin = New PinPtr(Of Byte())(FT_Out_Buffer)
            ' CUInt throws OverflowException for a negative Write_Count. Write_Count must not
            ' exceed FT_Out_Buffer's length, and the data must already be in the buffer.
            FT_Status = FT_Write(FT_Handle, pin.Ptr, CUInt(Write_Count), BytesWritten)
        End Using
        ' On failure the function returns 0, the same as writing nothing.
        If FT_Status = FT_OK Then Return BytesWritten
    End Function
    ''' <summary>
    ''' Write a string to the FTDI USB End Point In Buffer.
    ''' </summary>
    ''' <param name="StringData">String to write</param>
    ''' <param name="bytesWritten">Number of bytes written</param>
    ''' <returns>Boolean: True = Success / False = unsuccessful.</returns>
    Protected Function WriteString(StringData As String, Optional ByRef bytesWritten As UInteger = Nothing) As Boolean
        ' Length counts chars, which equals the bytes sent only when each char maps to one ANSI
        ' byte. The marshalled terminator is not sent. A Nothing StringData throws before the
        ' call.
        FT_Status = FT_Write(FT_Handle, StringData, CUInt(StringData.Length), bytesWritten)
        Return FT_Status = FT_OK
    End Function
    ''' <summary>
    ''' Returns the list of located FTDI USB devices.
    ''' </summary>
    ''' <returns>FT_DEVICE_INFO(): The located devices. Returns an empty array if the list could not be
    ''' created or no devices are found.
    ''' </returns>
    Public Shared Function GetDeviceInfoList() As FT_DEVICE_INFO()
        Dim ftDevCount As UInteger = 0
        Dim ftDeviceInfoList() As FT_DEVICE_INFO = New FT_DEVICE_INFO() {}

        ' Building the list and reading details by index are separate driver calls. The lock keeps
        ' another call of this method from rebuilding the list between them.
        SyncLock SharedFunctionLockObject
            ' The ftDevCount > 0 test also keeps ftDevCount - 1 below from underflowing the
            ' UInteger.
            If FT_CreateDeviceInfoList(ftDevCount) = FT_OK AndAlso ftDevCount > 0 Then
                ReDim ftDeviceInfoList(CInt(ftDevCount) - 1)
                For i As UInteger = 0 To ftDevCount - 1
                    With ftDeviceInfoList(i)
                        ' Set before the detail call because .Index is the index passed to it.
                        .Index = i
                        ' Fixed 16- and 64-byte buffers receive NUL-terminated ASCII text.
                        Dim serialnbr(0 To 15) As Byte
                        Dim description(0 To 63) As Byte

                        Dim sn = GCHandle.Alloc(serialnbr, GCHandleType.Pinned)
                        Dim desc = GCHandle.Alloc(description, GCHandleType.Pinned)
                        FT_GetDeviceInfoDetail(.Index, .Flags, .Type, .ID, .Loc, sn.AddrOfPinnedObject(), desc.AddrOfPinnedObject(), .ftHandle)
                        ' Pins can be released once the call returns, because the managed arrays
                        ' still hold the text.
                        sn.Free()
                        desc.Free()
                        .SerialNumber = Encoding.ASCII.GetString(serialnbr)
                        ' Keeps only the text before the first NUL.
                        .SerialNumber = .SerialNumber.Remove(.SerialNumber.IndexOf(vbNullChar))
                        .Description = Encoding.ASCII.GetString(description)
                        .Description = .Description.Remove(.Description.IndexOf(vbNullChar))
                    End With
                Next
            End If
        End SyncLock
        ' Returns an empty array when list creation fails or no devices are attached.
        Return ftDeviceInfoList
    End Function
#End Region
End Class
