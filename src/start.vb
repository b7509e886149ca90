''' <summary>
''' Runs the startup sequence. Load writes out a helper DLL, stops if another instance runs in the
''' same session, reads the command line and service state, and requires the licence to be accepted.
''' Shown then hides the splash if asked, advances its progress bar and opens Form1.
''' WinControl_Arguments must run before WinControl_ServiceCheck, which reads the argument it sets.
''' </summary>
Public Class start

    Private Sub start_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The embedded DLL is written next to the executable only when it is missing, so an
        ' existing copy is left as it is.
        If Not System.IO.File.Exists(Application.StartupPath & "\DirectShowLib-2005.dll") Then
            System.IO.File.WriteAllBytes(Application.StartupPath & "\DirectShowLib-2005.dll", My.Resources.DirectShowLib_2005)
        End If

        'Check if there is another WinControl.exe running in this session
        Dim int_RunningSessionInstance = 0
        ' This process is counted too, so a count above 1 means a second instance in the same
        ' session; processes in other sessions are ignored.
        For Each p_Process As Process In System.Diagnostics.Process.GetProcessesByName("wincontrol")
            If p_Process.SessionId = WinControl_SessionId Then
                int_RunningSessionInstance = int_RunningSessionInstance + 1
            End If
            If int_RunningSessionInstance > 1 Then
                ' Application.Exit does not end a message loop that has not started yet, as in
                ' Load, so End ends the program.
                Application.Exit()
                End
                Return
            End If
        Next p_Process


        WinControl_Arguments()

        WinControl_ServiceCheck()

        ' In service mode the licence and start-screen registry checks are skipped, and the form
        ' is hidden in Shown.
        If WinControl_IsRunningAsService = True Then
            WinControl_HideStartscreen = True
            Exit Sub
        End If


        If Not RegistryUserReadValue("Software\SyvaNix\WinControl", "EULA") = "1" Then
            Lizenzinformationen.ShowDialog()
            ' The value is checked again after the modal dialog; closing the dialog without
            ' agreeing leaves no "1", and the program ends.
            If Not RegistryUserReadValue("Software\SyvaNix\WinControl", "EULA") = "1" Then
                Application.Exit()
                End
                Exit Sub
            End If
        End If


        Try
            ' If the stored value cannot be converted to Boolean, the exception is swallowed and
            ' the flag keeps its earlier value.
            WinControl_HideStartscreen = CBool(RegistryUserReadValue_GUI(WinControl_Const_RegistryPath, "startscreen_hide"))
        Catch ex As Exception

        End Try

    End Sub

    Private Sub start_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        If WinControl_HideStartscreen = True Then
            Me.Visible = False
            WindowState = FormWindowState.Minimized
            Me.Hide()
        End If

        Label_Version.Text = "v. " & Me.ProductVersion

        Update_ProcessBar()
        Form1.Show()

        Update_ProcessBar()
    End Sub

    Shared Sub Update_ProcessBar()
        Try
            ' Exceptions, such as the value going past the bar's Maximum, are swallowed so they do
            ' not stop startup; DoEvents lets the bar repaint.
            My.Forms.start.ProgressBar_Start.Value = My.Forms.start.ProgressBar_Start.Value + 1
            Application.DoEvents()
        Catch ex As Exception

        End Try

    End Sub

    Public Shared Sub WinControl_Arguments()
        For Each str_Argument As String In Environment.GetCommandLineArgs()
            ' The loop stops at the first argument that exactly equals "SERVICE". Any other
            ' argument, including the executable path, resets both values, so the result shows
            ' whether any argument matched.
            If str_Argument = "SERVICE" Then
                WinControl_Service_Argument = "SERVICE"
                WinControl_IsRunningAsService = True
                Exit For
            Else
                WinControl_Service_Argument = ""
                WinControl_IsRunningAsService = False
            End If
        Next str_Argument
    End Sub

    Public Shared Sub WinControl_ServiceCheck()
        If RegistryReadValue("SYSTEM\CurrentControlSet\Services\WinControlService", "DisplayName") = "WinControlService" Then
            WinControl_Service_IsInstalled = True
            Form1.B_InstallWinControlSerivce.Enabled = False
            Form1.B_DEInstallWinControlSerivce.Enabled = True
        Else
            WinControl_Service_IsInstalled = False
            Form1.B_InstallWinControlSerivce.Enabled = True
            Form1.B_DEInstallWinControlSerivce.Enabled = False
        End If

        If WinControl_Service_Argument = "" Then
            WinControl_Service_Security = WinControl_Var_User_Domain & WinControl_Var_User_Name
        Else
            WinControl_Service_Security = RegistryUserReadValue(WinControl_Const_RegistryPath, "fhem_benutzercreate")
        End If
    End Sub

End Class
