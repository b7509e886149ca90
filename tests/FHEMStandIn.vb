Imports System.Net

''' <summary>
''' The FHEM stand-in (stubs/FHEM) as a process on a free port of 127.0.0.1, and the program's FHEM
''' settings pointed at it, as a new start of the program would have them.
''' </summary>
Public Class FHEMStandIn
    Implements IDisposable

    Public Shared ReadOnly Stubs As String = IO.Path.GetFullPath(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(FHEMStandIn).Assembly.Location), "..", "..", "..", "..", "stubs", "bin"))
    Public ReadOnly Port As Integer
    Private ReadOnly Server As Process
    Private ReadOnly Login As NetworkCredential

    Public Sub New(Optional ByVal User As String = "", Optional ByVal Password As String = "", Optional ByVal Folder As String = "")
        Port = UI.FreePort()
        If User <> "" Then Login = New NetworkCredential(User, Password)

        Dim Arguments As String = """" & IO.Path.Combine(Stubs, "FHEM.exe") & """ " & Port & " WinConnect.PC"
        If Folder <> "" OrElse User <> "" Then Arguments &= " """ & If(Folder = "", ".", Folder) & """"
        If User <> "" Then Arguments &= " " & User & " " & Password
        Server = Process.Start(New ProcessStartInfo("mono", Arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Server.StandardOutput.ReadLine()
        ' What the stand-in prints is read on, so that it never waits on a full pipe.
        Dim Reader As New Threading.Thread(Sub()
                                               Do While Server.StandardOutput.ReadLine() IsNot Nothing
                                               Loop
                                           End Sub) With {.IsBackground = True}
        Reader.Start()

        Funktionen.FHEM_IPAdresse = "127.0.0.1"
        Funktionen.FHEM_Port = Port.ToString
        Funktionen.FHEM_URL = "fhem"
        Funktionen.FHEM_Devicename = "WinConnect.PC"
        Funktionen.FHEM_ServerURL = ""
        Funktionen.FHEM_IsConnected = False
        Funktionen.FHEM_LastConnectErrorDate = Date.Now.AddDays(-1)
        Funktionen.FHEM_SendIsRunning = False
        Funktionen.FHEM_ConnectCheckISRunning = False
        Funktionen.FHEM_Timer_IsRunning = False
        Funktionen.FHEM_SET_Arraylist.Clear()
        Funktionen.FHEM_Benutzername = ""
        Funktionen.FHEM_Benutzerkennwort = ""
        Funktionen.WinControl_IsCloseing = False
        Funktionen.Audio_Reading_DeviceName = ""
        Funktionen.Audio_Reading_Volume = ""
        Funktionen.Audio_Reading_Mute = ""
        Funktionen.Microphone_Reading_DeviceName = ""
        Funktionen.UserAktiv_Benutzer_Aktiv = ""
        Funktionen.FileChange_LastDate = Date.MinValue
        Funktionen.FileChange_FullName = ""
        Funktionen.FileChange_Name = ""
        Funktionen.Check_DriveInfo_Firststart = True
        Funktionen.DriveInfoChange_LastDate = Date.MinValue
        Funktionen.DriveInfoChange_SendInfo.Clear()
        Funktionen.CoreTemp_LastCheck = Date.MinValue
        Funktionen.CoreTemp_State = ""
        Funktionen.CoreTemp_name = ""
    End Sub

    ''' <summary>Sends an FHEM command as the web interface takes it and returns the answer.</summary>
    Public Function Command(ByVal Text As String) As String
        Using Client As New WebClient With {.Credentials = Login}
            Client.DownloadString("http://127.0.0.1:" & Port & "/fhem")
            Dim Token As String = Client.ResponseHeaders("X-FHEM-csrfToken")
            Return Client.DownloadString("http://127.0.0.1:" & Port & "/fhem?cmd=" & Uri.EscapeDataString(Text) & "&fwcsrf=" & Token & "&XHR=1")
        End Using
    End Function

    ''' <summary>The value of a reading of the device, Nothing if it has none.</summary>
    Public Function Reading(ByVal Name As String) As String
        For Each Line As String In Command("list WinConnect.PC").Split(ControlChars.Lf)
            Dim Words As String() = Line.Trim.Split(New String() {"   "}, 3, StringSplitOptions.None)
            If Words.Length = 3 AndAlso Words(1) = Name Then Return Words(2)
        Next
        Return Nothing
    End Function

    ''' <summary>Whether the program is connected, has sent what it queued and has set the device on.</summary>
    Public Function Ready() As Boolean
        Return Funktionen.WinControl_Server_IsStarted AndAlso Funktionen.FHEM_IsConnected AndAlso Funktionen.FHEM_SET_Arraylist.Count = 0 AndAlso Reading("state") = "on"
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        UI.Stop(Server)
        Server.Dispose()
    End Sub

End Class
