''' <summary>
''' Main window: joins the parts of Funktionen. Its FHEM timer keeps the link to the FHEM server,
''' runs the periodic checks, sends the queued readings and shows the log.
''' </summary>
Public Class Form1
    Implements ISampleGrabberCB

    Private FHEM_DeviceIsAvailable As Boolean = False
    Private FHEM_LastConnectCheckDate As Date = DateTime.Now
    Private Shared Server As Net.HttpListener
    Private Shared Server_Context As Threading.SynchronizationContext
    Private Performance_Clean As Boolean = True
    Private Performance_NextCheck As Date
    Private Check_Errors As New Dictionary(Of String, String)
    Private Brightness_Reading As String = ""
    Private WMI_IsLoading As Boolean = False
    Friend WithEvents STT_Engine As Speech.Recognition.SpeechRecognitionEngine
    Private Camera_Graph As IFilterGraph2
    Private Camera_Width, Camera_Height As Integer
    Private Camera_Buffer, Motion_Frame As Byte()
    Private Camera_Window As Kamera
    Private Motion_LastCheck As Date

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        NotifyIcon1.Icon = My.Resources.fhem_disconnected
        Log_Write(Log_Const_GUI, "WinControl " & Application.ProductVersion & " start", True)
        Get45or451FromRegistry()

        ' The password is kept encrypted in the registry.
        Dim Benutzername As String = RegistryUserReadValue(WinControl_Const_RegistryPath, "FHEM_Benutzername")
        If Benutzername <> "cannot read the string" Then FHEM_Benutzername = Benutzername
        Try
            FHEM_Benutzerkennwort = Daten_Entschlüsseln(RegistryUserReadValue(WinControl_Const_RegistryPath, "FHEM_Benutzerkennwort"))
        Catch ex As Exception
            Log_Write(Log_Const_Config, "FHEM_Benutzerkennwort ERROR = " & ex.Message, True)
        End Try
        TextBox_FHEM_Benutzername.Text = FHEM_Benutzername
        TextBox_FHEM_Benutzerkennwort.Text = FHEM_Benutzerkennwort

        ' The settings that FHEM's commands keep in the registry.
        spoken_filename = Application.StartupPath & "\speechcommands.xml"
        Dim Wert As String = RegistryUserReadValue(WinControl_Const_RegistryPath, "user_aktividletime")
        If IsNumeric(Wert) Then UserAktiv_aktividletime = CInt(Wert)
        Wert = RegistryUserReadValue(WinControl_Const_RegistryPath, "speechquality")
        If IsNumeric(Wert) Then spoken_quality = CInt(Wert)
        Wert = RegistryUserReadValue(WinControl_Const_RegistryPath, "checkperformance_interval")
        If IsNumeric(Wert) Then Performance_Reg_Interval = CInt(Wert)
        Wert = RegistryUserReadValue(WinControl_Const_RegistryPath, "file_order")
        If Wert = "ascending" Or Wert = "descending" Then FileChange_Order = Wert
        Wert = RegistryUserReadValue(WinControl_Const_RegistryPath, "file_filter")
        If Wert <> "cannot read the string" Then FileChange_filter = Wert
        Wert = RegistryUserReadValue(WinControl_Const_RegistryPath, "file_dir")
        If Wert <> "cannot read the string" Then FileChange_Dir = Wert
        Wert = RegistryUserReadValue(WinControl_Const_RegistryPath, "picture_dir")
        If Wert <> "cannot read the string" Then Picture_Dir = Wert

        ' The motion detection's pace in seconds, the change of a pixel's colour that counts and the percent of changed pixels that is motion.
        Motion_Second = 1
        Motion_Difference = 30
        Motion_Save_Changes = 5

        WMI_Load()
        STT_Start()
        Audio_Start()
        Server_Start()
        Timer_FHEM.Start()
    End Sub

    ''' <summary>
    ''' Checks the connection every 60 s and reconnects 60 s after an error; once connected, sends
    ''' the status, runs the periodic checks, then sends the queued readings.
    ''' The reconnect stays outside the guard: FHEM_GET_SendToFHEM waits, pumping messages, until
    ''' this timer has connected again.
    ''' </summary>
    Private Sub Timer_FHEM_Tick(sender As Object, e As EventArgs) Handles Timer_FHEM.Tick
        If WinControl_IsCloseing Then Exit Sub

        If Not FHEM_IsConnected AndAlso DateDiff(DateInterval.Second, FHEM_LastConnectErrorDate, DateTime.Now) >= 60 Then
            FHEM_Connect()
        ElseIf FHEM_IsConnected AndAlso Not FHEM_SendIsRunning AndAlso DateDiff(DateInterval.Second, FHEM_LastConnectCheckDate, DateTime.Now) >= 60 Then
            FHEM_LastConnectCheckDate = DateTime.Now
            If Not FHEM_ConnectCheck() Then
                FHEM_IsConnected = False
                FHEM_LastConnectErrorDate = DateTime.Now
            End If
        End If
        FHEM_ShowState()

        If FHEM_Timer_IsRunning Then Exit Sub
        FHEM_Timer_IsRunning = True
        Try
            Audio_Check()
            ' The service has updated itself: the user's program follows once its script is done.
            If Not WinControl_IsRunningAsService AndAlso Not WinControl_IsRunningUpdate AndAlso IO.File.Exists(Application.StartupPath & "\update_wincontrol_service.cmd") Then
                WinControl_IsRunningUpdate = True
                FHEM_Update_Winconnect_GUI()
            End If
            Check_Run("Camera_Check", AddressOf Camera_Check)
            If FHEM_IsConnected Then Monitoring_Check()
            FHEM_SendReadings()
            Notify_Show()
            Log_Show()
        Finally
            FHEM_Timer_IsRunning = False
        End Try
    End Sub

    ''' <summary>
    ''' The periodic checks that report the PC's state, once per tick, each at the pace of its own
    ''' dates and intervals: Check_Performance first Performance_Interval ms after a reset, then
    ''' every Performance_Reg_Interval ms; Core Temp every 10 s; memory and uptime every 60 s.
    ''' </summary>
    Private Sub Monitoring_Check()
        UserAktiv_Check()
        Check_Run("Check_Services", Sub() Check_Services(False))
        Check_Run("Check_Process", Sub() Check_Process(False))
        If Performance_Reset Then
            Performance_Reset = False
            Performance_Clean = True
            Performance_NextCheck = DateTime.Now.AddMilliseconds(Performance_Interval)
        End If
        If DateTime.Now >= Performance_NextCheck Then
            Performance_NextCheck = DateTime.Now.AddMilliseconds(Performance_Reg_Interval)
            Check_Run("Check_Performance", Sub() Check_Performance(Performance_Clean))
            Performance_Clean = False
        End If
        Check_Run("Check_Battery", AddressOf Check_Battery)
        Check_Run("Check_Printer", AddressOf Check_Printer)
        Check_Run("Check_Filesystem", AddressOf Check_Filesystem)
        Check_Run("Check_DriveInfo", AddressOf Check_DriveInfo)
        If DateDiff(DateInterval.Second, CoreTemp_LastCheck, DateTime.Now) >= 10 Then Check_Run("Check_CoreTemp", AddressOf Check_CoreTemp)
        If WMI_Config_IsChanged Then WMI_Load()
        Check_Run("Check_WMIQuery", AddressOf Check_WMIQuery)

        ' Sent again after a statusrequest (Brightness_Value 0) and after setBrightness (which sets it).
        Dim Brightness As Integer = GetBrightness()
        If Brightness <> Brightness_Value OrElse Brightness.ToString <> Brightness_Reading Then
            Brightness_Value = Brightness
            Brightness_Reading = Brightness.ToString
            FHEM_SET("brightness", Brightness)
        End If

        If DateDiff(DateInterval.Second, Memory_LastCheck, DateTime.Now) >= 60 Then
            Memory_LastCheck = DateTime.Now
            Dim Available As String = Convert.ToInt32(My.Computer.Info.AvailablePhysicalMemory / 1024 / 1024).ToString
            If Available <> Memory_Avalible Then
                Memory_Avalible = Available
                FHEM_SET("memory_available", Format(CInt(Memory_Avalible), "###,###,##0"))
            End If
            Dim RunTime As TimeSpan = TimeSpan.FromMilliseconds(Environment.TickCount And Integer.MaxValue)
            If OS_RunTime_Tage <> RunTime.Days.ToString Then
                OS_RunTime_Tage = RunTime.Days.ToString
                FHEM_SET("os_RunTime_Tage", OS_RunTime_Tage)
            End If
            If OS_RunTime_Stunden <> RunTime.Hours.ToString Then
                OS_RunTime_Stunden = RunTime.Hours.ToString
                FHEM_SET("os_RunTime_Stunden", OS_RunTime_Stunden)
            End If
            If OS_RunTime_Minute <> RunTime.Minutes.ToString Then
                OS_RunTime_Minute = RunTime.Minutes.ToString
                FHEM_SET("os_RunTime_Minute", OS_RunTime_Minute)
            End If
        End If
    End Sub

    ''' <summary>Runs one check; each error is logged once (a paced check passes between its runs).</summary>
    Private Sub Check_Run(ByVal Name As String, ByVal Check As Action)
        Try
            Check()
        Catch ex As Exception
            If Check_Errors.ContainsKey(Name) AndAlso Check_Errors(Name) = ex.Message Then Exit Sub
            Check_Errors(Name) = ex.Message
            Log_Write(Log_Const_Modul, Name & " ERROR = " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>The user counts as active until the mouse has not moved for UserAktiv_aktividletime seconds.</summary>
    Private Sub UserAktiv_Check()
        If Cursor.Position <> UserAktiv_Mouse_LastPosition Then
            UserAktiv_Mouse_LastPosition = Cursor.Position
            UserAktiv_Benutzer_LastDate = DateTime.Now
        End If
        Dim Aktiv As String = LCase(DateDiff(DateInterval.Second, UserAktiv_Benutzer_LastDate, DateTime.Now) < UserAktiv_aktividletime)
        If Aktiv <> UserAktiv_Benutzer_Aktiv Then
            UserAktiv_Benutzer_Aktiv = Aktiv
            FHEM_SET("user_aktiv", Aktiv)
        End If
    End Sub

    Private Sub FHEM_Connect()
        FHEM_LastConnectCheckDate = DateTime.Now
        If FHEM_ConnectCheck() Then
            FHEM_IsConnected = True
            FHEM_DeviceIsAvailable = FHEM_IsDeviceAvalible()
            If FHEM_IsConnected Then ToDo_statusRequest(True)
        Else
            FHEM_LastConnectErrorDate = DateTime.Now
        End If
    End Sub

    ''' <summary>Shows the link state in the window and in the tray icon.</summary>
    Private Sub FHEM_ShowState()
        If Not FHEM_IsConnected Then
            NotifyIcon1.Icon = My.Resources.fhem_disconnected
            L_FHEM_State.Text = "nicht verbunden mit " & FHEM_IPAdresse & ":" & FHEM_Port
        ElseIf FHEM_DeviceIsAvailable Then
            NotifyIcon1.Icon = My.Resources.fhem_connected
            L_FHEM_State.Text = "verbunden mit " & FHEM_IPAdresse & ":" & FHEM_Port & ", " & FHEM_Devicename
        Else
            NotifyIcon1.Icon = My.Resources.fhem_nodevice
            L_FHEM_State.Text = "verbunden, Device " & FHEM_Devicename & " fehlt"
        End If
    End Sub

    ''' <summary>Sends the queued readings ("reading;value" or "[device]reading;value") in order.</summary>
    Private Sub FHEM_SendReadings()
        Do While FHEM_IsConnected AndAlso FHEM_SET_Arraylist.Count > 0 AndAlso Not WinControl_IsCloseing
            Dim Queued As String = FHEM_SET_Arraylist(0).ToString
            Dim Reading As String = Queued
            Dim DeviceName As String = ""
            If Reading.StartsWith("[") AndAlso Reading.IndexOf("]") > 0 Then
                DeviceName = Reading.Substring(1, Reading.IndexOf("]") - 1)
                Reading = Reading.Substring(Reading.IndexOf("]") + 1)
            End If
            If Not FHEM_SET_SendToFHEM(Reading.Substring(0, Reading.IndexOf(";")), Reading.Substring(Reading.IndexOf(";") + 1), DeviceName) Then
                Exit Do
            End If
            FHEM_SET_Arraylist.Remove(Queued)
        Loop
    End Sub

    ''' <summary>Moves the new log lines into TextBox_Log.</summary>
    Private Sub Log_Show()
        If Not Log_IsChanged Then Exit Sub
        Log_IsChanged = False
        Dim Lines As Object() = Log_MessageArray.ToArray
        Log_MessageArray.RemoveRange(0, Lines.Length)
        For Each Line As String In Lines
            TextBox_Log.AppendText(Line & vbCrLf)
        Next
    End Sub

    ''' <summary>
    ''' Listens for FHEM's commands: on 8183 in SERVICE mode, else on the user's
    ''' Server_ConnectPort (8183 where none is set). Each request is answered at once and its
    ''' handler runs on the window's thread. One server serves the program while it runs.
    ''' </summary>
    Private Sub Server_Start()
        If Server IsNot Nothing Then Exit Sub
        Server_Context = Threading.SynchronizationContext.Current
        Dim Port As String = RegistryUserReadValue_GUI(WinControl_Const_RegistryPath, "Server_ConnectPort")
        If WinControl_IsRunningAsService OrElse Not IsNumeric(Port) Then Port = "8183"
        Try
            Server = New Net.HttpListener
            Server.Prefixes.Add("http://*:" & Port & "/")
            Server.Start()
            WinControl_Server_IsStarted = True
            Log_Write(Log_Const_SERVER, "server started on port " & Port, True)
            Dim Listen As New Threading.Thread(AddressOf Server_Listen) With {.IsBackground = True}
            Listen.Start()
        Catch ex As Exception
            Log_Write(Log_Const_SERVER, "server ERROR = " & ex.Message, True)
        End Try
    End Sub

    Private Shared Sub Server_Listen()
        Do While Server.IsListening
            Try
                Dim Context As Net.HttpListenerContext = Server.GetContext()
                Dim Client As String = Context.Request.RemoteEndPoint.Address.ToString
                Dim Anfrage As String = Context.Request.RawUrl
                If Anfrage.ToUpper.StartsWith("/FHEM/SERVICECONFIG") Then Anfrage = Uri.UnescapeDataString(Anfrage)
                Context.Response.Close()
                Server_Context.Post(Sub() Server_Request(Client, Anfrage), Nothing)
            Catch ex As Exception
                If Server.IsListening Then Log_Write(Log_Const_SERVER, "server ERROR = " & ex.Message, True)
            End Try
        Loop
    End Sub

    Private Shared Sub Server_Request(ByVal Client As String, ByVal Anfrage As String)
        If FHEM_IsAllowdServer(Client) Then
            Log_Write(Log_Const_SERVER, "request " & Anfrage, True)
            Server_Dispatch(Anfrage)
        End If
    End Sub

    ''' <summary>
    ''' Runs the ToDo_ function that the request names: "/fhem/&lt;command&gt;=..." or
    ''' "/FHEM/&lt;command&gt; ...", as ToDo_&lt;command&gt; or ToDo_set&lt;command&gt;. Returns the handler's result,
    ''' False for an unknown command.
    ''' </summary>
    Public Shared Function Server_Dispatch(ByVal Anfrage As String) As Boolean
        Dim Befehl As String = Anfrage.Substring(Anfrage.IndexOf("/", 1) + 1).Split("="c, " "c)(0)
        Select Case Befehl.ToLower
            Case "ttsmsg"
                tts_WebAnfrage = Anfrage
                ToDo_ttsmsg()
                Return True
            Case "showfile"
                Return ToDo_command(Anfrage, True)
        End Select

        Dim Flags As Reflection.BindingFlags = Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.IgnoreCase
        Dim Handler As Reflection.MethodInfo = If(GetType(Funktionen).GetMethod("ToDo_" & Befehl, Flags), GetType(Funktionen).GetMethod("ToDo_set" & Befehl, Flags))
        If Handler Is Nothing OrElse Handler.GetParameters.Length = 0 OrElse Handler.GetParameters(0).ParameterType IsNot GetType(String) Then
            Log_Write(Log_Const_SERVER, "unknown command " & Befehl, True)
            Return False
        End If
        Return CBool(Handler.Invoke(Nothing, If(Handler.GetParameters.Length = 2, {Anfrage, False}, {CObj(Anfrage)})))
    End Function

    ''' <summary>Takes the default playback and recording devices from CoreAudio.</summary>
    Private Sub Audio_Start()
        Try
            Dim Devices As New MMDeviceEnumerator
            Audio_Device = Devices.GetDefaultAudioEndpoint(EDataFlow.eRender, ERole.eMultimedia)
            Audio_DeviceName = Audio_Device.FriendlyName
            Audio_IsAvailable = True
            Microphone_Device = Devices.GetDefaultAudioEndpoint(EDataFlow.eCapture, ERole.eMultimedia)
            Microphone_DeviceName = Microphone_Device.FriendlyName
            Microphone_IsAvailable = True
        Catch ex As Exception
            Log_Write(Log_Const_AUDIO, "ERROR = " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reads volume, mute and the peak levels of the devices and reports what changed. Sound
    ''' counts as off after 5 silent checks in a row, so that a pause in playing does not count.
    ''' </summary>
    Private Sub Audio_Check()
        If Audio_IsAvailable Then
            Audio_Volume = CInt(Audio_Device.AudioEndpointVolume.MasterVolumeLevelScalar * 100).ToString
            Audio_Mute = If(Audio_Device.AudioEndpointVolume.Mute, "on", "off")
            If Audio_Device.AudioMeterInformation.MasterPeakValue > 0 Then
                Audio_Off_Count = 0
                Audio_IsSoundDetect = "on"
            Else
                Audio_Off_Count = Audio_Off_Count + 1
                If Audio_Off_Count >= 5 Then Audio_IsSoundDetect = "off"
            End If
        End If
        If Microphone_IsAvailable Then Microphone_Detect = Microphone_Device.AudioMeterInformation.MasterPeakValue > 0
        Audio_Readings()
        Microphone_Readings()
    End Sub

    ''' <summary>Shows what notifymsg and messagebox left in the registry, then clears it.</summary>
    Private Sub Notify_Show()
        Dim Text As String = RegistryUserReadValue_GUI(WinControl_Const_RegistryPath, "notifytext")
        If Text <> "" AndAlso Text <> "cannot read the string" Then
            Registry_Write_Value_User_GUI(WinControl_Const_RegistryPath, "notifytext", "")
            NotifyIcon1.ShowBalloonTip(10000, "FHEM", Text, ToolTipIcon.Info)
            notify_Showed = True
            notify_LastDate = DateTime.Now
            Log_Write(Log_Const_NOTIFY, Text, True)
        End If
        Text = RegistryUserReadValue_GUI(WinControl_Const_RegistryPath, "messageboxtext")
        If Text <> "" AndAlso Text <> "cannot read the string" Then
            Registry_Write_Value_User_GUI(WinControl_Const_RegistryPath, "messageboxtext", "")
            MsgBox(Text, MsgBoxStyle.Information, "FHEM")
        End If
    End Sub

    Private Sub B_FHEM_Speichern_Click(sender As Object, e As EventArgs) Handles B_FHEM_Speichern.Click
        FHEM_Benutzername = TextBox_FHEM_Benutzername.Text
        FHEM_Benutzerkennwort = TextBox_FHEM_Benutzerkennwort.Text
        Registry_Write_Value_User(WinControl_Const_RegistryPath, "FHEM_Benutzername", FHEM_Benutzername)
        Registry_Write_Value_User(WinControl_Const_RegistryPath, "FHEM_Benutzerkennwort", Daten_Verschlüsseln(FHEM_Benutzerkennwort))
        Log_Write(Log_Const_Config, "FHEM Benutzer " & FHEM_Benutzername & " gespeichert", True)

        ' Connects again with the new login.
        FHEM_IsConnected = False
        FHEM_LastConnectErrorDate = DateTime.Now.AddDays(-1)
    End Sub

    ''' <summary>Fills the WMI list from the registry values "WMI_&lt;reading&gt;" ("on;scope;reading;property;class+where").</summary>
    Private Sub WMI_Load()
        WMI_Config_IsChanged = False
        WMI_IsLoading = True
        DGV_WMI.Rows.Clear()
        Dim Key As Microsoft.Win32.RegistryKey = WMI_SettingsKey(False)
        If Key IsNot Nothing Then
            For Each Name As String In Key.GetValueNames.Where(Function(N) N.StartsWith("WMI_"))
                Dim Fields As String() = Key.GetValue(Name).ToString.Split(";"c)
                If Fields.Length >= 5 Then DGV_WMI.Rows.Add({Fields(0).ToUpper = "TRUE", "", Fields(1), Fields(2), Fields(3), Fields(4)})
            Next
            Key.Close()
        End If
        WMI_IsLoading = False
    End Sub

    ''' <summary>The settings key that holds the WMI list: the machine's where the service keeps the settings, as RegistryUserReadValue reads them.</summary>
    Private Function WMI_SettingsKey(ByVal Writable As Boolean) As Microsoft.Win32.RegistryKey
        Return If(WinControl_Service_IsInstalled, Microsoft.Win32.Registry.LocalMachine, Microsoft.Win32.Registry.CurrentUser).OpenSubKey(WinControl_Const_RegistryPath, Writable)
    End Function

    Private Sub WMI_Save(ByVal Row As DataGridViewRow)
        Registry_Write_Value_User(WinControl_Const_RegistryPath, "WMI_" & Row.Cells("C_ReadingName").Value,
                                  CBool(Row.Cells("C_Aktiv").EditedFormattedValue) & ";" & Row.Cells("C_Namespace").Value & ";" & Row.Cells("C_ReadingName").Value & ";" & Row.Cells("C_Property").Value & ";" & Row.Cells("C_Query").Value)
    End Sub

    ''' <summary>A row that the WMI window adds is kept, still off (once its values are in: Mono adds the row first).</summary>
    Private Sub DGV_WMI_RowsAdded(sender As Object, e As DataGridViewRowsAddedEventArgs) Handles DGV_WMI.RowsAdded
        Dim Row As DataGridViewRow = DGV_WMI.Rows(e.RowIndex)
        If Not WMI_IsLoading Then BeginInvoke(New MethodInvoker(Sub() WMI_Save(Row)))
    End Sub

    ''' <summary>The user's click on a row's "on" box is kept at once.</summary>
    Private Sub DGV_WMI_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV_WMI.CellContentClick
        If e.RowIndex >= 0 AndAlso DGV_WMI.Columns(e.ColumnIndex) Is C_Aktiv Then
            DGV_WMI.EndEdit()
            WMI_Save(DGV_WMI.Rows(e.RowIndex))
        End If
    End Sub

    ''' <summary>
    ''' A row that the user deleted leaves the registry, through the service where it is installed
    ''' (Mono removes the row without UserDeletingRow: the values left without a row go). The rows
    ''' that go with the closing window stay.
    ''' </summary>
    Private Sub DGV_WMI_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs) Handles DGV_WMI.RowsRemoved
        If WMI_IsLoading OrElse Disposing Then Exit Sub
        Dim Kept As List(Of String) = DGV_WMI.Rows.Cast(Of DataGridViewRow).Select(Function(R) "WMI_" & CStr(R.Cells("C_ReadingName").Value)).ToList
        Using Key As Microsoft.Win32.RegistryKey = WMI_SettingsKey(Not WinControl_Service_IsInstalled)
            If Key Is Nothing Then Exit Sub
            For Each Name As String In Key.GetValueNames.Where(Function(N) N.StartsWith("WMI_") AndAlso Not Kept.Contains(N)).ToList
                If WinControl_Service_IsInstalled Then
                    Send_WinControl_Config_Delete(Name)
                Else
                    Key.DeleteValue(Name)
                End If
            Next
        End Using
    End Sub

    ''' <summary>Fetches the service program from the FHEM server and registers it with Windows' service manager.</summary>
    Private Sub B_InstallWinControlSerivce_Click(sender As Object, e As EventArgs) Handles B_InstallWinControlSerivce.Click
        If FHEM_GETWinconnectService() Then
            Process_Start("sc.exe", "create WinControlService binPath= """ & Application.StartupPath & "\WinControlService.exe"" start= auto DisplayName= WinControlService", ProcessWindowStyle.Hidden)
            Process_Start("sc.exe", "start WinControlService", ProcessWindowStyle.Hidden)
        End If
        start.WinControl_ServiceCheck()
    End Sub

    Private Sub B_DEInstallWinControlSerivce_Click(sender As Object, e As EventArgs) Handles B_DEInstallWinControlSerivce.Click
        Process_Start("sc.exe", "stop WinControlService", ProcessWindowStyle.Hidden)
        Process_Start("sc.exe", "delete WinControlService", ProcessWindowStyle.Hidden)
        start.WinControl_ServiceCheck()
    End Sub

    Private Sub Form1_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        WinControl_IsGuiShow = Visible
    End Sub

    Private Sub B_WMI_Click(sender As Object, e As EventArgs) Handles B_WMI.Click
        WMIQuery.Show()
    End Sub

    Private Sub B_Support_Click(sender As Object, e As EventArgs) Handles B_Support.Click
        Support.Show()
    End Sub

    Private Sub B_Exit_Click(sender As Object, e As EventArgs) Handles B_Exit.Click
        Application_Exit(False)
    End Sub

    ''' <summary>
    ''' Ends the program cleanly; Restart says whether it was asked to start again. Stop, not
    ''' Close, ends the server's loop: Mono's HttpListener goes on listening after Close. A server
    ''' that did not start (its port taken) throws on Stop, so only a started one is stopped.
    ''' </summary>
    Public Sub Application_Exit(ByVal Restart As Boolean)
        WinControl_IsCloseing = True
        Timer_FHEM.Stop()
        Camera_Stop()
        If WinControl_Server_IsStarted Then Server.Stop()
        NotifyIcon1.Visible = False
        Log_Write(Log_Const_GUI, "WinControl stop", True)
        If Restart Then
            Application.Restart()
        Else
            Application.Exit()
        End If
        ' While the program pumps messages itself (start's progress bar, a request to FHEM), Mono
        ' drops or holds back the quit of Application.Exit; End ends the program at once, before
        ' the restarted copy counts this one.
        End
    End Sub

    ''' <summary>Speaks with Google's voice for the language that follows "Google" in tts_language (as "Google de").</summary>
    Public Sub TTS_Google(ByVal Message As String)
        Using Client As New Net.WebClient, Decoder As New NLayer.MpegFile(New IO.MemoryStream(Client.DownloadData(My.Settings.TTS_GoogleURL & "?ie=UTF-8&client=tw-ob&tl=" & Uri.EscapeDataString(TTS_Voice("Google")) & "&q=" & Uri.EscapeDataString(Message))))
            Dim Samples(4095) As Single
            Dim Pcm As New IO.MemoryStream
            Dim Count As Integer
            Do
                Count = Decoder.ReadSamples(Samples, 0, Samples.Length)
                For I As Integer = 0 To Count - 1
                    Pcm.Write(BitConverter.GetBytes(CShort(Math.Max(-1, Math.Min(1, Samples(I))) * 32767)), 0, 2)
                Next
            Loop While Count > 0
            TTS_Play(Pcm.ToArray, Decoder.SampleRate, Decoder.Channels)
        End Using
    End Sub

    ''' <summary>Speaks with the AWS Polly voice that follows "Amazon" in tts_language (as "Amazon Hans"), in the region My.Settings.AWSRegion names.</summary>
    Public Sub TTS_Amazon(ByVal Message As String)
        Dim Region As Amazon.RegionEndpoint = GetType(Amazon.RegionEndpoint).GetField(My.Settings.AWSRegion).GetValue(Nothing)
        Using Polly As New Amazon.Polly.AmazonPollyClient(Region), Pcm As New IO.MemoryStream
            Polly.SynthesizeSpeech(New Amazon.Polly.Model.SynthesizeSpeechRequest With {.Text = Message, .VoiceId = Amazon.Polly.VoiceId.FindValue(TTS_Voice("Amazon")), .OutputFormat = Amazon.Polly.OutputFormat.Pcm, .SampleRate = "16000"}).AudioStream.CopyTo(Pcm)
            TTS_Play(Pcm.ToArray, 16000, 1)
        End Using
    End Sub

    ''' <summary>Speaks with the Microsoft voice that tts_language names where it is installed, else with the default voice.</summary>
    Public Sub TTS_Microsoft(ByVal Message As String)
        Using Synthesizer As New Speech.Synthesis.SpeechSynthesizer
            Dim Voice As String = RegistryUserReadValue(WinControl_Const_RegistryPath, "tts_language")
            If Synthesizer.GetInstalledVoices.Any(Function(V) V.VoiceInfo.Name = Voice) Then Synthesizer.SelectVoice(Voice)
            Synthesizer.SetOutputToDefaultAudioDevice()
            Synthesizer.Speak(Message)
        End Using
    End Sub

    ''' <summary>The voice or language that follows the service's name in tts_language.</summary>
    Private Function TTS_Voice(ByVal Service As String) As String
        Return RegistryUserReadValue(WinControl_Const_RegistryPath, "tts_language").Substring(Service.Length).Trim(" "c, "-"c, "_"c, ":"c)
    End Function

    ''' <summary>Plays 16-bit samples on the default audio device, as a WAV file.</summary>
    Private Sub TTS_Play(ByVal Pcm As Byte(), ByVal Rate As Integer, ByVal Channels As Integer)
        Using Wave As New IO.MemoryStream, Writer As New IO.BinaryWriter(Wave, System.Text.Encoding.ASCII)
            Writer.Write("RIFF".ToCharArray) : Writer.Write(36 + Pcm.Length) : Writer.Write("WAVEfmt ".ToCharArray) : Writer.Write(16)
            Writer.Write(CShort(1)) : Writer.Write(CShort(Channels)) : Writer.Write(Rate) : Writer.Write(Rate * Channels * 2) : Writer.Write(CShort(Channels * 2)) : Writer.Write(CShort(16))
            Writer.Write("data".ToCharArray) : Writer.Write(Pcm.Length) : Writer.Write(Pcm)
            My.Computer.Audio.Play(Wave.ToArray, AudioPlayMode.WaitToComplete)
        End Using
    End Sub

    ''' <summary>
    ''' Listens on the default microphone for the phrases of the speechcommands grammar, loaded
    ''' again after each speechcommands.
    ''' </summary>
    Public Sub STT_Start()
        If Not IO.File.Exists(spoken_filename) Then Exit Sub
        Try
            If STT_Engine Is Nothing Then
                STT_Engine = New Speech.Recognition.SpeechRecognitionEngine(New Globalization.CultureInfo("de-DE"))
                STT_Engine.SetInputToDefaultAudioDevice()
            End If
            STT_Engine.UnloadAllGrammars()
            STT_Engine.LoadGrammar(New Speech.Recognition.Grammar(spoken_filename))
            If Not spoken_aktiv Then STT_Engine.RecognizeAsync(Speech.Recognition.RecognizeMode.Multiple)
            spoken_aktiv = True
        Catch ex As Exception
            Log_Write(Log_Const_SPEECH, "ERROR = " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>A phrase heard with at least spoken_quality percent confidence goes to FHEM as "spoken".</summary>
    Private Sub STT_Engine_SpeechRecognized(sender As Object, e As Speech.Recognition.SpeechRecognizedEventArgs) Handles STT_Engine.SpeechRecognized
        If e.Result.Confidence * 100 < spoken_quality Then Exit Sub
        STT_LastMessage = e.Result.Text
        STT_LastDate = DateTime.Now
        Log_Write(Log_Const_SPEECH, e.Result.Text & " (" & Math.Round(e.Result.Confidence * 100) & "%)", True)
        FHEM_SET("spoken", e.Result.Text)
    End Sub

    ''' <summary>
    ''' Opens the camera window while Camera_Mode is "ON" and closes it once it is not (its exit
    ''' button and its closing set "OFF"); takes the picture that picture_make asks for and looks
    ''' for motion. The camera runs while the window, a picture or the motion autodetect needs it.
    ''' </summary>
    Private Sub Camera_Check()
        If Camera_Mode = "ON" AndAlso Camera_Window Is Nothing Then
            Camera_Window = New Kamera
            Camera_Window.PB_Kamera_Video.SizeMode = PictureBoxSizeMode.Zoom
            Camera_Window.Show()
            Log_Write(Log_Const_CAMERA, "camera ON", True)
        ElseIf Camera_Mode <> "ON" AndAlso Camera_Window IsNot Nothing Then
            Camera_Window.Close()
            Camera_Window = Nothing
            Log_Write(Log_Const_CAMERA, "camera OFF", True)
        End If
        Dim Needed As Boolean = Camera_Window IsNot Nothing OrElse Picture_Make = "True" OrElse CheckBox_Motion_Autodetect.Checked
        If Not Needed AndAlso Camera_Stat Then Camera_Stop()
        If Needed AndAlso Not Camera_Stat Then Camera_Start()
        Picture_Check()
        Motion_Check()
        Motion_Readings()
    End Sub

    ''' <summary>Runs the first video input device into a sample grabber that hands each frame (RGB24) to BufferCB; an error is kept in Camera_lasterror and logged once.</summary>
    Private Sub Camera_Start()
        Try
            Dim Device As DsDevice = DsDevice.GetDevicesOfCat(FilterCategory.VideoInputDevice).FirstOrDefault
            If Device Is Nothing Then Throw New Exception("keine Kamera gefunden")
            Camera_Graph = New FilterGraph
            Dim Source As IBaseFilter = Nothing
            DsError.ThrowExceptionForHR(Camera_Graph.AddSourceFilterForMoniker(Device.Mon, Nothing, Device.Name, Source))
            Dim Grabber As ISampleGrabber = New SampleGrabber
            Dim Media As New AMMediaType With {.majorType = MediaType.Video, .subType = MediaSubType.RGB24, .formatType = FormatType.VideoInfo}
            DsError.ThrowExceptionForHR(Grabber.SetMediaType(Media))
            DsError.ThrowExceptionForHR(Grabber.SetCallback(Me, 1))
            DsError.ThrowExceptionForHR(Camera_Graph.AddFilter(Grabber, "Grabber"))
            Dim Builder As ICaptureGraphBuilder2 = New CaptureGraphBuilder2
            DsError.ThrowExceptionForHR(Builder.SetFiltergraph(Camera_Graph))
            DsError.ThrowExceptionForHR(Builder.RenderStream(PinCategory.Capture, MediaType.Video, Source, Nothing, Grabber))
            DsError.ThrowExceptionForHR(Grabber.GetConnectedMediaType(Media))
            Dim Header As VideoInfoHeader = Runtime.InteropServices.Marshal.PtrToStructure(Media.formatPtr, GetType(VideoInfoHeader))
            Camera_Width = Header.BmiHeader.Width
            Camera_Height = Header.BmiHeader.Height
            DsUtils.FreeAMMediaType(Media)
            DsError.ThrowExceptionForHR(CType(Camera_Graph, IMediaControl).Run())
            Camera_lasterror = ""
            Camera_Stat = True
        Catch ex As Exception
            If ex.Message <> Camera_lasterror Then Log_Write(Log_Const_CAMERA, "ERROR = " & ex.Message, True)
            Camera_lasterror = ex.Message
            Camera_Stop()
        End Try
    End Sub

    Private Sub Camera_Stop()
        Camera_Stat = False
        If Camera_Graph IsNot Nothing Then
            CType(Camera_Graph, IMediaControl).Stop()
            If Runtime.InteropServices.Marshal.IsComObject(Camera_Graph) Then Runtime.InteropServices.Marshal.ReleaseComObject(Camera_Graph)
            Camera_Graph = Nothing
        End If
        Camera_Buffer = Nothing
        Motion_Frame = Nothing
    End Sub

    ''' <summary>The grabber's frame, on the graph's thread: kept, and shown in the camera window.</summary>
    Private Function BufferCB(ByVal SampleTime As Double, ByVal pBuffer As IntPtr, ByVal BufferLen As Integer) As Integer Implements ISampleGrabberCB.BufferCB
        Dim Frame(BufferLen - 1) As Byte
        Runtime.InteropServices.Marshal.Copy(pBuffer, Frame, 0, BufferLen)
        Camera_Buffer = Frame
        If Camera_Window IsNot Nothing Then BeginInvoke(New MethodInvoker(AddressOf Camera_Show))
        Return 0
    End Function

    Private Function SampleCB(ByVal SampleTime As Double, ByVal pSample As IMediaSample) As Integer Implements ISampleGrabberCB.SampleCB
        Return 0
    End Function

    Private Sub Camera_Show()
        If Camera_Window Is Nothing OrElse Camera_Buffer Is Nothing Then Exit Sub
        Dim Old As Image = Camera_Window.PB_Kamera_Video.Image
        Camera_Window.PB_Kamera_Video.Image = Camera_Bitmap(Camera_Buffer)
        If Old IsNot Nothing Then Old.Dispose()
    End Sub

    ''' <summary>A frame (RGB24, bottom-up) as a picture.</summary>
    Private Function Camera_Bitmap(ByVal Frame As Byte()) As Bitmap
        Dim Picture As New Bitmap(Camera_Width, Camera_Height, Imaging.PixelFormat.Format24bppRgb)
        Dim Data As Imaging.BitmapData = Picture.LockBits(New Rectangle(0, 0, Camera_Width, Camera_Height), Imaging.ImageLockMode.WriteOnly, Picture.PixelFormat)
        Runtime.InteropServices.Marshal.Copy(Frame, 0, Data.Scan0, Math.Min(Frame.Length, Data.Stride * Camera_Height))
        Picture.UnlockBits(Data)
        Picture.RotateFlip(RotateFlipType.RotateNoneFlipY)
        Return Picture
    End Function

    ''' <summary>Keeps a frame of the camera in Picture_Dir, named by its prefix and the date and time; returns the file's name.</summary>
    Private Function Picture_Save(ByVal Prefix As String, ByVal Frame As Byte()) As String
        If Not IO.Directory.Exists(Picture_Dir) Then Throw New IO.DirectoryNotFoundException("picture_dir '" & Picture_Dir & "' nicht gefunden")
        If Frame Is Nothing Then Throw New Exception(Camera_lasterror)
        Dim Filename As String = IO.Path.Combine(Picture_Dir, Prefix & Format(DateTime.Now, "yyyyMMdd_HHmmss") & ".jpg")
        Using Picture As Bitmap = Camera_Bitmap(Frame)
            Picture.Save(Filename, Imaging.ImageFormat.Jpeg)
        End Using
        Return Filename
    End Function

    ''' <summary>Takes the picture that picture_make asked for from the camera's next frame; its name and the error ("none") go to FHEM.</summary>
    Private Sub Picture_Check()
        If Picture_Make <> "True" Then Exit Sub
        ' Waits for the camera's first frame, unless the folder or the camera is missing.
        If Camera_Buffer Is Nothing AndAlso Camera_lasterror = "" AndAlso IO.Directory.Exists(Picture_Dir) Then Exit Sub
        Picture_Make = ""
        Try
            Picture_Filename = Picture_Save("picture_", Camera_Buffer)
            Picture_lasterror = "none"
            FHEM_SET("picture_filename", Picture_Filename)
        Catch ex As Exception
            Picture_lasterror = ex.Message
            Log_Write(Log_Const_CAMERA, "picture ERROR = " & ex.Message, True)
        End Try
        FHEM_SET("picture_lasterror", Picture_lasterror)
    End Sub

    ''' <summary>
    ''' With the motion autodetect on, compares the frame every Motion_Second seconds with the one
    ''' compared before: a pixel whose colour changed by more than Motion_Difference counts; at
    ''' least Motion_Save_Changes percent of changed pixels is motion, whose picture is kept.
    ''' </summary>
    Private Sub Motion_Check()
        Dim Frame As Byte() = Camera_Buffer
        If Not CheckBox_Motion_Autodetect.Checked OrElse Frame Is Nothing OrElse DateDiff(DateInterval.Second, Motion_LastCheck, DateTime.Now) < Motion_Second Then Exit Sub
        Motion_LastCheck = DateTime.Now
        Dim Before As Byte() = Motion_Frame
        Motion_Frame = Frame
        If Before Is Nothing OrElse Before.Length <> Frame.Length Then Exit Sub
        Dim Changed As Integer = 0
        For I As Integer = 0 To Frame.Length - 3 Step 3
            If (Math.Abs(CInt(Frame(I)) - Before(I)) + Math.Abs(CInt(Frame(I + 1)) - Before(I + 1)) + Math.Abs(CInt(Frame(I + 2)) - Before(I + 2))) / 3 > Motion_Difference Then Changed += 1
        Next
        Motion_Changes = Changed * 100 \ (Frame.Length \ 3)
        Motion_LastDetect = Motion_Changes >= Motion_Save_Changes
        If Motion_LastDetect Then
            Motion_last_Filename = Picture_Save("motion_", Frame)
            Log_Write(Log_Const_MOTION, Motion_Changes & "% " & Motion_last_Filename, True)
        End If
    End Sub

End Class
