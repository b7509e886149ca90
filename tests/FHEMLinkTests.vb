''' <summary>Main window, FHEM link and support report, through Form1 as the program shows it.</summary>
Public Class FHEMLinkTests

    ''' <summary>
    ''' Both must agree: the program's connected flag, and the main window's state label, which must
    ''' start with "verbunden mit". Several tests use this as a wait condition.
    ''' </summary>
    Private Shared Function Connected() As Boolean
        Return Funktionen.FHEM_IsConnected AndAlso UI.MainWindow().L_FHEM_State.Text.StartsWith("verbunden mit")
    End Function

    ''' <summary>
    ''' This runs before each test, because xUnit creates a new instance per test.
    ''' </summary>
    Public Sub New()
        UI.ClearSettings()
        UI.SeedRegistry()
    End Sub

    <Fact>
    Public Sub Link_Connects_AndSendsStatusReadings()
        Using FHEM As New FHEMStandIn
            ' bios_boardversion serves as the sign that the status readings have arrived. The
            ' assertions below read them only after that.
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                               Function() Connected() AndAlso FHEM.Reading("bios_boardversion") IsNot Nothing))

            Assert.Equal("on", FHEM.Reading("state"))
            ' The version reading must equal the running assembly's product version, and the user
            ' reading must equal the user the program reports.
            Assert.Equal(Application.ProductVersion, FHEM.Reading("wincontrol"))
            Assert.Equal(Funktionen.FHEM_RunningUser, FHEM.Reading("wincontrol_user"))
            ' The OS name reading must match ProductName under the Windows NT CurrentVersion key
            ' of the registry.
            Assert.Equal(Funktionen.RegistryReadValue("SOFTWARE\Microsoft\Windows NT\CurrentVersion", "ProductName"), FHEM.Reading("os_Name"))
            Assert.NotNull(FHEM.Reading("cpu_0_name"))
            Assert.NotNull(FHEM.Reading("memory_total"))
            ' printer_aktiv is expected as the lower-case string "false".
            Assert.Equal("false", FHEM.Reading("printer_aktiv"))
        End Using
    End Sub

    <Fact>
    Public Sub Link_SendsQueuedReadings_AndShowsLog()
        Using FHEM As New FHEMStandIn
            Dim LogShown As Boolean = False
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    ' The reading is queued only while connected, with an empty queue and no
                    ' test_reading yet. The queue check stops a second queueing until FHEM holds
                    ' the value.
                    If Connected() AndAlso Funktionen.FHEM_SET_Arraylist.Count = 0 AndAlso FHEM.Reading("test_reading") Is Nothing Then
                        ' The value holds spaces, "+" and "=". It must arrive unchanged, and the
                        ' log must show the whole setreading command.
                        Funktionen.FHEM_SET("test_reading", "1+1 = 2")
                    End If
                    LogShown = UI.MainWindow().TextBox_Log.Text.Contains("setreading WinConnect.PC test_reading 1+1 = 2")
                    Return FHEM.Reading("test_reading") = "1+1 = 2" AndAlso LogShown
                End Function))
        End Using
    End Sub

    <Fact>
    Public Sub Support_ShowsReport_WithPasswordMasked()
        ' The password is stored encrypted before the window opens. The report must then show it
        ' only masked, never as the plain "geheim".
        Funktionen.Registry_Write_Value_User(Funktionen.WinControl_Const_RegistryPath, "FHEM_Benutzerkennwort", Funktionen.Daten_Verschlüsseln("geheim"))
        Using FHEM As New FHEMStandIn
            Dim Report As String = ""
            Dim Refreshed As String = ""
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    ' The clicks happen only once, because Report = "" turns false after the first
                    ' round. They also wait until no send is queued or running.
                    If Report = "" AndAlso Connected() AndAlso Funktionen.FHEM_SET_Arraylist.Count = 0 AndAlso Not Funktionen.FHEM_SendIsRunning Then
                        UI.MainWindow().B_Support.PerformClick()
                        ' The report text is read right after the form opens; then Refresh is
                        ' clicked and the text read again, and Exit closes the form.
                        Report = UI.OpenForm(Of Support).TB_Support_Text.Text
                        UI.OpenForm(Of Support).B_Support_Refresh.PerformClick()
                        Refreshed = UI.OpenForm(Of Support).TB_Support_Text.Text
                        UI.OpenForm(Of Support).B_Support_Exit.PerformClick()
                    End If
                    ' The test is done when a report was taken and no Support form is left open.
                    Return Report <> "" AndAlso UI.OpenForm(Of Support)() Is Nothing
                End Function))

            ' The password entry appears only as a run of asterisks.
            Assert.Contains("FHEM_Benutzerkennwort=*********************", Report)
            Assert.DoesNotContain("geheim", Report)
            Assert.Contains("GUI Log letzte 50 Zeilen", Report)
            Assert.Contains("NAME       WinConnect.PC", Report)
            Assert.Contains("os_Name", Report)
            ' Splitting on the heading and subtracting one counts how often it occurs. After
            ' Refresh the device info list must appear exactly once.
            Assert.Equal(1, Refreshed.Split({"FHEM Device Infolist"}, StringSplitOptions.None).Length - 1)
        End Using
    End Sub

    <Fact>
    Public Sub Link_AfterError_ReconnectsOnly60sLater()
        ' An FHEMStandIn is started and disposed at once, which leaves a port number with no
        ' listener.
        Dim FHEM As New FHEMStandIn
        FHEM.Dispose()
        Dim Failed As Date
        Using Restarted As New FHEMStandIn
            ' The program is pointed at that closed port, so its first connection attempt fails.
            Funktionen.FHEM_Port = FHEM.Port.ToString
            Dim Stage As Integer = 0
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    Select Case Stage
                        Case 0
                            ' The first check fails: nothing listens on the port.
                            If Funktionen.FHEM_LastConnectErrorDate > Date.Now.AddMinutes(-1) Then
                                ' Once an error date from the last minute appears, the failure
                                ' time is kept and the program is pointed at the running server.
                                ' FHEM_ServerURL is cleared, as in FHEMStandIn's setup.
                                Failed = Date.Now
                                Funktionen.FHEM_Port = Restarted.Port.ToString
                                Funktionen.FHEM_ServerURL = ""
                                Stage = 1
                            End If
                        Case 1
                            ' For more than 3 seconds after the failure, the program must stay
                            ' disconnected even though a server now listens.
                            Assert.False(Funktionen.FHEM_IsConnected)
                            Assert.StartsWith("nicht verbunden", UI.MainWindow().L_FHEM_State.Text)
                            If (Date.Now - Failed).TotalSeconds > 3 Then
                                ' Moving the error date 60 s back lets the test continue as if the
                                ' minute had passed. From then on the program must connect.
                                Funktionen.FHEM_LastConnectErrorDate = Date.Now.AddSeconds(-60)
                                Stage = 2
                            End If
                        Case 2
                            ' Only stage 2 can end the test, and only once Connected is true. The
                            ' other stages fall through to False.
                            Return Connected()
                    End Select
                    Return False
                End Function, 40000))
        End Using
    End Sub

    <Fact>
    Public Sub Link_WrongPassword_StaysDisconnected_UntilCorrected()
        ' The server requires user fhem with password "richtig", while the registry gets the wrong
        ' password "falsch".
        Using FHEM As New FHEMStandIn("fhem", "richtig")
            Funktionen.Registry_Write_Value_User(Funktionen.WinControl_Const_RegistryPath, "FHEM_Benutzername", "fhem")
            Funktionen.Registry_Write_Value_User(Funktionen.WinControl_Const_RegistryPath, "FHEM_Benutzerkennwort", Funktionen.Daten_Verschlüsseln("falsch"))
            Dim Corrected As Boolean = False
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    ' The first connection error shows that the login failed. Until then state
                    ' must not have been set in FHEM.
                    If Not Corrected AndAlso Funktionen.FHEM_LastConnectErrorDate > Date.Now.AddMinutes(-1) Then
                        Assert.False(Funktionen.FHEM_IsConnected)
                        Assert.Null(FHEM.Reading("state"))
                        ' Typing the correct password and clicking save must lead to a connection
                        ' without a restart.
                        UI.MainWindow().TextBox_FHEM_Benutzerkennwort.Text = "richtig"
                        UI.MainWindow().B_FHEM_Speichern.PerformClick()
                        Corrected = True
                    End If
                    ' Corrected is required, so success counts only after the password was fixed.
                    Return Corrected AndAlso Connected() AndAlso FHEM.Reading("state") = "on"
                End Function))
        End Using
    End Sub

    <Fact>
    Public Sub Password_RoundTripThroughRegistry()
        Using FHEM As New FHEMStandIn
            UI.Run(Sub()
                       ' The password holds a non-ASCII letter, a space and "+", and it is saved
                       ' through the window's button.
                       UI.MainWindow().Show()
                       UI.MainWindow().TextBox_FHEM_Benutzername.Text = "fhem"
                       UI.MainWindow().TextBox_FHEM_Benutzerkennwort.Text = "ä geheim+1"
                       UI.MainWindow().B_FHEM_Speichern.PerformClick()
                   End Sub, Function() True)
            Dim Stored As String = Funktionen.RegistryUserReadValue(Funktionen.WinControl_Const_RegistryPath, "FHEM_Benutzerkennwort")
            ' The stored value must be non-empty and must not contain the plain text.
            Assert.NotEqual("", Stored)
            Assert.DoesNotContain("geheim", Stored)

            ' The in-memory password is cleared, so showing the window again must restore it from
            ' the registry, both in Funktionen and in the text box.
            Funktionen.FHEM_Benutzerkennwort = ""
            Dim Shown As String = ""
            UI.Run(Sub() UI.MainWindow().Show(), Function()
                                                   Shown = UI.MainWindow().TextBox_FHEM_Benutzerkennwort.Text
                                                   Return True
                                               End Function)
            Assert.Equal("ä geheim+1", Funktionen.FHEM_Benutzerkennwort)
            Assert.Equal("ä geheim+1", Shown)
        End Using
    End Sub

End Class
