Imports Microsoft.Win32

''' <summary>Start and licence gate, through start's own Load as the program shows it.</summary>
Public Class StartTests

    ''' <summary>
    ''' Only the machine values are reseeded here. Each test clears the user settings itself.
    ''' </summary>
    Public Sub New()
        UI.SeedRegistry()
    End Sub

    Private Shared Function EULA() As String
        ' Reads EULA from the user key, where the licence dialog stores its answer.
        Return Funktionen.RegistryUserReadValue(Funktionen.WinControl_Const_RegistryPath, "EULA")
    End Function

    <Fact>
    Public Sub Start_WithLicenceAgreed_ShowsMainWindow()
        UI.ClearSettings()
        Funktionen.Registry_Write_Value_User(Funktionen.WinControl_Const_RegistryPath, "EULA", "1")

        ' Shows start's default instance inside the message loop. The poll waits until a main
        ' window is open and visible.
        Dim Shown As Boolean = UI.Run(Sub() Global.WinControl.My.MyProject.Forms.start.Show(),
                                      Function() UI.OpenForm(Of Form1)() IsNot Nothing AndAlso UI.OpenForm(Of Form1).Visible)

        Assert.True(Shown)
        ' With EULA already "1", the licence form never opened.
        Assert.Null(UI.OpenForm(Of Lizenzinformationen))
    End Sub

    <Fact>
    Public Sub Licence_Agree_StoresEULAAndGoesOn()
        UI.ClearSettings()
        ' A separate process, so the licence dialog has real X windows that xdotool can click.
        Using Program As Process = UI.StartProgram("")
            Try
                Assert.True(UI.ClickWindow("^Stimme zu$"))

                ' The main window's title showing up means the program went on after the
                ' agreement.
                Assert.NotEqual("", UI.WaitForWindow("^FHEM WinConnect$"))
                Assert.False(Program.HasExited)
            Finally
                UI.Stop(Program)
            End Try
        End Using
        ' Read after the process has been stopped. Agreeing stored "1".
        Assert.Equal("1", EULA())
    End Sub

    <Fact>
    Public Sub Licence_Decline_StoresEULAAndEnds()
        UI.ClearSettings()
        Using Program As Process = UI.StartProgram("")
            Try
                Assert.True(UI.ClickWindow("^Ablehnen$"))

                ' Declining ends the process on its own within 15 s, and "0" is stored.
                Assert.True(Program.WaitForExit(15000))
            Finally
                UI.Stop(Program)
            End Try
        End Using
        Assert.Equal("0", EULA())
    End Sub

    <Fact>
    Public Sub MainWindow_Beenden_EndsProgram_AlsoWhenItsPortIsTaken()
        UI.ClearSettings()
        Funktionen.Registry_Write_Value_User(Funktionen.WinControl_Const_RegistryPath, "EULA", "1")
        ' Another program holds the port, so the command server does not start.
        Dim Port As Integer = UI.FreePort()
        Funktionen.Registry_Write_Value_User_GUI(Funktionen.WinControl_Const_RegistryPath, "Server_ConnectPort", Port.ToString)
        Dim Taken As New Net.Sockets.TcpListener(Net.IPAddress.Any, Port)
        Taken.Start()
        Using Program As Process = UI.StartProgram("")
            Try
                ' The main window still shows without its command server, and its Beenden button
                ' is clicked through X.
                Assert.True(UI.ClickWindow("^Beenden$"))

                Assert.True(Program.WaitForExit(15000))
            Finally
                UI.Stop(Program)
                ' Frees the port. Clearing the settings drops the port value so later starts do
                ' not use it.
                Taken.Stop()
                UI.ClearSettings()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Powermode_Restartservice_EndsProgramAndStartsItAgain()
        UI.ClearSettings()
        Funktionen.Registry_Write_Value_User(Funktionen.WinControl_Const_RegistryPath, "EULA", "1")
        ' The program's own port: the main window that other tests showed here keeps 8183.
        Dim Port As Integer = UI.FreePort()
        Funktionen.Registry_Write_Value_User_GUI(Funktionen.WinControl_Const_RegistryPath, "Server_ConnectPort", Port.ToString)
        ' An FHEM (the program's 8083) that takes the request and does not answer: the command comes
        ' while the program waits for it, pumping messages itself.
        Dim FHEM As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 8083)
        FHEM.Start()
        Using Program As Process = UI.StartProgram("")
            Try
                ' The test accepts two connections. The first is not the request; the second is
                ' the one the program then waits on with no answer.
                Dim PortCheck As Task(Of Net.Sockets.TcpClient) = FHEM.AcceptTcpClientAsync
                Assert.True(PortCheck.Wait(20000))
                Dim Request As Task(Of Net.Sockets.TcpClient) = FHEM.AcceptTcpClientAsync
                Assert.True(Request.Wait(20000))
                ' Sent to the program's own port while it is still waiting on FHEM.
                UI.Send("/fhem/powermode=RESTARTSERVICE", Port)

                Assert.True(Program.WaitForExit(15000))
                ' A main window shows again, from the process the program started before it
                ' exited.
                Assert.NotEqual("", UI.WaitForWindow("^FHEM WinConnect$"))
            Finally
                ' StopPrograms rather than Stop(Program), because the restarted copy is a
                ' different process. Its command line still names the program.
                UI.StopPrograms()
                FHEM.Stop()
                ' No later start takes over the port.
                UI.ClearSettings()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub SecondCopy_EndsAtOnce_FirstStays()
        UI.ClearSettings()
        Funktionen.Registry_Write_Value_User(Funktionen.WinControl_Const_RegistryPath, "EULA", "1")
        Using First As Process = UI.StartProgram("")
            Try
                ' The first copy's window must be showing before the second starts, so the second
                ' finds it running.
                Assert.NotEqual("", UI.WaitForWindow("^FHEM WinConnect$"))
                Using Second As Process = UI.StartProgram("")
                    ' The second copy exits on its own within 15 s.
                    Assert.True(Second.WaitForExit(15000))
                End Using

                Assert.False(First.HasExited)
            Finally
                ' Ends every copy of the program still running.
                UI.StopPrograms()
            End Try
        End Using
    End Sub

End Class
