' Stand-in for WaveLib.AudioMixer, an outside library that can't be had here. Written from its
' callers (modMain.vb MaxMIDIVolume and frmVoiceSetup.vb in IXRAVEL) with only what they use.

Namespace WaveLib.AudioMixer

    ''' <summary>
    ''' Both sides of the sound card: Recording (microphone) and Playback (wave out, synthesizer).
    ''' </summary>
    Public Class Mixers
        Private ReadOnly mRecording As Mixer
        Private ReadOnly mPlayback As Mixer

        Public Sub New()
            mRecording = New Mixer(True)
            mPlayback = New Mixer(False)
        End Sub

        Public ReadOnly Property Recording As Mixer
            Get
                Return mRecording
            End Get
        End Property

        Public ReadOnly Property Playback As Mixer
            Get
                Return mPlayback
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One side of the sound card. Set DeviceId (-1 is the sound mapper) before reading
    ''' UserLines; the lines stay the same objects until another device is chosen, so a caller can
    ''' compare the line passed to MixerLineChanged with one it kept.
    ''' </summary>
    Public Class Mixer
        Private ReadOnly mRecording As Boolean
        Private ReadOnly mLinesGate As New Object
        Private mDeviceId As Integer = -1
        Private mLines As MixerLines

        ''' <summary>
        ''' Raised on the thread that set the volume, once for each Mixer (of any Mixers instance)
        ''' whose UserLines show the changed line, with that Mixer's own line object.
        ''' </summary>
        Public Event MixerLineChanged(ByVal mixer As Mixer, ByVal line As MixerLine)

        Friend Sub New(ByVal recording As Boolean)
            mRecording = recording
            MixerStore.Register(Me)
        End Sub

        ''' <summary>A fresh list on each read: the one device of this side.</summary>
        Public ReadOnly Property Devices As List(Of MixerDetail)
            Get
                Dim detail As New MixerDetail
                detail.DeviceId = MixerStore.OnlyDeviceId
                detail.MixerName = MixerStore.DeviceName(mRecording)
                detail.SupportWaveIn = mRecording
                detail.SupportWaveOut = Not mRecording
                Dim list As New List(Of MixerDetail)
                list.Add(detail)
                Return list
            End Get
        End Property

        Public Property DeviceId As Integer
            Get
                Return mDeviceId
            End Get
            Set(ByVal value As Integer)
                Dim resolved As Integer = MixerStore.ResolveDevice(value)
                SyncLock mLinesGate
                    If mLines IsNot Nothing AndAlso MixerStore.ResolveDevice(mDeviceId) <> resolved Then
                        mLines = Nothing
                    End If
                    mDeviceId = value
                End SyncLock
            End Set
        End Property

        Public ReadOnly Property UserLines As MixerLines
            Get
                SyncLock mLinesGate
                    If mLines Is Nothing Then
                        Dim device As Integer = MixerStore.ResolveDevice(mDeviceId)
                        Dim specs As MixerStore.LineSpec() = MixerStore.Lines(mRecording)
                        Dim items As New List(Of MixerLine)
                        For Each spec As MixerStore.LineSpec In specs
                            items.Add(New MixerLine(mRecording, device, spec))
                        Next
                        mLines = New MixerLines(items)
                    End If
                    Return mLines
                End SyncLock
            End Get
        End Property

        Friend Sub NotifyLineChanged(ByVal recording As Boolean, ByVal deviceId As Integer, ByVal componentType As MIXERLINE_COMPONENTTYPE)
            If recording <> mRecording Then Return
            Dim lines As MixerLines
            SyncLock mLinesGate
                lines = mLines
            End SyncLock
            ' A Mixer that never handed out lines has nothing a caller could compare with.
            If lines Is Nothing Then Return
            For i As Integer = 0 To lines.Count - 1
                Dim line As MixerLine = lines(i)
                If line.DeviceId = deviceId AndAlso line.ComponentType = componentType Then
                    RaiseEvent MixerLineChanged(Me, line)
                End If
            Next
        End Sub
    End Class

End Namespace
