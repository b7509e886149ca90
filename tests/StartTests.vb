Imports Microsoft.Win32

''' <summary>J1 start and J2 licence gate, through start's own Load as the program shows it.</summary>
Public Class StartTests

    Public Sub New()
        UI.SeedRegistry()
    End Sub

    Private Shared Function EULA() As String
        Return Funktionen.RegistryUserReadValue(Funktionen.WinControl_Const_RegistryPath, "EULA")
    End Function

    <Fact>
    Public Sub Start_WithLicenceAgreed_ShowsMainWindow()
        UI.ClearSettings()
        Funktionen.Registry_Write_Value_User(Funktionen.WinControl_Const_RegistryPath, "EULA", "1")

        Dim Shown As Boolean = UI.Run(Sub() Global.WinControl.My.MyProject.Forms.start.Show(),
                                      Function() UI.OpenForm(Of Form1)() IsNot Nothing AndAlso UI.OpenForm(Of Form1).Visible)

        Assert.True(Shown)
        Assert.Null(UI.OpenForm(Of Lizenzinformationen))
    End Sub

    <Fact>
    Public Sub Licence_Agree_StoresEULAAndGoesOn()
        UI.ClearSettings()
        Using Program As Process = UI.StartProgram("")
            Assert.True(UI.ClickWindow("^Stimme zu$"))

            Assert.NotEqual("", UI.WaitForWindow("^FHEM WinConnect$"))
            Assert.False(Program.HasExited)
            UI.Stop(Program)
        End Using
        Assert.Equal("1", EULA())
    End Sub

    <Fact>
    Public Sub Licence_Decline_StoresEULAAndEnds()
        UI.ClearSettings()
        Using Program As Process = UI.StartProgram("")
            Assert.True(UI.ClickWindow("^Ablehnen$"))

            Assert.True(Program.WaitForExit(15000))
        End Using
        Assert.Equal("0", EULA())
    End Sub

    <Fact>
    Public Sub MainWindow_Beenden_EndsProgram()
        UI.ClearSettings()
        Funktionen.Registry_Write_Value_User(Funktionen.WinControl_Const_RegistryPath, "EULA", "1")
        Using Program As Process = UI.StartProgram("")
            Assert.True(UI.ClickWindow("^Beenden$"))

            Assert.True(Program.WaitForExit(15000))
        End Using
    End Sub

End Class
