Imports System.Management
Imports System.Net
Imports System.ServiceProcess
Imports CoreAudio
Imports System.Printing
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text
Imports System.Web
Imports System.Net.Sockets
Imports GetCoreTempInfoNET

Public Class Funktionen

    ' ******************* LOG Konstante
    Public Const Log_Const_SERVER As String = "SERVER: "
    Public Const Log_Const_FHEM As String = "FHEM:   "
    Public Const Log_Const_Modul As String = "MODUL:  "
    Public Const Log_Const_GUI As String = "GUI:    "
    Public Const Log_Const_Config As String = "CONFIG: "
    Public Const Log_Const_TODO As String = "TODO:   "
    Public Const Log_Const_SPEECH As String = "BEFEHL: "
    Public Const Log_Const_MOTION As String = "MOTION: "
    Public Const Log_Const_CAMERA As String = "CAMERA: "
    Public Const Log_Const_AUDIO As String = "AUDIO:  "
    Public Const Log_Const_NOTIFY As String = "NOTIFY: "
    Public Const Log_Const_MIC As String = "MIC:    "

    ' ******************* Variablen Benutzeraktivitäten
    Public Shared UserAktiv_Benutzer_LastDate As Date
    Public Shared UserAktiv_Mouse_LastPosition As Point
    Private Declare Sub mouse_event Lib "user32.dll" Alias "mouse_event" (ByVal dwFlags As Integer, ByVal dx As Integer, ByVal dy As Integer, ByVal cButtons As Integer, ByVal dwExtraInfo As IntPtr)
    Public Declare Sub keybd_event Lib "user32" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Long, ByVal dwExtraInfo As Long)
    Public Declare Function MapVirtualKey Lib "User32" Alias "MapVirtualKeyA" (ByVal wCode As Long, ByVal wMapType As Long) As Long
    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hWnd As Long, ByVal Operation As String, ByVal Filename As String, Optional ByVal Parameters As String = "", Optional ByVal Directory As String = "", Optional ByVal WindowStyle As Long = 1) As Long
    Public Shared CoreTemp_State As String = ""
    Public Shared CoreTemp_TemperatureType As String = ""
    Public Shared CoreTemp_name As String = ""
    Public Shared CoreTemp_speed As String = ""
    Public Shared CoreTemp_physicalCPUs As String = ""
    Public Shared CoreTemp_Temperature As New ArrayList(1)
    Public Shared CoreTemp_LastCheck As Date = DateTime.Now.AddDays(-1)
    Public Shared CoreTemp_Devicename As String = ""
    Public Shared UserAktiv_LastAktion As String = "..."
    Public Shared UserAktiv_aktividletime As Integer = 60
    Public Shared UserAktiv_Benutzer_Aktiv As String = ""

    ' ******************* Variablen WinControl
    Public Shared WinControl_Starttime As Date = DateTime.Now.ToString
    Public Shared WinControl_IsGuiShow As Boolean = False
    Public Shared WinControl_Update As String = ""
    Public Shared WinControl_IsRunningUpdate As Boolean = False
    Public Shared WinControl_IsCloseing As Boolean = False
    Public Shared WinControl_HideStartscreen As Boolean = False
    Public Shared WinControl_Server_IsStarted As Boolean = False
    Public Shared WinControl_Service_Argument As String = ""
    Public Shared WinControl_IsRunningAsService As Boolean = False
    Public Shared WinControl_Service_Security As String = ""
    Public Shared WinControl_Service_IsInstalled As Boolean = False
    Public Shared WinControl_Const_RegistryPath As String = "Software\SyvaNix\WinControl"
    Public Shared WinControl_SessionId As Integer = Process.GetCurrentProcess.SessionId

    Public Shared WinControl_Var_Temp As String = Environment.GetEnvironmentVariable("TEMP")
    Public Shared WinControl_Var_Computername As String = Environment.GetEnvironmentVariable("COMPUTERNAME")
    Public Shared WinControl_Var_ProgramFiles As String = Environment.GetEnvironmentVariable("ProgramFiles")
    Public Shared WinControl_Var_WinDir As String = Environment.GetEnvironmentVariable("WINDIR")
    Public Shared WinControl_Var_User_Domain As String = UCase(Environment.GetEnvironmentVariable("USERDOMAIN"))
    Public Shared WinControl_Var_User_Name As String = Environment.GetEnvironmentVariable("USERNAME")

    ' ******************* Variablen FHEM
    Public Shared FHEM_fwcsrf As String = ""
    Public Shared FHEM_IPAdresse As String = My.Settings.FHEM_IPAdresse
    Public Shared FHEM_Port As String = My.Settings.FHEM_Port
    Public Shared FHEM_URL As String = My.Settings.FHEM_URL
    Public Shared FHEM_Devicename As String = My.Settings.FHEM_Devicename
    Public Shared FHEM_DevicenameGUI As String = My.Settings.FHEM_Devicename
    Public Shared FHEM_DevicenameChange As Boolean = False
    Public Shared FHEM_RunningUser As String = My.User.Name
    Public Shared FHEM_SSL As Boolean = False
    Public Shared FHEM_IgnorWarning As Boolean = False
    Public Shared FHEM_Request As String = "HTTP"
    Public Shared FHEM_LastConnectErrorDate As Date = DateTime.Now.AddDays(-1)
    Public Shared FHEM_Benutzername As String = ""
    Public Shared FHEM_Benutzerkennwort As String = ""
    Public Shared FHEM_DEBUG As Boolean = True
    Public Shared FHEM_IsConnected As Boolean = False
    Public Shared FHEM_Timer_IsRunning As Boolean = False

    ' ******************* Variablen CheckServices
    Public Shared CheckServices_Registry_String As String = ""

    ' ******************* Variablen CheckProcess
    Public Shared CheckProcess_Registry_String As String = ""

    ' ******************* Variablen STT_LastMessage
    Public Shared STT_LastMessage As String = ""
    Public Shared STT_LastDate As Date = DateTime.Now


    ' ******************* Variablen WMI
    Public Shared WMI_Config_IsChanged As Boolean = False
    ' ******************* Variablen Printer
    Public Shared Printer_Directory As String = RegistryReadValue("SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\Printers", "DefaultSpoolDirectory")
    Public Shared printer_aktiv As Boolean = False
    Public Shared printer_names As String = "no_printing"

    ' ******************* Variablen Audio
    Public Shared Audio_IsAvailable As Boolean = False
    Public Shared Audio_Device As MMDevice
    Public Shared Audio_DeviceName As String = "no device found"
    Public Shared Audio_Off_Count As Integer = 0
    Public Shared Audio_Volume As String = ""
    Public Shared Audio_IsSoundDetect As String = ""
    Public Shared Audio_Mute As String = ""
    Public Shared Audio_Reading_DeviceName As String = ""
    Public Shared Audio_Reading_Volume As String = ""
    Public Shared Audio_Reading_Mute As String = ""
    Public Shared Audio_Reading_IsSoundDetect As String = ""

    ' ******************* Variablen Microphone
    Public Shared Microphone_IsAvailable As Boolean = False
    Public Shared Microphone_IsStarted As Boolean = False
    Public Shared Microphone_Device As MMDevice
    Public Shared Microphone_DeviceName As String = "no device found"
    Public Shared Microphone_Detect As Boolean = False
    Public Shared Microphone_Reading_Detect As String = ""
    Public Shared Microphone_Reading_DeviceName As String = ""
    Public Shared Microphone_LastStopDate As Date = DateTime.Now.AddDays(-1)
    Public Shared Microphone_LastSoundDetect As Date

    ' ******************* Variablen Display
    Public Shared Brightness_Value As Integer = 0

    ' ******************* Variablen Log
    Public Shared Log_File As String = ""
    Public Shared Log_IsChanged As Boolean = False
    Public Shared Log_MessageArray As New ArrayList(1)

    ' ******************* Variablen Sprache
    Public Shared spoken_FirstRun As Boolean = False
    Public Shared spoken_LastDate As Date
    Public Shared spoken_text As String = ""
    Public Shared spoken_befehle As String = ""
    Public Shared spoken_filename As String = ""
    Public Shared spoken_aktiv As Boolean = False
    Public Shared spoken_quality As Integer = 70
    Public Shared tts_WebAnfrage As String = ""

    ' ******************* Variablen Notify
    Public Shared notify_Showed As Boolean = False
    Public Shared notify_LastDate As Date

    ' ******************* Variablen Battery
    Public Shared Battery_ChargeStatus As String = ""
    Public Shared Battery_PowerLineStatus As String = ""
    Public Shared Battery_FullLifetime As String = ""
    Public Shared Battery_LifePercent As String = ""
    Public Shared Battery_LifeRemainings As String = ""

    ' ******************* Variablen DriveInfo
    Public Shared Check_DriveInfo_Firststart As Boolean = True
    Public Shared DriveInfoChange_LastDate As Date
    Public Shared DriveInfoChange_SendInfo As New ArrayList(1)

    ' ******************* Variablen FileChange
    Public Shared FileChange_LastDate As Date
    Public Shared FileChange_FullName As String = ""
    Public Shared FileChange_Name As String = ""
    Public Shared FileChange_Dir As String = ""
    Public Shared FileChange_Order As String = "ascending"
    Public Shared FileChange_filter As String = "*.*"

    ' ******************* Variablen Picture
    Public Shared Picture_Dir As String = ""
    Public Shared Picture_Size As String = ""
    Public Shared Picture_Cam As String = ""
    Public Shared Picture_Make As String = ""
    Public Shared Picture_Filename As String = ""
    Public Shared Picture_lasterror As String = ""
    Public Shared Picture_send_lasterror As String = ""
    Public Shared Picture_framerate As String = ""
    Public Shared Picture_delay As String = ""

    ' ******************* Variablen Camera
    Public Shared Camera_Resolutions As ArrayList
    Public Shared Camera_Mode As String = ""
    Public Shared Camera_lasterror As String = ""
    Public Shared Camera_Stat As Boolean = False
    Public Shared Camera_GUIMode As String = ""

    ' ******************* Variablen Motion
    Public Shared Motion_Snapshot_1 As Boolean
    Public Shared Motion_Difference As Integer
    Public Shared Motion_Quality As Integer
    Public Shared Motion_Second As Integer
    Public Shared Motion_Filename As String
    Public Shared Motion_Changes As Integer
    Public Shared Motion_Save_Changes As Integer
    Public Shared Motion_last_Filename As String

    Public Shared Motion_Detect_Timerstart As Boolean = False
    Public Shared Motion_Detect_IsRunning As Boolean = False
    Public Shared Motion_Detect_Stop As Boolean = False
    Public Shared Motion_Detect_IsRunningSomewhere As Boolean = True

    Public Shared Motion_LastDetect As Boolean = False
    Public Shared Motion_Reading_Detect As String = ""
    Public Shared Motion_Reading_AutoDetect As String = ""
    Public Shared Motion_Reading_LastFilename As String = ""

    ' ******************* Variablen Checkperformance
    Public Shared Performance_Reset As Boolean = True
    Public Shared Performance_Interval As Integer = 2000
    Public Shared Performance_Reg_Interval As Integer = 45000

    ' ******************* Variablen Checkmemory
    Public Shared Memory_Avalible As String = ""
    Public Shared Memory_LastCheck As Date = DateTime.Now

    ' ******************* Variablen os_RunTime
    Public Shared OS_RunTime_Minute As String = ""
    Public Shared OS_RunTime_Stunden As String = ""
    Public Shared OS_RunTime_Tage As String = ""

    ' ******************* Variablen FHEM_SET
    Public Shared FHEM_SET_Arraylist As New ArrayList(1)
    Public Shared FHEM_LastResponseTime As String = ""
    Public Shared FHEM_ServerURL As String = ""
    Public Shared FHEM_ServerSETResult As String = ""
    Public Shared FHEM_ServerGETResult As String = ""
    Public Shared FHEM_SendIsRunning As Boolean = False
    Public Shared FHEM_ConnectCheckISRunning As Boolean = False
    Public Shared FHEM_SSLVersion As String = ""
    Public Shared FHEM_LastErrorMessage As String = ""

#Region "Funktionen: LOG"
    Public Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hwnd As Int32) As Int32
    Public Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As Int32, ByVal Msg As Int32, ByVal wParam As Int32, ByVal lParam As Int32) As Int32

    Private Enum Params As Integer
        SC_MONITORPOWER = &HF170
        WM_SYSCOMMAND = &H112
        TURN_MONITOR_OFF = &H2
        TURN_MONITOR_ON = -1
    End Enum

    Public Shared Sub Log_Write(ByVal Bereich As String, ByVal Message As String, Optional ByVal DebugMode As Boolean = True)
        If DebugMode Then
            Log_MessageArray.Add(DateTime.Now & " " & Bereich & Message)
            Log_IsChanged = True
        End If
    End Sub
#End Region

