' Builds a plain-text support report in TB_Support_Text and lets the user copy it to the
' clipboard. Support_Get_Informations fills it in fixed order: system facts, this program's
' registry values, the first and last 50 lines of the GUI log from Form1, the same for the service
' log file if it exists, then the FHEM "list" reply. Each section is a heading followed by lines
' wrapped in [code] and [/code] markers. Loading the form and the Refresh button both rebuild the
' whole report.
Imports Microsoft.Win32
Imports System.IO
Public Class Support

    Private Sub Support_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Call Support_Get_Informations()
    End Sub

    Private Sub Support_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Me.Dispose()
    End Sub

    Private Sub Support_Get_Informations()
        ' Clearing first makes a Refresh replace the report rather than append a second copy.
        TB_Support_Text.Text = ""
        TB_Support_Text.AppendText(vbCrLf & "My.Computer Informationen" & vbCrLf)
        TB_Support_Text.AppendText("[code]" & vbCrLf)
        TB_Support_Text.AppendText("My.Computer.OSFullName          = " & My.Computer.Info.OSFullName & vbCrLf)
        TB_Support_Text.AppendText("My.Computer.OSPlatform          = " & My.Computer.Info.OSPlatform & vbCrLf)
        TB_Support_Text.AppendText("My.Computer.OSVersion           = " & My.Computer.Info.OSVersion & vbCrLf)
        TB_Support_Text.AppendText("My.Computer.Name                = " & My.Computer.Name & vbCrLf)
        TB_Support_Text.AppendText("My.Computer.Network.IsAvailable = " & My.Computer.Network.IsAvailable & vbCrLf)
        TB_Support_Text.AppendText("[/code]" & vbCrLf)

        TB_Support_Text.AppendText(vbCrLf & "GUI Registry Informationen HKEY_CURRENT_USER\Software\Beispiel Entwickler\WinControl" & vbCrLf)
        TB_Support_Text.AppendText("[code]" & vbCrLf)
        Try
            ' Reads the current user's hive of this computer, read-only. If the subkey is missing,
            ' OpenSubKey returns Nothing and the loop fails into the Catch below, which writes the
            ' error into the report.
            Dim key As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.CurrentUser, RegistryView.Default).OpenSubKey(Funktionen.WinControl_Const_RegistryPath, False)
            For Each Value As String In key.GetValueNames
                ' Both sides are lowercased, so the password value is matched in any letter case;
                ' only that value is masked, and every other value is written in full.
                If Value.ToLower <> "FHEM_Benutzerkennwort".ToLower Then
                    TB_Support_Text.AppendText(Value & "=" & Funktionen.RegistryUserReadValue(Funktionen.WinControl_Const_RegistryPath, Value) & vbCrLf)
                Else
                    TB_Support_Text.AppendText(Value & "=" & "*********************" & vbCrLf)
                End If
            Next
            key.Close()
            key.Dispose()
        Catch ex As Exception
            TB_Support_Text.AppendText("Informationen konnte nicht ausgelesen werden. ERROR = " & ex.Message & vbCrLf)
        End Try

        TB_Support_Text.AppendText("[/code]" & vbCrLf)

        TB_Support_Text.AppendText(vbCrLf & "GUI Log erste 50 Zeilen" & vbCrLf)
        TB_Support_Text.AppendText("[code]" & vbCrLf)
        Dim count As Integer = 0
        ' Stops after the 50th line; a shorter log is written whole.
        For Each ZeileLog_GUI As String In Form1.TextBox_Log.Lines
            TB_Support_Text.AppendText(ZeileLog_GUI & vbCrLf)
            count = count + 1
            If count = 50 Then Exit For
        Next
        TB_Support_Text.AppendText("[/code]" & vbCrLf)

        TB_Support_Text.AppendText(vbCrLf & "GUI Log letzte 50 Zeilen" & vbCrLf)
        TB_Support_Text.AppendText("[code]" & vbCrLf)
        count = 0
        Dim ZeileLog As String = ""
        ' Reverse yields the newest line first, and prepending each one restores the original
        ' order: for lines A, B, C the text grows as "C", then "B C", then "A B C". With 50 lines
        ' or fewer, this section repeats the previous one.
        For Each ZeileLog_select As String In Form1.TextBox_Log.Lines.Reverse
            ZeileLog = ZeileLog_select & vbCrLf & ZeileLog
            count = count + 1
            If count = 50 Then Exit For
        Next
        TB_Support_Text.AppendText(ZeileLog)
        TB_Support_Text.AppendText("[/code]" & vbCrLf)

        If File.Exists(Application.StartupPath & "\wincontrolservice.log") Then

            ' The whole file is loaded into Array_Inhalt, so both service sections below can be
            ' built from memory after the reader is closed.
            Dim objReader As New StreamReader(Application.StartupPath & "\wincontrolservice.log")
            Dim ZeileLog_Service As String = ""
            Dim Array_Inhalt As New ArrayList
            Do
                ZeileLog_Service = objReader.ReadLine()
                If Not ZeileLog_Service Is Nothing Then
                    Array_Inhalt.Add(ZeileLog_Service)
                End If
            Loop Until ZeileLog_Service Is Nothing
            objReader.Close()

            TB_Support_Text.AppendText(vbCrLf & "SERVICE Log erste 50 Zeilen" & vbCrLf)
            TB_Support_Text.AppendText("[code]" & vbCrLf)
            count = 0 'Variable count = 0 setzten
            For Each ZeileLog_select As String In Array_Inhalt
                TB_Support_Text.AppendText(ZeileLog_select & vbCrLf)
                count = count + 1
                If count = 50 Then Exit For
            Next
            TB_Support_Text.AppendText("[/code]" & vbCrLf)

            TB_Support_Text.AppendText(vbCrLf & "SERVICE Log letzte 50 Zeilen" & vbCrLf)
            TB_Support_Text.AppendText("[code]" & vbCrLf)
            Try
                Dim maxanzahl As Integer = Array_Inhalt.Count
                count = 0 'Variable count = 0 setzten
                Do Until count > maxanzahl
                    ' count runs from 0 to 50, so indices run from Count-51 to Count-1. With 100
                    ' lines that is indices 49 to 99, which is 51 lines. With fewer than 51 lines
                    ' the first index is negative, and the empty Catch leaves the section empty
                    ' between its markers.
                    TB_Support_Text.AppendText(Array_Inhalt(Array_Inhalt.Count - 51 + count) + vbCrLf)
                    If count = 50 Then Exit Do
                    count = count + 1
                Loop
            Catch ex As Exception
            End Try
            TB_Support_Text.AppendText("[/code]" & vbCrLf)

        End If

        TB_Support_Text.AppendText(vbCrLf & "FHEM Device Infolist" & vbCrLf)
        TB_Support_Text.AppendText("[code]" & vbCrLf)
        ' Line feeds in the reply are turned into CR+LF so the TextBox shows them as separate
        ' lines.
        TB_Support_Text.AppendText(Funktionen.FHEM_GET_SendToFHEM("list", "Support!!").Replace(Chr(10), vbCrLf))
        TB_Support_Text.AppendText("[/code]" & vbCrLf)

    End Sub

    Private Sub B_Support_Exit_Click(sender As System.Object, e As System.EventArgs) Handles B_Support_Exit.Click
        Me.Close()
    End Sub

    Private Sub B_Support_Zwischenablage_Click(sender As System.Object, e As System.EventArgs) Handles B_Support_Zwischenablage.Click
        Try
            ' A clipboard failure is shown in a message box and the report is left as it was.
            My.Computer.Clipboard.SetText(TB_Support_Text.Text)
        Catch ex As Exception
            MsgBox("Fehler beim Speichern in die Zwischenablage! ERROR=" & ex.Message, MsgBoxStyle.OkOnly, "Zwischenablage")
        End Try

    End Sub

    Private Sub B_Support_Refresh_Click(sender As System.Object, e As System.EventArgs) Handles B_Support_Refresh.Click
        Call Support_Get_Informations()
    End Sub
End Class
