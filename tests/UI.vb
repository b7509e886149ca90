Imports Microsoft.Win32

''' <summary>
''' Runs forms as the program does, on a thread with a message loop; a closed form's default
''' instance (My.Forms) is made anew when a test uses it again.
''' </summary>
Public Module UI

    Private UIThread As Threading.Thread
    Private Host As Control

    ''' <summary>
    ''' Calls Start inside the message loop, then Poll on every tick until Poll returns True or
    ''' TimeoutMs has passed; then closes the forms. Returns whether Poll returned True.
    ''' </summary>
    Public Function Run(ByVal Start As Action, ByVal Poll As Func(Of Boolean), Optional ByVal TimeoutMs As Integer = 20000) As Boolean
        ' One message loop on one thread serves all tests: Mono's X11 driver does not run a
        ' second loop on a new thread reliably.
        If UIThread Is Nothing Then
            Dim Ready As New Threading.ManualResetEvent(False)
            UIThread = New Threading.Thread(
                Sub()
                    Host = New Control
                    Host.CreateControl()
                    Ready.Set()
                    Application.Run()
                End Sub) With {.IsBackground = True}
            UIThread.SetApartmentState(Threading.ApartmentState.STA)
            UIThread.Start()
            Ready.WaitOne()
        End If

        Dim Done As Boolean = False
        Dim Failure As Exception = Nothing
        Dim Finished As New Threading.ManualResetEvent(False)
        Host.BeginInvoke(New MethodInvoker(
            Sub()
                Dim Started As Date = Date.Now
                Dim Depth As Integer = Integer.MaxValue
                ' Start gets a timer of its own: a dialog it opens runs a nested loop, in which
                ' the poll timer goes on ticking.
                Dim Starter As New Timer With {.Interval = 50}
                Dim Tick As New Timer With {.Interval = 50}
                AddHandler Starter.Tick,
                    Sub()
                        Starter.Stop()
                        Depth = New StackTrace().FrameCount
                        Try
                            Start()
                        Catch ex As Exception
                            Failure = ex
                        End Try
                    End Sub
                AddHandler Tick.Tick,
                    Sub()
                        ' A tick inside another handler's message pumping (the program's own waits)
                        ' is deeper in the stack: the run ends only from the top, once those are done.
                        Dim Here As Integer = New StackTrace().FrameCount
                        If Not Done Then
                            Try
                                If Poll() Then Done = True
                            Catch ex As Exception
                                Failure = ex
                            End Try
                        End If
                        If (Done Or Failure IsNot Nothing Or (Date.Now - Started).TotalMilliseconds > TimeoutMs) And Here <= Depth Then
                            Tick.Stop()
                            For Each F As Form In Application.OpenForms.Cast(Of Form).ToList
                                F.Close()
                            Next
                            Finished.Set()
                        End If
                    End Sub
                Starter.Start()
                Tick.Start()
            End Sub))
        ' The program's own waits (a request to FHEM, a reconnect) may keep the run open a while.
        If Not Finished.WaitOne(TimeoutMs + 90000) Then Throw New TimeoutException("the program did not return to its message loop")
        If Failure IsNot Nothing Then Throw New Exception("UI failure", Failure)
        Return Done
    End Function

    ''' <summary>The main window's default instance, as the program's own code reaches it.</summary>
    Public Function MainWindow() As Form1
        Return Global.WinControl.My.MyProject.Forms.Form1
    End Function

    ''' <summary>The first open form of type T, or Nothing.</summary>
    Public Function OpenForm(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T).FirstOrDefault
    End Function

    ''' <summary>
    ''' Starts the program as its own process as the README does, under a copy of Mono's runtime
    ''' named WinControl, and under the tests' settings; its output goes to program.log in TEMP.
    ''' </summary>
    Public Function StartProgram(ByVal Arguments As String) As Process
        Dim Temp As String = Environment.GetEnvironmentVariable("TEMP")
        IO.Directory.CreateDirectory(Temp)
        Return Process.Start(New ProcessStartInfo("/bin/sh", "-c '[ -x " & Temp & "/WinControl ] || cp ""$(readlink -f ""$(command -v mono)"")"" " & Temp & "/WinControl; exec " & Temp & "/WinControl """ & GetType(Form1).Assembly.Location & """ " & Arguments & " >> " & Temp & "/program.log 2>&1'") With {.UseShellExecute = False})
    End Function

    ''' <summary>Ends every process that runs the program (its command line names it), also one that the program started itself.</summary>
    Public Sub StopPrograms()
        For Each Program As Process In Process.GetProcesses
            Try
                If IO.File.ReadAllText("/proc/" & Program.Id & "/cmdline").Contains(GetType(Form1).Assembly.Location) Then [Stop](Program)
            Catch ex As IO.IOException
            End Try
        Next
    End Sub

    ''' <summary>A port of 127.0.0.1 that nothing listens on, for a stand-in to take.</summary>
    Public Function FreePort() As Integer
        Dim Free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Free.Start()
        FreePort = CType(Free.LocalEndpoint, Net.IPEndPoint).Port
        Free.Stop()
    End Function

    ''' <summary>Ends a process that a test started and waits for it; where Mono's Kill does not reach it, kill -9 does.</summary>
    Public Sub [Stop](ByVal Program As Process)
        If Not Program.HasExited Then Program.Kill()
        If Not Program.WaitForExit(5000) Then Process.Start("kill", "-9 " & Program.Id).WaitForExit(5000)
    End Sub

    ''' <summary>Runs xdotool on the X display and returns what it printed.</summary>
    Public Function Xdotool(ByVal Arguments As String) As String
        Using Tool As Process = Process.Start(New ProcessStartInfo("xdotool", Arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim Output As String = Tool.StandardOutput.ReadToEnd
            Tool.WaitForExit()
            Return Output.Trim
        End Using
    End Function

    ''' <summary>The X window id of the first window with this title, looking Attempts times 200 ms apart (20 s); "" if none.</summary>
    Public Function WaitForWindow(ByVal Title As String, Optional ByVal Attempts As Integer = 100) As String
        For Attempt As Integer = 1 To Attempts
            Dim Found As String = Xdotool("search --onlyvisible --name """ & Title & """")
            If Found <> "" Then Return Found.Split(ControlChars.Lf)(0)
            Threading.Thread.Sleep(200)
        Next
        Return ""
    End Function

    ''' <summary>Seeds the machine values of the registry (stubs/RegistrySeed), with the user's port where given.</summary>
    Public Sub SeedRegistry(Optional ByVal UserPort As String = "")
        Using Seed As Process = Process.Start(New ProcessStartInfo("mono", """" & IO.Path.Combine(FHEMStandIn.Stubs, "RegistrySeed.exe") & """ " & UserPort) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Seed.WaitForExit(30000)
        End Using
    End Sub

    ''' <summary>Clicks the X window with this title (a button's title is its text); False if none shows.</summary>
    Public Function ClickWindow(ByVal Title As String, Optional ByVal Attempts As Integer = 100) As Boolean
        Dim Window As String = WaitForWindow(Title, Attempts)
        If Window = "" Then Return False
        Xdotool("mousemove --window " & Window & " 10 10 click 1")
        Return True
    End Function

    ''' <summary>Sends a request to the program's command server as FHEM does.</summary>
    Public Sub Send(ByVal Request As String, Optional ByVal Port As Integer = 8183)
        ' As it stands: FHEM's requests hold characters (a lone %) that a URI class would escape.
        Using Client As New Net.Sockets.TcpClient("127.0.0.1", Port), Stream As Net.Sockets.NetworkStream = Client.GetStream
            Dim Bytes As Byte() = Text.Encoding.UTF8.GetBytes("GET " & Request & " HTTP/1.1" & vbCrLf & "Host: 127.0.0.1" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
            Stream.Write(Bytes, 0, Bytes.Length)
            Dim Answer As New IO.StreamReader(Stream)
            Answer.ReadToEnd()
        End Using
    End Sub

    ''' <summary>Removes the program's settings, as on a PC where it never ran.</summary>
    Public Sub ClearSettings()
        Registry.CurrentUser.DeleteSubKeyTree(Funktionen.WinControl_Const_RegistryPath, False)
    End Sub

End Module