#Region "Funktionen: TODO"
    Public Shared Function ToDo_setScreen(ByVal WebServerAnfrage As String) As Boolean
        Dim Ret As Boolean = False

        If WinControl_IsRunningAsService Then
            Send_WinControl_Command(WebServerAnfrage, "", False)
            Ret = True
            Return Ret
        End If

        Try
            Dim TmpBefehl As Object = WebServerAnfrage.Split("=").GetValue(1)

            Select Case TmpBefehl
                Case "ON"
                    keybd_event(Convert.ToByte("A0", 16), 0, 0, 0) 'press shift key
                    keybd_event(Convert.ToByte("A0", 16), 0, &H2, 0) 'release shift key
                    Log_Write(Log_Const_TODO, "start windows screen", True)
                    Ret = True
                Case "OFF"
                    Log_Write(Log_Const_TODO, "stop windows screen", True)
                    SendMessage(-1, Params.WM_SYSCOMMAND, Params.SC_MONITORPOWER, Params.TURN_MONITOR_OFF)
                    Ret = True
                Case Else
                    Ret = False
            End Select
        Catch ex As Exception
        End Try

        Return Ret
    End Function

    Public Shared Function ToDo_setBrightness(ByVal WebServerAnfrage As String) As Boolean
        Dim TmpBefehl As String = ""
        Dim Ret As Boolean = False

        Try
            TmpBefehl = WebServerAnfrage.Split("=").GetValue(1)
            Brightness_Value = TmpBefehl
            SetBrightness(CInt(TmpBefehl))

            Log_Write(Log_Const_TODO, "set brightnes " & Brightness_Value, True)
            Ret = True
        Catch ex As Exception
            Ret = False
        End Try
        Return Ret
    End Function

    Public Shared Function ToDo_setVolume(ByVal WebServerAnfrage As String) As Boolean
        Dim TmpBefehl As String = ""
        Dim Ret As Boolean = False

        If Audio_IsAvailable Then
            Try
                TmpBefehl = WebServerAnfrage.Split("=").GetValue(1)
                Audio_Volume = TmpBefehl
                Audio_Device.AudioEndpointVolume.MasterVolumeLevelScalar = CInt(TmpBefehl) / 100
                Log_Write(Log_Const_TODO, "set volume " & TmpBefehl, True)
                Ret = True
            Catch ex As Exception
                Log_Write(Log_Const_TODO, "set volume ERROR = " & ex.Message, True)
                Ret = False
            End Try
        Else
            Audio_Volume = 200
            Log_Write(Log_Const_TODO, "set volume " & 200, True)
            Ret = True
        End If

        Return Ret
    End Function

    Public Shared Function ToDo_setVolumeMute(ByVal WebServerAnfrage As String) As Boolean
        Dim Ret As Boolean = False

        If Audio_IsAvailable Then
            Dim SetTrue As Boolean = False

            Try
                If WebServerAnfrage.Split("=").GetValue(1) = "ON" Then
                    SetTrue = True
                    Audio_Mute = "on"
                Else
                    Audio_Mute = "off"
                End If

                Audio_Device.AudioEndpointVolume.Mute = SetTrue
                Log_Write(Log_Const_TODO, "set mute " & Audio_Mute, True)
                Ret = True
            Catch ex As Exception
                Ret = False
            End Try
        Else
            Audio_Mute = "off"
            Log_Write(Log_Const_TODO, "set mute off", True)
            Ret = True
        End If

        Return Ret
    End Function

    Public Shared Function ToDo_setuser_aktividletime(ByVal WebServerAnfrage As String) As Boolean
        Dim Ret As Boolean = False
        Dim TmpBefehl_Sec As Integer = 0

        Try
            TmpBefehl_Sec = WebServerAnfrage.Split("=").GetValue(1)
            UserAktiv_aktividletime = TmpBefehl_Sec

            Registry_Write_Value_User(WinControl_Const_RegistryPath, "user_aktividletime", TmpBefehl_Sec)
            Log_Write(Log_Const_TODO, "set user_aktividletime " & TmpBefehl_Sec, True)
            Ret = True
        Catch ex As Exception
            Ret = False
        End Try
        Return Ret
    End Function

    Public Shared Function ToDo_commandhide(ByVal WebServerAnfrage As String, ByVal ShowFile As Boolean) As Boolean
        Dim Ret As Boolean = False

        If WinControl_IsRunningAsService AndAlso RegistryReadValue(WinControl_Const_RegistryPath, "type_service_command") = "gui" Then
            Send_WinControl_Command(WebServerAnfrage, "", False)
            Ret = True
            Return Ret
        End If

        Dim WebServerAnfrageNeu As String = ReplaceMoreString(WebServerAnfrage, " ", "%20")

        Dim PreparsedCommand As String = ""
        Dim Tmp_Command As String = ""
        Dim iTmpPos As Integer = 0
        For Each TmpString As String In WebServerAnfrageNeu.Split(" ")
            Tmp_Command = TmpString

            If iTmpPos > 1 Then
                If PreparsedCommand = "" Then
                    PreparsedCommand = Tmp_Command
                Else
                    PreparsedCommand = PreparsedCommand & " " & Tmp_Command
                End If
            End If

            iTmpPos = iTmpPos + 1
        Next

        Try
            If ShowFile = True Then
                ShellExecute(0, "open", PreparsedCommand)
                FHEM_SET("last_showfile", PreparsedCommand, "")
            Else
                Shell(PreparsedCommand, AppWinStyle.Hide)
                FHEM_SET("last_command", PreparsedCommand, "")
            End If

            Log_Write(Log_Const_TODO, "commandhide " & PreparsedCommand, True)
            Ret = True
        Catch ex As Exception
            If ShowFile = True Then
                FHEM_SET("last_showfile", ex.Message, "")
                Log_Write(Log_Const_TODO, "commandhide ERROR " & ex.Message, True)
            Else
                FHEM_SET("last_command", ex.Message, "")
                Log_Write(Log_Const_TODO, "commandhide ERROR " & ex.Message, True)
            End If
        End Try

        Return Ret
    End Function

    Public Shared Function ToDo_command(ByVal WebServerAnfrage As String, ByVal ShowFile As Boolean) As Boolean
        Dim Ret As Boolean = False

        If WinControl_IsRunningAsService And ShowFile = True Then
            Send_WinControl_Command(WebServerAnfrage, "", False)
            Ret = True
            Return Ret
        End If

        If WinControl_IsRunningAsService AndAlso RegistryReadValue(WinControl_Const_RegistryPath, "type_service_command") = "gui" Then
            Send_WinControl_Command(WebServerAnfrage, "", False)
            Ret = True
            Return Ret
        End If

        Dim WebServerAnfrageNeu As String = ReplaceMoreString(WebServerAnfrage, " ", "%20")

        Dim PreparsedCommand As String = ""
        Dim Tmp_Command As String = ""
        Dim iTmpPos As Integer = 0
        For Each TmpString As String In WebServerAnfrageNeu.Split(" ")
            Tmp_Command = TmpString

            If iTmpPos > 1 Then
                If PreparsedCommand = "" Then
                    PreparsedCommand = Tmp_Command
                Else
                    PreparsedCommand = PreparsedCommand & " " & Tmp_Command
                End If
            End If

            iTmpPos = iTmpPos + 1
        Next

        Try
            If ShowFile = True Then
                ShellExecute(0, "open", PreparsedCommand)
                FHEM_SET("last_showfile", PreparsedCommand, "")
            Else
                Shell(PreparsedCommand, AppWinStyle.NormalNoFocus)
                FHEM_SET("last_command", PreparsedCommand, "")
            End If


            Log_Write(Log_Const_TODO, "command " & PreparsedCommand, True)
            Ret = True
        Catch ex As Exception
            If ShowFile = True Then
                FHEM_SET("last_showfile", ex.Message, "")
                Log_Write(Log_Const_TODO, "command ERROR " & ex.Message, True)
            Else
                FHEM_SET("last_command", ex.Message, "")
                Log_Write(Log_Const_TODO, "command ERROR " & ex.Message, True)
            End If
        End Try
        Return Ret
    End Function

    Public Shared Function ToDo_SERVICECONFIGWRITE(ByVal WebServerAnfrage As String) As Boolean
        Dim Ret As Boolean = False

        If WinControl_IsRunningAsService = False Then
            Send_WinControl_Command(WebServerAnfrage, "", False)
            Ret = True
            Return Ret
        End If

        Log_Write(Log_Const_TODO, "[ToDo_SERVICECONFIGWRITE] WebServerAnfrage " & WebServerAnfrage, FHEM_DEBUG)

        Dim WebServerAnfrageNeu As String = WebServerAnfrage.Substring(25)
        Try
            Dim Registry_Key As String = WebServerAnfrageNeu.Substring(0, WebServerAnfrageNeu.IndexOf(" ")).Trim
            Dim Registry_Value As String = WebServerAnfrageNeu.Substring(WebServerAnfrageNeu.IndexOf(" ") + 1).Trim

            Log_Write(Log_Const_TODO, "[ToDo_SERVICECONFIGWRITE] Registry_Key   = " & Registry_Key, FHEM_DEBUG)
            Log_Write(Log_Const_TODO, "[ToDo_SERVICECONFIGWRITE] Registry_Value = " & Registry_Value, FHEM_DEBUG)
            Registry_Write_Value_User(WinControl_Const_RegistryPath, Registry_Key, Registry_Value)

            Log_Write(Log_Const_TODO, "[ToDo_SERVICECONFIGWRITE] Write_Value    = " & "OK", FHEM_DEBUG)
            Ret = True
        Catch ex As Exception
            Log_Write(Log_Const_TODO, "[ToDo_SERVICECONFIGWRITE] Error " & ex.Message, True)
            Ret = False
        End Try

        Return Ret
    End Function

    Public Shared Function ToDo_SERVICECONFIGDELETE(ByVal WebServerAnfrage As String) As Boolean
        Dim Ret As Boolean = True

        If WinControl_IsRunningAsService = False Then
            Send_WinControl_Command(WebServerAnfrage, "", False)
            Ret = True
            Return Ret
        End If


        Log_Write(Log_Const_TODO, "[ToDo_SERVICECONFIGDELETE] WebServerAnfrage " & WebServerAnfrage, FHEM_DEBUG)
        Dim Registry_Key As String = WebServerAnfrage.Replace("/FHEM/SERVICECONFIGDELETE ", "")

        Try
            Log_Write(Log_Const_TODO, "[ToDo_SERVICECONFIGDELETE] Registry_Key   = " & Registry_Key, FHEM_DEBUG)

            Dim mainKey1 As RegistryKey
            mainKey1 = Registry.LocalMachine.OpenSubKey(WinControl_Const_RegistryPath, True)
            mainKey1.DeleteValue(Registry_Key)
            mainKey1.Close()

            Log_Write(Log_Const_TODO, "[ToDo_SERVICECONFIGDELETE] Delete_Value   = OK", FHEM_DEBUG)
            WMI_Config_IsChanged = True

            Ret = True
        Catch ex As Exception
            Log_Write(Log_Const_TODO, "[ToDo_SERVICECONFIGDELETE] Error " & ex.Message, True)
            Ret = False
        End Try
        Return Ret
    End Function

    Public Shared Function ToDo_statusRequest(ByVal IsFirstStart As Boolean) As Boolean
        Dim Ret As Boolean = False

        If WinControl_Service_IsInstalled And WinControl_IsRunningAsService = False Then
            Ret = True
            Return Ret
        End If

        Ret = False

        FHEM_SET("state", "on", "")
        If IsFirstStart = False Then
            FHEM_SET("volume", Audio_Volume, "")
            FHEM_SET("user_aktiv", UserAktiv_Benutzer_Aktiv)
            FHEM_SET("audio", Audio_IsSoundDetect, "")
        End If


        If Picture_Dir = "" Then
            FHEM_GET_SendToFHEM("deletereading", "picture_dir")
        Else
            FHEM_SET("picture_dir", Picture_Dir, "")
        End If

        Audio_Readings()
        Microphone_Readings()
        Motion_Readings(True)


        If FileChange_Dir = "" Then
            FHEM_GET_SendToFHEM("deletereading", "file_dir")
        Else
            FHEM_SET("file_dir", FileChange_Dir, "")
        End If

        If FileChange_filter = "" Then
            FHEM_GET_SendToFHEM("deletereading", "file_filter")
        Else
            FHEM_SET("file_filter", FileChange_filter, "")
        End If

        If FileChange_Order = "" Then
            FHEM_GET_SendToFHEM("deletereading", "file_order")
        Else
            FHEM_SET("file_order", FileChange_Order, "")
        End If

        FHEM_SET("wincontrol_user", FHEM_RunningUser, "")
        FHEM_SET("wincontrol_starttime", WinControl_Starttime, "")
        FHEM_SET("wincontrol", Application.ProductVersion, "")

        Check_OSInformations()

        FHEM_SET("printer_aktiv", LCase(printer_aktiv))
        FHEM_SET("printer_names", LCase(printer_names))

        FHEM_SET("user_aktividletime", UserAktiv_aktividletime)
        FHEM_SET("speechquality", spoken_quality)

        Battery_ChargeStatus = ""
        Battery_PowerLineStatus = ""
        Battery_LifePercent = ""
        Battery_LifeRemainings = ""
        Brightness_Value = 0
        Audio_Mute = ""

        Check_Services(True)
        Check_Process(True)


        Performance_Reset = True
        Memory_Avalible = ""

        Try
            If IsFirstStart = False Then
                Log_Write(Log_Const_TODO, "statusRequest", True)
            End If
            Ret = True
        Catch ex As Exception
            Ret = False
        End Try

        Return Ret
    End Function

    Public Shared Function ToDo_powerstate(ByVal WebServerAnfrage As String) As Boolean
        Dim Ret As Boolean = False

        Dim TmpBefehl As String = ""
        Dim TmpBefehlString As String = ""
        Dim TmpBefehlWert As String = ""

        Try
            TmpBefehl = WebServerAnfrage.Split("=").GetValue(1).split(";").getvalue(0)
            TmpBefehlString = WebServerAnfrage.Split("=").GetValue(1).split(";").getvalue(1)
            TmpBefehlWert = WebServerAnfrage.Split("=").GetValue(1).split(";").getvalue(2)
        Catch
            TmpBefehlWert = "0"
            TmpBefehl = ""
        End Try


        If UCase(TmpBefehl) = "" Or UCase(TmpBefehl) = "OFF" Then
            FHEM_SET("state", "on", "")
        End If

        If UCase(TmpBefehlString) = UCase("statusrequest") Then
            ToDo_statusRequest(True)
        End If


        WinControl_Update = RegistryUserReadValue(WinControl_Const_RegistryPath, "update_fhemversion")
        If TmpBefehlWert <> "0" AndAlso WinControl_Update <> TmpBefehlWert Then
            Log_Write(Log_Const_Modul, "Update detect", True)
            Log_Write(Log_Const_Modul, "Autoupdate start", True)
            If ToDo_Update() Then
                Registry_Write_Value_User(WinControl_Const_RegistryPath, "update_fhemversion", TmpBefehlWert)
            End If
        End If

        Ret = True

        Log_Write(Log_Const_TODO, "powerstate", True)


        Return Ret
    End Function

    Public Shared Function ToDo_powermode(ByVal WebServerAnfrage As String) As Boolean
        Dim Ret As Boolean = False

        Dim TmpBefehl As String = ""

        Try
            TmpBefehl = WebServerAnfrage.Split("=").GetValue(1)
        Catch ex As Exception
            TmpBefehl = ""
        End Try

        Select Case TmpBefehl.ToUpper
            Case "SHUTDOWN"
                Log_Write(Log_Const_TODO, "set powermode " & TmpBefehl, True)
                Process_Start("cmd.exe", "/c shutdown /t 1 /s /f /c " & Chr(34) & "FHEM Shutdown" & Chr(34), ProcessWindowStyle.Hidden)
            Case "RESTART"
                Log_Write(Log_Const_TODO, "set powermode " & TmpBefehl, True)
                Process_Start("cmd.exe", "/c shutdown /t 1 /r /f /c " & Chr(34) & "FHEM Restart" & Chr(34), ProcessWindowStyle.Hidden)
            Case "standby".ToUpper
                Log_Write(Log_Const_TODO, "set powermode " & TmpBefehl, True)
                Application.SetSuspendState(PowerState.Suspend, False, False)
            Case "hibernate".ToUpper
                Log_Write(Log_Const_TODO, "set powermode " & TmpBefehl, True)
                Application.SetSuspendState(PowerState.Hibernate, False, False)
            Case "RESTARTSERVICE".ToUpper
                Log_Write(Log_Const_TODO, "set powermode " & TmpBefehl, True)
                Form1.Application_Exit(True)
            Case Else
                Log_Write(Log_Const_TODO, "ERROR set powermode " & TmpBefehl, True)
        End Select

        Ret = True

        Return Ret
    End Function

    Public Shared Function ToDo_checkservice(ByVal WebServerAnfrage As String) As Boolean
        Dim Ret As Boolean = False

        Dim WebServerAnfrageNeu As String = ReplaceMoreString(WebServerAnfrage, " ", "%20")

        Dim PreparsedCommand As String = ""
        Dim Tmp_Command As String = ""
        Dim iTmpPos As Integer = 0
        For Each TmpString As String In WebServerAnfrageNeu.Split(" ")
            Tmp_Command = TmpString

            If iTmpPos > 1 Then
                If PreparsedCommand = "" Then
                    PreparsedCommand = Tmp_Command
                Else
                    PreparsedCommand = PreparsedCommand & " " & Tmp_Command
                End If
            End If

            iTmpPos = iTmpPos + 1
        Next

        Try
            For Each TmpServicesName As String In PreparsedCommand.Split(";")
                If TmpServicesName <> "" Then
                    Registry_Write_Value_User(WinControl_Const_RegistryPath, "Service_" & TmpServicesName, "")
                End If
            Next

            If PreparsedCommand = "" Then
                FHEM_GET_SendToFHEM("deletereading", "checkservice")
            End If
            Registry_Write_Value_User(WinControl_Const_RegistryPath, "checkservice", PreparsedCommand)
            Check_Services(True)
            Ret = True
        Catch ex As Exception
            Log_Write(Log_Const_TODO, "checkservice ERROR: " & ex.Message, True)
        End Try

        Return Ret
    End Function

    Public Shared Function ToDo_checkprocess(ByVal WebServerAnfrage As String) As Boolean
        Dim Ret As Boolean = False

        Dim WebServerAnfrageNeu As String = ReplaceMoreString(WebServerAnfrage, " ", "%20")

        Dim PreparsedCommand As String = ""
        Dim Tmp_Command As String = ""
        Dim iTmpPos As Integer = 0
        For Each TmpString As String In WebServerAnfrageNeu.Split(" ")
            Tmp_Command = TmpString

            If iTmpPos > 1 Then
                If PreparsedCommand = "" Then
                    PreparsedCommand = Tmp_Command
                Else
                    PreparsedCommand = PreparsedCommand & " " & Tmp_Command
                End If
            End If

            iTmpPos = iTmpPos + 1
        Next

        Try
            For Each TmpProcessName As String In PreparsedCommand.Split(";")
                If TmpProcessName <> "" Then
                    If Right(TmpProcessName, 4).ToLower = ".exe" Then
                        TmpProcessName = TmpProcessName.Substring(0, TmpProcessName.Length - 4)
                    End If
                    If FHEM_DevicenameChange Then
                        Registry_Write_Value_User_GUI(WinControl_Const_RegistryPath, "Process_" & TmpProcessName, "")
                    Else
                        Registry_Write_Value_User(WinControl_Const_RegistryPath, "Process_" & TmpProcessName, "")
                    End If
                End If
            Next

            If PreparsedCommand = "" Then
                FHEM_GET_SendToFHEM("deletereading", "checkprocess")
            End If
            If FHEM_DevicenameChange Then
                Registry_Write_Value_User_GUI(WinControl_Const_RegistryPath, "checkprocess", PreparsedCommand)
            Else
                Registry_Write_Value_User(WinControl_Const_RegistryPath, "checkprocess", PreparsedCommand)
            End If

            Check_Process(True)
            Ret = True
        Catch ex As Exception
            Log_Write(Log_Const_TODO, "checkprocess ERROR: " & ex.Message, True)
        End Try

        Return Ret
    End Function

    Public Shared Function ToDo_checkperformance(ByVal WebServerAnfrage As String) As Boolean
        Dim Ret As Boolean = False

        Dim WebServerAnfrageNeu As String = ReplaceMoreString(WebServerAnfrage, " ", "%20")

        Dim PreparsedCommand As String = ""
        Dim Tmp_Command As String = ""
        Dim iTmpPos As Integer = 0
        For Each TmpString As String In WebServerAnfrageNeu.Split(" ")
            Tmp_Command = TmpString

            If iTmpPos > 1 Then
                If PreparsedCommand = "" Then
                    PreparsedCommand = Tmp_Command
                Else
                    PreparsedCommand = PreparsedCommand & " " & Tmp_Command
                End If
            End If

            iTmpPos = iTmpPos + 1
        Next

        Try
            If PreparsedCommand = "" Then
                FHEM_GET_SendToFHEM("deletereading", "checkperformance")
            End If
            Registry_Write_Value_User(WinControl_Const_RegistryPath, "checkperformance", PreparsedCommand)


            Performance_Reset = True
            Performance_Interval = 100

            Ret = True
        Catch ex As Exception
            Log_Write(Log_Const_TODO, "checkperformance ERROR: " & ex.Message, True)
        End Try

        Return Ret
    End Function

    Public Shared Function ToDo_checkperformance_interval(ByVal WebServerAnfrage As String) As Boolean
        Dim Ret As Boolean = False

        Dim TmpBefehl As Integer = 0

        Try
            TmpBefehl = WebServerAnfrage.Split("=").GetValue(1)
            If TmpBefehl < 10 Then
                TmpBefehl = 10
                FHEM_SET("checkperformance_interval", 10)
            End If

            Performance_Reg_Interval = TmpBefehl * 1000
            Registry_Write_Value_User(WinControl_Const_RegistryPath, "checkperformance_interval", Performance_Reg_Interval)

            Log_Write(Log_Const_TODO, "set checkperformance_interval " & Performance_Reg_Interval, True)
            Ret = True
        Catch ex As Exception
            Ret = False
        End Try
        Return Ret
    End Function

    Public Shared Function ToDo_speechcommands(ByVal WebServerAnfrage As String) As Boolean
        Dim Ret As Boolean = False

        Dim WebServerAnfrageNeu As String = ReplaceMoreString(ReplaceMoreString(ReplaceMoreString(ReplaceMoreString(ReplaceMoreString(WebServerAnfrage, " ", "%20"), "ü", "Ã¼"), "ö", "Ã¶"), "ä", "Ã¤"), "ß", "ÃŸ")

        Dim PreparsedCommand As String = ""
        Dim Tmp_Command As String = ""
        Dim iTmpPos As Integer = 0
        For Each TmpString As String In WebServerAnfrageNeu.Split(" ")
            Tmp_Command = TmpString

            If iTmpPos > 1 Then
                If PreparsedCommand = "" Then
                    PreparsedCommand = Tmp_Command
                Else
                    PreparsedCommand = PreparsedCommand & " " & Tmp_Command
                End If
            End If

            iTmpPos = iTmpPos + 1
        Next

        Try
            If IO.File.Exists(spoken_filename) Then
                IO.File.Delete(spoken_filename)
            End If

            If IO.File.Exists(spoken_filename) = False Then
                Dim fs As FileStream = New FileStream(spoken_filename, FileMode.OpenOrCreate)
                Dim writer As StreamWriter = New StreamWriter(fs)

                writer.WriteLine("<grammar xmlns=" & Chr(34) & "http://www.w3.org/2001/06/grammar" & Chr(34))

                writer.WriteLine("xmlns:xsi=" & Chr(34) & "http://www.w3.org/2001/XMLSchema-instance" & Chr(34))
                writer.WriteLine("xsi:schemaLocation=" & Chr(34) & "http://www.w3.org/2001/06/grammar")
                writer.WriteLine("http://www.w3.org/TR/speech-grammar/grammar.xsd" & Chr(34))

                writer.WriteLine("xml:lang=" & Chr(34) & "de-DE" & Chr(34) & " version=" & Chr(34) & "1.0" & Chr(34) & ">")
                writer.WriteLine("<rule id=" & Chr(34) & "thema" & Chr(34) & " scope=" & Chr(34) & "public" & Chr(34) & ">")

                writer.WriteLine("    <one-of>")
                For Each TmpCommand As String In PreparsedCommand.Split(";")
                    If TmpCommand <> "" Then
                        writer.WriteLine("      <item>" & TmpCommand & "</item>")
                    End If
                Next
                writer.WriteLine("    </one-of>")

                writer.WriteLine("  </rule>")
                writer.WriteLine("</grammar>")
                writer.Close()
            End If
            Form1.STT_Start()

            If PreparsedCommand = "" Then
                FHEM_GET_SendToFHEM("deletereading", "speechcommands")
            End If
            Ret = True
        Catch ex As Exception
            Log_Write(Log_Const_TODO, "ToDo_speechcommands ERROR: " & ex.Message, True)
        End Try

        Return Ret
    End Function

    Public Shared Function ToDo_setspeechquality(ByVal WebServerAnfrage As String) As Boolean
        Dim Ret As Boolean = False

        Dim TmpBefehl As Integer = 0

        Try
            TmpBefehl = WebServerAnfrage.Split("=").GetValue(1)
            spoken_quality = TmpBefehl
            Registry_Write_Value_User(WinControl_Const_RegistryPath, "speechquality", TmpBefehl)
            Log_Write(Log_Const_TODO, "set speechquality " & TmpBefehl, True)
            Ret = True
        Catch ex As Exception
            Ret = False
        End Try
        Return Ret
    End Function

    Public Shared Function ToDo_sendkey(ByVal WebServerAnfrage As String) As Boolean
        Dim Ret As Boolean = False

        Dim WebServerAnfrageNeu As String = ReplaceMoreString(WebServerAnfrage, " ", "%20")
        Dim sendkey_key As String = ""

        If WebServerAnfrageNeu.IndexOf(" sendkey ") > 0 Then
            sendkey_key = WebServerAnfrageNeu.Substring(WebServerAnfrageNeu.IndexOf(" sendkey ") + " sendkey ".Length)
        End If


        If WinControl_IsRunningAsService Then
            Send_WinControl_Command(WebServerAnfrage, "", False)

            Ret = True
            Return Ret
        End If

        Try
            Log_Write(Log_Const_TODO, "[ToDo_sendkey] KEY = " & sendkey_key, True)

            keybd_event(Convert.ToByte(sendkey_key, 16), 0, 0, 0)
            Threading.Thread.Sleep(100)
            keybd_event(Convert.ToByte(sendkey_key, 16), 0, &H2, 0)
        Catch ex As Exception
            Log_Write(Log_Const_TODO, "[ToDo_sendkey] ERROR = " & ex.Message, True)
        End Try

        Ret = True
        Return Ret
    End Function

    Public Shared Function ToDo_SetFocusToApp(ByVal WebServerAnfrage As String) As Boolean
        Dim Sendekey As String = ""
        Dim WebServerAnfrageNeu As String = ""
        Dim AppName As String = ""
        Dim Ret As Boolean = False

        WebServerAnfrageNeu = ReplaceMoreString(WebServerAnfrage, " ", "%20")
        WebServerAnfrageNeu = ReplaceMoreString(WebServerAnfrageNeu, "|", "%7C")

        Sendekey = ""
        AppName = ""

        If WebServerAnfrageNeu.IndexOf(" setfocustoapp ") > 0 Then
            Sendekey = WebServerAnfrageNeu.Substring(WebServerAnfrageNeu.IndexOf(" setfocustoapp ") + " setfocustoapp ".Length)
        End If

        If WinControl_IsRunningAsService Then
            If Left(Sendekey, 1) = "[" And Sendekey.IndexOf("]") > 0 Then
                Dim TmpValue As String = Sendekey.Substring(1, Sendekey.IndexOf("]") - 1)
                Send_WinControl_Command(WebServerAnfrage, TmpValue, False)
            Else
                Send_WinControl_Command(WebServerAnfrage, "", False)
            End If

            Ret = True
            Return Ret
        End If

        If Sendekey.IndexOf("|") > 0 Then
            AppName = Sendekey.Split("|").GetValue(1)
            Sendekey = Sendekey.Split("|").GetValue(0)
            If Right(AppName, 4).ToUpper = ".exe".ToUpper Then
                AppName = AppName.Substring(0, AppName.Length - 4)
            End If
        End If

        Log_Write(Log_Const_TODO, "  suche Titel       = " & Sendekey, True)
        Log_Write(Log_Const_TODO, "  suche Prozessname = " & AppName, True)

        Dim procList() As Process = System.Diagnostics.Process.GetProcesses()
        If procList.Length > 0 Then
            For Each tmpProcess As Process In procList
                If tmpProcess.SessionId = Process.GetCurrentProcess.SessionId Then
                    If tmpProcess.MainWindowTitle.ToLower = Sendekey.ToLower Then
                        Log_Write(Log_Const_TODO, "  SetFocusToApp Titel = gefunden", True)
                        AppActivate(tmpProcess.Id)
                        Funktionen.SetForegroundWindow(CInt(tmpProcess.MainWindowHandle))
                        Ret = True
                        Return Ret
                    End If
                End If
            Next
        End If

        If procList.Length > 0 Then
            For Each tmpProcess As Process In procList
                If tmpProcess.SessionId = Process.GetCurrentProcess.SessionId Then
                    If tmpProcess.ProcessName.ToLower = AppName.ToLower Then
                        Log_Write(Log_Const_TODO, "  SetFocusToApp Prozessname = gefunden", True)
                        AppActivate(tmpProcess.Id)
                        Funktionen.SetForegroundWindow(CInt(tmpProcess.MainWindowHandle))
                        Ret = True
                        Return Ret
                    End If
                End If
            Next
        End If

        Log_Write(Log_Const_TODO, "  SetFocusToApp = NICHT gefunden", True)
        Ret = True

        Return Ret
    End Function

    Public Shared Sub ToDo_ttsmsg()

        Dim Message As String = Message_Translate(tts_WebAnfrage, "ttsmsg")

        Try
            If IO.File.Exists(Application.StartupPath & "\ttsmsg.wav") Then
                My.Computer.Audio.Play(Application.StartupPath & "\ttsmsg.wav", AudioPlayMode.WaitToComplete)
            End If
        Catch ex As Exception
            Log_Write(Log_Const_TODO, "ttsmsg WAV ERROR " & ex.Message, True)
        End Try

        Try
            Log_Write(Log_Const_TODO, "ttsmsg use " & RegistryUserReadValue(WinControl_Const_RegistryPath, "tts_language"), True)

            If RegistryUserReadValue(WinControl_Const_RegistryPath, "tts_language").IndexOf("Google") = 0 Then

                Form1.TTS_Google(Message)
            ElseIf RegistryUserReadValue(WinControl_Const_RegistryPath, "tts_language").IndexOf("Amazon") = 0 Then
                Form1.TTS_Amazon(Message)

            Else
                Form1.TTS_Microsoft(Message)
            End If
        Catch ex As Exception
            Log_Write(Log_Const_TODO, "ttsmsg ERROR " & ex.Message, True)

        End Try
    End Sub

    Public Shared Function ToDo_notifymsg(ByVal WebServerAnfrage As String) As Boolean
        Dim Ret As Boolean = False
        Dim Message As String = Message_Translate(WebServerAnfrage, "notifymsg")

        If WinControl_IsRunningAsService Then
            If Left(Message, 1) = "[" And Message.IndexOf("]") > 0 Then
                Dim TmpValue As String = Message.Substring(1, Message.IndexOf("]") - 1)
                Send_WinControl_Command(WebServerAnfrage.Replace("[" & TmpValue & "]", ""), TmpValue, False)
            Else
                Send_WinControl_Command(WebServerAnfrage, "", False)

            End If
        Else
            Registry_Write_Value_User_GUI(WinControl_Const_RegistryPath, "notifytext", Message)
        End If

        Log_Write(Log_Const_TODO, "notifymsg " & Message, True)

        Ret = True
        Return Ret
    End Function

    Public Shared Function ToDo_messagebox(ByVal WebServerAnfrage As String) As Boolean
        Dim Ret As Boolean = False
        Dim Message As String = Message_Translate(WebServerAnfrage, "messagebox")

        If WinControl_IsRunningAsService Then
            If Left(Message, 1) = "[" And Message.IndexOf("]") > 0 Then
                Dim TmpValue As String = Message.Substring(1, Message.IndexOf("]") - 1)
                Send_WinControl_Command("/fhem/messagebox=Buero.PC%20messagebox%20" & Message.Replace("[" & TmpValue & "]", ""), TmpValue, False)
            Else
                Send_WinControl_Command("/fhem/messagebox=Buero.PC%20messagebox%20" & Message, "", False)
            End If
        Else
            Registry_Write_Value_User_GUI(WinControl_Const_RegistryPath, "messageboxtext", Message)
        End If

        Log_Write(Log_Const_TODO, "messagebox " & Message, True)

        Ret = True
        Return Ret
    End Function

    Public Shared Function ToDo_file_dir(ByVal WebServerAnfrage As String) As Boolean
        Dim Ret As Boolean = False

        Dim WebServerAnfrageNeu As String = ReplaceMoreString(ReplaceMoreString(ReplaceMoreString(ReplaceMoreString(ReplaceMoreString(ReplaceMoreString(WebServerAnfrage, " ", "%20"), "ü", "Ã¼"), "ö", "Ã¶"), "ä", "Ã¤"), "ß", "ÃŸ"), "+", "%2B")

        Dim PreparsedCommand As String = ""
        Dim Tmp_Command As String = ""
        Dim iTmpPos As Integer = 0
        For Each TmpString As String In WebServerAnfrageNeu.Split(" ")
            Tmp_Command = TmpString

            If iTmpPos > 1 Then
                If PreparsedCommand = "" Then
                    PreparsedCommand = Tmp_Command
                Else
                    PreparsedCommand = PreparsedCommand & " " & Tmp_Command
                End If
            End If

            iTmpPos = iTmpPos + 1
        Next

        Try
            If PreparsedCommand = "" Then
                FHEM_GET_SendToFHEM("deletereading", "file_dir")
                If FHEM_DevicenameChange Then
                    Registry_Write_Value_User_GUI(WinControl_Const_RegistryPath, "file_dir", "")
                Else
                    Registry_Write_Value_User(WinControl_Const_RegistryPath, "file_dir", "")
                End If
                FileChange_Dir = ""
            Else
                If FHEM_DevicenameChange Then
                    Registry_Write_Value_User_GUI(WinControl_Const_RegistryPath, "file_dir", PreparsedCommand)
                Else
                    Registry_Write_Value_User(WinControl_Const_RegistryPath, "file_dir", PreparsedCommand)
                End If
                FileChange_Dir = PreparsedCommand
            End If
            Ret = True
        Catch ex As Exception
            Log_Write(Log_Const_TODO, "ToDo_file_dir ERROR: " & ex.Message, True)
        End Try
        Return Ret
    End Function

    Public Shared Function ToDo_file_filter(ByVal WebServerAnfrage As String) As Boolean
        Dim Ret As Boolean = False

        Dim WebServerAnfrageNeu As String = ReplaceMoreString(ReplaceMoreString(ReplaceMoreString(ReplaceMoreString(ReplaceMoreString(ReplaceMoreString(WebServerAnfrage, " ", "%20"), "ü", "Ã¼"), "ö", "Ã¶"), "ä", "Ã¤"), "ß", "ÃŸ"), "+", "%2B")

        Dim PreparsedCommand As String = ""
        Dim Tmp_Command As String = ""
        Dim iTmpPos As Integer = 0
        For Each TmpString As String In WebServerAnfrageNeu.Split(" ")
            Tmp_Command = TmpString

            If iTmpPos > 1 Then
                If PreparsedCommand = "" Then
                    PreparsedCommand = Tmp_Command
                Else
                    PreparsedCommand = PreparsedCommand & " " & Tmp_Command
                End If
            End If

            iTmpPos = iTmpPos + 1
        Next

        Try
            If PreparsedCommand = "" Then
                FHEM_GET_SendToFHEM("deletereading", "file_filter")
                Registry_Write_Value_User(WinControl_Const_RegistryPath, "file_filter", "")
                FileChange_filter = ""
            Else
                Registry_Write_Value_User(WinControl_Const_RegistryPath, "file_filter", PreparsedCommand)
                FileChange_filter = PreparsedCommand
            End If
            Ret = True
        Catch ex As Exception
            Log_Write(Log_Const_TODO, "ToDo_file_filter ERROR: " & ex.Message, True)
        End Try
        Return Ret
    End Function

    Public Shared Function ToDo_file_order(ByVal WebServerAnfrage As String) As Boolean
        Dim Ret As Boolean = False

        Dim TmpBefehl As String = ""

        Try
            TmpBefehl = WebServerAnfrage.Split("=").GetValue(1)
            Select Case UCase(TmpBefehl)
                Case UCase("ascending")
                    TmpBefehl = "ascending"
                Case UCase("descending")
                    TmpBefehl = "descending"
                Case Else
                    TmpBefehl = "descending"
                    FHEM_SET("file_order", "descending")
            End Select
            Registry_Write_Value_User(WinControl_Const_RegistryPath, "file_order", TmpBefehl)
            FileChange_Order = TmpBefehl
            Log_Write(Log_Const_TODO, "set file_order " & TmpBefehl, True)

            Ret = True
        Catch ex As Exception
            Ret = False
        End Try
        Return Ret
    End Function

    Public Shared Function ToDo_picture_dir(ByVal WebServerAnfrage As String) As Boolean
        Dim Ret As Boolean = False

        Dim WebServerAnfrageNeu As String = ReplaceMoreString(ReplaceMoreString(ReplaceMoreString(ReplaceMoreString(ReplaceMoreString(ReplaceMoreString(WebServerAnfrage, " ", "%20"), "ü", "Ã¼"), "ö", "Ã¶"), "ä", "Ã¤"), "ß", "ÃŸ"), "+", "%2B")

        Dim PreparsedCommand As String = ""
        Dim Tmp_Command As String = ""
        Dim iTmpPos As Integer = 0
        For Each TmpString As String In WebServerAnfrageNeu.Split(" ")
            Tmp_Command = TmpString

            If iTmpPos > 1 Then
                If PreparsedCommand = "" Then
                    PreparsedCommand = Tmp_Command
                Else
                    PreparsedCommand = PreparsedCommand & " " & Tmp_Command
                End If
            End If

            iTmpPos = iTmpPos + 1
        Next

        Try
            If PreparsedCommand = "" Then
                FHEM_GET_SendToFHEM("deletereading", "picture_dir")
                Registry_Write_Value_User(WinControl_Const_RegistryPath, "picture_dir", "")
                Picture_Dir = ""
            Else
                Registry_Write_Value_User(WinControl_Const_RegistryPath, "picture_dir", PreparsedCommand)
                Picture_Dir = PreparsedCommand
            End If
            Ret = True
        Catch ex As Exception
            Log_Write(Log_Const_TODO, "ToDo_picture_dir ERROR: " & ex.Message, True)
        End Try

        Return Ret
    End Function

    Public Shared Function ToDo_Picture_make(ByVal WebServerAnfrage As String) As Boolean
        Dim Ret As Boolean = False

        If WinControl_IsRunningAsService Then
            Send_WinControl_Command(WebServerAnfrage, "", False)

            Ret = True
            Return Ret
        End If

        Picture_Make = "True"
        Ret = True

        Return Ret
    End Function

    Public Shared Function ToDo_setKamera(ByVal WebServerAnfrage As String) As Boolean
        Dim Ret As Boolean = False

        If WinControl_IsRunningAsService Then
            Send_WinControl_Command(WebServerAnfrage, "", True)
            Ret = True
            Return Ret
        End If

        Try
            Dim TmpBefehl As Object = WebServerAnfrage.Split("=").GetValue(1)
            Select Case TmpBefehl
                Case "ON"
                    Camera_Mode = "ON"
                    Log_Write(Log_Const_TODO, "start camera", True)
                    Ret = True
                Case "OFF"
                    Camera_Mode = "OFF"
                    Log_Write(Log_Const_TODO, "stop camera", True)
                    Ret = True
                Case Else
                    Ret = False
            End Select
        Catch ex As Exception
        End Try
        Return Ret
    End Function

    Public Shared Function ToDo_Update() As Boolean
        Dim Ret As Boolean = False

        If FHEM_GETWinconnect() Then
            WinControl_IsRunningUpdate = True
            Ret = True
        End If

        Return Ret
    End Function

    Public Shared Function Send_WinControl_Command(ByVal Send_Command As String, ByVal UseUserName As String, Optional ByVal SendToFirstUser As Boolean = False) As Boolean

        Dim Ret As Boolean = True
        Dim GetUserName As String = ""

        Log_Write(Log_Const_TODO, "  Send_Command Original  = " & Send_Command, FHEM_DEBUG)
        Log_Write(Log_Const_TODO, "  Send_Command UrlEncode = " & System.Web.HttpUtility.UrlDecode(Send_Command), FHEM_DEBUG)

        If UseUserName = "" Then
            Log_Write(Log_Const_TODO, "SEARCH >> ALL Users", True)
        Else
            Log_Write(Log_Const_TODO, "SEARCH >> " & UseUserName, True)
        End If

        Dim mainKey1 As RegistryKey
        Dim R_Port As String = ""
        Dim R_Name As String = ""
        Dim tmpClient As New WebClient

        Try
            mainKey1 = Registry.Users.OpenSubKey("", True)

            For Each SubKeyName As String In mainKey1.GetSubKeyNames
                If SubKeyName.Length > 20 Then
                    R_Port = RegistryReadValue_Users(SubKeyName & "\" & WinControl_Const_RegistryPath, "Server_ConnectPort").ToLower
                    R_Name = RegistryReadValue_Users(SubKeyName & "\Volatile Environment", "USERNAME")

                    If UseUserName = "" Then
                        If R_Port <> "cannot read the string" Then
                            Try
                                tmpClient.DownloadString(New Uri("http://" & WinControl_Var_Computername & ":" & R_Port & Send_Command))
                                tmpClient.Dispose()

                                If SendToFirstUser Then
                                    Log_Write(Log_Const_TODO, "FirstUser >> " & SubKeyName & " >> http://" & WinControl_Var_Computername & ":" & R_Port & Send_Command & " >> " & R_Name, True)
                                    Exit For
                                Else
                                    Log_Write(Log_Const_TODO, "ALL >> " & SubKeyName & " >> http://" & WinControl_Var_Computername & ":" & R_Port & Send_Command & " >> " & R_Name, True)
                                End If

                            Catch ex As Exception
                                If SendToFirstUser Then
                                    Log_Write(Log_Const_TODO, "FirstUser >> ERROR=" & ex.Message & "!! << Try next User >>", True)
                                Else
                                    Log_Write(Log_Const_TODO, "ALL >> ERROR=" & ex.Message & "!! << Try next User >>", True)
                                End If
                            End Try
                        End If
                    Else
                        GetUserName = RegistryReadValue_Users(SubKeyName & "\Volatile Environment", "USERNAME").ToLower
                        If GetUserName = UseUserName Then
                            Try
                                tmpClient.DownloadString(New Uri("http://" & WinControl_Var_Computername & ":" & R_Port & Send_Command))
                                tmpClient.Dispose()
                                Log_Write(Log_Const_TODO, "NamedUser >> " & SubKeyName & " >> http://" & WinControl_Var_Computername & ":" & R_Port & Send_Command & " >> " & R_Name, True)
                                Exit For
                            Catch ex As Exception
                                Log_Write(Log_Const_TODO, "NamedUser >> ERROR=" & ex.Message, True)
                                Exit For
                            End Try
                        End If
                    End If
                End If
            Next

            tmpClient.Dispose()
            mainKey1.Close()
        Catch ex As Exception
        End Try

        Return Ret
    End Function

    Public Shared Function Send_WinControl_Command_Server(ByVal Send_Command As String) As Boolean
        Dim Ret As Boolean = True

        Log_Write(Log_Const_TODO, "Send_Command", FHEM_DEBUG)
        Log_Write(Log_Const_TODO, "  Send_Command Original  = " & Send_Command, FHEM_DEBUG)
        Log_Write(Log_Const_TODO, "  Send_Command UrlEncode = " & System.Web.HttpUtility.UrlDecode(Send_Command), FHEM_DEBUG)

        Dim tmpClient As New WebClient
        Try
            Try
                tmpClient.UploadString(New Uri("http://" & WinControl_Var_Computername & ":8183" & Send_Command), "")
            Catch ex As Exception
            End Try
        Catch ex As Exception

        End Try
        tmpClient.Dispose()

        Return Ret
    End Function

    Public Shared Function Send_WinControl_Config_Write(ByVal Send_Command As String) As Boolean
        Dim Ret As Boolean = True

        Log_Write(Log_Const_TODO, "Send_Command", FHEM_DEBUG)
        Log_Write(Log_Const_TODO, "  Send_Command Original  = " & Send_Command, FHEM_DEBUG)
        Log_Write(Log_Const_TODO, "  Send_Command UrlEncode = " & System.Web.HttpUtility.UrlDecode(Send_Command), FHEM_DEBUG)

        Dim tmpClient As New WebClient
        Send_Command = Send_Command.Replace("+", "%2B")
        Try
            Try
                tmpClient.UploadString(New Uri("http://" & WinControl_Var_Computername & ":8183/FHEM/SERVICECONFIGWRITE " & Send_Command), "")
                Log_Write(Log_Const_TODO, "Send_Command = OK", True)
            Catch ex As Exception
                Log_Write(Log_Const_TODO, "Send_Command ERROR=" & ex.Message, True)
                Ret = False
            End Try
        Catch ex As Exception

        End Try
        tmpClient.Dispose()

        Return Ret
    End Function

    Public Shared Function Send_WinControl_Config_Delete(ByVal Send_Command As String) As Boolean
        Dim Ret As Boolean = True

        Log_Write(Log_Const_TODO, "Send_Command", FHEM_DEBUG)
        Log_Write(Log_Const_TODO, "  Send_Command Original  = " & Send_Command, FHEM_DEBUG)
        Log_Write(Log_Const_TODO, "  Send_Command UrlEncode = " & System.Web.HttpUtility.UrlDecode(Send_Command), FHEM_DEBUG)

        Dim tmpClient As New WebClient
        Try
            Try
                tmpClient.UploadString(New Uri("http://" & WinControl_Var_Computername & ":8183/FHEM/SERVICECONFIGDELETE " & Send_Command), "")
            Catch ex As Exception
                Log_Write(Log_Const_TODO, "Send_Command ERROR=" & ex.Message, True)
                Ret = False
            End Try
        Catch ex As Exception

        End Try
        tmpClient.Dispose()

        Return Ret
    End Function

#End Region

#Region "Funktionen: Check Readings"
    Public Shared Sub Motion_Readings(Optional ByVal Send_Statusrequest As Boolean = False)
        If Send_Statusrequest Then
            Motion_Reading_AutoDetect = ""
            Motion_Reading_LastFilename = ""
            Motion_Reading_Detect = ""
        End If

        If Motion_Reading_AutoDetect <> Form1.CheckBox_Motion_Autodetect.Checked.ToString Then
            FHEM_SET("motion_autodetect", Form1.CheckBox_Motion_Autodetect.Checked.ToString, "")
            Motion_Reading_AutoDetect = Form1.CheckBox_Motion_Autodetect.Checked.ToString
        End If

        If Motion_Reading_LastFilename <> Motion_last_Filename Then
            FHEM_SET("motion_last_picture", Motion_last_Filename)
            Motion_Reading_LastFilename = Motion_last_Filename
        End If

        If Motion_Reading_Detect <> Motion_LastDetect.ToString Then
            FHEM_SET("motion_detect", Motion_LastDetect.ToString, "")
            Motion_Reading_Detect = Motion_LastDetect.ToString
        End If
    End Sub

    Public Shared Sub Audio_Readings(Optional ByVal Send_Statusrequest As Boolean = False)
        If Send_Statusrequest Then
            Audio_Reading_Volume = ""
            Audio_Reading_DeviceName = ""
        End If
        If Audio_Reading_DeviceName <> Audio_DeviceName Then
            FHEM_SET("audio_devicename", Audio_DeviceName)
            Audio_Reading_DeviceName = Audio_DeviceName
        End If

        If Audio_Reading_Volume <> Audio_Volume Then
            FHEM_SET("volume", Audio_Volume)
            Audio_Reading_Volume = Audio_Volume
        End If

        If Audio_Reading_Mute <> Audio_Mute Then
            FHEM_SET("mute", Audio_Mute)
            Audio_Reading_Mute = Audio_Mute
        End If

        If Audio_Reading_IsSoundDetect <> Audio_IsSoundDetect Then
            FHEM_SET("audio", Audio_IsSoundDetect)
            Audio_Reading_IsSoundDetect = Audio_IsSoundDetect
        End If
    End Sub

    Public Shared Sub Microphone_Readings(Optional ByVal Send_Statusrequest As Boolean = False)
        If WinControl_Service_IsInstalled And WinControl_IsRunningAsService = False Then
            Exit Sub
        End If

        If Send_Statusrequest Then
            Microphone_Reading_Detect = ""
            Microphone_Reading_DeviceName = ""
        End If

        If Microphone_Reading_DeviceName <> Microphone_DeviceName Then
            FHEM_SET("microphone_devicename", Microphone_DeviceName)
            Microphone_Reading_DeviceName = Microphone_DeviceName
        End If

        If Microphone_Reading_Detect <> Microphone_Detect.ToString Then
            FHEM_SET("microphone_detect", Microphone_Detect.ToString)
            Microphone_Reading_Detect = Microphone_Detect.ToString
        End If
    End Sub

    Public Shared Sub Check_Services(ByVal Clean_Services As Boolean)
        Dim Registry_String As String = RegistryUserReadValue(WinControl_Const_RegistryPath, "checkservice")
        Dim Services_Status As String = ""

        If Registry_String <> CheckServices_Registry_String Or Clean_Services = True Then
            CheckServices_Registry_String = Registry_String
            Clean_Services = True
            FHEM_SET("checkservice", Registry_String.Replace(";", ";;"))
        End If


        Dim Found_Name As Boolean = False

        If Clean_Services = True Then
            For Each FHEM_ReadingName As String In FHEM_GET_SendToFHEM("list", "Check_Services").Split(" ")
                Found_Name = False
                If UCase(Left(FHEM_ReadingName, 8)) = "SERVICE_" Then

                    For Each TmpServicesName As String In Registry_String.Split(";")
                        If UCase("service_" & TmpServicesName) = UCase(FHEM_ReadingName) Then
                            Found_Name = True
                            Exit For
                        End If
                    Next

                    If Not Found_Name Then
                        FHEM_GET_SendToFHEM("deletereading", FHEM_ReadingName)
                    End If

                End If
            Next
        End If

        If Clean_Services = True Then
            Try
                Dim Key As RegistryKey = Registry.CurrentUser.OpenSubKey(WinControl_Const_RegistryPath, True)

                For Each valueName In Key.GetValueNames()
                    Found_Name = False
                    For Each TmpServicesName As String In Registry_String.Split(";")
                        If UCase("service_" & TmpServicesName) = UCase(valueName) Then
                            Found_Name = True
                        End If
                    Next
                    If Not Found_Name And UCase(Left(valueName, 8)) = "SERVICE_" Then
                        Key.DeleteValue(valueName)
                    End If
                Next
                Key.Close()
                Key.Dispose()
            Catch ex As Exception
            End Try

        End If

        If Registry_String = "cannot read the string" Or Registry_String = "" Then
            Exit Sub
        End If

        For Each ServicesName As String In Registry_String.Split(";")
            Try
                Dim SC As New ServiceController(ServicesName, WinControl_Var_Computername)
                Services_Status = SC.Status.ToString
            Catch ex As Exception
                Services_Status = ex.Message
            End Try

            If Clean_Services Then
                Registry_Write_Value_User(WinControl_Const_RegistryPath, "Service_" & ServicesName, "")
            End If
            If Services_Status <> RegistryUserReadValue(WinControl_Const_RegistryPath, "Service_" & ServicesName) Then
                Registry_Write_Value_User(WinControl_Const_RegistryPath, "Service_" & ServicesName, Services_Status)
                FHEM_SET("service_" & ServicesName, Services_Status, "")
            End If
        Next
    End Sub

    Public Shared Sub Check_Process(ByVal Clean_Processes As Boolean)
        Dim Registry_String As String = ""


        If FHEM_DevicenameChange Then
            Registry_String = RegistryUserReadValue_GUI(WinControl_Const_RegistryPath, "checkprocess")
        Else
            Registry_String = RegistryUserReadValue(WinControl_Const_RegistryPath, "checkprocess")
        End If
        Dim Process_Status As String = ""

        If Registry_String <> CheckProcess_Registry_String Or Clean_Processes = True Then
            CheckProcess_Registry_String = Registry_String
            Clean_Processes = True
            FHEM_SET("checkprocess", Registry_String.Replace(";", ";;"))
        End If


        Dim Process_Count As Integer = 0
        Dim Found_Name As Boolean = False


        If Clean_Processes = True Then
            For Each FHEM_ReadingName As String In FHEM_GET_SendToFHEM("list", "Check_Process").Split(" ")
                Found_Name = False
                If UCase(Left(FHEM_ReadingName, 8)) = "PROCESS_" Then

                    For Each Tmp_ProcessName As String In Registry_String.Split(";")
                        If Right(Tmp_ProcessName, 4).ToLower = ".exe" Then
                            Tmp_ProcessName = Tmp_ProcessName.Substring(0, Tmp_ProcessName.Length - 4)
                        End If
                        If UCase("process_" & Tmp_ProcessName) = UCase(FHEM_ReadingName) Then
                            Found_Name = True
                            Exit For
                        End If
                    Next

                    If Not Found_Name Then
                        FHEM_GET_SendToFHEM("deletereading", FHEM_ReadingName)
                    End If
                End If
            Next
        End If

        If Clean_Processes = True Then
            Try
                Dim Key As RegistryKey = Registry.CurrentUser.OpenSubKey(WinControl_Const_RegistryPath, True)

                If FHEM_DevicenameChange Then
                    Key = Registry.CurrentUser.OpenSubKey(WinControl_Const_RegistryPath, True)
                End If

                If WinControl_IsRunningAsService And RegistryReadValue(WinControl_Const_RegistryPath, "type_service_checkprocess") <> "gui" Then
                    Key = Registry.LocalMachine.OpenSubKey(WinControl_Const_RegistryPath, True)
                End If

                For Each valueName In Key.GetValueNames()
                    Found_Name = False
                    For Each Tmp_ProcessName As String In Registry_String.Split(";")
                        If UCase("process_" & Tmp_ProcessName) = UCase(valueName) Then
                            Found_Name = True
                        End If
                    Next
                    If Not Found_Name And UCase(Left(valueName, 8)) = "PROCESS_" Then
                        Key.DeleteValue(valueName)
                    End If
                Next
                Key.Close()
                Key.Dispose()
            Catch ex As Exception
            End Try
        End If

        If Registry_String = "cannot read the string" Or Registry_String = "" Then
            Exit Sub
        End If

        Process_Count = 0

        For Each ProcessName As String In Registry_String.Split(";")
            If Right(ProcessName, 4).ToLower = ".exe" Then
                ProcessName = ProcessName.Substring(0, ProcessName.Length - 4)
            End If
            Process_Count = 0

            If FHEM_DevicenameChange Then
                For Each TmpProcess As Process In Process.GetProcessesByName(ProcessName)
                    If TmpProcess.SessionId = WinControl_SessionId Then
                        Process_Count = Process_Count + 1
                    End If
                Next
                Process_Status = Process_Count.ToString
            ElseIf WinControl_IsRunningAsService And RegistryReadValue(WinControl_Const_RegistryPath, "type_service_checkprocess") <> "gui" Then
                Try
                    Process_Status = Process.GetProcessesByName(ProcessName).Length
                Catch ex As Exception
                    Process_Status = "not running"
                End Try
            Else
                For Each TmpProcess As Process In Process.GetProcessesByName(ProcessName)
                    If TmpProcess.SessionId = WinControl_SessionId Then
                        Process_Count = Process_Count + 1
                    End If
                Next
                Process_Status = Process_Count.ToString
            End If

            If Clean_Processes Then
                If FHEM_DevicenameChange Then
                    Registry_Write_Value_User_GUI(WinControl_Const_RegistryPath, "Process_" & ProcessName, "")
                ElseIf WinControl_IsRunningAsService And RegistryReadValue(WinControl_Const_RegistryPath, "type_service_checkprocess") <> "gui" Then
                    Registry_Write_Value_User(WinControl_Const_RegistryPath, "Process_" & ProcessName, "")
                Else
                    Registry_Write_Value_User_GUI(WinControl_Const_RegistryPath, "Process_" & ProcessName, "")
                End If
            End If
            If FHEM_DevicenameChange Then
                If Process_Status <> RegistryUserReadValue_GUI(WinControl_Const_RegistryPath, "Process_" & ProcessName) Then
                    Registry_Write_Value_User_GUI(WinControl_Const_RegistryPath, "Process_" & ProcessName, Process_Status)
                    FHEM_SET("process_" & ProcessName.Replace(" ", "_"), Process_Status, "")
                End If
            ElseIf WinControl_IsRunningAsService And RegistryReadValue(WinControl_Const_RegistryPath, "type_service_checkprocess") <> "gui" Then
                If Process_Status <> RegistryUserReadValue(WinControl_Const_RegistryPath, "Process_" & ProcessName) Then
                    Registry_Write_Value_User(WinControl_Const_RegistryPath, "Process_" & ProcessName, Process_Status)
                    FHEM_SET("process_" & ProcessName.Replace(" ", "_"), Process_Status, "")
                End If
            Else
                If Process_Status <> RegistryUserReadValue_GUI(WinControl_Const_RegistryPath, "Process_" & ProcessName) Then
                    Registry_Write_Value_User_GUI(WinControl_Const_RegistryPath, "Process_" & ProcessName, Process_Status)
                    FHEM_SET("process_" & ProcessName.Replace(" ", "_"), Process_Status, "")
                End If
            End If

        Next
    End Sub

    Public Shared Sub Check_Performance(ByVal Clean_Performance As Boolean)
        Dim Registry_String As String = RegistryUserReadValue(WinControl_Const_RegistryPath, "checkperformance")
        If Registry_String = "" And Clean_Performance = False Then
            Exit Sub
        End If

        Dim ReadingName As String = ""
        Dim Value As String = ""

        If Clean_Performance Then
            Dim TmpKey As RegistryKey
            Dim TmpFoundReading As Boolean = False

            Try
                TmpKey = Registry.CurrentUser.OpenSubKey(WinControl_Const_RegistryPath, True)

                For Each valueName In TmpKey.GetValueNames()
                    If UCase(Left(valueName, 12)) = "PERFORMANCE_" Then
                        TmpFoundReading = True

                        For Each CounterEntry As String In Registry_String.Split("|")
                            If CounterEntry.IndexOf(";") > 0 Then
                                ReadingName = CounterEntry.Split(";").GetValue(0).Replace(" ", "_")
                            Else
                                ReadingName = "999unbekannt999"
                            End If

                            If UCase("performance_" & ReadingName) = UCase(valueName) Then
                                TmpFoundReading = False
                            End If
                        Next

                        If TmpFoundReading Then
                            FHEM_GET_SendToFHEM("deletereading", valueName.ToLower)
                        End If
                        TmpKey.DeleteValue(valueName)
                    End If
                Next
                TmpKey.Close()
                TmpKey.Dispose()
            Catch ex As Exception
            End Try
        End If

        If Registry_String = "cannot read the string" Or Registry_String = "" Then
            Exit Sub
        End If

        If Clean_Performance Then
            FHEM_SET("checkperformance", Registry_String.Replace(";", ";;").Replace("|", vbLf))
        End If

        Dim perfCounter As New PerformanceCounter

        For Each CounterEntry As String In Registry_String.Split("|")

            If CounterEntry.IndexOf(";") > 0 Then
                ReadingName = CounterEntry.Split(";").GetValue(0).Replace(" ", "_")
            Else
                ReadingName = "999unbekannt999"
            End If

            If Clean_Performance Then
                Registry_Write_Value_User(WinControl_Const_RegistryPath, "Performance_" & ReadingName, "")
            End If

            Try
                With perfCounter
                    .CategoryName = CounterEntry.Split(";").GetValue(1)
                    .CounterName = CounterEntry.Split(";").GetValue(2)
                    .InstanceName = CounterEntry.Split(";").GetValue(3)
                End With

                Value = perfCounter.NextValue()
                Threading.Thread.Sleep(500)
                Value = CInt(perfCounter.NextValue())
            Catch ex As Exception
                Value = ex.Message
            End Try


            If Value <> RegistryUserReadValue(WinControl_Const_RegistryPath, "Performance_" & ReadingName) Then
                Registry_Write_Value_User(WinControl_Const_RegistryPath, "Performance_" & ReadingName, Value)
                FHEM_SET("performance_" & ReadingName, Value, "")
            End If
        Next

        perfCounter.Dispose()
    End Sub

    Public Shared Sub Check_Battery()
        Dim TmpBattery As PowerStatus = SystemInformation.PowerStatus

        If TmpBattery.BatteryChargeStatus.ToString = "0" Then
            If Battery_ChargeStatus <> "Middle" Then
                FHEM_SET("battery_ChargeStatus", "Middle", "")
                Battery_ChargeStatus = "Middle"
            End If
        Else
            If Battery_ChargeStatus <> TmpBattery.BatteryChargeStatus.ToString Then
                FHEM_SET("battery_ChargeStatus", TmpBattery.BatteryChargeStatus.ToString, "")
                Battery_ChargeStatus = TmpBattery.BatteryChargeStatus.ToString
            End If
        End If

        If Battery_PowerLineStatus <> TmpBattery.PowerLineStatus.ToString Then
            FHEM_SET("battery_PowerLineStatus", TmpBattery.PowerLineStatus.ToString, "")
            Battery_PowerLineStatus = TmpBattery.PowerLineStatus.ToString
        End If

        Select Case TmpBattery.BatteryChargeStatus.ToString
            Case BatteryChargeStatus.NoSystemBattery.ToString
                Exit Sub
            Case Else
                If Battery_LifePercent <> (TmpBattery.BatteryLifePercent * 100).ToString Then
                    FHEM_SET("battery_LifePercent", (TmpBattery.BatteryLifePercent * 100).ToString, "")
                    Battery_LifePercent = (TmpBattery.BatteryLifePercent * 100).ToString
                End If

                If Battery_LifeRemainings <> CInt(TmpBattery.BatteryLifeRemaining / 60).ToString Then
                    If (TmpBattery.BatteryLifeRemaining / 60) > 0 Then
                        FHEM_SET("battery_LifeRemainingsMin", CInt(TmpBattery.BatteryLifeRemaining / 60).ToString)
                    Else
                        FHEM_SET("battery_LifeRemainingsMin", 0)
                    End If
                    Battery_LifeRemainings = CInt(TmpBattery.BatteryLifeRemaining / 60).ToString
                End If

        End Select

    End Sub

    Public Shared Sub Check_Printer()
        Dim printing_detect As Boolean = False
        Dim TmpValue As String = ""

        If IO.Directory.GetFiles(Printer_Directory).Count > 0 Then
            printing_detect = True
        End If

        Dim ps As LocalPrintServer
        Dim pq As PrintQueue
        Dim pjobs As PrintJobInfoCollection
        Try
            ps = New LocalPrintServer()
            pq = LocalPrintServer.GetDefaultPrintQueue
            pjobs = pq.GetPrintJobInfoCollection()
            For Each pji As PrintSystemJobInfo In pjobs
                printing_detect = True
            Next

            ps.Dispose()
            pq.Dispose()
        Catch ex As Exception
        End Try


        If printing_detect = True Then
            Dim colPrinters As Object = GetObject("winmgmts://localhost").InstancesOf("win32_Printer")
            Dim objPrinter
            For Each objPrinter In colPrinters
                Select Case objPrinter.PrinterStatus
                    Case 3, 5
                        printing_detect = True
                        If TmpValue = "" Then
                            TmpValue = objPrinter.Name
                        Else
                            TmpValue = TmpValue & ";" & objPrinter.Name
                        End If
                    Case Else
                End Select
            Next
        End If

        If TmpValue = "" Then
            TmpValue = "no_printing"
        End If

        If printer_aktiv <> printing_detect Then
            FHEM_SET("printer_aktiv", LCase(printing_detect))
            printer_aktiv = printing_detect
        End If

        If TmpValue <> printer_names Then
            FHEM_SET("printer_names", LCase(TmpValue))
            printer_names = TmpValue
        End If
    End Sub

    Public Shared Sub Check_Filesystem()
        If (WinControl_IsRunningAsService = False And RegistryReadValue(WinControl_Const_RegistryPath, "type_service_file") <> "service" Or
            WinControl_IsRunningAsService = True And RegistryReadValue(WinControl_Const_RegistryPath, "type_service_file") = "service" Or
            WinControl_Service_IsInstalled = False Or
            FHEM_DevicenameChange) AndAlso DateDiff(DateInterval.Second, FileChange_LastDate, DateTime.Now) > 30 Then

            FileChange_LastDate = DateTime.Now
            Dim RET_fileCollection As Object
            Dim RET_file_detect As Boolean = False

            If FHEM_DevicenameChange Then
                FileChange_Dir = RegistryUserReadValue_GUI(WinControl_Const_RegistryPath, "file_dir")
            Else
                FileChange_Dir = RegistryUserReadValue(WinControl_Const_RegistryPath, "file_dir")
            End If
            If FileChange_Dir <> "" And IO.Directory.Exists(FileChange_Dir) Then
                If FileChange_filter = "" Then
                    FileChange_filter = "*.*"
                End If

                Log_Write(Log_Const_Modul, "Check_Filesystem: FileChange_Dir " & FileChange_Dir, FHEM_DEBUG)
                Log_Write(Log_Const_Modul, "Check_Filesystem: FileChange_filter " & FileChange_filter, FHEM_DEBUG)
                Log_Write(Log_Const_Modul, "Check_Filesystem: file_order " & FileChange_Order, FHEM_DEBUG)

                If FileChange_Order = "ascending" Then
                    RET_fileCollection = From fils In New IO.DirectoryInfo(FileChange_Dir).GetFiles(FileChange_filter)
                                         Order By fils.CreationTime Ascending
                Else
                    RET_fileCollection = (From fils In New IO.DirectoryInfo(FileChange_Dir).GetFiles(FileChange_filter)
                                          Order By fils.CreationTime Ascending).Reverse
                End If

                For Each foundFile As IO.FileInfo In RET_fileCollection
                    RET_file_detect = True

                    If FileChange_FullName <> foundFile.FullName Then
                        FHEM_SET("file_fullname", foundFile.FullName, "")
                        FHEM_SET("file_dir", FileChange_Dir, "")
                        FileChange_FullName = foundFile.FullName
                        If FileChange_Name <> foundFile.Name Then
                            FHEM_SET("file_name", foundFile.Name, "")
                            FileChange_Name = foundFile.Name
                        End If
                    Else
                        If FileChange_Name <> foundFile.Name Then
                            FHEM_SET("file_name", foundFile.Name, "")
                            FileChange_Name = foundFile.Name
                        Else
                            Exit For
                        End If
                    End If

                    Exit For
                Next
            End If

            If Not RET_file_detect Then
                If FileChange_FullName <> "no file found" Then
                    FHEM_SET("file_fullname", "no file found", "")
                    FileChange_FullName = "no file found"
                End If

                If FileChange_Name <> "no file found" Then
                    FHEM_SET("file_name", "no file found", "")
                    FileChange_Name = "no file found"
                End If
            End If
        End If
    End Sub

    Public Shared Sub Check_DriveInfo()
        If Check_DriveInfo_Firststart = True Then
            Check_DriveInfo_Firststart = False
            FHEM_Readings_Delete("drive_", "Check_DriveInfo")
        End If

        If DateDiff(DateInterval.Second, DriveInfoChange_LastDate, DateTime.Now) > 10 Then
            DriveInfoChange_LastDate = DateTime.Now
            Dim TmpCounter As Integer = 0
            Dim TmpDrive_LastInfo As String = ""
            Dim TmpDrive_Letter As String = ""
            Dim TmpChange As Boolean = False
            Dim TmpDrive_Info As String = ""

            For Each DriveVar As DriveInfo In System.IO.DriveInfo.GetDrives

                TmpDrive_Letter = DriveVar.Name.Substring(0, 1)
                TmpDrive_LastInfo = ""

                For Each TmpBuf_Name As String In DriveInfoChange_SendInfo
                    If TmpBuf_Name.Substring(0, 1) = TmpDrive_Letter Then
                        TmpDrive_LastInfo = TmpBuf_Name
                    End If
                Next

                If DriveVar.IsReady Then
                    TmpDrive_Info = TmpDrive_Letter & ";" & DriveVar.VolumeLabel & ";" & Format(DriveVar.TotalSize / 1024 / 1024, ".") & ";" & Format((DriveVar.TotalSize - DriveVar.AvailableFreeSpace) / 1024 / 1024, ".") & ";" & Format(DriveVar.AvailableFreeSpace / 1024 / 1024, ".") & ";" & DriveVar.DriveFormat & ";" & DriveVar.DriveType.ToString

                    If TmpDrive_LastInfo = "" Then
                        If DriveVar.DriveType.ToString.ToLower = "Network".ToLower Then
                            FHEM_SET("drive_" & TmpDrive_Letter & "_Label", "-", "")
                        Else
                            FHEM_SET("drive_" & TmpDrive_Letter & "_Label", DriveVar.VolumeLabel, "")
                        End If

                        FHEM_SET("drive_" & TmpDrive_Letter & "_Space_Total", Format(DriveVar.TotalSize / 1024 / 1024, "."))
                        FHEM_SET("drive_" & TmpDrive_Letter & "_Space_Used", Format((DriveVar.TotalSize - DriveVar.AvailableFreeSpace) / 1024 / 1024, "."))
                        FHEM_SET("drive_" & TmpDrive_Letter & "_Space_AvailableFree", Format(DriveVar.AvailableFreeSpace / 1024 / 1024, "."))
                        FHEM_SET("drive_" & TmpDrive_Letter & "_Format", DriveVar.DriveFormat)
                        FHEM_SET("drive_" & TmpDrive_Letter & "_Type", DriveVar.DriveType.ToString)

                        DriveInfoChange_SendInfo.Add(TmpDrive_Info)
                    Else
                        If TmpDrive_LastInfo <> TmpDrive_Info Then
                            TmpChange = False
                            If TmpDrive_LastInfo.Split(";").GetValue(0) <> TmpDrive_Letter Then
                                ' Drive Letter Change
                                TmpChange = True
                            End If

                            If DriveVar.DriveType.ToString.ToLower <> "Network".ToLower Then
                                ' Drive Lable
                                If TmpDrive_LastInfo.Split(";").GetValue(1) <> DriveVar.VolumeLabel Then
                                    TmpChange = True
                                    FHEM_SET("drive_" & TmpDrive_Letter & "_Label", DriveVar.VolumeLabel, "")
                                End If
                            End If

                            ' File System
                            If TmpDrive_LastInfo.Split(";").GetValue(5) <> DriveVar.DriveFormat Then
                                TmpChange = True
                                FHEM_SET("drive_" & TmpDrive_Letter & "_Format", DriveVar.DriveFormat, "")
                            End If
                            If TmpDrive_LastInfo.Split(";").GetValue(6) <> DriveVar.DriveType.ToString Then
                                TmpChange = True
                                FHEM_SET("drive_" & TmpDrive_Letter & "_Type", DriveVar.DriveType.ToString, "")
                            End If


                            ' Total Space
                            If CInt(TmpDrive_LastInfo.Split(";").GetValue(2)) - CInt(Format(DriveVar.TotalSize / 1024 / 1024, ".")) <> 0 Then
                                TmpChange = True
                                FHEM_SET("drive_" & TmpDrive_Letter & "_Space_Total", Format(DriveVar.TotalSize / 1024 / 1024, "."))
                            End If

                            ' Space Used
                            Dim used_check As Integer = CInt(TmpDrive_LastInfo.Split(";").GetValue(3)) - CInt(Format((DriveVar.TotalSize - DriveVar.AvailableFreeSpace) / 1024 / 1024, "."))
                            If used_check < 0 Then
                                used_check = used_check * -1
                            End If
                            Select Case used_check
                                Case 0
                                    ' Nothing
                                Case Is > 10
                                    TmpChange = True
                                    FHEM_SET("drive_" & TmpDrive_Letter & "_Space_Used", Format((DriveVar.TotalSize - DriveVar.AvailableFreeSpace) / 1024 / 1024, "."))
                            End Select

                            ' Space available
                            Dim available_check As Integer = CInt(TmpDrive_LastInfo.Split(";").GetValue(3)) - CInt(Format((DriveVar.TotalSize - DriveVar.AvailableFreeSpace) / 1024 / 1024, "."))
                            If available_check < 0 Then
                                available_check = available_check * -1
                            End If
                            Select Case available_check
                                Case 0
                                    ' Nothing
                                Case Is > 10
                                    TmpChange = True
                                    FHEM_SET("drive_" & TmpDrive_Letter & "_Space_AvailableFree", Format(DriveVar.AvailableFreeSpace / 1024 / 1024, "."))
                            End Select

                            If TmpChange Then
                                TmpCounter = 0
                                For Each TmpBuf_Name As String In DriveInfoChange_SendInfo
                                    If TmpBuf_Name.Substring(0, 1) = TmpDrive_Letter Then
                                        DriveInfoChange_SendInfo.RemoveAt(TmpCounter)
                                        Exit For
                                    End If
                                    TmpCounter = TmpCounter + 1
                                Next

                                DriveInfoChange_SendInfo.Add(TmpDrive_Info)
                            End If
                        End If
                    End If
                End If

                TmpCounter = TmpCounter + 1
            Next


            Dim TmpBuchstabe As String = ""
            For Each TmpDrive_SendInfo As String In DriveInfoChange_SendInfo.ToArray
                If TmpDrive_SendInfo.Length >= 1 Then
                    TmpBuchstabe = TmpDrive_SendInfo.Substring(0, 1)
                End If

                If Not IO.Directory.Exists(TmpBuchstabe & ":\") Then
                    Log_Write(Log_Const_Config, "Drive_Array_Letter DELETE=" & TmpDrive_SendInfo, True)

                    FHEM_Readings_Delete("drive_" & TmpBuchstabe & "_", "delete drive " & TmpBuchstabe)

                    DriveInfoChange_SendInfo.Remove(TmpDrive_SendInfo)
                End If
            Next
        End If
    End Sub

    Public Shared Sub Check_OSInformations()
        FHEM_SET("os_Name", RegistryReadValue("SOFTWARE\Microsoft\Windows NT\CurrentVersion", "ProductName"))
        FHEM_SET("os_Type", RegistryReadValue("SOFTWARE\Microsoft\Windows NT\CurrentVersion", "InstallationType"))

        Dim dtDateTime As DateTime = New DateTime(1970, 1, 1)
        dtDateTime = dtDateTime.AddSeconds(CLng(Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows NT\CurrentVersion").GetValue("InstallDate")))
        FHEM_SET("os_InstallDate", dtDateTime.ToString)

        dtDateTime = DateTime.Now - New TimeSpan(0, 0, 0, 0, Environment.TickCount)
        FHEM_SET("os_StartTime", dtDateTime.ToString)

        Dim TmpStr As String = ""
        TmpStr = RegistryReadValue("SOFTWARE\Microsoft\Windows NT\CurrentVersion", "CurrentMajorVersionNumber")
        If TmpStr = "" Then
            TmpStr = RegistryReadValue("SOFTWARE\Microsoft\Windows NT\CurrentVersion", "CurrentVersion")
        Else
            TmpStr = TmpStr & "." & RegistryReadValue("SOFTWARE\Microsoft\Windows NT\CurrentVersion", "CurrentMinorVersionNumber")
        End If
        TmpStr = TmpStr & "." & RegistryReadValue("SOFTWARE\Microsoft\Windows NT\CurrentVersion", "CurrentBuild") & "." & RegistryReadValue("SOFTWARE\Microsoft\Windows NT\CurrentVersion", "UBR")
        FHEM_SET("os_Version", TmpStr)

        If RegistryReadValue("SOFTWARE\Microsoft\Windows NT\CurrentVersion", "ReleaseId") <> "" Then
            FHEM_SET("os_ReleasID", RegistryReadValue("SOFTWARE\Microsoft\Windows NT\CurrentVersion", "ReleaseId"))
        End If
        FHEM_SET("os_Hostname", WinControl_Var_Computername)
        FHEM_SET("os_Username", Environment.UserName)
        FHEM_SET("os_Domainname", Environment.UserDomainName)

        Try
            Dim mainKey1 As RegistryKey
            mainKey1 = Registry.LocalMachine.OpenSubKey("HARDWARE\DESCRIPTION\System\CentralProcessor", False)

            For Each CPU_Name As String In mainKey1.GetSubKeyNames
                FHEM_SET("cpu_" & CPU_Name & "_name", RegistryReadValue("HARDWARE\DESCRIPTION\System\CentralProcessor\" & CPU_Name, "ProcessorNameString"))
                FHEM_SET("cpu_" & CPU_Name & "_mhz", RegistryReadValue("HARDWARE\DESCRIPTION\System\CentralProcessor\" & CPU_Name, "~MHz"))
            Next
            mainKey1.Close()
            mainKey1.Dispose()
        Catch ex As Exception
        End Try


        FHEM_SET("memory_total", Format(Convert.ToInt32(My.Computer.Info.TotalPhysicalMemory / 1024 / 1024), "###,###,##0"))

        Memory_Avalible = Convert.ToInt32(My.Computer.Info.AvailablePhysicalMemory / 1024 / 1024).ToString
        FHEM_SET("memory_available", Format(CInt(Memory_Avalible), "###,###,##0"))

        FHEM_SET("bios_vendor", RegistryReadValue("HARDWARE\DESCRIPTION\System\BIOS", "BIOSVendor"))
        FHEM_SET("bios_version", RegistryReadValue("HARDWARE\DESCRIPTION\System\BIOS", "BIOSVersion"))
        FHEM_SET("bios_releasedate", RegistryReadValue("HARDWARE\DESCRIPTION\System\BIOS", "BIOSReleaseDate"))

        FHEM_SET("bios_boardmanufacturer", RegistryReadValue("HARDWARE\DESCRIPTION\System\BIOS", "BaseBoardManufacturer"))
        FHEM_SET("bios_boardproduct", RegistryReadValue("HARDWARE\DESCRIPTION\System\BIOS", "BaseBoardProduct"))
        FHEM_SET("bios_boardversion", RegistryReadValue("HARDWARE\DESCRIPTION\System\BIOS", "BaseBoardVersion"))
    End Sub

    Public Shared Sub Check_CoreTemp()
        CoreTemp_LastCheck = DateTime.Now

        If IO.File.Exists(WinControl_Var_ProgramFiles & "\Core Temp\Core Temp.exe") = False Then
            If CoreTemp_State <> "not_installed" Then
                FHEM_SET("core_temp_state", "not_installed", CoreTemp_Devicename)
                CoreTemp_State = "not_installed"
                Form1.L_System_CT_State.Text = CoreTemp_State
            End If
            Exit Sub
        End If

        ' Create the access point to the Core Temp data
        Dim CoreTempInfo As New GetCoreTempInfoNET.CoreTempInfo()

        ' Get data, returns false if failed
        If CoreTempInfo.GetData Then
            If CoreTemp_State <> "present" Then
                CoreTemp_State = "present"
                FHEM_SET("core_temp_state", CoreTemp_State, CoreTemp_Devicename)
                Form1.L_System_CT_State.Text = CoreTemp_State
            End If

            If CoreTemp_name <> CoreTempInfo.GetCPUName Then
                CoreTemp_name = CoreTempInfo.GetCPUName
                FHEM_SET("core_temp_name", CoreTemp_name, CoreTemp_Devicename)
                Form1.L_System_CT_Model.Text = CoreTemp_name
            End If

            If CoreTemp_physicalCPUs <> CoreTempInfo.GetCPUCount.ToString Then
                CoreTemp_physicalCPUs = CoreTempInfo.GetCPUCount.ToString
                FHEM_SET("core_temp_physical_CPUs", CoreTemp_physicalCPUs, CoreTemp_Devicename)
                FHEM_SET("core_temp_cors_per_CPU", CoreTempInfo.GetCoreCount, CoreTemp_Devicename)
                Form1.L_System_CT_AnzahlKerne.Text = "CPUs=" & CoreTemp_physicalCPUs & " Kerne=" & CoreTempInfo.GetCoreCount
            End If

            'Core Temp speed is in MHz
            If CoreTemp_speed <> CoreTempInfo.GetCPUSpeed & "MHz (" & CoreTempInfo.GetFSBSpeed & " x " & CoreTempInfo.GetMultiplier & ")" Then
                CoreTemp_speed = CoreTempInfo.GetCPUSpeed & "MHz (" & CoreTempInfo.GetFSBSpeed & " x " & CoreTempInfo.GetMultiplier & ")"
                FHEM_SET("core_temp_speed", CoreTemp_speed, CoreTemp_Devicename)
                Form1.L_System_CT_Speed.Text = CoreTemp_speed
            End If


            'Are we running in Fahrenheit mode?
            If CoreTempInfo.IsFahrenheit Then
                If CoreTemp_TemperatureType <> "F" Then
                    CoreTemp_TemperatureType = "F"
                    FHEM_SET("core_temp_temperaturtyp", "fahrenheit", CoreTemp_Devicename)
                End If
            Else
                If CoreTemp_TemperatureType <> "C" Then
                    CoreTemp_TemperatureType = "C"
                    FHEM_SET("core_temp_temperaturtyp", "celsius", CoreTemp_Devicename)
                End If
            End If

            Dim i As Integer
            Dim cpuNumber As Integer
            Dim coreNumber As Integer
            Dim tempPos As Integer = 1
            For cpuNumber = 0 To CoreTempInfo.GetCPUCount - 1
                For coreNumber = 0 To CoreTempInfo.GetCoreCount - 1
                    'Calculate current index in array
                    i = coreNumber + cpuNumber * CoreTempInfo.GetCoreCount

                    If CoreTemp_Temperature.Count < (tempPos) Then
                        CoreTemp_Temperature.Add("")
                    End If

                    If Not CoreTemp_Temperature.Item(tempPos - 1) = "CPU_" & cpuNumber & " Kern_" & coreNumber & " Temperature=" & CoreTempInfo.GetTemp(i).ToString & "°" & CoreTemp_TemperatureType Then

                        CoreTemp_Temperature.Item(tempPos - 1) = "CPU_" & cpuNumber & " Kern_" & coreNumber & " Temperature=" & CoreTempInfo.GetTemp(i).ToString & "°" & CoreTemp_TemperatureType

                        FHEM_SET("core_temp_" & cpuNumber & "_" & coreNumber & "_temperature", CoreTempInfo.GetTemp(i).ToString, CoreTemp_Devicename)
                    End If

                    tempPos = tempPos + 1
                Next
            Next

            Form1.L_System_CT_Temperatur.Text = ""
            For Each TmpTemp As String In CoreTemp_Temperature
                If Form1.L_System_CT_Temperatur.Text = "" Then
                    Form1.L_System_CT_Temperatur.Text = TmpTemp
                Else
                    Form1.L_System_CT_Temperatur.Text = Form1.L_System_CT_Temperatur.Text & vbNewLine & TmpTemp
                End If
            Next
        Else
            If CoreTemp_State <> "absent" Then
                FHEM_SET("core_temp_state", "absent", CoreTemp_Devicename)
                CoreTemp_State = "absent"
                Form1.L_System_CT_State.Text = "absent"
                Form1.L_System_CT_State.Text = CoreTemp_State
            End If
        End If
    End Sub

    Public Shared Sub Check_WMIQuery()
        Dim WMI_Namespace As String = ""
        Dim WMI_Value As String = ""
        Dim WMI_Query As String = ""
        Dim registryString As String = ""
        Dim WMI_ReadingName As String = ""
        Dim WMI_Ergebnis As String = ""

        Try
            Dim mainKey1 As RegistryKey
            If WinControl_IsRunningAsService Then
                mainKey1 = Registry.LocalMachine.OpenSubKey(WinControl_Const_RegistryPath, False)
            Else
                mainKey1 = Registry.CurrentUser.OpenSubKey(WinControl_Const_RegistryPath, False)
            End If

            For Each RegName As String In mainKey1.GetValueNames()
                If Left(RegName, 4) = "WMI_" Then

                    registryString = RegistryUserReadValue(WinControl_Const_RegistryPath, RegName)

                    If registryString.Split(";").GetValue(0).ToUpper = "TRUE" Then
                        WMI_Namespace = registryString.Split(";").GetValue(1)
                        WMI_Value = registryString.Split(";").GetValue(3)
                        WMI_Query = registryString.Split(";").GetValue(4)
                        WMI_ReadingName = registryString.Split(";").GetValue(2)
                        WMI_Ergebnis = WMI_Get_Value(WMI_Namespace, WMI_Value, WMI_Query)

                        For Each TmpRow As DataGridViewRow In Form1.DGV_WMI.Rows
                            If TmpRow.Cells("C_ReadingName").Value = WMI_ReadingName Then
                                If Not TmpRow.Cells("C_Ergebnis").Value = WMI_Ergebnis Then
                                    TmpRow.Cells("C_Ergebnis").Value = WMI_Ergebnis
                                    FHEM_SET("wmi_" & WMI_ReadingName, WMI_Ergebnis, "")
                                End If

                                Exit For
                            End If
                        Next
                    End If

                End If
            Next

            mainKey1.Close()
            mainKey1.Dispose()
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Funktionen: FHEM"

    Public Shared Sub FHEM_Readings_Delete(ByVal Reading_Prefix As String, ByVal Log_Message As String)
        Log_Write(Log_Const_FHEM, "FHEM_Readings_Delete start... " & Log_Message, True)

        For Each FHEM_ReadingName As String In FHEM_GET_SendToFHEM("list", Log_Message).Split(" ")
            If UCase(Left(FHEM_ReadingName, Reading_Prefix.Length)) = Reading_Prefix.ToUpper Then
                FHEM_GET_SendToFHEM("deletereading", FHEM_ReadingName)
            End If
        Next
    End Sub

    Public Shared Sub FHEM_SET(ByVal Reading As String, ByVal Value As String, Optional ByVal DeviceName As String = "")
        Dim tmpReading As String

        If DeviceName <> "" Then
            tmpReading = "[" & DeviceName & "]" & Reading & ";" & Value
            If Not FHEM_SET_Arraylist.Contains(tmpReading) Then
                FHEM_SET_Arraylist.Add(tmpReading)
            End If
        Else
            tmpReading = Reading & ";" & Value
            If Not FHEM_SET_Arraylist.Contains(tmpReading) Then
                FHEM_SET_Arraylist.Add(tmpReading)
            End If
        End If
    End Sub

    Public Shared Function FHEM_GET_SendToFHEM(ByVal Bereich As String, ByVal Reading As String) As String
        Dim Ret As String = ""
        Log_Write(Log_Const_Modul, "FHEM_GET_SendToFHEM: start = " & DateTime.Now.ToString, FHEM_DEBUG)

        Do Until FHEM_IsConnected = True
            Threading.Thread.Sleep(500)
            Application.DoEvents()
        Loop

        Select Case Bereich
            Case "deletereading"
                Ret = FHEM_SendURLToFHEM(FHEM_ServerURL & "?cmd=deletereading%20" & FHEM_Devicename & "%20" & Reading & "&fwcsrf=" & FHEM_fwcsrf & "&XHR=1", "deletereading " & FHEM_Devicename & " " & Reading, True)
            Case "list"
                Ret = FHEM_SendURLToFHEM(FHEM_ServerURL & "?cmd=list%20" & FHEM_Devicename & "&fwcsrf=" & FHEM_fwcsrf & "&XHR=1", "list " & FHEM_Devicename & " Bereich = " & Reading, True)
        End Select

        Log_Write(Log_Const_Modul, "FHEM_GET_SendToFHEM: STOP = " & DateTime.Now.ToString, FHEM_DEBUG)
        Return Ret
    End Function

    Public Shared Function FHEM_SET_SendToFHEM(ByVal Reading As String, ByVal Value As String, Optional ByVal DeviceName As String = "") As Boolean
        Dim Ret As Boolean = False
        Dim SendDeviceName As String = ""

        If DeviceName = "" Then
            SendDeviceName = FHEM_Devicename
        Else
            SendDeviceName = DeviceName
        End If

        If WinControl_IsCloseing Or Not FHEM_IsConnected = True Then
            Return Ret
        End If

        Log_Write(Log_Const_Modul, "FHEM_SET: start = " & DateTime.Now.ToString, FHEM_DEBUG)
        Log_Write(Log_Const_Modul, "FHEM_SET: devicename = " & SendDeviceName, FHEM_DEBUG)
        Log_Write(Log_Const_Modul, "FHEM_SET: reading = " & Reading, FHEM_DEBUG)
        Log_Write(Log_Const_Modul, "FHEM_SET: value = " & Value, FHEM_DEBUG)

        Dim FHEM_Sendstring As String = ""
        Dim Value_orignal As String = ""
        Dim Value_String As String = ""

        Select Case UCase(Reading)
            Case "STATE"
                FHEM_Sendstring = FHEM_ServerURL & "?cmd=set%20" & SendDeviceName & "%20" & Value & "&fwcsrf=" & FHEM_fwcsrf & "&XHR=1"
                Value_String = "set " & SendDeviceName & " " & Value
                Log_Write(Log_Const_Modul, "FHEM_SET: URL = " & FHEM_ServerURL & "?cmd.dummy=set%20" & SendDeviceName & "%20" & Value, FHEM_DEBUG)
            Case Else
                'setreading device reading value
                Value_orignal = Value
                Value = Value.Replace("+", "%2B")
                FHEM_Sendstring = FHEM_ServerURL & "?cmd=setreading%20" & SendDeviceName & "%20" & Reading & "%20" & Value & "&fwcsrf=" & FHEM_fwcsrf & "&XHR=1"
                Value_String = "setreading " & SendDeviceName & " " & Reading & " " & Value_orignal
                Log_Write(Log_Const_Modul, FHEM_ServerURL & "?cmd.dummy=setreading%20" & SendDeviceName & "%20" & Reading & "%20" & Value, FHEM_DEBUG)
        End Select

        Dim result_Return As String = FHEM_SendURLToFHEM(FHEM_Sendstring, Value_String)
        If result_Return = "OK" Then
            Ret = True
        Else
            Ret = False
        End If


        Log_Write(Log_Const_Modul, "FHEM_SET: stop = " & DateTime.Now.ToString, FHEM_DEBUG)

        Return Ret
    End Function

    Public Shared Function FHEM_GETWinconnect() As Boolean
        Dim Ret As Boolean = False

        Dim TmpClient As New WebClient
        Dim UpdateFileNeuGUI As String = Application.StartupPath & "\NEWWinControl.exe"
        Dim UpdateFileNeuService As String = Application.StartupPath & "\NEWWinControlService.exe"
        Dim UpdateFileAktuellGUI As String = Application.StartupPath & "\WinControl.exe"
        Dim UpdateFileAktuellService As String = Application.StartupPath & "\WinControlService.exe"
        Dim UpdateUrl As String = FHEM_ServerURL & "/winconnect/WinControl.exe"
        Dim UpdateUrlService As String = FHEM_ServerURL & "/winconnect/WinControlService.exe"
        Dim UpdateFileShell As String = WinControl_Var_Temp & "\update_wincontrol.cmd"

        If FHEM_Benutzername <> "" Then
            Log_Write(Log_Const_Modul, "FHEM_Check_User: Benutzername = " & FHEM_Benutzername, FHEM_DEBUG)
            TmpClient.Credentials = New System.Net.NetworkCredential(FHEM_Benutzername, FHEM_Benutzerkennwort)
        End If


        Log_Write(Log_Const_Modul, "FHEM_GETWinconnect: start = " & DateTime.Now.ToString, True)

        Try
            If IO.File.Exists(UpdateFileNeuGUI) Then
                IO.File.Delete(UpdateFileNeuGUI)
            End If
        Catch ex As Exception
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnect: ERROR del old file = " & UpdateFileNeuGUI, True)
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnect: ERROR = " & ex.Message, True)
            Return Ret
        End Try
        Try
            If IO.File.Exists(UpdateFileShell) Then
                IO.File.Delete(UpdateFileShell)
            End If
        Catch ex As Exception
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnect: ERROR del old file = " & UpdateFileShell, True)
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnect: ERROR = " & ex.Message, True)
            Return Ret
        End Try

        Try
            TmpClient.DownloadFile(UpdateUrl, UpdateFileNeuGUI)
            TmpClient.DownloadFile(UpdateUrlService, UpdateFileNeuService)
        Catch ex As Exception
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnect: ERROR download file = " & UpdateUrl, True)
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnect: ERROR = " & ex.Message, True)
            Return Ret
        End Try


        If UCase(FileVersionInfo.GetVersionInfo(UpdateFileNeuGUI).ProductName) = "WINCONNECT" Then
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnect: download successfully", True)
        Else
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnect: ERROR wrong file", True)
            Return Ret
        End If


        Dim UpdateDateiInhalt As String = ""
        If WinControl_IsRunningAsService Then
            UpdateFileShell = Application.StartupPath & "\update_wincontrol_service.cmd"

            UpdateDateiInhalt = UpdateDateiInhalt & "timeout 1" & vbNewLine
            UpdateDateiInhalt = UpdateDateiInhalt & "net stop WinControlService" & vbNewLine

            UpdateDateiInhalt = UpdateDateiInhalt & "timeout 2" & vbNewLine
            UpdateDateiInhalt = UpdateDateiInhalt & "copy " & Chr(34) & UpdateFileNeuGUI & Chr(34) & " " & Chr(34) & UpdateFileAktuellGUI & Chr(34) & vbNewLine
            UpdateDateiInhalt = UpdateDateiInhalt & "copy " & Chr(34) & UpdateFileNeuService & Chr(34) & " " & Chr(34) & UpdateFileAktuellService & Chr(34) & vbNewLine

            UpdateDateiInhalt = UpdateDateiInhalt & "timeout 5" & vbNewLine
            UpdateDateiInhalt = UpdateDateiInhalt & "net start WinControlService" & vbNewLine

            UpdateDateiInhalt = UpdateDateiInhalt & "del " & Chr(34) & UpdateFileNeuService & Chr(34) & vbNewLine
            UpdateDateiInhalt = UpdateDateiInhalt & "del " & Chr(34) & UpdateFileNeuGUI & Chr(34) & vbNewLine
            UpdateDateiInhalt = UpdateDateiInhalt & "del " & Chr(34) & UpdateFileShell & Chr(34) & vbNewLine
            UpdateDateiInhalt = UpdateDateiInhalt & "exit" & vbNewLine
        Else
            UpdateDateiInhalt = UpdateDateiInhalt & "timeout 5" & vbNewLine
            UpdateDateiInhalt = UpdateDateiInhalt & "taskkill /IM wincontrol.exe /F" & vbNewLine

            UpdateDateiInhalt = UpdateDateiInhalt & "timeout 2" & vbNewLine
            UpdateDateiInhalt = UpdateDateiInhalt & "copy " & Chr(34) & UpdateFileNeuGUI & Chr(34) & " " & Chr(34) & UpdateFileAktuellGUI & Chr(34) & vbNewLine
            UpdateDateiInhalt = UpdateDateiInhalt & "copy " & Chr(34) & UpdateFileNeuService & Chr(34) & " " & Chr(34) & UpdateFileAktuellService & Chr(34) & vbNewLine

            UpdateDateiInhalt = UpdateDateiInhalt & "timeout 5" & vbNewLine
            If WinControl_IsGuiShow = False Then
                UpdateDateiInhalt = UpdateDateiInhalt & "start " & Chr(34) & "wincontrol" & Chr(34) & " /MIN /B " & Chr(34) & UpdateFileAktuellGUI & Chr(34) & vbNewLine
            Else
                UpdateDateiInhalt = UpdateDateiInhalt & "start " & Chr(34) & "wincontrol" & Chr(34) & " /B " & Chr(34) & UpdateFileAktuellGUI & Chr(34) & vbNewLine
            End If

            UpdateDateiInhalt = UpdateDateiInhalt & "del " & Chr(34) & UpdateFileNeuGUI & Chr(34) & vbNewLine
            UpdateDateiInhalt = UpdateDateiInhalt & "del " & Chr(34) & UpdateFileShell & Chr(34) & vbNewLine
            UpdateDateiInhalt = UpdateDateiInhalt & "exit" & vbNewLine
        End If


        Try
            Dim fs As FileStream = New FileStream(UpdateFileShell, FileMode.OpenOrCreate)
            Dim writer As StreamWriter = New StreamWriter(fs)
            writer.Write(UpdateDateiInhalt)
            writer.Close()
        Catch ex As Exception
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnect: ERROR create update file", True)
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnect: ERROR = " & ex.Message, True)
            Return Ret
        End Try


        If Process_Start(UpdateFileShell, "", ProcessWindowStyle.Hidden) Then
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnect: update start", True)
        Else
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnect: ERROR update Error", True)
            Return Ret
        End If

        Ret = True
        TmpClient.Dispose()

        Log_Write(Log_Const_Modul, "FHEM_GETWinconnect: STOP = " & DateTime.Now.ToString, True)

        Return Ret
    End Function

    Public Shared Function FHEM_Update_Winconnect_GUI() As Boolean
        Dim Ret As Boolean = False

        Dim UpdateFileNeuGUI As String = Application.StartupPath & "\NEWWinControl.exe"
        Dim UpdateFileAktuellGUI As String = Application.StartupPath & "\WinControl.exe"
        Dim UpdateFileShell_Service As String = Application.StartupPath & "\update_wincontrol_service.cmd"
        Dim UpdateFileShell As String = WinControl_Var_Temp & "\update_wincontrol" & WinControl_Var_User_Domain & "_" & WinControl_Var_User_Name & ".cmd"

        Log_Write(Log_Const_Modul, "FHEM_Update_Winconnect_GUI: start = " & DateTime.Now.ToString, True)

        Try
            If IO.File.Exists(UpdateFileShell) Then
                IO.File.Delete(UpdateFileShell)
            End If
        Catch ex As Exception
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnect: ERROR del old file = " & UpdateFileShell, True)
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnect: ERROR = " & ex.Message, True)
            Return Ret
        End Try


        Dim UpdateDateiInhalt As String = ""

        UpdateDateiInhalt = UpdateDateiInhalt & ":WaitForServiceUpdate " & vbNewLine
        UpdateDateiInhalt = UpdateDateiInhalt & "IF EXIST " & Chr(34) & UpdateFileShell_Service & Chr(34) & " (" & vbNewLine
        UpdateDateiInhalt = UpdateDateiInhalt & "    timeout 1" & vbNewLine
        UpdateDateiInhalt = UpdateDateiInhalt & "    goto :WaitForServiceUpdate" & vbNewLine
        UpdateDateiInhalt = UpdateDateiInhalt & ")" & vbNewLine

        UpdateDateiInhalt = UpdateDateiInhalt & "timeout 2" & vbNewLine
        UpdateDateiInhalt = UpdateDateiInhalt & "copy " & Chr(34) & UpdateFileNeuGUI & Chr(34) & " " & Chr(34) & UpdateFileAktuellGUI & Chr(34) & vbNewLine

        UpdateDateiInhalt = UpdateDateiInhalt & "timeout 5" & vbNewLine
        If WinControl_IsGuiShow = False Then
            UpdateDateiInhalt = UpdateDateiInhalt & "start " & Chr(34) & "wincontrol" & Chr(34) & " /MIN /B " & Chr(34) & UpdateFileAktuellGUI & Chr(34) & vbNewLine
        Else
            UpdateDateiInhalt = UpdateDateiInhalt & "start " & Chr(34) & "wincontrol" & Chr(34) & " /B " & Chr(34) & UpdateFileAktuellGUI & Chr(34) & vbNewLine
        End If

        UpdateDateiInhalt = UpdateDateiInhalt & "del " & Chr(34) & UpdateFileShell & Chr(34) & vbNewLine
        UpdateDateiInhalt = UpdateDateiInhalt & "exit" & vbNewLine

        Try
            Dim fs As FileStream = New FileStream(UpdateFileShell, FileMode.OpenOrCreate)
            Dim writer As StreamWriter = New StreamWriter(fs)
            writer.Write(UpdateDateiInhalt)
            writer.Close()
        Catch ex As Exception
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnect: ERROR create update file", True)
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnect: ERROR = " & ex.Message, True)
            Return Ret
        End Try


        If Process_Start(UpdateFileShell, "", ProcessWindowStyle.Hidden) Then
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnect: update start", True)
        Else
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnect: ERROR update Error", True)
            Return Ret
        End If

        Ret = True

        Log_Write(Log_Const_Modul, "FHEM_GETWinconnect: STOP = " & DateTime.Now.ToString, True)

        Form1.Application_Exit(False)

        Return Ret
    End Function

    Public Shared Function FHEM_GETWinconnectService() As Boolean
        Dim Ret As Boolean = False

        Dim TmpClient As New WebClient
        Dim UpdateFileNeu As String = Application.StartupPath & "\WinControlService.exe"
        Dim UpdateUrl As String = FHEM_ServerURL & "/winconnect/WinControlService.exe"

        If FHEM_Benutzername <> "" Then
            Log_Write(Log_Const_Modul, "FHEM_Check_User: Benutzername = " & FHEM_Benutzername, FHEM_DEBUG)
            TmpClient.Credentials = New System.Net.NetworkCredential(FHEM_Benutzername, FHEM_Benutzerkennwort)
        End If


        Log_Write(Log_Const_Modul, "FHEM_GETWinconnectService: start = " & DateTime.Now.ToString, True)

        Try
            If IO.File.Exists(UpdateFileNeu) Then
                IO.File.Delete(UpdateFileNeu)
            End If
        Catch ex As Exception
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnectService: ERROR del old file = " & UpdateFileNeu, True)
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnectService: ERROR = " & ex.Message, True)
            Return Ret
        End Try


        Try
            TmpClient.DownloadFile(UpdateUrl, UpdateFileNeu)
        Catch ex As Exception
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnectService: ERROR download file = " & UpdateUrl, True)
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnectService: ERROR = " & ex.Message, True)
            Return Ret
        End Try


        If UCase(FileVersionInfo.GetVersionInfo(UpdateFileNeu).ProductName) = "WINCONTROLSERVICE" Then
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnectService: download successfully", True)
        Else
            Log_Write(Log_Const_Modul, "FHEM_GETWinconnectService: ERROR wrong file", True)
            Return Ret
        End If

        Ret = True
        TmpClient.Dispose()

        Log_Write(Log_Const_Modul, "FHEM_GETWinconnectService: STOP = " & DateTime.Now.ToString, True)

        Return Ret
    End Function

    Public Shared Function FHEM_IsAllowdServer(ByVal S_Server_ConnectIP As String) As Boolean
        Dim Ret As Boolean = False

        If S_Server_ConnectIP = FHEM_IPAdresse Then
            Log_Write(Log_Const_SERVER, "client " & S_Server_ConnectIP & " connected by ip", True)
            Ret = True
            Return Ret
        End If

        'Interne IP checken
        Dim func_tmp_IP As Net.IPAddress
        Dim internalIP As Net.IPAddress() = Net.Dns.GetHostEntry(System.Windows.Forms.SystemInformation.ComputerName).AddressList
        If internalIP.Length > 0 Then
            For Tmp_Counter As Integer = 0 To internalIP.Length - 1
                func_tmp_IP = internalIP(Tmp_Counter)
                If S_Server_ConnectIP = func_tmp_IP.ToString Then
                    Log_Write(Log_Const_SERVER, "client " & WinControl_Var_Computername & " connected by internal ip", True)
                    Ret = True
                    Return Ret
                End If
            Next
        End If

        ' Externe IP checken
        Try
            Dim IP_Array As IPAddress() = Net.Dns.GetHostAddresses(FHEM_IPAdresse)
            For n As Integer = 0 To IP_Array.Length - 1
                If S_Server_ConnectIP = IP_Array(n).ToString Then
                    Log_Write(Log_Const_SERVER, "client " & S_Server_ConnectIP & " connected by hostname", True)
                    Ret = True
                    Return Ret
                End If
            Next
        Catch ee As Exception
        End Try

        Log_Write(Log_Const_SERVER, "client " & S_Server_ConnectIP & " not allowed", True)
        Ret = False

        Return Ret
    End Function

    Public Shared Function AcceptAllCertifications(ByVal sender As Object, ByVal certification As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        Return True
    End Function

    Public Shared Function FHEM_IsPortOpen(ByVal Host As String, ByVal PortNumber As Integer) As Boolean

        Dim objConnection As New TcpClient
        Try
            objConnection.ConnectAsync(Host, PortNumber)
        Catch ex As Exception

        End Try

        Dim Counter As Integer = 0

        While True
            If objConnection.Connected Then
                objConnection.Close()
                Return True
            End If

            Counter = Counter + 1

            If Counter = 60 Then
                Exit While
            End If

            Threading.Thread.Sleep(100)
        End While

        objConnection.Close()
        Return False

    End Function

    Public Shared Function FHEM_ConnectCheck() As Boolean
        Dim Ret As Boolean = False

        If FHEM_ConnectCheckISRunning Then
            Return Ret
        End If
        FHEM_ConnectCheckISRunning = True

        Ret = True

        If FHEM_Port = "80" Or FHEM_Port = "" Or FHEM_Port = "443" Then
            If FHEM_SSL = True Then
                FHEM_Port = 443
            Else
                FHEM_Port = 80
            End If
        End If

        Log_Write(Log_Const_Modul, "FHEM_ConnectCheck: start = " & DateTime.Now.ToString, FHEM_DEBUG)
        If FHEM_ServerURL = "" Then
            FHEM_ServerURL = FHEM_GETServerURL()
        End If

        Log_Write(Log_Const_FHEM, "FHEM_ConnectCheck: FHEM Connect Port Check!", True)
        Log_Write(Log_Const_FHEM, "FHEM_ConnectCheck:   FHEM SSL   = " & FHEM_SSL.ToString, True)
        Log_Write(Log_Const_FHEM, "FHEM_ConnectCheck:   FHEM SSL W = " & FHEM_IgnorWarning.ToString, True)
        Log_Write(Log_Const_FHEM, "FHEM_ConnectCheck:   FHEM IP    = " & FHEM_IPAdresse, True)
        Log_Write(Log_Const_FHEM, "FHEM_ConnectCheck:   FHEM Port  = " & FHEM_Port, True)

        If FHEM_IsPortOpen(FHEM_IPAdresse, FHEM_Port) Then

            If FHEM_SendURLToFHEM(FHEM_ServerURL, "CSRFTOKEN") = "ERROR" Then
                Log_Write(Log_Const_FHEM, "FHEM_ConnectCheck:   FHEM Check = ERROR SendURLToFHEM", True)

                Ret = False
            Else
                Log_Write(Log_Const_FHEM, "FHEM_ConnectCheck:   FHEM Check = OK", True)

                Ret = True
            End If
        Else
            Log_Write(Log_Const_FHEM, "FHEM_ConnectCheck:   FHEM Check = ERROR Port not open", True)

            Ret = False
        End If

        If FHEM_SSL = True Then
            Log_Write(Log_Const_FHEM, "FHEM_ConnectCheck:   FHEM SSL Version = " & Net.ServicePointManager.SecurityProtocol.ToString.Trim, True)
        End If
        Log_Write(Log_Const_Modul, "FHEM_ConnectCheck: stop = " & DateTime.Now.ToString, FHEM_DEBUG)

        FHEM_ConnectCheckISRunning = False

        Return Ret
    End Function

    Public Shared Function FHEM_GETServerURL() As String
        Dim Ret As String = ""

        Log_Write(Log_Const_Modul, "FHEM_GETURL: Val FHEM_Request   = " & FHEM_Request, FHEM_DEBUG)
        Log_Write(Log_Const_Modul, "FHEM_GETURL: Val FHEM_URL       = " & FHEM_URL, FHEM_DEBUG)
        Log_Write(Log_Const_Modul, "FHEM_GETURL: Val FHEM_IPAdresse = " & FHEM_IPAdresse, FHEM_DEBUG)
        Log_Write(Log_Const_Modul, "FHEM_GETURL: Val FHEM_Port      = " & FHEM_Port, FHEM_DEBUG)

        Ret = FHEM_Request & "://" & FHEM_IPAdresse
        If FHEM_Port <> "" Then
            Ret = Ret & ":" & FHEM_Port
        End If
        If FHEM_URL <> "" Then
            Ret = Ret & "/" & FHEM_URL
        End If

        Log_Write(Log_Const_Modul, "FHEM_GETURL: Return = " & Ret, FHEM_DEBUG)
        Return Ret
    End Function

    Public Shared Function FHEM_SendURLToFHEM(ByVal S_FHEMURL As String, ByVal S_GUILog As String, Optional ByVal B_IsGET As Boolean = False) As String
        Dim Ret As String = ""

        If S_GUILog = "CSRFTOKEN" OrElse Not (WinControl_IsCloseing Or Not FHEM_IsConnected) Then

            If FHEM_SendIsRunning Then
                Return Ret
            End If
            FHEM_SendIsRunning = True

            Log_Write(Log_Const_Modul, "FHEM_SendURLToFHEM: start = " & DateTime.Now.ToString, FHEM_DEBUG)

            Dim Ausgabe_diff As Long = DateTime.Now.Ticks

            Dim ResultsVal As String = ""
            Dim FHEM_Sendstring As String = ""

            Dim myWebClient As New WebClient

            If FHEM_Benutzername <> "" Then
                Log_Write(Log_Const_Modul, "FHEM_Check_User: Benutzername = " & FHEM_Benutzername, FHEM_DEBUG)
                myWebClient.Credentials = New System.Net.NetworkCredential(FHEM_Benutzername, FHEM_Benutzerkennwort)
            End If
            If FHEM_IgnorWarning Then
                System.Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf Funktionen.AcceptAllCertifications
            End If

            If B_IsGET Then
                AddHandler myWebClient.DownloadStringCompleted, AddressOf FHEM_GET_SendURLToFHEM_DownloadStringCompleted
                FHEM_ServerGETResult = ""
            Else
                AddHandler myWebClient.DownloadStringCompleted, AddressOf FHEM_SET_SendURLToFHEM_DownloadStringCompleted
                FHEM_ServerSETResult = ""
            End If


            FHEM_Sendstring = S_FHEMURL.Replace("+", "%2B")
            Log_Write(Log_Const_Modul, "FHEM_SendURLToFHEM: S_FHEMURL = " & S_FHEMURL, FHEM_DEBUG)
            Log_Write(Log_Const_Modul, "FHEM_SendURLToFHEM: F_FHEMURL = " & FHEM_Sendstring, FHEM_DEBUG)

            Try
                If Not myWebClient.IsBusy Then
                    myWebClient.DownloadStringAsync(New Uri(FHEM_Sendstring))
                Else
                    Log_Write(Log_Const_FHEM, "FHEM_SendURLToFHEM: ERROR: FHEM Connect, IsBusy!", True)
                    FHEM_SendIsRunning = False

                    Return Ret
                End If
            Catch ex As Exception
                Log_Write(Log_Const_FHEM, "FHEM_SendURLToFHEM: ERROR: FHEM Connect, IsBusy! = " & ex.Message, True)
                FHEM_SendIsRunning = False

                Return Ret
            End Try

            If B_IsGET Then
                Do Until FHEM_ServerGETResult <> ""
                    Application.DoEvents()
                    If ((DateTime.Now.Ticks - Ausgabe_diff) \ 10000) >= 1000 Then
                        Exit Do
                    End If
                Loop
            Else
                Do Until FHEM_ServerSETResult <> ""
                    Application.DoEvents()
                    If ((DateTime.Now.Ticks - Ausgabe_diff) \ 10000) >= 1000 Then
                        Exit Do
                    End If
                Loop
            End If


            If B_IsGET Then
                Do Until FHEM_ServerGETResult <> ""
                    Threading.Thread.Sleep(100)
                    Application.DoEvents()
                    If ((DateTime.Now.Ticks - Ausgabe_diff) \ 10000) >= 5000 Then
                        Exit Do
                    End If
                Loop
            Else
                Do Until FHEM_ServerSETResult <> ""
                    Threading.Thread.Sleep(100)
                    Application.DoEvents()
                    If ((DateTime.Now.Ticks - Ausgabe_diff) \ 10000) >= 5000 Then
                        Exit Do
                    End If
                Loop
            End If

            If B_IsGET Then
                ResultsVal = FHEM_ServerGETResult
            Else
                ResultsVal = FHEM_ServerSETResult
            End If

            If ResultsVal = "" OrElse ResultsVal = "ERROR" Then
                Log_Write(Log_Const_FHEM, "FHEM_SendURLToFHEM: ERROR=" & FHEM_LastErrorMessage, True)
                Log_Write(Log_Const_FHEM, "FHEM_SendURLToFHEM: ERROR: FHEM Connect, reconnect in 60 seconds!", True)
                FHEM_IsConnected = False
                FHEM_LastConnectErrorDate = DateTime.Now

                Ret = "ERROR"
                myWebClient.CancelAsync()
            Else
                Ausgabe_diff = DateTime.Now.Ticks - Ausgabe_diff
                Log_Write(Log_Const_FHEM, Ausgabe_diff / 10000 & " - " & S_GUILog, True)

                FHEM_LastResponseTime = (Ausgabe_diff / 10000).ToString & " millisecond"

                If B_IsGET Then
                    Ret = ResultsVal
                Else
                    Ret = "OK"
                End If

                For Each Tmp As String In myWebClient.ResponseHeaders.ToString.Split(Chr(10))
                    If Tmp.IndexOf("csrf_") >= 0 Then
                        FHEM_fwcsrf = Tmp.Substring(Tmp.IndexOf("csrf_")).Trim
                        Exit For
                    End If
                Next
            End If

            myWebClient.Dispose()
            Log_Write(Log_Const_Modul, "FHEM_SendURLToFHEM: stop = " & DateTime.Now.ToString, FHEM_DEBUG)

            FHEM_SendIsRunning = False
        End If
        Return Ret
    End Function

    Public Shared Sub FHEM_SET_SendURLToFHEM_DownloadStringCompleted(ByVal sender As Object, ByVal e As System.Net.DownloadStringCompletedEventArgs)
        Try
            If e.Result = "" Then
                FHEM_ServerSETResult = "OK"
            Else
                FHEM_ServerSETResult = e.Result
            End If
            FHEM_LastErrorMessage = "none"
        Catch ex As Exception
            FHEM_LastErrorMessage = ex.InnerException.Message
            FHEM_ServerSETResult = "ERROR"
        End Try
    End Sub

    Public Shared Sub FHEM_GET_SendURLToFHEM_DownloadStringCompleted(ByVal sender As Object, ByVal e As System.Net.DownloadStringCompletedEventArgs)
        Try
            If e.Result = "" Then
                FHEM_ServerGETResult = "OK"
            Else
                FHEM_ServerGETResult = e.Result
            End If
            FHEM_LastErrorMessage = "none"
        Catch ex As Exception
            FHEM_LastErrorMessage = ex.InnerException.Message
            FHEM_ServerGETResult = "ERROR"
        End Try
    End Sub

    Public Shared Function FHEM_IsDeviceAvalible() As Boolean
        Dim Ret As Boolean = False

        For Each FHEM_ReadingName As String In FHEM_GET_SendToFHEM("list", "FHEM_IsDeviceAvalible").Split(vbLf)
            If Left(FHEM_ReadingName.Trim.ToUpper, 4) = "NAME" AndAlso Right(FHEM_ReadingName.Trim, FHEM_Devicename.Length) = FHEM_Devicename Then
                Ret = True
                Exit For
            End If
        Next

        Return Ret
    End Function
#End Region


#Region "Funktionen: Maus klicken"
    Public Shared Sub PerformMouseClick(ByVal LClick_RClick_DClick As String)
        If LClick_RClick_DClick = "RClick" Then
            mouse_event(&H8, 0, 0, 0, IntPtr.Zero)
            mouse_event(&H10, 0, 0, 0, IntPtr.Zero)
        ElseIf LClick_RClick_DClick = "LClick" Then
            mouse_event(&H2, 0, 0, 0, IntPtr.Zero)
            mouse_event(&H4, 0, 0, 0, IntPtr.Zero)
        ElseIf LClick_RClick_DClick = "DClick" Then
            mouse_event(&H2, 0, 0, 0, IntPtr.Zero)
            mouse_event(&H4, 0, 0, 0, IntPtr.Zero)

            mouse_event(&H2, 0, 0, 0, IntPtr.Zero)
            mouse_event(&H4, 0, 0, 0, IntPtr.Zero)
        ElseIf LClick_RClick_DClick = "move" Then
            mouse_event(&H1, 0, 1, 0, IntPtr.Zero)
            Threading.Thread.Sleep(40)
            mouse_event(&H1, 0, -1, 0, IntPtr.Zero)
        End If
    End Sub
#End Region

#Region "Funktionen: Display"
    Public Shared Function GetBrightness() As Integer
        Try
            Dim scope = New ManagementScope("root\WMI")
            Dim query = New SelectQuery("WmiMonitorBrightness")
            Dim searcher = New ManagementObjectSearcher(scope, query)
            Dim queryCollection As ManagementObjectCollection = searcher.Get

            Dim tmpBrightness As Byte = 0
            For Each m As ManagementObject In queryCollection
                tmpBrightness = CByte(m.GetPropertyValue("CurrentBrightness"))
                Exit For
            Next

            queryCollection.Dispose()
            searcher.Dispose()

            Return tmpBrightness

        Catch ex As Exception
            Return 200
        End Try
    End Function

    Public Shared Sub SetBrightness(ByVal targetBrightness As Byte)
        Try
            Dim scope As ManagementScope = New ManagementScope("root\WMI")
            Dim query As SelectQuery = New SelectQuery("WmiMonitorBrightnessMethods")

            Dim searcher = New ManagementObjectSearcher(scope, query)
            Dim queryCollection As ManagementObjectCollection = searcher.Get()

            For Each m As ManagementObject In queryCollection
                m.InvokeMethod("WmiSetBrightness", New Object() {UInteger.MaxValue, targetBrightness})
                Exit For
            Next

            queryCollection.Dispose()
            searcher.Dispose()
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Funktionen: Registry"
    Public Shared Function Registry_Write_Value_User(ByVal FuStrRegistryPath As String, ByVal FuStrRegistryValue As String, ByVal FuStrRegistryValueData As String) As String

        If FuStrRegistryPath = "" Then
            Return ""
        End If

        If WinControl_IsRunningAsService = False Then
            If WinControl_Service_IsInstalled Then
                Send_WinControl_Config_Write(FuStrRegistryValue & " " & FuStrRegistryValueData)
                Return ""
            End If
        End If

        If WinControl_IsRunningAsService Then
            Try
                Dim mainKey0 As RegistryKey
                Dim mainKey1 As RegistryKey
                Dim mainKey2 As RegistryKey

                mainKey0 = Registry.LocalMachine.OpenSubKey("Software", True)
                mainKey0.CreateSubKey("SyvaNix")
                mainKey0.Close()

                mainKey1 = Registry.LocalMachine.OpenSubKey("Software\SyvaNix", True)
                mainKey1.CreateSubKey("WinControl")
                mainKey1.Close()

                mainKey2 = Registry.LocalMachine.OpenSubKey(WinControl_Const_RegistryPath, True)
                mainKey2.Close()
            Catch ex As Exception
            End Try


            Try
                Dim mainKey3 As RegistryKey
                mainKey3 = Registry.LocalMachine.OpenSubKey(FuStrRegistryPath, True)

                mainKey3.SetValue(FuStrRegistryValue, FuStrRegistryValueData)
                mainKey3.Close()
            Catch ex As Exception
            End Try

            Return ""
        Else
            Try
                Dim mainKey0 As RegistryKey
                Dim mainKey1 As RegistryKey
                Dim mainKey2 As RegistryKey

                mainKey0 = Registry.CurrentUser.OpenSubKey("Software", True)
                mainKey0.CreateSubKey("SyvaNix")
                mainKey0.Close()

                mainKey1 = Registry.CurrentUser.OpenSubKey("Software\SyvaNix", True)
                mainKey1.CreateSubKey("WinControl")
                mainKey1.Close()

                mainKey2 = Registry.CurrentUser.OpenSubKey(WinControl_Const_RegistryPath, True)
                mainKey2.Close()
            Catch ex As Exception
            End Try

            Try
                Dim mainKey1 As RegistryKey
                mainKey1 = Registry.CurrentUser.OpenSubKey(FuStrRegistryPath, True)

                mainKey1.SetValue(FuStrRegistryValue, FuStrRegistryValueData)
                mainKey1.Close()
            Catch ex As Exception
            End Try

            Return ""
        End If
    End Function

    Public Shared Function Registry_Write_Value_User_GUI(ByVal FuStrRegistryPath As String, ByVal FuStrRegistryValue As String, ByVal FuStrRegistryValueData As String) As String

        If FuStrRegistryPath = "" Then
            Return ""
        End If

        Try
            Dim mainKey0 As RegistryKey
            Dim mainKey1 As RegistryKey
            Dim mainKey2 As RegistryKey

            mainKey0 = Registry.CurrentUser.OpenSubKey("Software", True)
            mainKey0.CreateSubKey("SyvaNix")
            mainKey0.Close()

            mainKey1 = Registry.CurrentUser.OpenSubKey("Software\SyvaNix", True)
            mainKey1.CreateSubKey("WinControl")
            mainKey1.Close()

            mainKey2 = Registry.CurrentUser.OpenSubKey(WinControl_Const_RegistryPath, True)
            mainKey2.Close()
        Catch ex As Exception
        End Try

        Try
            Dim mainKey3 As RegistryKey
            mainKey3 = Registry.CurrentUser.OpenSubKey(FuStrRegistryPath, True)

            mainKey3.SetValue(FuStrRegistryValue, FuStrRegistryValueData)
            mainKey3.Close()
        Catch ex As Exception
        End Try

        Return ""
    End Function

    Public Shared Function Registry_Write_Value(ByVal FuStrRegistryPath As String, ByVal FuStrRegistryValue As String, ByVal FuStrRegistryValueData As String) As String

        If FuStrRegistryPath = "" Then
            Return ""
        End If

        If WinControl_Service_IsInstalled And WinControl_IsRunningAsService = False Then
            Send_WinControl_Config_Write(FuStrRegistryValue & " " & FuStrRegistryValueData)
        Else
            Try
                Dim mainKey0 As RegistryKey
                Dim mainKey1 As RegistryKey
                Dim mainKey2 As RegistryKey

                mainKey0 = Registry.LocalMachine.OpenSubKey("Software", True)
                mainKey0.CreateSubKey("SyvaNix")
                mainKey0.Close()

                mainKey1 = Registry.LocalMachine.OpenSubKey("Software\SyvaNix", True)
                mainKey1.CreateSubKey("WinControl")
                mainKey1.Close()

                mainKey2 = Registry.LocalMachine.OpenSubKey(WinControl_Const_RegistryPath, True)
                mainKey2.Close()
            Catch ex As Exception
            End Try


            Try
                Dim mainKey3 As RegistryKey
                mainKey3 = Registry.LocalMachine.OpenSubKey(FuStrRegistryPath, True)

                mainKey3.SetValue(FuStrRegistryValue, FuStrRegistryValueData)
                mainKey3.Close()
            Catch ex As Exception
            End Try
        End If

        Return ""
    End Function

    Public Shared Function RegistryReadValue(ByVal FuStrRegistryPath As String, ByVal FuStrRegistryValue As String) As String
        Dim Ret As String = ""

        Try
            Dim mainKey1 As RegistryKey
            mainKey1 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Default).OpenSubKey(FuStrRegistryPath, False)

            Ret = mainKey1.GetValue(FuStrRegistryValue, "")
            mainKey1.Close()

            Return Ret
        Catch ex As Exception
            Return "cannot read the string"
        End Try
    End Function

    Public Shared Function RegistryReadValue_ClassesRoot(ByVal FuStrRegistryPath As String, ByVal FuStrRegistryValue As String, ByVal StrComuterName As String) As String
        Dim Ret As String = ""

        Try
            Dim mainKey1 As RegistryKey
            mainKey1 = RegistryKey.OpenRemoteBaseKey(RegistryHive.ClassesRoot, StrComuterName).OpenSubKey(FuStrRegistryPath, False)

            Ret = mainKey1.GetValue(FuStrRegistryValue, "")
            mainKey1.Close()

            mainKey1.Dispose()
            Return Ret
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Shared Function RegistryUserReadValue(ByVal FuStrRegistryPath As String, ByVal FuStrRegistryValue As String) As String
        Dim Ret As String = ""

        If Not WinControl_Service_IsInstalled Then
            Try
                Dim mainKey1 As RegistryKey
                mainKey1 = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Default).OpenSubKey(FuStrRegistryPath, False)

                Ret = mainKey1.GetValue(FuStrRegistryValue, "")
                mainKey1.Close()

                mainKey1.Dispose()
                Return Ret
            Catch ex As Exception
                Return "cannot read the string"
            End Try
        Else
            Try
                Dim mainKey1 As RegistryKey
                mainKey1 = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Default).OpenSubKey(FuStrRegistryPath, False)

                Ret = mainKey1.GetValue(FuStrRegistryValue, "")
                mainKey1.Close()

                mainKey1.Dispose()
                Return Ret
            Catch ex As Exception
                Return "cannot read the string"
            End Try
        End If
    End Function

    Public Shared Function RegistryUserReadValue_GUI(ByVal FuStrRegistryPath As String, ByVal FuStrRegistryValue As String) As String
        Dim Ret As String = ""

        Try
            Dim mainKey1 As RegistryKey
            mainKey1 = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Default).OpenSubKey(FuStrRegistryPath, False)

            Ret = mainKey1.GetValue(FuStrRegistryValue, "")
            mainKey1.Close()

            mainKey1.Dispose()
            Return Ret
        Catch ex As Exception
            Return "cannot read the string"
        End Try
    End Function

    Public Shared Function RegistryReadValue_Users(ByVal FuStrRegistryPath As String, ByVal FuStrRegistryValue As String) As String
        Dim Ret As String = ""

        Try
            Dim mainKey1 As RegistryKey
            mainKey1 = RegistryKey.OpenBaseKey(RegistryHive.Users, RegistryView.Default).OpenSubKey(FuStrRegistryPath, False)

            Ret = mainKey1.GetValue(FuStrRegistryValue, "")
            mainKey1.Close()

            mainKey1.Dispose()
            Return Ret
        Catch ex As Exception
            Return "cannot read the string"
        End Try
    End Function


    Public Shared Function RegistryUsersWriteValue(ByVal FuStrRegistryPath As String, ByVal FuStrRegistryValue As String, ByVal FuStrRegistryValueData As String) As String

        If FuStrRegistryPath = "" Then
            Return ""
        End If

        Try
            Dim mainKey0 As RegistryKey
            Dim mainKey1 As RegistryKey
            Dim mainKey2 As RegistryKey

            mainKey0 = Registry.Users.OpenSubKey("Software", True)
            mainKey0.CreateSubKey("SyvaNix")
            mainKey0.Close()

            mainKey1 = Registry.Users.OpenSubKey("Software\SyvaNix", True)
            mainKey1.CreateSubKey("WinControl")
            mainKey1.Close()

            mainKey2 = Registry.Users.OpenSubKey(WinControl_Const_RegistryPath, True)
            mainKey2.Close()
        Catch ex As Exception
        End Try

        Try
            Dim key As Microsoft.Win32.RegistryKey
            key = Microsoft.Win32.Registry.Users.OpenSubKey(FuStrRegistryPath, True)
            key.SetValue(FuStrRegistryValue, FuStrRegistryValueData)
            key.Close()

        Catch ex As Exception
        End Try

        Return ""
    End Function
#End Region

    Public Shared Function Process_Start(ByVal Process_Filename As String, ByVal Process_Args As String, ByVal Process_WindowStyle As ProcessWindowStyle) As Boolean
        Log_Write(Log_Const_Modul, "Process_Start Filename    = " & Process_Filename, FHEM_DEBUG)
        Log_Write(Log_Const_Modul, "Process_Start Arguments   = " & Process_Args, FHEM_DEBUG)
        Log_Write(Log_Const_Modul, "Process_Start WindowStyle = " & Process_WindowStyle.ToString, FHEM_DEBUG)

        Dim ret As Boolean

        Dim oProcessStartInfo As New System.Diagnostics.ProcessStartInfo
        oProcessStartInfo.FileName = Process_Filename
        oProcessStartInfo.Arguments = Process_Args
        oProcessStartInfo.WindowStyle = Process_WindowStyle

        Try
            Process.Start(oProcessStartInfo)
            Log_Write(Log_Const_Modul, "Process_Start Start = success", True)
            ret = True
        Catch ex As Exception
            ret = False
            Log_Write(Log_Const_Modul, "Process_Start Start = ERROR = " & ex.Message, True)
        End Try

        Return ret
    End Function


    Public Shared Function ReplaceMoreString(ByVal GetString As String, ByVal NewString As String, ByVal OldString As String) As String
        If OldString = "" Then
            Return GetString
        End If

        Dim fnd As Integer
        ' Hilfsstring für die Rückgabe
        Dim sReturn As String = ""

        ReplaceMoreString = GetString

        ' String in Großbuchstaben wandeln für die Suche bei der sich
        ' die Reihenfolge nicht ändert
        Dim sHelp As String = UCase(GetString)
        Do
            ' Je nach Konstellation kann es sein dass der String
            ' mehrmals vorkommt. Die Suche gibt ausgehend von
            ' hinten den ersten Treffer zurück.
            fnd = sHelp.LastIndexOf(UCase(OldString))

            ' Wenn nichts gefunden, abbrechen
            If fnd = -1 Then Exit Do

            ' Wenn am Anfang
            If fnd = 0 Then
                ReplaceMoreString = NewString + ReplaceMoreString.Substring(Len(OldString), Len(ReplaceMoreString) - Len(OldString))
            Else
                ' String vor dem gefundenen Ausdruck aufbauen
                sReturn = (ReplaceMoreString.Substring(0, fnd)) + NewString
                ' Überprüfen ob gefundene Zeichenfolge am Ende steht.
                If Len(ReplaceMoreString) - fnd - Len(OldString) Then
                    ' Aufbau des vollständigen Strings
                    ReplaceMoreString = sReturn + ReplaceMoreString.Substring(fnd + Len(OldString), Len(ReplaceMoreString) - fnd - Len(OldString))
                Else
                    ' Gefundene Zeichenfolge steht am Ende
                    ReplaceMoreString = sReturn
                End If
            End If

            sHelp = ReplaceMoreString
        Loop While Not fnd = -1
    End Function

    Public Shared Function Daten_Verschlüsseln(ByVal plainText As String, Optional ByVal ComputeHash As String = "4656565232") As String
        Dim keyArray() As Byte = Encoding.ASCII.GetBytes("KEY_PLACEHOLDER_24_BYTES")
        Dim initVecArray() As Byte = Encoding.ASCII.GetBytes("IV_PLACE")
        Dim cipherTextBytes() As Byte = Nothing
        Dim tripleDesCryptoServiceProvider As TripleDESCryptoServiceProvider = Nothing
        Dim encrypt As ICryptoTransform = Nothing
        Dim memoryStream As MemoryStream = Nothing
        Dim cryptoStream As CryptoStream = Nothing
        Dim inputTextBytes() As Byte = Nothing
        Dim cipherTextString As String = Nothing

        If ComputeHash <> "4656565232" Then
            Select Case ComputeHash.Length
                Case 16, 24
                    ' 'Your key is correct size, no adjustment necessary.
                Case Is < 16
                    'Key needs to be 16 bytes
                    Do Until ComputeHash.Length = 16
                        ComputeHash = ComputeHash & "1"
                    Loop
                Case Is < 24
                    'Key needs to be 24 bytes
                    Do Until ComputeHash.Length = 24
                        ComputeHash = ComputeHash & "1"
                    Loop
                Case Else
                    'Too many bytes - truncate
                    ComputeHash = ComputeHash.Substring(0, 24)
            End Select

            keyArray = System.Text.Encoding.Default.GetBytes(ComputeHash)
        End If

        inputTextBytes = New UTF8Encoding().GetBytes(plainText)

        tripleDesCryptoServiceProvider = New TripleDESCryptoServiceProvider()
        encrypt = tripleDesCryptoServiceProvider.CreateEncryptor(keyArray, initVecArray)

        memoryStream = New MemoryStream()
        cryptoStream = New CryptoStream(memoryStream, encrypt, CryptoStreamMode.Write)

        cryptoStream.Write(inputTextBytes, 0, inputTextBytes.Length)
        cryptoStream.FlushFinalBlock()

        memoryStream.Position = 0
        ReDim cipherTextBytes(CInt(memoryStream.Length() - 1))
        memoryStream.Read(cipherTextBytes, 0, cipherTextBytes.Length)

        cryptoStream.Close()
        cipherTextString = Convert.ToBase64String(cipherTextBytes)


        Return cipherTextString
    End Function

    Public Shared Function Daten_Entschlüsseln(ByVal Text_Daten As String, Optional ByVal ComputeHash As String = "4656565232") As String
        If Text_Daten = "" Then
            Return ""
        End If

        Dim keyArray() As Byte = Encoding.ASCII.GetBytes("KEY_PLACEHOLDER_24_BYTES")
        Dim initVecArray() As Byte = Encoding.ASCII.GetBytes("IV_PLACE")
        Dim cipherTextBytes() As Byte = Nothing
        Dim tripleDesCryptoServiceProvider As TripleDESCryptoServiceProvider = Nothing
        Dim decrypt As ICryptoTransform = Nothing
        Dim memoryStream As MemoryStream = Nothing
        Dim cryptoStream As CryptoStream = Nothing
        Dim inputTextBytes() As Byte = Nothing

        If ComputeHash <> "4656565232" Then
            Select Case ComputeHash.Length
                Case 16, 24
                    ' 'Your key is correct size, no adjustment necessary.
                Case Is < 16
                    'Key needs to be 16 bytes
                    Do Until ComputeHash.Length = 16
                        ComputeHash = ComputeHash & "1"
                    Loop
                Case Is < 24
                    'Key needs to be 24 bytes
                    Do Until ComputeHash.Length = 24
                        ComputeHash = ComputeHash & "1"
                    Loop
                Case Else
                    'Too many bytes - truncate
                    ComputeHash = ComputeHash.Substring(0, 24)
            End Select

            keyArray = System.Text.Encoding.Default.GetBytes(ComputeHash)
        End If

        inputTextBytes = Convert.FromBase64String(Text_Daten)
        Dim decryptedTextString As String = Nothing

        tripleDesCryptoServiceProvider = New TripleDESCryptoServiceProvider()
        decrypt = tripleDesCryptoServiceProvider.CreateDecryptor(keyArray, initVecArray)

        memoryStream = New MemoryStream()
        cryptoStream = New CryptoStream(memoryStream, decrypt, CryptoStreamMode.Write)
        cryptoStream.Write(inputTextBytes, 0, inputTextBytes.Length)
        cryptoStream.FlushFinalBlock()

        memoryStream.Position = 0
        ReDim cipherTextBytes(CInt(memoryStream.Length() - 1))
        memoryStream.Read(cipherTextBytes, 0, cipherTextBytes.Length)

        cryptoStream.Close()
        decryptedTextString = New UTF8Encoding().GetString(cipherTextBytes)

        Return decryptedTextString
    End Function

    Public Shared Sub Get45or451FromRegistry()
        Using ndpKey As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full\")
            If (ndpKey IsNot Nothing AndAlso ndpKey.GetValue("Release") IsNot Nothing) Then
                Log_Write(Log_Const_Config, "MS .Net       " & CheckFor45DotVersion(CInt(ndpKey.GetValue("Release"))), True)
            Else
                Log_Write(Log_Const_Config, "MS .Net       ERROR Version 4.5 or later is NOT detected.", True)
                MsgBox("Es wurde keine Microsoft .NET Framework 4.5 oder neuer gefunden! Bitte aktualisieren Dein System, um einen reibungslosen Betrieb von WinConnect zu gewährleisten!" & vbNewLine & vbNewLine & "Downloadlink:" & vbNewLine & "https://www.microsoft.com/de-de/download/details.aspx?id=53344")
            End If
        End Using
    End Sub

    Public Shared Function CheckFor45DotVersion(ByVal releaseKey As Integer) As String

        If (releaseKey >= 393295) Then Return "4.6 or later"
        If ((releaseKey >= 379893)) Then Return "4.5.2 or later"
        If ((releaseKey >= 378675)) Then Return "4.5.1 or later"
        If ((releaseKey >= 378389)) Then Return "4.5 or later"
        Return "No 4.5 or later version detected"

    End Function

    Public Shared Function Message_Translate(ByVal Message_Text As String, ByVal Message_Type As String) As String
        Log_Write(Log_Const_Modul, "Message_Translate Message_text = " & Message_Text, FHEM_DEBUG)
        Log_Write(Log_Const_Modul, "Message_Translate Message_Type = " & Message_Type, FHEM_DEBUG)

        Dim PreparsedCommand As String = ReplaceMoreString(Message_Text, " ", "%20")
        PreparsedCommand = ReplaceMoreString(PreparsedCommand, "ü", "Ã¼")
        PreparsedCommand = ReplaceMoreString(PreparsedCommand, "ö", "Ã¶")
        PreparsedCommand = ReplaceMoreString(PreparsedCommand, "ä", "Ã¤")
        PreparsedCommand = ReplaceMoreString(PreparsedCommand, "ß", "ÃŸ")
        PreparsedCommand = ReplaceMoreString(PreparsedCommand, "Ö", "Ã–")
        PreparsedCommand = ReplaceMoreString(PreparsedCommand, "Ä", "Ã„")
        PreparsedCommand = ReplaceMoreString(PreparsedCommand, "Ü", "ÃŒ")

        PreparsedCommand = PreparsedCommand.Substring(PreparsedCommand.IndexOf(" ") + Message_Type.Length + 2).Trim
        Log_Write(Log_Const_Modul, "Message_Translate Result = " & PreparsedCommand, FHEM_DEBUG)

        Return PreparsedCommand
    End Function

    Public Shared Function isValidString(ByVal txt As String, ByVal validChars As String) As Boolean
        For i = 0 To txt.Length - 1
            If Not validChars.Contains(txt(i)) Then
                Return False
            End If
        Next
        Return True
    End Function

    Public Shared Function Get_FHEM_ReadingName(ByVal strRawValue As String) As String
        If strRawValue = "" Then
            Return ""
        End If

        Dim strReadingAllowdChar As String = "abcdefghijklmnopqrstuvwxyz1234567890_"

        Dim strReadingName As String = ""

        ' Ersetzen ungültiger Zeichen // Illegal Char
        For Each c As Char In strRawValue
            If strReadingAllowdChar.IndexOf(c.ToString.ToLower) >= 0 Then
                strReadingName = strReadingName & c
            ElseIf Not strReadingName = "" Then
                strReadingName = strReadingName & "_"
            End If
        Next

        Return strReadingName
    End Function

    Public Shared Function WMI_Get_Value(ByVal WMI_Namespace As String, ByVal WMI_Value As String, ByVal WMI_Query As String) As String
        Dim Ret As String = "no value was found"

        Try
            ' for a complete list of WMI namespaces, classes, etc, see the following URL:
            ' http://msdn.microsoft.com/library/default.asp?url=/library/en-us/wmisdk/wmi/wmi_reference.asp

            Dim searcher As New ManagementObjectSearcher( _
              WMI_Namespace, "SELECT " & WMI_Value & " FROM " & WMI_Query)
            For Each queryObj As ManagementObject In searcher.Get()
                Return queryObj(WMI_Value)
            Next
            searcher.Dispose()
        Catch err As ManagementException
            Ret = "An error occurred while querying for WMI data: " & err.Message
        End Try

        Return "ERROR=" & Ret
    End Function

End Class
