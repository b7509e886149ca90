' Stand-in for the machine values that Windows keeps under HKEY_LOCAL_MACHINE: writes the OS, CPU,
' BIOS and .NET release values that the program reads into Mono's registry, taken from this
' machine where Linux has them (/etc/os-release, the kernel, /proc/cpuinfo, /sys/class/dmi/id),
' one service entry, and the user's entries under HKEY_USERS.
Imports System.IO
Imports Microsoft.Win32

Module RegistrySeed

    Sub Main(ByVal Args As String())
        Dim Os As Dictionary(Of String, String) = KeyValues("/etc/os-release", "="c)
        Using Key As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
            Dim Kernel As String() = Environment.OSVersion.Version.ToString.Split("."c)
            Key.SetValue("ProductName", If(Os.ContainsKey("PRETTY_NAME"), Os("PRETTY_NAME"), Environment.OSVersion.VersionString))
            Key.SetValue("InstallationType", "Client")
            Key.SetValue("InstallDate", CLng((File.GetCreationTimeUtc("/etc/hostname") - New Date(1970, 1, 1)).TotalSeconds).ToString)
            Key.SetValue("CurrentMajorVersionNumber", Kernel(0))
            Key.SetValue("CurrentMinorVersionNumber", Kernel(1))
            Key.SetValue("CurrentBuild", Kernel(2))
            Key.SetValue("UBR", "0")
            Key.SetValue("ReleaseId", If(Os.ContainsKey("VERSION_ID"), Os("VERSION_ID"), ""))
        End Using

        Dim Cpu As Integer = -1
        For Each Line As String In File.ReadAllLines("/proc/cpuinfo")
            Dim Pair As String() = Line.Split({":"c}, 2)
            If Pair.Length < 2 Then Continue For
            Select Case Pair(0).Trim
                Case "processor" : Cpu = CInt(Pair(1))
                Case "model name", "cpu MHz"
                    Using Key As RegistryKey = Registry.LocalMachine.CreateSubKey("HARDWARE\DESCRIPTION\System\CentralProcessor\" & Cpu)
                        If Pair(0).Trim = "model name" Then
                            Key.SetValue("ProcessorNameString", Pair(1).Trim)
                        Else
                            Key.SetValue("~MHz", CInt(Val(Pair(1))).ToString)
                        End If
                    End Using
            End Select
        Next

        Using Key As RegistryKey = Registry.LocalMachine.CreateSubKey("HARDWARE\DESCRIPTION\System\BIOS")
            For Each Value In {"BIOSVendor:bios_vendor", "BIOSVersion:bios_version", "BIOSReleaseDate:bios_date",
                               "BaseBoardManufacturer:board_vendor", "BaseBoardProduct:board_name", "BaseBoardVersion:board_version"}
                Dim File As String = "/sys/class/dmi/id/" & Value.Split(":"c)(1)
                Key.SetValue(Value.Split(":"c)(0), If(IO.File.Exists(File), IO.File.ReadAllText(File).Trim, "unknown"))
            Next
        End Using

        ' 528040 is the release number of .NET Framework 4.8, the framework the program is built for.
        Using Key As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full")
            Key.SetValue("Release", 528040)
        End Using
        ' A service as Windows registers it, for the service stand-in: the FHEM stand-in's program.
        Using Key As RegistryKey = Registry.LocalMachine.CreateSubKey("SYSTEM\CurrentControlSet\Services\FHEM")
            Key.SetValue("DisplayName", "FHEM")
            Key.SetValue("ImagePath", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FHEM.exe") & """")
        End Using
        ' The user as Windows keeps them under HKEY_USERS (the key of the user's SID is HKCU there):
        ' the user's name, and the program's port where the user has set one (the argument sets it).
        Using User As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\SyvaNix\WinControl")
            If Args.Length > 0 Then User.SetValue("Server_ConnectPort", Args(0))
            Dim Sid As String = "S-1-5-21-1000-1000-1000-" & (1000 + Environment.UserName.Length).ToString
            Using Key As RegistryKey = Registry.Users.CreateSubKey(Sid & "\Volatile Environment")
                Key.SetValue("USERNAME", Environment.UserName)
            End Using
            Using Key As RegistryKey = Registry.Users.CreateSubKey(Sid & "\Software\SyvaNix\WinControl")
                If User.GetValue("Server_ConnectPort") IsNot Nothing Then Key.SetValue("Server_ConnectPort", User.GetValue("Server_ConnectPort"))
            End Using
        End Using
        Console.WriteLine("HKLM values seeded")
    End Sub

    Private Function KeyValues(ByVal Path As String, ByVal Separator As Char) As Dictionary(Of String, String)
        Dim Result As New Dictionary(Of String, String)
        If File.Exists(Path) Then
            For Each Line As String In File.ReadAllLines(Path)
                Dim Pair As String() = Line.Split({Separator}, 2)
                If Pair.Length = 2 Then Result(Pair(0).Trim) = Pair(1).Trim.Trim(""""c)
            Next
        End If
        Return Result
    End Function

End Module
