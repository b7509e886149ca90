''' <summary>J6 brightness through the command server and the WMI stand-in.</summary>
Public Class WMITests

    Public Sub New()
        UI.ClearSettings()
        UI.SeedRegistry()
    End Sub

    Private Shared Function Ready(ByVal FHEM As FHEMStandIn) As Boolean
        Return Funktionen.WinControl_Server_IsStarted AndAlso Funktionen.FHEM_IsConnected AndAlso Funktionen.FHEM_SET_Arraylist.Count = 0 AndAlso FHEM.Reading("state") = "on"
    End Function

    <Fact>
    Public Sub SetBrightness_ChangesTheBrightnessReading()
        Using FHEM As New FHEMStandIn
            Dim Sent As Boolean = False
            Assert.True(UI.Run(Sub() UI.MainWindow().Show(),
                Function()
                    If Not Sent AndAlso Ready(FHEM) AndAlso FHEM.Reading("brightness") IsNot Nothing Then
                        UI.Send("/fhem/setBrightness=30")
                        Sent = True
                    End If
                    Return Sent AndAlso FHEM.Reading("brightness") = "30"
                End Function))
        End Using
    End Sub

End Class
