' Stand-in for Windows' service controller: the services are the keys that Windows keeps under
' HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services (here Mono's registry); a service runs
' while a process runs its ImagePath's program (a command line in /proc names it).
Imports Microsoft.Win32

Public Enum ServiceControllerStatus
    Stopped = 1
    Running = 4
End Enum

Public Class ServiceController
    Private ReadOnly ServiceName As String
    Private ReadOnly MachineName As String

    Public Sub New(ByVal Name As String, ByVal MachineName As String)
        ServiceName = Name
        Me.MachineName = MachineName
    End Sub

    ''' <summary>Running while a process of the service's program runs; throws for a service that is not installed.</summary>
    Public ReadOnly Property Status As ServiceControllerStatus
        Get
            Using Key As RegistryKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\" & ServiceName)
                If Key Is Nothing Then Throw New InvalidOperationException("Service " & ServiceName & " was not found on computer '" & MachineName & "'.")
                Dim ImagePath As String = CStr(Key.GetValue("ImagePath", "")).Trim
                ImagePath = If(ImagePath.StartsWith(""""), ImagePath.Split(""""c)(1), ImagePath.Split(" "c)(0))
                Dim Program As String = IO.Path.GetFileNameWithoutExtension(ImagePath.Replace("\", "/"))
                Return If(Program <> "" AndAlso IsRunning(Program), ServiceControllerStatus.Running, ServiceControllerStatus.Stopped)
            End Using
        End Get
    End Property

    Private Shared Function IsRunning(ByVal Program As String) As Boolean
        For Each Folder As String In IO.Directory.GetDirectories("/proc")
            Try
                For Each Argument As String In IO.File.ReadAllText(Folder & "/cmdline").Split(ChrW(0))
                    If String.Equals(IO.Path.GetFileNameWithoutExtension(Argument), Program, StringComparison.OrdinalIgnoreCase) Then Return True
                Next
            Catch ex As Exception
                ' not a process, or it has ended
            End Try
        Next
        Return False
    End Function
End Class
