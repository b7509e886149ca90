' Stand-in for WMI: a small repository of namespaces, classes and instances (WMI.txt beside this
' assembly, and this machine's OS and processes), answering the WQL that the program sends:
' SELECT <properties> FROM <class> [WHERE <property>='<value>' AND ...], with \\ and \' escaped.
Imports System.Text.RegularExpressions

Public Class ManagementException
    Inherits Exception

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
End Class

Public Class ManagementScope
    Friend ReadOnly Path As String

    Public Sub New(ByVal Path As String)
        Me.Path = Path
    End Sub
End Class

Public Class ManagementPath
    Friend ReadOnly ClassName As String

    ''' <summary>
    ''' The whole path is kept as the class name, unparsed, whereas System.Management's
    ''' ManagementPath splits server, namespace and class out of it.
    ''' </summary>
    Public Sub New(ByVal Path As String)
        ClassName = Path
    End Sub
End Class

Public Class ObjectGetOptions
End Class

Public Class ObjectQuery
    Friend ReadOnly QueryString As String

    Public Sub New(ByVal Query As String)
        QueryString = Query
    End Sub
End Class

Public Class WqlObjectQuery
    Inherits ObjectQuery

    Public Sub New(ByVal Query As String)
        MyBase.New(Query)
    End Sub
End Class

Public Class SelectQuery
    Inherits ObjectQuery

    Public Sub New(ByVal ClassName As String)
        MyBase.New("SELECT * FROM " & ClassName)
    End Sub
End Class

Public Class PropertyData
    Public ReadOnly Property Name As String
    Public ReadOnly Property Value As Object

    Friend Sub New(ByVal Name As String, ByVal Value As Object)
        Me.Name = Name
        Me.Value = Value
    End Sub
End Class

Public Class PropertyDataCollection
    Inherits List(Of PropertyData)
End Class

Public Class ManagementObjectCollection
    Inherits List(Of ManagementObject)
    Implements IDisposable

    ''' <summary>
    ''' Dispose does nothing in this stub, whereas System.Management's collection releases the WMI
    ''' objects it holds.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class ManagementObject
    Implements IDisposable

    Friend Namespace_ As String
    Friend ClassName As String
    Friend Values As Dictionary(Of String, String)
    Private ReadOnly Selected As String()

    Friend Sub New(ByVal Namespace_ As String, ByVal ClassName As String, ByVal Values As Dictionary(Of String, String), ByVal Selected As String())
        Me.Namespace_ = Namespace_
        Me.ClassName = ClassName
        Me.Values = Values
        Me.Selected = Selected
    End Sub

    ''' <summary>The properties that the query selected, in the order of the instance.</summary>
    Public ReadOnly Property Properties As PropertyDataCollection
        Get
            Dim Result As New PropertyDataCollection
            For Each Pair In Values
                If Selected Is Nothing OrElse Selected.Contains(Pair.Key, StringComparer.OrdinalIgnoreCase) Then Result.Add(New PropertyData(Pair.Key, Pair.Value))
            Next
            Return Result
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal PropertyName As String) As Object
        Get
            Return GetPropertyValue(PropertyName)
        End Get
    End Property

    Public Function GetPropertyValue(ByVal PropertyName As String) As Object
        Dim Found = Properties.FirstOrDefault(Function(P) String.Equals(P.Name, PropertyName, StringComparison.OrdinalIgnoreCase))
        If Found Is Nothing Then Throw New ManagementException("Not found")
        Return Found.Value
    End Function

    ''' <summary>WmiSetBrightness(Timeout, Brightness) sets the brightness of the monitors of the namespace.</summary>
    Public Function InvokeMethod(ByVal MethodName As String, ByVal Args As Object()) As Object
        ' Only WmiSetBrightness on WmiMonitorBrightnessMethods is known here. It writes Args(1)
        ' into every WmiMonitorBrightness instance of the namespace and returns 0.
        ' System.Management's InvokeMethod calls whatever method the WMI class defines.
        If MethodName <> "WmiSetBrightness" OrElse ClassName <> "WmiMonitorBrightnessMethods" Then Throw New ManagementException("Method not found")
        For Each Monitor In Repository.Instances(Namespace_, "WmiMonitorBrightness")
            Monitor("CurrentBrightness") = CInt(Args(1)).ToString
        Next
        Return 0
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class ManagementClass
    Inherits ManagementObject

    ''' <summary>
    ''' The options argument is ignored in this stub.
    ''' </summary>
    Public Sub New(ByVal Scope As ManagementScope, ByVal Path As ManagementPath, ByVal Options As ObjectGetOptions)
        MyBase.New(Scope.Path, Path.ClassName, New Dictionary(Of String, String), Nothing)
    End Sub

    Friend Sub New(ByVal Namespace_ As String, ByVal ClassName As String)
        MyBase.New(Namespace_, ClassName, New Dictionary(Of String, String), Nothing)
    End Sub

    ''' <summary>The instances; those of __namespace are the namespaces right below this one.</summary>
    Public Function GetInstances() As ManagementObjectCollection
        Return Repository.Query(Namespace_, "SELECT * FROM " & ClassName)
    End Function

    ''' <summary>The class's path, as \\computer\namespace:class.</summary>
    Public Overrides Function ToString() As String
        Return "\\" & Environment.MachineName & "\" & Namespace_ & ":" & ClassName
    End Function
