' Stand-in for WaveLib.AudioMixer, an outside library that can't be had here. Written from its
' callers (modMain.vb MaxMIDIVolume and frmVoiceSetup.vb in IXRAVEL) with only what they use.

Namespace WaveLib.AudioMixer

    ''' <summary>
    ''' The one plain mixer the stand-in pretends to have: a recording device with a microphone
    ''' line and a playback device with wave-out and synthesizer lines. Volumes live here, shared
    ''' by every Mixers instance in the process, so a value set through one is read back through
    ''' any other, and every live Mixer showing the changed line is told about it.
    ''' </summary>
    Friend NotInheritable Class MixerStore
        Friend Const VolumeMax As Integer = 65535
        Private Const StartVolume As Integer = 49151

        ''' <summary>The only device on each side; -1 (the sound mapper) resolves to it.</summary>
        Friend Const OnlyDeviceId As Integer = 0

        Friend Structure LineSpec
            Public ComponentType As MIXERLINE_COMPONENTTYPE
            Public Channels As Integer
            Public Sub New(ByVal componentType As MIXERLINE_COMPONENTTYPE, ByVal channels As Integer)
                Me.ComponentType = componentType
                Me.Channels = channels
            End Sub
        End Structure

        Private Shared ReadOnly Gate As New Object
        Private Shared ReadOnly Volumes As New Dictionary(Of String, Integer())
        Private Shared ReadOnly LiveMixers As New List(Of WeakReference)

        Private Sub New()
        End Sub

        Friend Shared Function DeviceName(ByVal recording As Boolean) As String
            Return If(recording, "Stand-in mixer (recording)", "Stand-in mixer (playback)")
        End Function

        Friend Shared Function Lines(ByVal recording As Boolean) As LineSpec()
            If recording Then
                Return New LineSpec() {New LineSpec(MIXERLINE_COMPONENTTYPE.SRC_MICROPHONE, 1)}
            End If
            Return New LineSpec() {New LineSpec(MIXERLINE_COMPONENTTYPE.SRC_WAVEOUT, 2),
                                   New LineSpec(MIXERLINE_COMPONENTTYPE.SRC_SYNTHESIZER, 2)}
        End Function

        Friend Shared Function ResolveDevice(ByVal deviceId As Integer) As Integer
            If deviceId = -1 OrElse deviceId = OnlyDeviceId Then Return OnlyDeviceId
            Throw New ArgumentOutOfRangeException("deviceId", deviceId, "No mixer device has this id.")
        End Function

        Private Shared Function Key(ByVal recording As Boolean, ByVal deviceId As Integer, ByVal componentType As MIXERLINE_COMPONENTTYPE) As String
            Return If(recording, "R", "P") & deviceId.ToString() & ":" & CInt(componentType).ToString()
        End Function

        ''' <summary>The stored channel volumes, created at the start volume on first use.</summary>
        Private Shared Function Slot(ByVal recording As Boolean, ByVal deviceId As Integer, ByVal spec As LineSpec) As Integer()
            Dim k As String = Key(recording, deviceId, spec.ComponentType)
            Dim values As Integer() = Nothing
            If Not Volumes.TryGetValue(k, values) Then
                values = New Integer(spec.Channels - 1) {}
                For i As Integer = 0 To values.Length - 1
                    values(i) = StartVolume
                Next
                Volumes.Add(k, values)
            End If
            Return values
        End Function

        Friend Shared Function GetVolume(ByVal recording As Boolean, ByVal deviceId As Integer, ByVal spec As LineSpec, ByVal channelIndex As Integer) As Integer
            SyncLock Gate
                Dim values As Integer() = Slot(recording, deviceId, spec)
                If channelIndex < 0 Then
                    Dim loudest As Integer = 0
                    For Each v As Integer In values
                        If v > loudest Then loudest = v
                    Next
                    Return loudest
                End If
                Return values(Math.Min(channelIndex, values.Length - 1))
            End SyncLock
        End Function

        ''' <summary>
        ''' Stores the value (channelIndex -1 means every channel), then tells every live Mixer of
        ''' that side and device. The events are raised after the lock is left, on the caller's
        ''' thread.
        ''' </summary>
        Friend Shared Sub SetVolume(ByVal recording As Boolean, ByVal deviceId As Integer, ByVal spec As LineSpec, ByVal channelIndex As Integer, ByVal value As Integer)
            Dim listeners As New List(Of Mixer)
            SyncLock Gate
                Dim values As Integer() = Slot(recording, deviceId, spec)
                If channelIndex < 0 Then
                    For i As Integer = 0 To values.Length - 1
                        values(i) = value
                    Next
                Else
                    values(Math.Min(channelIndex, values.Length - 1)) = value
                End If
                For i As Integer = LiveMixers.Count - 1 To 0 Step -1
                    Dim m As Mixer = TryCast(LiveMixers(i).Target, Mixer)
                    If m Is Nothing Then
                        LiveMixers.RemoveAt(i)
                    Else
                        listeners.Insert(0, m)
                    End If
                Next
            End SyncLock
            For Each m As Mixer In listeners
                m.NotifyLineChanged(recording, deviceId, spec.ComponentType)
            Next
        End Sub

        Friend Shared Sub Register(ByVal mixer As Mixer)
            SyncLock Gate
                LiveMixers.Add(New WeakReference(mixer))
            End SyncLock
        End Sub
    End Class

End Namespace
