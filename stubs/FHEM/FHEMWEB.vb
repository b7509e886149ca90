' Stand-in for the FHEM server's web interface (FHEMWEB), on 127.0.0.1 only. It holds one device
' with its readings in memory and takes the commands that the program sends:
'   /fhem                      the page; every answer carries the csrf token in X-FHEM-csrfToken
'   /fhem?cmd=...&fwcsrf=...   set <device> <state>, setreading, deletereading and list
'   /fhem/winconnect/<file>    the files of the folder given at the start
' With a user and password given, every request needs them (basic authentication).
' It prints each command it takes.
'
' Start: FHEM.exe <port> <device> [<winconnect folder> [<user> <password>]]
Imports System.Net
Imports System.Text

Module FHEMWEB

    Private Device As String
    Private Folder As String = ""
    Private User As String = ""
    Private Password As String = ""
    Private ReadOnly Token As String = "csrf_" & New Random().Next(100000000, 999999999).ToString
    Private ReadOnly Readings As New SortedDictionary(Of String, KeyValuePair(Of String, String))(StringComparer.Ordinal)

    Sub Main(ByVal Args As String())
        Device = Args(1)
        If Args.Length > 2 Then Folder = Args(2)
        If Args.Length > 4 Then
            User = Args(3)
            Password = Args(4)
        End If

        Dim Listener As New HttpListener
        Listener.Prefixes.Add("http://127.0.0.1:" & Args(0) & "/")
        Listener.Start()
        Console.WriteLine("FHEMWEB on 127.0.0.1:" & Args(0) & ", device " & Device)

        Do
            Dim Context As HttpListenerContext = Listener.GetContext()
            Try
                Answer(Context)
            Catch ex As Exception
                Console.WriteLine("error: " & ex.Message)
            End Try
        Loop
    End Sub

    Private Sub Answer(ByVal Context As HttpListenerContext)
        Dim Request As HttpListenerRequest = Context.Request
        Dim Status As Integer = 200
        Dim Body As Byte() = {}

        Context.Response.AddHeader("X-FHEM-csrfToken", Token)
        If User <> "" AndAlso Not Authorized(Context) Then
            Status = 401
            Context.Response.AddHeader("WWW-Authenticate", "Basic realm=""FHEM: login required""")
        ElseIf Request.Url.AbsolutePath.StartsWith("/fhem/winconnect/") Then
            Dim File As String = IO.Path.Combine(Folder, IO.Path.GetFileName(Request.Url.AbsolutePath))
            If Folder <> "" AndAlso IO.File.Exists(File) Then
                Body = IO.File.ReadAllBytes(File)
                Console.WriteLine("file " & File)
            Else
                Status = 404
            End If
        ElseIf Request.QueryString("cmd") IsNot Nothing Then
            Dim Command As String = Request.QueryString("cmd")
            If Request.QueryString("fwcsrf") <> Token Then
                Status = 400
                Body = Encoding.UTF8.GetBytes("FHEMWEB WEB CSRF error: " & Request.QueryString("fwcsrf") & " ne " & Token)
                Console.WriteLine("refused (csrf " & Uri.EscapeDataString(Request.QueryString("fwcsrf")) & "): " & Command)
            Else
                Console.WriteLine("cmd " & Command)
                Body = Encoding.UTF8.GetBytes(Execute(Command))
            End If
        Else
            Body = Encoding.UTF8.GetBytes("<html><head><title>Home, Sweet Home</title></head><body>FHEM</body></html>")
        End If

        Context.Response.StatusCode = Status
        Context.Response.ContentType = "text/plain; charset=UTF-8"
        Context.Response.ContentLength64 = Body.Length
        Context.Response.OutputStream.Write(Body, 0, Body.Length)
        Context.Response.Close()
    End Sub

    ''' <summary>
    ''' Checks the request's basic authentication header itself: Mono's HttpListener, set to Basic,
    ''' stops taking requests when several clients log in at once (seen here).
    ''' </summary>
    Private Function Authorized(ByVal Context As HttpListenerContext) As Boolean
        Dim Header As String = If(Context.Request.Headers("Authorization"), "")
        If Not Header.StartsWith("Basic ") Then Return False
        Return Encoding.UTF8.GetString(Convert.FromBase64String(Header.Substring(6))) = User & ":" & Password
    End Function

    ''' <summary>Runs one FHEM command and returns FHEM's answer ("" for success).</summary>
    Private Function Execute(ByVal Command As String) As String
        Dim Words As String() = Command.Split({" "c}, 4)
        If Words.Length < 2 Then Return "Unknown command " & Command
        If Words(1) <> Device Then Return "Please define " & Words(1) & " first"
        SyncLock Readings
            Select Case Words(0)
                Case "set"
                    If Words.Length < 3 Then Return "no set value specified"
                    SetReading("state", String.Join(" ", Words.Skip(2)))
                Case "setreading"
                    If Words.Length < 4 Then Return "Usage: setreading <name> <reading> <value>"
                    SetReading(Words(2), Words(3))
                Case "deletereading"
                    If Words.Length < 3 Then Return "Usage: deletereading <name> <reading>"
                    Readings.Remove(Words(2))
                Case "list"
                    Return List()
                Case Else
                    Return "Unknown command " & Words(0) & ", try help."
            End Select
        End SyncLock
        Return ""
    End Function

    Private Sub SetReading(ByVal Reading As String, ByVal Value As String)
        Readings(Reading) = New KeyValuePair(Of String, String)(Date.Now.ToString("yyyy-MM-dd HH:mm:ss"), Value)
    End Sub

    ''' <summary>The device's internals and readings, laid out as FHEM's list does.</summary>
    Private Function List() As String
        Dim Text As New StringBuilder
        Text.Append("Internals:" & vbLf)
        Text.Append("   NAME       " & Device & vbLf)
        Text.Append("   NR         1" & vbLf)
        Text.Append("   STATE      " & If(Readings.ContainsKey("state"), Readings("state").Value, "???") & vbLf)
        Text.Append("   TYPE       dummy" & vbLf)
        Text.Append("   READINGS:" & vbLf)
        For Each Reading In Readings
            Text.Append("     " & Reading.Value.Key & "   " & Reading.Key & "   " & Reading.Value.Value & vbLf)
        Next
        Text.Append("Attributes:" & vbLf)
        Return Text.ToString
    End Function

End Module
