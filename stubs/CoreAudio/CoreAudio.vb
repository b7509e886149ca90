' Stand-in for the CoreAudio library: one playback and one recording device, whose volume, mute
' and peak meter are kept in memory (there is no sound card here).
Public Enum EDataFlow
    eRender
    eCapture
End Enum

Public Enum ERole
    eConsole
    eMultimedia
End Enum

Public Class MMDeviceEnumerator
    Private Shared ReadOnly Speakers As New MMDevice("Lautsprecher")
    Private Shared ReadOnly Microphone As New MMDevice("Mikrofon")

    ''' <summary>The default device for playing (eRender) or recording (eCapture).</summary>
    Public Function GetDefaultAudioEndpoint(ByVal DataFlow As EDataFlow, ByVal Role As ERole) As MMDevice
        Return If(DataFlow = EDataFlow.eRender, Speakers, Microphone)
    End Function
End Class

Public Class MMDevice
    Public ReadOnly Property FriendlyName As String
    Public ReadOnly Property AudioEndpointVolume As New AudioEndpointVolume
    Public ReadOnly Property AudioMeterInformation As New AudioMeterInformation

    Public Sub New(ByVal Name As String)
        FriendlyName = Name
    End Sub
End Class

Public Class AudioEndpointVolume
    Public Property MasterVolumeLevelScalar As Single
    Public Property Mute As Boolean
End Class

''' <summary>The peak level of what the device plays or hears, 0 for silence.</summary>
Public Class AudioMeterInformation
    Public Property MasterPeakValue As Single
End Class
