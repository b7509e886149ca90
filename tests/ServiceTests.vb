Imports Microsoft.Win32

''' <summary>
''' The service (install, SERVICE mode forwarding, config through the service) and the
''' self-update, with the files that the FHEM stand-in serves under /fhem/winconnect/.
''' </summary>
Public Class ServiceTests

    Private ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath, "winconnect-" & Guid.NewGuid.ToString("N"))

    ''' <summary>
    ''' Runs before each test. It clears the user settings, reseeds the machine values and fills the
    ''' folder with the two files that the update and install paths fetch.
    ''' </summary>
    Public Sub New()
        UI.ClearSettings()
        UI.SeedRegistry()
        IO.Directory.CreateDirectory(Folder)
        ' The test's own program assembly is served under the name the program fetches, so the
        ' download is a real copy of the program.
        IO.File.Copy(GetType(Form1).Assembly.Location, IO.Path.Combine(Folder, "WinControl.exe"))
        IO.File.Copy(IO.Path.Combine(FHEMStandIn.Stubs, "WinControlService.exe"), IO.Path.Combine(Folder, "WinControlService.exe"))
    End Sub

    <Fact>
    Public Sub Powerstate_NewerVersion_FetchesTheFilesAndWritesTheScript_ButRefusesAWrongFile()
        ' The update script is looked for in TEMP. If it exists, the whole update path has run,
        ' from fetching the files to writing the script.
        Dim Script As String = IO.Path.Combine(Environment.GetEnvironmentVariable("TEMP"), "update_wincontrol.cmd")
        Using FHEM As New FHEMStandIn(Folder:=Folder)
            Dim Stage As Integer = 0
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    Select Case Stage
                        Case 0
                            If FHEM.Ready() Then
                                ' The third semicolon field of the powerstate value carries the
                                ' version on offer. The test treats 9.9 as newer than the running
                                ' program.
                                UI.Send("/fhem/powerstate=on;none;9.9")
                                Stage = 1
                            End If
                        Case 1
                            If IO.File.Exists(Script) Then
                                Assert.Contains("NEWWinControl.exe", IO.File.ReadAllText(Script))
                                ' The service program lands next to the running program with a NEW
                                ' prefix. Both downloads must be there by the time the script
                                ' exists.
                                Assert.True(IO.File.Exists(IO.Path.Combine(Application.StartupPath, "NEWWinControlService.exe")))
                                ' A file that is not the program (the FHEM stand-in's) is refused.
                                IO.File.Copy(IO.Path.Combine(FHEMStandIn.Stubs, "FHEM.exe"), IO.Path.Combine(Folder, "WinControl.exe"), True)
                                UI.Send("/fhem/powerstate=on;none;10.0")
                                Stage = 2
                            End If
                        Case 2
                            ' Run closes the forms as soon as this returns True.
                            Return UI.MainWindow().TextBox_Log.Text.Contains("FHEM_GETWinconnect: ERROR wrong file")
                    End Select
                    ' Every stage that has not finished returns False, so Run keeps ticking until
                    ' the 40 s timeout.
                    Return False
                End Function, 40000))
        End Using
        ' No update script remains after the refused download.
        Assert.False(IO.File.Exists(Script))
        ' Removes the downloaded files from the startup folder so later tests do not find them.
        For Each Name As String In {"NEWWinControl.exe", "NEWWinControlService.exe"}
            IO.File.Delete(IO.Path.Combine(Application.StartupPath, Name))
        Next
    End Sub

    <Fact>
    Public Sub InstallButton_FetchesTheServiceProgram()
        ' The install button puts the service program in the running program's own folder.
        Dim Service As String = IO.Path.Combine(Application.StartupPath, "WinControlService.exe")
        Using FHEM As New FHEMStandIn(Folder:=Folder)
            Dim Clicked As Boolean = False
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    ' Clicked keeps later ticks from pressing the button again.
                    If Not Clicked AndAlso FHEM.Ready() Then
                        UI.MainWindow().B_InstallWinControlSerivce.PerformClick()
                        Clicked = True
                    End If
                    Return Clicked AndAlso UI.MainWindow().TextBox_Log.Text.Contains("FHEM_GETWinconnectService: download successfully")
                End Function))
        End Using
        ' The product name in the file's version resource shows that the stub service program
        ' arrived, not some other file.
        Assert.Equal("WinControlService", FileVersionInfo.GetVersionInfo(Service).ProductName)
        IO.File.Delete(Service)
    End Sub

    <Fact>
    Public Sub ServiceMode_ForwardsToTheNamedUserOrAll_AndWritesTheMachineConfig()
        ' The user's program runs on its own and listens on 8184, as HKEY_USERS tells the service;
        ' the program here is the service, on 8183.
        UI.SeedRegistry("8184")
        ' EULA is set before the user's process starts, so it skips the licence dialog.
        Funktionen.Registry_Write_Value_User(Funktionen.WinControl_Const_RegistryPath, "EULA", "1")
        ' From here the in-test program acts as the service. The Finally block resets this so
        ' later tests run as the plain program.
        Funktionen.WinControl_IsRunningAsService = True
        Dim User As Process = UI.StartProgram("")
        Try
            Using FHEM As New FHEMStandIn
                Dim Stage As Integer = 0
                Dim Shown As Boolean = False
                Dim Log As String = ""
                Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                    Function()
                        Log = UI.MainWindow().TextBox_Log.Text
                        Select Case Stage
                            Case 0
                                Try
                                    ' Stage 0 waits until the user's program accepts connections
                                    ' on 8184. A refused connect means it is not up yet, so the
                                    ' tick returns False.
                                    Using Listening As New Net.Sockets.TcpClient("127.0.0.1", 8184)
                                    End Using
                                Catch ex As Net.Sockets.SocketException
                                    Return False
                                End Try
                                If Not FHEM.Ready() Then Return False
                                ' Three messages go out: one to a user who does not exist, one to
                                ' the current user and one with no user. The asserts below expect
                                ' only the last two to be forwarded.
                                UI.Send("/fhem/messagebox=WinConnect.PC%20messagebox%20[nobody]Eins")
                                UI.Send("/fhem/messagebox=WinConnect.PC%20messagebox%20[" & Environment.UserName & "]Zwei")
                                UI.Send("/fhem/messagebox=WinConnect.PC%20messagebox%20Drei")
                                ' A config write sent to the service. The last assert checks that
                                ' it lands in the machine key.
                                UI.Send("/FHEM/SERVICECONFIGWRITE%20wmi_test%20vom%20Dienst")
                                Stage = 1
                            Case 1
                                ' The user's program shows the messages that reach it.
                                Shown = Shown OrElse UI.ClickWindow("^OK$", 1)
                                Return Shown AndAlso Log.Contains("Write_Value    = OK")
                        End Select
                        Return False
                    End Function, 60000))
                ' The forwarded requests appear in the log as sent to port 8184. They carry the
                ' device name Buero.PC where the test sent WinConnect.PC, and the message for
                ' [nobody] must be absent.
                Assert.Contains("NamedUser >> ", Log)
                Assert.Contains(":8184/fhem/messagebox=Buero.PC%20messagebox%20Zwei", Log)
                Assert.Contains(":8184/fhem/messagebox=Buero.PC%20messagebox%20Drei", Log)
                Assert.DoesNotContain(":8184/fhem/messagebox=Buero.PC%20messagebox%20Eins", Log)
            End Using
        Finally
            ' Kills the user's program and resets the service flag even when an assert has failed.
            UI.Stop(User)
            Funktionen.WinControl_IsRunningAsService = False
        End Try
        ' The first word after SERVICECONFIGWRITE names the value and the rest is its data.
        ' "wmi_test%20vom%20Dienst" therefore becomes wmi_test = "vom Dienst" under
        ' HKEY_LOCAL_MACHINE.
        Assert.Equal("vom Dienst", Registry.LocalMachine.OpenSubKey(Funktionen.WinControl_Const_RegistryPath).GetValue("wmi_test"))
    End Sub

End Class
