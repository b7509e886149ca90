Imports Microsoft.Win32

''' <summary>
''' Runs forms as the program does: on a thread of their own with a message loop, so that the
''' default instances (My.Forms) are new for each test.
''' </summary>
Public Module UI

    ''' <summary>
    ''' Calls Start inside the message loop, then Poll on every tick until Poll returns True or
    ''' TimeoutMs has passed; then closes the forms. Returns whether Poll returned True.
    ''' </summary>
    Public Function Run(ByVal Start As Action, ByVal Poll As Func(Of Boolean), Optional ByVal TimeoutMs As Integer = 20000) As Boolean
        Dim Done As Boolean = False
        Dim Failure As Exception = Nothing
        Dim T As New Threading.Thread(
            Sub()
                Dim Started As Date = Date.Now
                ' Start gets a timer of its own: a dialog it opens runs a nested loop, in which
                ' the poll timer goes on ticking.
                Dim Starter As New Timer With {.Interval = 50}
                Dim Tick As New Timer With {.Interval = 50}
                AddHandler Starter.Tick,
                    Sub()
                        Starter.Stop()
                        Try
                            Start()
                        Catch ex As Exception
                            Failure = ex
                        End Try
                    End Sub
                AddHandler Tick.Tick,
                    Sub()
                        Try
                            If Poll() Then Done = True
                        Catch ex As Exception
                            Failure = ex
                        End Try
                        If Done Or Failure IsNot Nothing Or (Date.Now - Started).TotalMilliseconds > TimeoutMs Then
                            Tick.Stop()
                            For Each F As Form In Application.OpenForms.Cast(Of Form).ToList
                                F.Close()
                            Next
                            Application.ExitThread()
                        End If
                    End Sub
                Starter.Start()
                Tick.Start()
                Application.Run()
            End Sub)
        T.SetApartmentState(Threading.ApartmentState.STA)
        T.Start()
        T.Join()
        If Failure IsNot Nothing Then Throw New Exception("UI failure", Failure)
        Return Done
    End Function

    ''' <summary>The first open form of type T, or Nothing.</summary>
    Public Function OpenForm(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T).FirstOrDefault
    End Function

    ''' <summary>Starts the program as its own process (mono WinControl.exe), under the tests' settings.</summary>
    Public Function StartProgram(ByVal Arguments As String) As Process
        Return Process.Start(New ProcessStartInfo("mono", """" & GetType(Form1).Assembly.Location & """ " & Arguments) With {.UseShellExecute = False})
    End Function

    ''' <summary>Runs xdotool on the X display and returns what it printed.</summary>
    Public Function Xdotool(ByVal Arguments As String) As String
        Using Tool As Process = Process.Start(New ProcessStartInfo("xdotool", Arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim Output As String = Tool.StandardOutput.ReadToEnd
            Tool.WaitForExit()
            Return Output.Trim
        End Using
    End Function

    ''' <summary>The X window id of the first window with this title, waiting up to 20 s; "" if none.</summary>
    Public Function WaitForWindow(ByVal Title As String) As String
        For Attempt As Integer = 1 To 100
            Dim Found As String = Xdotool("search --onlyvisible --name """ & Title & """")
            If Found <> "" Then Return Found.Split(ControlChars.Lf)(0)
            Threading.Thread.Sleep(200)
        Next
        Return ""
    End Function

    ''' <summary>Removes the program's settings, as on a PC where it never ran.</summary>
    Public Sub ClearSettings()
        Registry.CurrentUser.DeleteSubKeyTree(Funktionen.WinControl_Const_RegistryPath, False)
    End Sub

End Module
