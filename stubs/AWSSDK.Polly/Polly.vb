' Stand-in for AWS Polly (AWSSDK.Polly): the client speaks the text with espeak-ng (Debian) on
' this machine instead of calling Amazon, and answers as Polly does for PCM: 16-bit mono samples
' at the rate asked for.
Imports Amazon.Runtime
Imports Amazon.Polly.Model

Public Class VoiceId
    Inherits ConstantClass

    Public Sub New(ByVal Value As String)
        MyBase.New(Value)
    End Sub

    Public Shared Shadows Function FindValue(ByVal Value As String) As VoiceId
        Return New VoiceId(Value)
    End Function
End Class

Public Class OutputFormat
    Inherits ConstantClass

    Public Shared ReadOnly Pcm As New OutputFormat("pcm")

    Public Sub New(ByVal Value As String)
        MyBase.New(Value)
    End Sub
End Class

Namespace Model

Public Class SynthesizeSpeechRequest
    Inherits AmazonWebServiceRequest
    Public Property Text As String
    Public Property VoiceId As VoiceId
    Public Property OutputFormat As OutputFormat
    Public Property SampleRate As String = "16000"
End Class

Public Class SynthesizeSpeechResponse
    Inherits AmazonWebServiceResponse
    Public Property AudioStream As IO.Stream
End Class

End Namespace

Public Class AmazonPollyClient
    Implements IDisposable

    ' Polly's German voices; espeak-ng speaks English for the others.
    Private Shared ReadOnly German As String() = {"Hans", "Marlene", "Vicki", "Daniel"}

    Public Sub New(ByVal Region As Amazon.RegionEndpoint)
    End Sub

    Public Function SynthesizeSpeech(ByVal Request As SynthesizeSpeechRequest) As SynthesizeSpeechResponse
        If Request.OutputFormat Is Nothing OrElse Request.OutputFormat.Value <> "pcm" Then Throw New AmazonServiceException("This stand-in answers PCM only")
        Dim Wave As New IO.MemoryStream
        Using Espeak As Process = Process.Start(New ProcessStartInfo("espeak-ng", "-v " & If(German.Contains(Request.VoiceId.Value), "de", "en") & " --stdout --stdin") With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
            Espeak.StandardInput.Write(Request.Text)
            Espeak.StandardInput.Close()
            Espeak.StandardOutput.BaseStream.CopyTo(Wave)
            Espeak.WaitForExit()
        End Using
        ' espeak-ng's WAV: 44 bytes of header, then 16-bit mono samples at the rate the header names.
        Dim Bytes As Byte() = Wave.ToArray
        Dim FromRate As Integer = BitConverter.ToInt32(Bytes, 24)
        Dim ToRate As Integer = CInt(Request.SampleRate)
        Dim Count As Integer = (Bytes.Length - 44) \ 2
        Dim Pcm As New IO.MemoryStream
        For I As Long = 0 To CLng(Count) * ToRate \ FromRate - 1
            Pcm.Write(Bytes, 44 + CInt(I * FromRate \ ToRate) * 2, 2)
        Next
        Pcm.Position = 0
        Return New SynthesizeSpeechResponse With {.AudioStream = Pcm}
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
