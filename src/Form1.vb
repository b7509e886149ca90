''' <summary>
''' Main window: joins the parts of Funktionen. Later jobs fill in the FHEM link, the checks and
''' the speech output.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Ends the program cleanly; Restart says whether it was asked to start again.
    ''' </summary>
    Public Sub Application_Exit(ByVal Restart As Boolean)
        WinControl_IsCloseing = True
        If Restart Then
            Application.Restart()
        Else
            Application.Exit()
        End If
    End Sub

    Public Sub TTS_Google(ByVal Message As String)
    End Sub

    Public Sub TTS_Amazon(ByVal Message As String)
    End Sub

    Public Sub TTS_Microsoft(ByVal Message As String)
    End Sub

End Class
