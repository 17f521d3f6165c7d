' Stand-in for WaveLib.AudioMixer, an outside library that can't be had here. Written from its
' callers (modMain.vb MaxMIDIVolume and frmVoiceSetup.vb in IXRAVEL) with only what they use.

Namespace WaveLib.AudioMixer

    ''' <summary>The lines of a Mixer's device; Item gives the same object for an index every time.</summary>
    Public Class MixerLines
        Private ReadOnly mItems As MixerLine()

        Friend Sub New(ByVal items As List(Of MixerLine))
            mItems = items.ToArray()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mItems.Length
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As MixerLine
            Get
                Return mItems(index)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One source line with a volume from 0 to VolumeMax (65535). Channel picks which channel the
    ''' next Volume read or write refers to and keeps that choice; on a one-channel line Left and
    ''' Right both mean that channel. Writes outside 0..VolumeMax are clamped into it.
    ''' </summary>
    Public Class MixerLine
        Private ReadOnly mRecording As Boolean
        Private ReadOnly mDeviceId As Integer
        Private ReadOnly mSpec As MixerStore.LineSpec
        Private mChannel As Global.WaveLib.AudioMixer.Channel = Global.WaveLib.AudioMixer.Channel.All

        Friend Sub New(ByVal recording As Boolean, ByVal deviceId As Integer, ByVal spec As MixerStore.LineSpec)
            mRecording = recording
            mDeviceId = deviceId
            mSpec = spec
        End Sub

        Friend ReadOnly Property DeviceId As Integer
            Get
                Return mDeviceId
            End Get
        End Property

        Public ReadOnly Property ComponentType As MIXERLINE_COMPONENTTYPE
            Get
                Return mSpec.ComponentType
            End Get
        End Property

        Public ReadOnly Property Channels As Integer
            Get
                Return mSpec.Channels
            End Get
        End Property

        Public Property Channel As Global.WaveLib.AudioMixer.Channel
            Get
                Return mChannel
            End Get
            Set(ByVal value As Global.WaveLib.AudioMixer.Channel)
                mChannel = value
            End Set
        End Property

        Public ReadOnly Property VolumeMax As Integer
            Get
                Return MixerStore.VolumeMax
            End Get
        End Property

        Public Property Volume As Integer
            Get
                Return MixerStore.GetVolume(mRecording, mDeviceId, mSpec, ChannelIndex())
            End Get
            Set(ByVal value As Integer)
                Dim clamped As Integer = Math.Max(0, Math.Min(MixerStore.VolumeMax, value))
                MixerStore.SetVolume(mRecording, mDeviceId, mSpec, ChannelIndex(), clamped)
            End Set
        End Property

        ''' <summary>-1 for every channel, otherwise the channel's position on this line.</summary>
        Private Function ChannelIndex() As Integer
            Select Case mChannel
                Case Global.WaveLib.AudioMixer.Channel.Left
                    Return 0
                Case Global.WaveLib.AudioMixer.Channel.Right
                    Return If(mSpec.Channels > 1, 1, 0)
                Case Else
                    Return -1
            End Select
        End Function
    End Class

End Namespace
