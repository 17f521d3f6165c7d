' Stand-in for WaveLib.AudioMixer, an outside library that can't be had here. Written from its
' callers (modMain.vb MaxMIDIVolume and frmVoiceSetup.vb in IXRAVEL) with only what they use.

Namespace WaveLib.AudioMixer

    ''' <summary>
    ''' One mixer device as listed by Mixer.Devices. frmVoiceSetup also builds its own entry for the
    ''' sound mapper (DeviceId -1) and puts both kinds in a combo box, which shows ToString.
    ''' </summary>
    Public Class MixerDetail
        Public Property DeviceId As Integer
        Public Property MixerName As String
        Public Property SupportWaveIn As Boolean
        Public Property SupportWaveOut As Boolean

        Public Overrides Function ToString() As String
            Return MixerName
        End Function
    End Class

End Namespace
