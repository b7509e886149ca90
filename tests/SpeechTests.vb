Imports Microsoft.Win32

''' <summary>
''' Ttsmsg with the Microsoft, Google and Amazon voices, speech commands; the sound goes to
''' the sound-card stand-in (stubs/Sound), Google's service is its stand-in (stubs/GoogleTTS).
''' </summary>
Public Class SpeechTests

    Private Const Sound As String = "/tmp/wincontrol-sound.raw"

    Public Sub New()
        UI.ClearSettings()
        UI.SeedRegistry()
        Environment.SetEnvironmentVariable("ALSA_CONFIG_PATH", IO.Path.GetFullPath(IO.Path.Combine(FHEMStandIn.Stubs, "..", "Sound", "asound.conf")))
        ' Deleted first, so a file left by an earlier test cannot pass as speech.
        IO.File.Delete(Sound)
    End Sub

    ''' <summary>Sends ttsmsg with this tts_language; returns what Google's stand-in printed once the sound file has the speech.</summary>
    Private Shared Function Speak(ByVal Language As String, ByVal Message As String) As String
        ' Written straight into the user key before the main window is shown.
        Registry.CurrentUser.CreateSubKey(Funktionen.WinControl_Const_RegistryPath).SetValue("tts_language", Language)
        Dim Port As Integer = UI.FreePort()
        WinControl.My.MySettings.Default("TTS_GoogleURL") = "http://127.0.0.1:" & Port & "/translate_tts"
        Using Google As Process = Process.Start(New ProcessStartInfo("mono", """" & IO.Path.Combine(FHEMStandIn.Stubs, "GoogleTTS.exe") & """ " & Port) With {.UseShellExecute = False, .RedirectStandardOutput = True}), FHEM As New FHEMStandIn
            Google.StandardOutput.ReadLine()
            Dim Sent As Boolean = False
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    If Not Sent AndAlso FHEM.Ready() Then
                        ' EscapeDataString turns spaces into %20, so "Hallo vom PC" is sent as
                        ' Hallo%20vom%20PC.
                        UI.Send("/fhem/ttsmsg=WinConnect.PC%20ttsmsg%20" & Uri.EscapeDataString(Message))
                        Sent = True
                    End If
                    ' Mono lets the sound device go when it collects the player.
                    GC.Collect()
                    GC.WaitForPendingFinalizers()
                    ' A file of more than 8000 bytes counts as speech having been played.
                    Return Sent AndAlso IO.File.Exists(Sound) AndAlso New IO.FileInfo(Sound).Length > 8000
                End Function, 40000))
            UI.Stop(Google)
            Return Google.StandardOutput.ReadToEnd
        End Using
    End Function

    <Fact>
    Public Sub Ttsmsg_Microsoft_SpeaksWithTheVoiceNamed()
        Assert.Equal("", Speak("Microsoft Zira Desktop", "Hello from the PC"))
    End Sub

    <Fact>
    Public Sub Ttsmsg_Google_SpeaksTheLanguageNamed()
        Assert.Contains("speak de: Hallo vom PC", Speak("Google de", "Hallo vom PC"))
    End Sub

    <Fact>
    Public Sub Ttsmsg_Amazon_SpeaksThroughPolly()
        Assert.Equal("", Speak("Amazon Hans", "Hallo vom PC"))
    End Sub

    <Fact>
    Public Sub Speechcommands_APhraseOfTheGrammarReachesFHEM_AtTheQualityAsked()
        Using FHEM As New FHEMStandIn
            Dim Stage As Integer = 0
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    ' Read on every tick, because the engine may still be Nothing until the
                    ' speechcommands request has been handled.
                    Dim Engine = UI.MainWindow().STT_Engine
                    Select Case Stage
                        Case 0
                            If FHEM.Ready() Then
                                UI.Send("/fhem/speechcommands=WinConnect.PC%20speechcommands%20licht%20an;licht%20aus")
                                ' Asks for at least 95 % quality. Stage 1 waits until
                                ' Funktionen.spoken_quality shows the new value.
                                UI.Send("/fhem/speechquality=95")
                                Stage = 1
                            End If
                        Case 1
                            If Engine IsNot Nothing AndAlso Funktionen.spoken_quality = 95 Then
                                ' Outside the grammar; near an item, but below 95 %.
                                Funktionen.STT_LastMessage = ""
                                ' EmulateRecognize returns Nothing for a phrase outside the
                                ' grammar.
                                Assert.Null(Engine.EmulateRecognize("fenster zu"))
                                ' "licht ab" is recognised, but below 95 %, so STT_LastMessage
                                ' stays empty.
                                Assert.NotNull(Engine.EmulateRecognize("licht ab"))
                                Assert.Equal("", Funktionen.STT_LastMessage)
                                ' An exact grammar phrase passes and reaches FHEM as the reading
                                ' "spoken".
                                Engine.EmulateRecognize("licht aus")
                                Stage = 2
                            End If
                        Case 2
                            Return FHEM.Reading("spoken") = "licht aus"
                    End Select
                    Return False
                End Function, 40000))
            ' The grammar file holds each ;-separated phrase of the speechcommands value as its
            ' own item.
            Assert.Contains("<item>licht an</item>", IO.File.ReadAllText(Funktionen.spoken_filename))
        End Using
    End Sub

End Class
