Imports System.Text
Imports System.Threading

''' <summary>
''' FTDI USB device used as a command terminal: each command is sent followed by a terminator byte.
''' </summary>
<CLSCompliant(False)>
Public Class clsUSBDevice
    Inherits FTDIUSBDevice

    ''' <summary>
    ''' How long SendCommand waits for the terminator of a reply, in milliseconds.
    ''' </summary>
    Private Const ResponseTimeout As Integer = 500

    Private m_bHandshaking As Boolean

    ''' <summary>
    ''' Keeps SendCommand and TryRead, which run on different threads, from reading at the same time.
    ''' </summary>
    Private m_oReadLock As New Object

    ''' <summary>
    ''' Byte sent after every command and expected at the end of a reply.
    ''' </summary>
    Public Property CommandTerminator As Byte

    Public Sub New(commandTerminator As Byte, handshaking As Boolean)
        Me.CommandTerminator = commandTerminator
        m_bHandshaking = handshaking
    End Sub

    Public Function ConnectByDescription(description As String) As Boolean
        Return OpenByDescription(description) AndAlso SetUp()
    End Function

    Public Function ConnectByVIDPID(vidpid As Integer) As Boolean
        Return OpenByVIDPID(vidpid) AndAlso SetUp()
    End Function

    Public Function ConnectByIndex(index As Integer) As Boolean
        Return OpenByIndex(index) AndAlso SetUp()
    End Function

    ''' <summary>
    ''' Sets the opened device's line up: 8 data bits, 1 stop bit, no parity, RTS/CTS when handshaking.
    ''' </summary>
    Private Function SetUp() As Boolean
        Return ResetDevice() AndAlso
            SetDataCharacteristics(FT_BITS_8, FT_STOP_BITS_1, FT_PARITY_NONE) AndAlso
            SetFlowControl(If(m_bHandshaking, FT_FLOW_RTS_CTS, FT_FLOW_NONE)) AndAlso
            Purge()
    End Function

    ''' <summary>
    ''' Sends the text followed by the CommandTerminator byte.
    ''' </summary>
    Public Sub Write(text As String)
        Dim count As Integer = Encoding.ASCII.GetBytes(text, 0, text.Length, FT_Out_Buffer, 0)
        FT_Out_Buffer(count) = CommandTerminator
        Write_Data_Bytes(count + 1)
    End Sub

    ''' <summary>
    ''' Sends a command and, when waitForResponse, returns the reply read until the CommandTerminator
    ''' byte or the timeout; Nothing when nothing came.
    ''' </summary>
    Public Function SendCommand(command As String, waitForResponse As Boolean) As String
        SyncLock m_oReadLock
            Write(command)
            If Not waitForResponse Then Return Nothing
            Dim oResponse As New StringBuilder
            Dim oWatch = Stopwatch.StartNew()
            Do
                oResponse.Append(ReadQueued())
                If oResponse.ToString.IndexOf(Convert.ToChar(CommandTerminator)) >= 0 Then Exit Do
                Thread.Sleep(10)
            Loop While oWatch.ElapsedMilliseconds < ResponseTimeout
            If oResponse.Length = 0 Then Return Nothing
            Return oResponse.ToString
        End SyncLock
    End Function

    ''' <summary>
    ''' Returns what the device has queued now, or Nothing when nothing is queued. Never waits.
    ''' </summary>
    Public Function TryRead() As String
        SyncLock m_oReadLock
            Return ReadQueued()
        End SyncLock
    End Function

    Private Function ReadQueued() As String
        Dim queued As UInteger = Get_USB_Device_Queue_Status()
        If queued = 0 Then Return Nothing
        Dim count As UInteger = Read_Data_Bytes(Math.Min(queued, CUInt(FT_In_Buffer.Length)))
        If Not StatusIsOK() Then Return Nothing
        Return Encoding.ASCII.GetString(FT_In_Buffer, 0, CInt(count))
    End Function
End Class
