Imports Microsoft.Win32

''' <summary>Monitoring: the checks that Form1's timer runs, at their own pace, through the program's command server.</summary>
Public Class MonitoringTests

    ''' <summary>
    ''' This runs before each test, because xUnit creates a new instance per test.
    ''' </summary>
    Public Sub New()
        UI.ClearSettings()
        UI.SeedRegistry()
    End Sub

    <Fact>
    Public Sub Performance_RunsSoonAfterTheCommand_ThenAtTheInterval()
        Using FHEM As New FHEMStandIn
            Dim Stage As Integer = 0
            Dim Since As Date
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    Select Case Stage
                        Case 0
                            ' Ready holds once the server is started, the program is connected,
                            ' the queue is empty and state is on. Only then are the commands sent.
                            If FHEM.Ready() Then
                                ' The 10 s interval is set before the check itself is configured.
                                UI.Send("/fhem/checkperformance_interval=10")
                                ' The check is given as name;category;counter;instance, and it is
                                ' expected back with ";;" between the parts, as asserted after the
                                ' loop.
                                UI.Send("/fhem/checkperformance=WinConnect.PC%20checkperformance%20cpu;Processor;%%20Processor%20Time;_Total")
                                Since = Date.Now
                                Stage = 1
                            End If
                        Case 1
                            ' The first value must arrive within 5 s of the command, not one full
                            ' interval later.
                            If FHEM.Reading("performance_cpu") IsNot Nothing Then
                                Assert.InRange((Date.Now - Since).TotalSeconds, 0, 5)
                                ' The next run writes the value again.
                                Registry.CurrentUser.OpenSubKey(Funktionen.WinControl_Const_RegistryPath, True).DeleteValue("Performance_cpu")
                                ' Timing restarts when the registry value is deleted, so its
                                ' reappearance marks when the next run came.
                                Since = Date.Now
                                Stage = 2
                            End If
                        Case 2
                            If Funktionen.RegistryUserReadValue(Funktionen.WinControl_Const_RegistryPath, "Performance_cpu") <> "" Then
                                ' The second run must come 8 to 13 s later, around the 10 s
                                ' interval.
                                Assert.InRange((Date.Now - Since).TotalSeconds, 8, 13)
                                Return True
                            End If
                    End Select
                    Return False
                End Function, 40000))
            ' The stored check shows every ";" of the command doubled.
            Assert.Equal("cpu;;Processor;;% Processor Time;;_Total", FHEM.Reading("checkperformance"))
            Assert.True(IsNumeric(FHEM.Reading("performance_cpu")))
        End Using
    End Sub

    <Fact>
    Public Sub Filesystem_ReportsTheFileThatTheOrderPutsFirst_AndANewerOne()
        ' A unique temp folder holds only the files that this test writes.
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath, "wincontrol-files-" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(Folder)
        IO.File.WriteAllText(IO.Path.Combine(Folder, "alt.txt"), "1")
        ' Over a second lies between the writes, so the two files' times differ and can be
        ' ordered.
        Threading.Thread.Sleep(1100)
        IO.File.WriteAllText(IO.Path.Combine(Folder, "neu.txt"), "2")
        Using FHEM As New FHEMStandIn
            Dim Stage As Integer = 0
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    ' The check runs every 30 s: here as if they had passed at every tick.
                    Funktionen.FileChange_LastDate = Date.MinValue
                    ' Each stage waits for the reading that the order just set should produce,
                    ' then changes the order or the folder.
                    Select Case Stage
                        Case 0
                            If FHEM.Ready() Then
                                ' The order is set before the folder, so the first report already
                                ' uses descending order, which puts the newer neu.txt first.
                                UI.Send("/fhem/file_order=descending")
                                UI.Send("/fhem/file_dir=WinConnect.PC%20file_dir%20" & Folder)
                                Stage = 1
                            End If
                        Case 1
                            If FHEM.Reading("file_name") = "neu.txt" Then
                                ' Switching to ascending must report the older alt.txt.
                                UI.Send("/fhem/file_order=ascending")
                                Stage = 2
                            End If
                        Case 2
                            If FHEM.Reading("file_name") = "alt.txt" Then
                                ' Descending order again, plus a third file written over a second
                                ' later, must make that file the reported one.
                                UI.Send("/fhem/file_order=descending")
                                Threading.Thread.Sleep(1100)
                                IO.File.WriteAllText(IO.Path.Combine(Folder, "neuer.txt"), "3")
                                Stage = 3
                            End If
                        Case 3
                            ' Both the full path and the bare name must point to neuer.txt.
                            Return FHEM.Reading("file_fullname") = IO.Path.Combine(Folder, "neuer.txt") AndAlso FHEM.Reading("file_name") = "neuer.txt"
                    End Select
                    Return False
                End Function, 30000))
            ' The file_dir reading holds the folder as it was sent.
            Assert.Equal(Folder, FHEM.Reading("file_dir"))
        End Using
        ' The folder and all its files are removed after the FHEM process is disposed.
        IO.Directory.Delete(Folder, True)
    End Sub

    <Fact>
    Public Sub ServicesAndProcesses_FollowTheProgram_AndAMissingServiceIsReported()
        ' /bin/sleep is copied under this name, so the process started below, which waits 300 s,
        ' carries the name wincontrol-dienst.
        Dim Program As String = IO.Path.Combine(IO.Path.GetTempPath, "wincontrol-dienst")
        IO.File.Copy("/bin/sleep", Program, True)
        ' A service entry is created whose ImagePath names wincontrol-dienst.exe. The test expects
        ' this service's state to follow whether that process runs.
        Using Key As RegistryKey = Registry.LocalMachine.CreateSubKey("SYSTEM\CurrentControlSet\Services\WinControlTest")
            Key.SetValue("ImagePath", """C:\Program Files\Test\wincontrol-dienst.exe"" -k")
        End Using
        Dim Running As Process = Process.Start(Program, "300")
        Using FHEM As New FHEMStandIn
            Dim Stage As Integer = 0
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    Select Case Stage
                        Case 0
                            If FHEM.Ready() Then
                                ' Two services go in one command, separated by ";". "Fehlt" has no
                                ' service entry and must be reported as not found.
                                UI.Send("/fhem/checkservice=WinConnect.PC%20checkservice%20WinControlTest;Fehlt")
                                ' The process is asked for with ".exe", but its reading is named
                                ' without it: process_wincontrol-dienst.
                                UI.Send("/fhem/checkprocess=WinConnect.PC%20checkprocess%20wincontrol-dienst.exe")
                                Stage = 1
                            End If
                        Case 1
                            If FHEM.Reading("service_WinControlTest") = "Running" AndAlso FHEM.Reading("process_wincontrol-dienst") = "1" Then
                                ' Killing the process must turn the service to Stopped and the
                                ' process count to 0.
                                Running.Kill()
                                Stage = 2
                            End If
                        Case 2
                            Return FHEM.Reading("service_WinControlTest") = "Stopped" AndAlso FHEM.Reading("process_wincontrol-dienst") = "0"
                    End Select
                    Return False
                End Function, 40000))
            ' The missing service's reading holds the error text instead of a state.
            Assert.Equal("Service Fehlt was not found on computer 'localhost'.", FHEM.Reading("service_Fehlt"))
            Assert.Equal("WinControlTest;;Fehlt", FHEM.Reading("checkservice"))
        End Using
        ' The process is killed only if it still runs, which is the case when the test ended
        ' before stage 2.
        If Not Running.HasExited Then Running.Kill()
    End Sub

    <Fact>
    Public Sub UserActivity_TurnsOffAfterTheIdleTime_AndOnWithTheMouse()
        Using FHEM As New FHEMStandIn
            Dim Stage As Integer = 0
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    Select Case Stage
                        Case 0
                            If FHEM.Ready() Then
                                ' An idle time of 2 s makes user_aktiv turn false soon after the
                                ' last input.
                                UI.Send("/fhem/user_aktividletime=2")
                                Stage = 1
                            End If
                        Case 1
                            If FHEM.Reading("user_aktiv") = "false" Then
                                ' The xdotool command mousemove_relative moves the pointer by 7,7.
                                ' That input must set user_aktiv back to true.
                                UI.Xdotool("mousemove_relative 7 7")
                                Stage = 2
                            End If
                        Case 2
                            Return FHEM.Reading("user_aktiv") = "true"
                    End Select
                    Return False
                End Function))
        End Using
        ' The idle time is set back to 60, so later tests do not run with 2 s.
        Funktionen.UserAktiv_aktividletime = 60
    End Sub

    <Fact>
    Public Sub CoreTemp_NotInstalled_ThenPresent_InReadingsAndLabels()
        ' The Core Temp folder under ProgramFiles is removed first, so the state starts as
        ' not_installed.
        Dim CoreTemp As String = IO.Path.Combine(Environment.GetEnvironmentVariable("ProgramFiles"), "Core Temp")
        If IO.Directory.Exists(CoreTemp) Then IO.Directory.Delete(CoreTemp, True)
        ' The expected CPU name is the text after ":" on the first "model name" line of
        ' /proc/cpuinfo.
        Dim Cpu As String = IO.File.ReadAllLines("/proc/cpuinfo").First(Function(L) L.StartsWith("model name")).Split(":"c)(1).Trim
        Using FHEM As New FHEMStandIn
            Dim Stage As Integer = 0
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    Select Case Stage
                        Case 0
                            ' Both the reading and the label must show not_installed before the
                            ' program file is created.
                            If FHEM.Reading("core_temp_state") = "not_installed" AndAlso UI.MainWindow().L_System_CT_State.Text = "not_installed" Then
                                ' A placeholder stands in for the installed program.
                                IO.Directory.CreateDirectory(CoreTemp)
                                ' An empty file is all that is created. The test then expects
                                ' state present, the CPU name in reading and label, and a
                                ' temperature line for CPU_0 Kern_0.
                                IO.File.WriteAllText(IO.Path.Combine(CoreTemp, "Core Temp.exe"), "")
                                Stage = 1
                            End If
                        Case 1
                            Return FHEM.Reading("core_temp_name") = Cpu AndAlso UI.MainWindow().L_System_CT_Model.Text = Cpu AndAlso
                                UI.MainWindow().L_System_CT_State.Text = "present" AndAlso UI.MainWindow().L_System_CT_Temperatur.Text.StartsWith("CPU_0 Kern_0 Temperature=")
                    End Select
                    Return False
                End Function, 30000))
            Assert.Equal("present", FHEM.Reading("core_temp_state"))
        End Using
    End Sub

    <Fact>
    Public Sub DrivesMemoryUptime_AreReported_AndAFailingCheckIsLoggedOnce()
        ' Date.MaxValue marks that the readings have not been seen yet.
        Dim Seen As Date = Date.MaxValue
        Dim Log As String = ""
        Using FHEM As New FHEMStandIn
            ' Memory and uptime are checked every 60 s: as if they had passed.
            Funktionen.Memory_LastCheck = Date.MinValue
            Funktionen.OS_RunTime_Minute = ""
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    ' The drive "/" reported as Fixed, together with an uptime reading, marks the
                    ' first round of checks.
                    If Seen = Date.MaxValue AndAlso FHEM.Reading("drive_/_Type") = "Fixed" AndAlso FHEM.Reading("os_RunTime_Minute") IsNot Nothing Then
                        Seen = Date.Now
                        ' The drives once more, as 10 s later: Mono's "/" is no drive letter, so the first check has dropped it as removed.
                        Funktionen.DriveInfoChange_LastDate = Date.MinValue
                    End If
                    ' Some more ticks, in which the battery check fails again.
                    Log = UI.MainWindow().TextBox_Log.Text
                    ' The test ends three seconds after the readings were first seen, so several
                    ' more ticks pass.
                    Return (Date.Now - Seen).TotalSeconds > 3
                End Function))
            ' Both drive space and uptime must arrive as numbers.
            Assert.True(IsNumeric(FHEM.Reading("drive_/_Space_Total")))
            Assert.True(IsNumeric(FHEM.Reading("os_RunTime_Minute")))
            ' Mono has no battery status: the check fails, and its error is logged once.
            Assert.Single(Log.Split(ControlChars.Lf).Where(Function(Line) Line.Contains("Check_Battery ERROR")))
            ' A removed drive does not stop the drive check.
            Assert.DoesNotContain("Check_DriveInfo ERROR", Log)
        End Using
    End Sub

End Class
