''' <summary>Every resource the program reads loads under Mono.</summary>
Public Class ResourceTests

    <Fact>
    Public Sub Resources_AllLoad()
        ' Each key is the name that the assembly built from its byte array must report once
        ' loaded. A mismatch fails the test, and so does a load error.
        Dim Assemblies As New Dictionary(Of String, Byte()) From {
            {"AWSSDK.Core", Resources.AWSSDK_Core}, {"AWSSDK.Polly", Resources.AWSSDK_Polly},
            {"CoreAudio", Resources.CoreAudio}, {"DirectShowLib-2005", Resources.DirectShowLib_2005},
            {"GetCoreTempInfoNET", Resources.GetCoreTempInfoNET}}
        For Each Entry In Assemblies
            ' Assembly.Load from a byte array throws on bytes that are not an assembly, so this
            ' also checks that the resource is readable.
            Assert.Equal(Entry.Key, Reflection.Assembly.Load(Entry.Value).GetName.Name)
        Next

        ' Each image property is cast to Bitmap. A width above zero shows that the image decoded
        ' to a real picture.
        For Each Picture As Drawing.Bitmap In {Resources.at, Resources.door, Resources.FS20_off, Resources.FS20_on, Resources.on_for_timer,
                                                Resources.script_add, Resources.script_delete, Resources.script_edit, Resources.script_go, Resources.script_save}
            Assert.True(Picture.Width > 0)
        Next
        For Each Symbol As Drawing.Icon In {Resources.fhem_connected, Resources.fhem_disconnected, Resources.fhem_nodevice}
            Assert.True(Symbol.Width > 0)
        Next

        ' The licence form's own resource file must hold non-empty text for its rich text box.
        Assert.NotEmpty(New ComponentModel.ComponentResourceManager(GetType(Lizenzinformationen)).GetString("RichTextBox1.Text"))
    End Sub

End Class
