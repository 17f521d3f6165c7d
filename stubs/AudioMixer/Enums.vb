' Stand-in for WaveLib.AudioMixer, an outside library that can't be had here. Written from its
' callers (modMain.vb MaxMIDIVolume and frmVoiceSetup.vb in IXRAVEL) with only what they use.

Namespace WaveLib.AudioMixer

    ''' <summary>
    ''' Which side frmVoiceSetup.LoadLines works on: Source for the recording mixer (capture
    ''' volume), Destination for the playback mixer (speaker volume). The library itself does not
    ''' read it.
    ''' </summary>
    Public Enum MixerType
        Source
        Destination
    End Enum

    ''' <summary>
    ''' The kinds of line the callers look for. DST_WAVEIN is compared against but no line of the
    ''' stand-in has it.
    ''' </summary>
    Public Enum MIXERLINE_COMPONENTTYPE
        DST_WAVEIN
        SRC_MICROPHONE
        SRC_WAVEOUT
        SRC_SYNTHESIZER
    End Enum

    ''' <summary>
    ''' Which channel of a line the next MixerLine.Volume read or write refers to. All reads the
    ''' louder channel and writes every channel.
    ''' </summary>
    Public Enum Channel
        All
        Left
        Right
    End Enum

End Namespace
