' Stand-in for GetCoreTempInfoNET: reads this machine's CPU from Linux (/proc/cpuinfo) and its
' temperatures from /sys/class/thermal where Linux offers them, instead of the Core Temp program.
Imports System.IO

Public Class CoreTempInfo
    Private _Name As String = ""
    Private _CPUCount As UInteger
    Private _CoreCount As UInteger
    Private _Speed As Single
    Private _Temps As New List(Of Single)

    ''' <summary>Reads the data; False where this machine offers none.</summary>
    Public Function GetData() As Boolean
        If Not File.Exists("/proc/cpuinfo") Then Return False
        Dim physicalIds As New HashSet(Of String)
        For Each Line As String In File.ReadAllLines("/proc/cpuinfo")
            Dim Pos As Integer = Line.IndexOf(":")
            If Pos < 0 Then Continue For
            Dim Key As String = Line.Substring(0, Pos).Trim
            Dim Value As String = Line.Substring(Pos + 1).Trim
            Select Case Key
                Case "model name" : _Name = Value
                Case "cpu MHz" : _Speed = Single.Parse(Value, Globalization.CultureInfo.InvariantCulture)
                Case "cpu cores" : _CoreCount = UInteger.Parse(Value)
                Case "physical id" : physicalIds.Add(Value)
            End Select
        Next
        _CPUCount = CUInt(Math.Max(1, physicalIds.Count))
        If _CoreCount = 0 Then _CoreCount = CUInt(Environment.ProcessorCount)
        _Temps.Clear()
        If Directory.Exists("/sys/class/thermal") Then
            For Each Zone As String In Directory.GetDirectories("/sys/class/thermal", "thermal_zone*")
                If File.Exists(Path.Combine(Zone, "temp")) Then _Temps.Add(CSng(File.ReadAllText(Path.Combine(Zone, "temp")).Trim) / 1000)
            Next
        End If
        Return _Name <> ""
    End Function

    Public Function GetCPUName() As String
        Return _Name
    End Function

    Public Function GetCPUCount() As UInteger
        Return _CPUCount
    End Function

    Public Function GetCoreCount() As UInteger
        Return _CoreCount
    End Function

    Public Function GetCPUSpeed() As Single
        Return _Speed
    End Function

    ''' <summary>Linux does not tell the bus speed; the multiplier is given against 100 MHz.</summary>
    Public Function GetFSBSpeed() As Single
        Return 100
    End Function

    Public Function GetMultiplier() As Single
        Return _Speed / 100
    End Function

    Public Function IsFahrenheit() As Boolean
        Return False
    End Function

    ''' <summary>The temperature of core Index, 0 where Linux offers none.</summary>
    Public Function GetTemp(ByVal Index As Integer) As Single
        If _Temps.Count = 0 Then Return 0
        Return _Temps(Math.Min(Index, _Temps.Count - 1))
    End Function
End Class
