' Makes five library assemblies loadable from byte arrays held in the application's resources. At
' startup it registers a resolve handler, which matches the requested simple name and loads the
' matching resource.
Namespace My

    Partial Friend Class MyApplication

        Private Sub AppStart(ByVal sender As Object, ByVal e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            ' The runtime raises AssemblyResolve only after normal probing fails, so this handler
            ' supplies only assemblies not found on disk.
            AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveAssemblies
        End Sub

        Private Function ResolveAssemblies(ByVal sender As Object, ByVal e As ResolveEventArgs) As Reflection.Assembly
            ' Parsing the display name reduces, for example, "AWSSDK.Core, Version=…,
            ' Culture=neutral" to "AWSSDK.Core", so version, culture and key are ignored when
            ' matching.
            Dim requestedName As New Reflection.AssemblyName(e.Name)
            Dim result As Reflection.Assembly
            Select Case requestedName.Name
                Case "CoreAudio"
                    result = Reflection.Assembly.Load(My.Resources.CoreAudio)
                Case "GetCoreTempInfoNET"
                    result = Reflection.Assembly.Load(My.Resources.GetCoreTempInfoNET)
                Case "AWSSDK.Polly"
                    result = Reflection.Assembly.Load(My.Resources.AWSSDK_Polly)
                Case "AWSSDK.Core"
                    result = Reflection.Assembly.Load(My.Resources.AWSSDK_Core)
                Case "DirectShowLib-2005"
                    result = Reflection.Assembly.Load(My.Resources.DirectShowLib_2005)
                Case Else
                    ' Returning Nothing tells the runtime this handler cannot supply the assembly,
                    ' so resolution fails as it would without the handler.
                    result = Nothing
            End Select
            Return result
        End Function

    End Class
End Namespace
