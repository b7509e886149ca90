''' <summary>Command server: FHEM's requests reach the ToDo_ handlers through Form1's server.</summary>
Public Class CommandServerTests

    ''' <summary>
    ''' xUnit creates a new instance of the class for each test, so these two calls run before every
    ''' test and no test starts from settings that an earlier one left behind.
    ''' </summary>
    Public Sub New()
        UI.ClearSettings()
        UI.SeedRegistry()
    End Sub

    <Fact>
    Public Sub Server_CommandHide_StartsProgram_AndSetsLastCommand()
        ' A new GUID in the name makes the path unique, so no file from another run can meet the
        ' check early. Only the touch sent below creates it.
        Dim Marker As String = IO.Path.Combine(IO.Path.GetTempPath, "wincontrol-commandhide-" & Guid.NewGuid.ToString("N"))
        Using FHEM As New FHEMStandIn
            Dim Sent As Boolean = False
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    ' The request goes out only once the program's command server is started. Sent
                    ' keeps it from being sent again each time this condition is evaluated.
                    If Not Sent AndAlso Funktionen.WinControl_Server_IsStarted Then
                        ' %20 is a URL-encoded space, so the command reads "WinConnect.PC
                        ' commandhide touch <Marker>". The test expects last_command to hold only
                        ' the part after the device and command word.
                        UI.Send("/fhem/commandhide=WinConnect.PC%20commandhide%20touch%20" & Marker)
                        Sent = True
                    End If
                    ' Both effects are needed: the touch really ran, because the file exists, and
                    ' FHEM received the command as a reading.
                    Return IO.File.Exists(Marker) AndAlso FHEM.Reading("last_command") = "touch " & Marker
                End Function))
        End Using
        ' The file is deleted after the FHEM process is disposed. File.Delete does not throw if
        ' the file was never created.
        IO.File.Delete(Marker)
    End Sub

    <Fact>
    Public Sub Server_SetVolumeAndMute_ChangeTheReadings()
        Using FHEM As New FHEMStandIn
            Dim Sent As Boolean = False
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    If Not Sent AndAlso Funktionen.WinControl_Server_IsStarted Then
                        ' Volume goes out as 40 and mute as upper-case ON, and the readings are
                        ' expected as "40" and lower-case "on".
                        UI.Send("/fhem/setVolume=40")
                        UI.Send("/fhem/setVolumeMute=ON")
                        Sent = True
                    End If
                    Return FHEM.Reading("volume") = "40" AndAlso FHEM.Reading("mute") = "on"
                End Function))
            ' The device-name readings are checked only after the loop, once volume and mute have
            ' arrived, and they must hold exactly these names.
            Assert.Equal("Lautsprecher", FHEM.Reading("audio_devicename"))
            Assert.Equal("Mikrofon", FHEM.Reading("microphone_devicename"))
        End Using
    End Sub

    <Fact>
    Public Sub Server_NotifyAndMessagebox_AreShown()
        Using FHEM As New FHEMStandIn
            Dim Sent As Boolean = False
            Dim BoxShown As Boolean = False
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    If Not Sent AndAlso Funktionen.WinControl_Server_IsStarted Then
                        ' The flag is reset just before sending, so only the notify from this
                        ' request can set it to True.
                        Funktionen.notify_Showed = False
                        UI.Send("/fhem/notifymsg=WinConnect.PC%20notifymsg%20Hallo%20Welt")
                        UI.Send("/fhem/messagebox=WinConnect.PC%20messagebox%20Hallo%20Box")
                        Sent = True
                    End If
                    ' Any open form titled "FHEM" counts as the message box. ToList copies the
                    ' forms first, because closing a form changes Application.OpenForms during the
                    ' loop.
                    For Each Box As Form In Application.OpenForms.Cast(Of Form).Where(Function(F) F.Text = "FHEM").ToList
                        BoxShown = True
                        Box.Close()
                    Next
                    ' The test passes only when all three hold: a box was seen, the notify flag
                    ' was set, and the log shows the notify text.
                    Return BoxShown AndAlso Funktionen.notify_Showed AndAlso UI.MainWindow().TextBox_Log.Text.Contains("NOTIFY: Hallo Welt")
                End Function))
            ' After the box was shown and closed, the stored messagebox text reads back empty.
            Assert.Equal("", Funktionen.RegistryUserReadValue_GUI(Funktionen.WinControl_Const_RegistryPath, "messageboxtext"))
        End Using
    End Sub

    <Fact>
    Public Sub Server_ScreenThenPowerstate_SendsStatusAgain()
        Using FHEM As New FHEMStandIn
            Dim Sent As Boolean = False
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    ' The test waits until the device is on and nothing is queued, so a pending
                    ' send cannot overwrite the "off" that is set next.
                    If Not Sent AndAlso FHEM.Reading("state") = "on" AndAlso Funktionen.FHEM_SET_Arraylist.Count = 0 Then
                        ' State is set off directly in FHEM. Only a new status send from the
                        ' program can bring it back to on.
                        FHEM.Command("setreading WinConnect.PC state off")
                        ' Without user32.dll the screen command ends in its own error handling.
                        UI.Send("/fhem/setScreen=OFF")
                        ' The statusrequest comes after the screen command, so state returning to
                        ' on shows that the server kept handling requests after the screen
                        ' command.
                        UI.Send("/fhem/powerstate=;statusrequest;0")
                        Sent = True
                    End If
                    ' Sent is required, because state is already on before the requests are sent
                    ' and would otherwise end the test at once.
                    Return Sent AndAlso FHEM.Reading("state") = "on"
                End Function))
        End Using
    End Sub

    <Fact>
    Public Sub Server_AllowsOnlyTheFHEMAddress()
        ' Only the exact configured address is accepted; any other address is refused.
        Funktionen.FHEM_IPAdresse = "127.0.0.1"
        Assert.True(Funktionen.FHEM_IsAllowdServer("127.0.0.1"))
        Assert.False(Funktionen.FHEM_IsAllowdServer("192.0.2.7"))
    End Sub

    <Fact>
    Public Sub Dispatch_BothRequestForms_UnknownAndMalformed()
        ' This is the "/fhem/name=value" form: a numeric value is applied and Dispatch returns
        ' True.
        Assert.True(Form1.Server_Dispatch("/fhem/user_aktividletime=30"))
        Assert.Equal(30, Funktionen.UserAktiv_aktividletime)
        ' A non-numeric value returns False and leaves the earlier 30 in place.
        Assert.False(Form1.Server_Dispatch("/fhem/user_aktividletime=abc"))
        Assert.Equal(30, Funktionen.UserAktiv_aktividletime)
        ' An unknown command name returns False.
        Assert.False(Form1.Server_Dispatch("/fhem/nosuchcommand=1"))

        ' The other request form uses an upper-case path and a space between name and value, and
        ' it is tried with the service flag set. Finally resets the flag even if the assertion
        ' throws, so later tests are not affected.
        Funktionen.WinControl_IsRunningAsService = True
        Try
            Assert.True(Form1.Server_Dispatch("/FHEM/SERVICECONFIGWRITE type_service_file service"))
        Finally
            Funktionen.WinControl_IsRunningAsService = False
        End Try
        ' The value that the dispatched command wrote is read back from the registry after the
        ' flag is reset.
        Assert.Equal("service", Funktionen.RegistryReadValue(Funktionen.WinControl_Const_RegistryPath, "type_service_file"))
    End Sub

End Class
