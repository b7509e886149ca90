' Stand-in for System.Speech's synthesizer: espeak-ng (Debian) speaks the text into a WAV file,
' which plays on the default audio device as Windows' engine would.
Imports System.Collections.ObjectModel

Namespace Synthesis

    Public Class VoiceInfo
        Public ReadOnly Property Name As String
        Friend ReadOnly Language As String

        Friend Sub New(ByVal Name As String, ByVal Language As String)
            Me.Name = Name
            Me.Language = Language
        End Sub
    End Class

    Public Class InstalledVoice
        Public ReadOnly Property VoiceInfo As VoiceInfo

        Friend Sub New(ByVal Info As VoiceInfo)
            VoiceInfo = Info
        End Sub
    End Class

    Public Class SpeechSynthesizer
        Implements IDisposable

        ' The voices that this machine has, with the espeak-ng language that speaks for each.
        Private Shared ReadOnly Voices As New List(Of VoiceInfo) From {New VoiceInfo("Microsoft Hedda Desktop", "de"), New VoiceInfo("Microsoft Zira Desktop", "en-us")}
        ''' <summary>
        ''' The list is fixed at two voices, whatever the machine has installed, unlike
        ''' System.Speech, which lists the installed voices.
        ''' </summary>
        Private Voice As VoiceInfo = Voices(0)

        Public Function GetInstalledVoices() As ReadOnlyCollection(Of InstalledVoice)
            Return Voices.Select(Function(V) New InstalledVoice(V)).ToList.AsReadOnly
        End Function

        Public Sub SelectVoice(ByVal Name As String)
            Voice = Voices.FirstOrDefault(Function(V) V.Name = Name)
            If Voice Is Nothing Then
                Voice = Voices(0)
                Throw New ArgumentException("Cannot set voice. No matching voice is installed or the voice was disabled.")
            End If
        End Sub

        Public Sub SetOutputToDefaultAudioDevice()
        End Sub

        Public Sub Speak(ByVal Text As String)
            Dim Wave As String = IO.Path.GetTempFileName
            Try
                Using Espeak As Process = Process.Start(New ProcessStartInfo("espeak-ng", "-v " & Voice.Language & " -w """ & Wave & """ --stdin") With {.UseShellExecute = False, .RedirectStandardInput = True})
                    Espeak.StandardInput.Write(Text)
                    Espeak.StandardInput.Close()
                    Espeak.WaitForExit()
                End Using
                Using Player As New Media.SoundPlayer(Wave)
                    Player.PlaySync()
                End Using
            Finally
                IO.File.Delete(Wave)
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
