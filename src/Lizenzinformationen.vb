''' <summary>
''' Stores the user's licence choice as "1" (agree) or "0" under the per-user WinControl registry
''' key, then closes; start accepts only "1".
''' </summary>
Public Class Lizenzinformationen
    Private Sub Button_Agree_Click(sender As Object, e As EventArgs) Handles Button_Agree.Click
        Registry_Write_Value_User("Software\SyvaNix\WinControl", "EULA", "1")
        Me.Close()
    End Sub

    Private Sub Button_NoAgree_Click(sender As Object, e As EventArgs) Handles Button_NoAgree.Click
        Registry_Write_Value_User("Software\SyvaNix\WinControl", "EULA", "0")
        Me.Close()
    End Sub
End Class
