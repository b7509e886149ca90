Imports System.Drawing

''' <summary>
''' Camera: the camera window, pictures and motion. The camera is its stand-in
''' (stubs/DirectShowLib-2005), whose frames are the newest picture in its folder.
''' </summary>
Public Class CameraTests

    ''' <summary>
    ''' Show writes each frame into this folder as a numbered PNG.
    ''' </summary>
    Private Const Camera As String = "/tmp/wincontrol-camera"
    ''' <summary>
    ''' The picture_dir that the tests send through FHEM; kept pictures must land here.
    ''' </summary>
    Private Const Pictures As String = "/tmp/wincontrol-pictures"
    ''' <summary>
    ''' Counts the frames shown, and so names them 1.png, 2.png and onwards; also the number of
    ''' seconds added to each frame's write time.
    ''' </summary>
    Private Shot As Integer = 0
    ''' <summary>
    ''' Set by Show and Watch; Compared measures its three seconds from here.
    ''' </summary>
    Private Shown As Date

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test starts with empty camera and picture
    ''' folders and a single plain blue frame, 1.png.
    ''' </summary>
    Public Sub New()
        UI.ClearSettings()
        UI.SeedRegistry()
        For Each Folder As String In {Camera, Pictures}
            If IO.Directory.Exists(Folder) Then IO.Directory.Delete(Folder, True)
            IO.Directory.CreateDirectory(Folder)
        Next
        ' Rectangle.Empty makes FillRectangle draw nothing, so the first frame is plain blue with
        ' no spot.
        Show(Color.Blue, Rectangle.Empty)
    End Sub

    ''' <summary>Puts a picture before the camera: one colour with a red spot.</summary>
    Private Sub Show(ByVal Background As Color, ByVal Spot As Rectangle)
        Using Picture As New Bitmap(640, 480), Canvas As Graphics = Graphics.FromImage(Picture)
            Canvas.Clear(Background)
            Canvas.FillRectangle(Brushes.Red, Spot)
            Shot += 1
            Dim Name As String = IO.Path.Combine(Camera, Shot & ".png")
            Picture.Save(Name)
            ' Dating frame N at now + N seconds keeps every newer frame's time later than the one
            ' before, even when two are saved within the same second. Frame 2 gets now + 2 s,
            ' which is later than frame 1's earlier now + 1 s.
            IO.File.SetLastWriteTime(Name, DateTime.Now.AddSeconds(Shot))
        End Using
        Shown = DateTime.Now
    End Sub

    ''' <summary>Turns the motion autodetect on, with picture_dir for its pictures.</summary>
    Private Sub Watch()
        UI.Send("/fhem/picture_dir=WinConnect.PC%20picture_dir%20" & Pictures)
        UI.MainWindow().CheckBox_Motion_Autodetect.Checked = True
        Shown = DateTime.Now
    End Sub

    ''' <summary>Whether the motion detection has compared the picture shown last for some times (its pace is 1 s).</summary>
    Private Function Compared() As Boolean
        ' With the detection running once a second, three seconds leave room for several
        ' comparisons of the newest frame.
        Return DateTime.Now > Shown.AddSeconds(3)
    End Function

    <Fact>
    Public Sub SetKamera_ShowsTheFrames_ExitButtonAndOffCloseTheWindow()
        Using FHEM As New FHEMStandIn
            Dim Stage As Integer = 0
            ' The check below is a small stage machine. Each pass advances Stage only when its
            ' condition holds and returns False until the last stage, whose result ends the run.
            ' Assert.True requires UI.Run to report that this happened within 40000.
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    ' The window is looked up again on each pass, so stages 2 and 4 can see it
                    ' disappear once it has closed.
                    Dim Window As Kamera = UI.OpenForm(Of Kamera)()
                    Select Case Stage
                        Case 0
                            If FHEM.Ready() Then
                                UI.Send("/fhem/setKamera=ON")
                                Stage = 1
                            End If
                        Case 1
                            If Window IsNot Nothing AndAlso Window.PB_Kamera_Video.Image IsNot Nothing Then
                                ' Pixel (10,10) must be the blue of the only frame, 1.png.
                                Assert.Equal(Color.Blue.ToArgb, CType(Window.PB_Kamera_Video.Image, Bitmap).GetPixel(10, 10).ToArgb)
                                Window.Button_Camera_Exit.PerformClick()
                                Stage = 2
                            End If
                        Case 2
                            ' Reopening waits for both the closed window and the log line, so the
                            ' first close is complete before the next ON.
                            If Window Is Nothing AndAlso UI.MainWindow().TextBox_Log.Text.Contains("CAMERA: camera OFF") Then
                                UI.Send("/fhem/setKamera=ON")
                                Stage = 3
                            End If
                        Case 3
                            If Window IsNot Nothing Then
                                UI.Send("/fhem/setKamera=OFF")
                                Stage = 4
                            End If
                        Case 4
                            ' OFF from FHEM must close the window and also clear Camera_Stat.
                            Return Window Is Nothing AndAlso Not Funktionen.Camera_Stat
                    End Select
                    Return False
                End Function, 40000))
        End Using
    End Sub

    <Fact>
    Public Sub PictureMake_LeavesThePictureInPictureDir_AndReportsIt()
        Using FHEM As New FHEMStandIn
            Dim Sent As Boolean = False
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    ' Sent keeps the two commands from being repeated on later passes.
                    If Not Sent AndAlso FHEM.Ready() Then
                        UI.Send("/fhem/picture_dir=WinConnect.PC%20picture_dir%20" & Pictures)
                        UI.Send("/fhem/picture_make=WinConnect.PC%20picture_make")
                        Sent = True
                    End If
                    ' The camera stops once the picture is taken.
                    Return FHEM.Reading("picture_lasterror") = "none" AndAlso Not Funktionen.Camera_Stat
                End Function, 40000))
            Dim Taken As String = FHEM.Reading("picture_filename")
            ' The picture is kept in the folder given by picture_dir, not in the camera folder.
            Assert.Equal(Pictures, IO.Path.GetDirectoryName(Taken))
            Using Picture As New Bitmap(Taken)
                Assert.Equal(New Size(640, 480), Picture.Size)
                ' Only the colour is checked, not an exact value: strongly blue, hardly red, as in
                ' the plain blue frame.
                Assert.True(Picture.GetPixel(10, 10).B > 200 AndAlso Picture.GetPixel(10, 10).R < 50)
            End Using
            ' Picture_Make is empty again once the picture is done.
            Assert.Equal("", Funktionen.Picture_Make)
        End Using
    End Sub

    <Fact>
    Public Sub PictureMake_WithoutPictureFolderOrCamera_ReportsTheError()
        Using FHEM As New FHEMStandIn
            Dim Stage As Integer = 0
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    Select Case Stage
                        Case 0
                            If FHEM.Ready() Then
                                ' The constructor created only Pictures, so its subfolder fehlt
                                ' does not exist. The reading must quote that path exactly in the
                                ' error text.
                                UI.Send("/fhem/picture_dir=WinConnect.PC%20picture_dir%20" & Pictures & "/fehlt")
                                UI.Send("/fhem/picture_make=WinConnect.PC%20picture_make")
                                Stage = 1
                            End If
                        Case 1
                            If FHEM.Reading("picture_lasterror") = "picture_dir '" & Pictures & "/fehlt' nicht gefunden" AndAlso Not Funktionen.Camera_Stat Then
                                ' Removing the camera folder deletes every frame, so the second
                                ' attempt, now with a valid picture_dir, must fail with "keine
                                ' Kamera gefunden".
                                IO.Directory.Delete(Camera, True)
                                UI.Send("/fhem/picture_dir=WinConnect.PC%20picture_dir%20" & Pictures)
                                UI.Send("/fhem/picture_make=WinConnect.PC%20picture_make")
                                Stage = 2
                            End If
                        Case 2
                            Return FHEM.Reading("picture_lasterror") = "keine Kamera gefunden" AndAlso Funktionen.Picture_Make = ""
                    End Select
                    Return False
                End Function, 40000))
            ' Neither failure may leave a file behind or set picture_filename.
            Assert.Empty(IO.Directory.GetFiles(Pictures))
            Assert.Null(FHEM.Reading("picture_filename"))
        End Using
    End Sub

    <Fact>
    Public Sub MotionAutodetect_AChangedPictureIsMotion_AStillOneIsNot()
        Using FHEM As New FHEMStandIn
            Dim Stage As Integer = 0
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    Select Case Stage
                        Case 0
                            If FHEM.Ready() Then
                                Watch()
                                Stage = 1
                            End If
                        Case 1
                            ' First the unchanged blue frame must be compared long enough and
                            ' reported as no motion.
                            If Compared() AndAlso FHEM.Reading("motion_detect") = "False" Then
                                ' A 320×240 red spot covers 76800 of 307200 pixels, which is 25 %.
                                Show(Color.Blue, New Rectangle(0, 0, 320, 240))
                                Stage = 2
                            End If
                        Case 2
                            If FHEM.Reading("motion_detect") = "True" Then
                                ' motion_last_picture must name a file that really exists.
                                Assert.True(IO.File.Exists(FHEM.Reading("motion_last_picture")))
                                Assert.Equal("True", FHEM.Reading("motion_autodetect"))
                                Stage = 3
                            End If
                        Case 3
                            ' Once the spotted frame is the one compared every time, it is still
                            ' and motion_detect drops back to False.
                            If FHEM.Reading("motion_detect") = "False" Then
                                UI.MainWindow().CheckBox_Motion_Autodetect.Checked = False
                                Stage = 4
                            End If
                        Case 4
                            ' Unchecking the box must switch autodetect off in FHEM and stop the
                            ' camera.
                            Return FHEM.Reading("motion_autodetect") = "False" AndAlso Not Funktionen.Camera_Stat
                    End Select
                    Return False
                End Function, 40000))
        End Using
    End Sub

    ''' <summary>
    ''' A pixel counts once its colour moves by more than 30, and motion is 5 % of the pixels:
    ''' a spot of 3 % is none, the whole picture a little darker is none, a spot of 6 % is.
    ''' Each motion keeps a picture.
    ''' </summary>
    <Fact>
    Public Sub MotionAutodetect_TheThreshold()
        Using FHEM As New FHEMStandIn
            Dim Stage As Integer = 0
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    Select Case Stage
                        Case 0
                            If FHEM.Ready() Then
                                Watch()
                                Stage = 1
                            End If
                        Case 1
                            If Compared() Then
                                ' A 100×90 spot is 9000 of 307200 pixels, about 2.9 %, which is
                                ' below 5 %.
                                Show(Color.Blue, New Rectangle(0, 0, 100, 90))
                                Stage = 2
                            End If
                        Case 2
                            If Compared() Then
                                ' Keeps the same spot and darkens only the background from blue
                                ' 255 to 180: the case that counts as no motion.
                                Show(Color.FromArgb(0, 0, 180), New Rectangle(0, 0, 100, 90))
                                Stage = 3
                            End If
                        Case 3
                            If Compared() Then
                                ' Neither the small spot nor the darkening has kept a picture.
                                Assert.Empty(IO.Directory.GetFiles(Pictures))
                                ' The spot grows from 100×90 to 100×282. The 100×192 pixels that
                                ' change are 19200 of 307200, which is 6.25 %, so this counts as
                                ' motion.
                                Show(Color.FromArgb(0, 0, 180), New Rectangle(0, 0, 100, 90 + 192))
                                Stage = 4
                            End If
                        Case 4
                            If FHEM.Reading("motion_detect") = "True" Then
                                UI.MainWindow().CheckBox_Motion_Autodetect.Checked = False
                                Stage = 5
                            End If
                        Case 5
                            Return Not Funktionen.Camera_Stat
                    End Select
                    Return False
                End Function, 40000))
            ' Exactly one picture, kept for the single motion.
            Assert.Single(IO.Directory.GetFiles(Pictures))
        End Using
    End Sub

End Class
