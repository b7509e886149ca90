''' <summary>
''' Main window: joins the parts of Funktionen. Its FHEM timer keeps the link to the FHEM server,
''' sends the queued readings and shows the log.
''' </summary>
Public Class Form1

    Private FHEM_DeviceIsAvailable As Boolean = False
    Private FHEM_LastConnectCheckDate As Date = DateTime.Now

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
        Timer_FHEM.Start()
    End Sub

    ''' <summary>
    ''' Checks the connection every 60 s and reconnects 60 s after an error; once connected, sends
    ''' the status, then the queued readings.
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
            FHEM_SendReadings()
            Log_Show()
        Finally
            FHEM_Timer_IsRunning = False
        End Try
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

    Private Sub B_Support_Click(sender As Object, e As EventArgs) Handles B_Support.Click
        Support.Show()
    End Sub

    Private Sub B_Exit_Click(sender As Object, e As EventArgs) Handles B_Exit.Click
        Application_Exit(False)
    End Sub

    ''' <summary>
    ''' Ends the program cleanly; Restart says whether it was asked to start again.
    ''' </summary>
    Public Sub Application_Exit(ByVal Restart As Boolean)
        WinControl_IsCloseing = True
        Timer_FHEM.Stop()
        NotifyIcon1.Visible = False
        Log_Write(Log_Const_GUI, "WinControl stop", True)
        If Restart Then
            Application.Restart()
        Else
            Application.Exit()
        End If
    End Sub

    Public Sub TTS_Google(ByVal Message As String)
    End Sub

    Public Sub TTS_Amazon(ByVal Message As String)
    End Sub

    Public Sub TTS_Microsoft(ByVal Message As String)
    End Sub

End Class
