' Stand-in for the CoreAudio library: an audio device whose volume and mute are kept in memory.
Public Class MMDevice
    Public ReadOnly Property AudioEndpointVolume As New AudioEndpointVolume
End Class

Public Class AudioEndpointVolume
    Public Property MasterVolumeLevelScalar As Single
    Public Property Mute As Boolean
End Class