End Class

Public Class ManagementObjectSearcher
    Implements IDisposable

    Private ReadOnly Scope As String
    Private ReadOnly QueryString As String

    Public Sub New(ByVal Scope As ManagementScope, ByVal Query As ObjectQuery)
        Me.Scope = Scope.Path
        QueryString = Query.QueryString
    End Sub

    Public Sub New(ByVal Scope As String, ByVal Query As String)
        Me.Scope = Scope
        QueryString = Query
    End Sub

    Public Function [Get]() As ManagementObjectCollection
        Return Repository.Query(Scope, QueryString)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Friend Module Repository
    Private ReadOnly Namespaces As New List(Of String)
    Private ReadOnly Classes As New Dictionary(Of String, List(Of Dictionary(Of String, String)))(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Failures As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Select_ As New Regex("^\s*SELECT\s+(?<p>\*|\w+(\s*,\s*\w+)*)\s+FROM\s+(?<c>\w+)(\s+WHERE\s+(?<w>.+?))?\s*$", RegexOptions.IgnoreCase)
    Private ReadOnly Condition As New Regex("^(?<n>\w+)\s*=\s*'(?<v>(\\.|[^'\\])*)'(\s+AND\s+|$)", RegexOptions.IgnoreCase)

    Sub New()
        For Each Line As String In IO.File.ReadAllLines(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Repository).Assembly.Location), "WMI.txt"))
            If Line.Trim = "" OrElse Line.StartsWith("#") Then Continue For
            Dim Parts As String() = Line.Split({" "c}, 2)
            If Parts.Length = 2 AndAlso Parts(1).StartsWith("!") Then
                Failures(Parts(0)) = Parts(1).Substring(1)
                Parts = {Parts(0)}
            End If
            If Not Parts(0).Contains(":") Then
                Namespaces.Add(Parts(0))
                Continue For
            End If
            If Not Classes.ContainsKey(Parts(0)) Then Classes(Parts(0)) = New List(Of Dictionary(Of String, String))
            If Parts.Length = 2 Then Classes(Parts(0)).Add(Parts(1).Split(";"c).ToDictionary(Function(P) P.Split("="c)(0), Function(P) P.Substring(P.IndexOf("=") + 1)))
        Next
    End Sub

    ''' <summary>The instances of a class, for its namespace ("root\CIMV2" and "Win32_Process").</summary>
    Function Instances(ByVal Namespace_ As String, ByVal ClassName As String) As List(Of Dictionary(Of String, String))
        Select Case ClassName.ToLower
            Case "win32_process"
                Return Process.GetProcesses.Select(Function(P) New Dictionary(Of String, String) From {
                    {"Name", P.ProcessName}, {"ProcessId", P.Id.ToString}, {"WorkingSetSize", P.WorkingSet64.ToString}}).ToList
            Case "win32_operatingsystem"
                Dim Os = IO.File.ReadAllLines("/etc/os-release").Where(Function(L) L.StartsWith("PRETTY_NAME=")).Select(Function(L) L.Substring(12).Trim(""""c))
                Dim Memory = IO.File.ReadAllLines("/proc/meminfo").ToDictionary(Function(L) L.Split(":"c)(0), Function(L) L.Split(":"c)(1).Replace("kB", "").Trim)
                Return New List(Of Dictionary(Of String, String)) From {New Dictionary(Of String, String) From {
                    {"Caption", Os.FirstOrDefault}, {"CSName", Environment.MachineName}, {"Version", Environment.OSVersion.Version.ToString},
                    {"TotalVisibleMemorySize", Memory("MemTotal")}, {"FreePhysicalMemory", Memory("MemAvailable")}}}
        End Select
        Return Classes(Namespace_ & ":" & ClassName)
    End Function

    Function Query(ByVal Namespace_ As String, ByVal Text As String) As ManagementObjectCollection
        If Not Namespaces.Contains(Namespace_, StringComparer.OrdinalIgnoreCase) AndAlso Namespace_.ToLower <> "root" Then Throw New ManagementException("Invalid namespace")
        If Failures.ContainsKey(Namespace_) Then Throw New ManagementException(Failures(Namespace_))
        Dim Parsed As Match = Select_.Match(Text)
        If Not Parsed.Success Then Throw New ManagementException("Invalid query")
        Dim ClassName As String = Parsed.Groups("c").Value
        Dim Result As New ManagementObjectCollection

        Select Case ClassName.ToLower
            Case "__namespace"
                For Each Child In Namespaces.Where(Function(N) N.StartsWith(Namespace_ & "\", StringComparison.OrdinalIgnoreCase) AndAlso Not N.Substring(Namespace_.Length + 1).Contains("\"))
                    Result.Add(New ManagementObject(Namespace_, "__namespace", New Dictionary(Of String, String) From {{"Name", Child.Substring(Namespace_.Length + 1)}}, Nothing))
                Next
                Return Result
            Case "meta_class"
                For Each Name In Classes.Keys.Where(Function(K) K.StartsWith(Namespace_ & ":", StringComparison.OrdinalIgnoreCase))
                    Result.Add(New ManagementClass(Namespace_, Name.Substring(Namespace_.Length + 1)))
                Next
                Return Result
        End Select
        If Not Classes.ContainsKey(Namespace_ & ":" & ClassName) Then Throw New ManagementException("Invalid class")
        If Failures.ContainsKey(Namespace_ & ":" & ClassName) Then Throw New ManagementException(Failures(Namespace_ & ":" & ClassName))

        ' The WHERE part: conditions joined by AND, each property='value' with \\ and \' escaped.
        Dim Conditions As New List(Of KeyValuePair(Of String, String))
        Dim Where As String = Parsed.Groups("w").Value
        Do While Where <> ""
            Dim Found As Match = Condition.Match(Where)
            If Not Found.Success Then Throw New ManagementException("Invalid query")
            Conditions.Add(New KeyValuePair(Of String, String)(Found.Groups("n").Value, Regex.Replace(Found.Groups("v").Value, "\\(.)", "$1")))
            Where = Where.Substring(Found.Length)
        Loop

        Dim Selected As String() = If(Parsed.Groups("p").Value = "*", Nothing, Parsed.Groups("p").Value.Split(","c).Select(Function(P) P.Trim).ToArray)
        For Each Instance In Instances(Namespace_, ClassName)
            For Each Name In If(Selected, {}).Concat(Conditions.Select(Function(C) C.Key))
                If Not Instance.Keys.Contains(Name, StringComparer.OrdinalIgnoreCase) Then Throw New ManagementException("Invalid query")
            Next
            If Conditions.All(Function(C) String.Equals(Instance.First(Function(P) String.Equals(P.Key, C.Key, StringComparison.OrdinalIgnoreCase)).Value, C.Value, StringComparison.OrdinalIgnoreCase)) Then
                Result.Add(New ManagementObject(Namespace_, ClassName, Instance, Selected))
            End If
        Next
        Return Result
    End Function
End Module
