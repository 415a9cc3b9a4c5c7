Imports System.Reflection

''' <summary>
''' Drives the program's forms as a user would: answers the modal dialogs they open, raises the key
''' and link events of their controls and waits for what the program does in the background.
''' </summary>
Module UI
    Public Const Devices As String = "04036001,FT1A2B3C,USB Serial Converter;04036010,FT4D5E6FA,Dual RS232-HS A;9AC46001,FT9AC4,Other Vendor"

    Sub New()
        ' The driver stand-in reads its devices on its first call.
        Environment.SetEnvironmentVariable("FTD2XX_STUB_DEVICES", Devices)
    End Sub

    ''' <summary>
    ''' Runs action on the form titled title once it is shown, from a timer that modal loops pump too.
    ''' </summary>
    Sub WhenShown(title As String, action As Action(Of Form))
        Dim timer As New Timer With {.Interval = 20}
        AddHandler timer.Tick,
            Sub()
                Dim form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso f.Text = title)
                If form Is Nothing Then Return
                timer.Dispose()
                action(form)
            End Sub
        timer.Start()
    End Sub

    ''' <summary>
    ''' Closes the "Could Not Connect" message once it is shown; the function returned tells whether it was.
    ''' </summary>
    Function WhenCouldNotConnect() As Func(Of Boolean)
        Dim shown As Boolean
        WhenShown("Could Not Connect", Sub(box)
                                           shown = True
                                           box.Close()
                                       End Sub)
        Return Function() shown
    End Function

    ''' <summary>
    ''' Shows the main window as the program starts it and answers the Connect dialog it opens.
    ''' </summary>
    Function Start(answer As Action(Of dlgConnect)) As frmMain
        Dim main As New frmMain
        Dim answered As Boolean
        WhenShown("Connect", Sub(f)
                                 answer(CType(f, dlgConnect))
                                 answered = True
                             End Sub)
        main.Show()
        Pump(Function() answered)
        Application.DoEvents()
        Return main
    End Function

    ''' <summary>
    ''' Answers the Connect dialog: sets it up, then clicks Connect once the device list is in.
    ''' </summary>
    Function Connect(setUp As Action(Of dlgConnect)) As Action(Of dlgConnect)
        Return Sub(dialog)
                   Pump(Function() Not dialog.pnlLoading.Visible)
                   setUp(dialog)
                   dialog.btnConnect.PerformClick()
               End Sub
    End Function

    Function ByDescription(Optional description As String = "USB Serial Converter") As Action(Of dlgConnect)
        Return Connect(Sub(dialog) dialog.txtDescription.Text = description)
    End Function

    Sub Pump(condition As Func(Of Boolean))
        Dim watch = Stopwatch.StartNew()
        Do Until condition() OrElse watch.ElapsedMilliseconds > 5000
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Assert.True(condition())
    End Sub

    ''' <summary>
    ''' Raises a control's protected event method, such as OnKeyPress, as the control does for input.
    ''' </summary>
    Sub Raise(control As Control, method As String, args As EventArgs)
        control.GetType.GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {args.GetType}, Nothing).Invoke(control, {args})
    End Sub

    Sub Type(main As frmMain, command As String)
        main.txtCommand.Text = command
        Raise(main.txtCommand, "OnKeyPress", New KeyPressEventArgs(ChrW(Keys.Enter)))
    End Sub

    Function IsOpen(index As Integer) As Boolean
        Return FTDIUSBDevice.GetDeviceInfoList()(index).Flags = 1
    End Function
End Module
