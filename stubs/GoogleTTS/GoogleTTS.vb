' Stand-in for Google's text-to-speech web service, on 127.0.0.1 only:
'   /translate_tts?ie=UTF-8&q=<text>&tl=<language>&client=tw-ob
' answers the text spoken in that language as MP3 (espeak-ng and lame, from Debian).
' It prints each text it speaks.
'
' Start: GoogleTTS.exe <port>
Imports System.Net

Module GoogleTTS

    Sub Main(ByVal Args As String())
        Dim Listener As New HttpListener
        Listener.Prefixes.Add("http://127.0.0.1:" & Args(0) & "/")
        Listener.Start()
        Console.WriteLine("text-to-speech on 127.0.0.1:" & Args(0))

        Do
            Dim Context As HttpListenerContext = Listener.GetContext()
            Try
                ' The ie and client parameters are ignored; the text is always decoded as
                ' HttpListener decodes the query, whatever encoding ie names.
                Dim Text As String = Context.Request.QueryString("q")
                Dim Language As String = Context.Request.QueryString("tl")
                If Context.Request.Url.AbsolutePath <> "/translate_tts" OrElse String.IsNullOrEmpty(Text) OrElse String.IsNullOrEmpty(Language) Then
                    Context.Response.StatusCode = 400
                Else
                    Console.WriteLine("speak " & Language & ": " & Text)
                    Dim Mp3 As Byte() = Speak(Text, Language)
                    Context.Response.ContentType = "audio/mpeg"
                    Context.Response.OutputStream.Write(Mp3, 0, Mp3.Length)
                End If
            Catch ex As Exception
                Console.WriteLine("error: " & ex.Message)
                Context.Response.StatusCode = 500
            End Try
            Context.Response.Close()
        Loop
    End Sub

    Private Function Speak(ByVal Text As String, ByVal Language As String) As Byte()
        Dim Mp3 As New IO.MemoryStream
        Using Shell As Process = Process.Start(New ProcessStartInfo("/bin/sh", "-c ""espeak-ng -v \""$0\"" --stdout --stdin | lame --quiet - -"" " & Language.Replace("""", "").Replace("'", "")) With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
            Shell.StandardInput.Write(Text)
            Shell.StandardInput.Close()
            Shell.StandardOutput.BaseStream.CopyTo(Mp3)
            Shell.WaitForExit()
        End Using
        If Mp3.Length = 0 Then Throw New Exception("no speech for language " & Language)
        Return Mp3.ToArray
    End Function

End Module
