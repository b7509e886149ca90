''' <summary>
''' Switches the camera feature off by setting the shared Camera_Mode to "OFF", both when this
''' window closes and when its exit button is clicked. On load, the window stays above other windows
''' and its exit button is drawn flat with no visible border.
''' </summary>
Public Class Kamera


    Private Sub Kamera_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        Camera_Mode = "OFF"
    End Sub

    Private Sub Kamera_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.TopMost = True
        Me.BringToFront()

        Button_Camera_Exit.FlatStyle = FlatStyle.Flat
        Button_Camera_Exit.FlatAppearance.BorderSize = 0
        Button_Camera_Exit.FlatAppearance.MouseDownBackColor = Color.Transparent
        Button_Camera_Exit.FlatAppearance.MouseOverBackColor = Color.Transparent
        Button_Camera_Exit.BackColor = Color.Transparent
    End Sub

    Private Sub Button_Camera_Exit_Click(sender As Object, e As EventArgs) Handles Button_Camera_Exit.Click
        ' This handler only changes the mode and does not close the window itself.
        Camera_Mode="OFF"
    End Sub

End Class
