Imports System.Reflection
Imports System.Windows.Forms
Imports WaveLib.AudioMixer
Imports IXRAVEL.CaptureAndPlayAudio

''' <summary>
''' J35 声音设置与 J1 的混音器一步：frmVoiceSetup、CaptureAudioDevice/PlayAudioDevice、clsConfigXML、
''' modMain.MaxMIDIVolume/LoadVoiceSetupInfoXMLFile，经 DirectSound、AudioMixer 与 SpeexCodec 替身。
''' </summary>
Public Class VoiceSetupTests

    ''' <summary>22050 Hz 16 位单声道的“语音”：起伏的 300 Hz 音，seconds 秒。</summary>
    Private Shared Function Voice(ByVal seconds As Double) As Byte()
        ' Produces n 16-bit samples: a 300 Hz tone under a sin² envelope with six swells, peaking
        ' at 8000 so it fits in a Short. For example, 0.8 s gives 17640 samples, or 35280 bytes.
        Dim n As Integer = CInt(22050 * seconds)
        Dim pcm(n * 2 - 1) As Byte
        For i As Integer = 0 To n - 1
            Dim v As Short = CShort(8000 * Math.Sin(Math.PI * i / n * 6) ^ 2 * Math.Sin(2 * Math.PI * 300 * i / 22050))
            BitConverter.GetBytes(v).CopyTo(pcm, i * 2)
        Next
        Return pcm
    End Function

    Private Shared Function Rms(ByVal pcm As Byte(), ByVal count As Integer) As Double
        Dim sum As Double = 0
        ' count is in bytes, so count \ 2 samples are summed. count must not exceed the buffer
        ' length, and a count below 2 gives 0/0, which is NaN.
        For i As Integer = 0 To count \ 2 - 1
            sum += CDbl(BitConverter.ToInt16(pcm, i * 2)) ^ 2
        Next
        Return Math.Sqrt(sum / (count \ 2))
    End Function

    Private Shared Function TempFile(ByVal name As String) As String
        ' The GUID keeps repeated or parallel runs from sharing files.
        Return Path.Combine(Path.GetTempPath(), "ixravel-voice-" & Guid.NewGuid().ToString("N") & "-" & name)
    End Function

    Private Shared Sub WaitFor(ByVal done As Func(Of Boolean), ByVal seconds As Integer)
        Dim deadline As Date = Now.AddSeconds(seconds)
        ' Returns quietly at the deadline, so callers must assert the condition themselves
        ' afterwards.
        While Not done() AndAlso Now < deadline
            Threading.Thread.Sleep(20)
        End While
    End Sub

    Private Shared Sub InvokeModMain(ByVal name As String)
        ' modMain is in the same assembly as clsNet. Its non-public static methods are called with
        ' no arguments.
        GetType(clsNet).Assembly.GetType("IXRAVEL.modMain").GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)
    End Sub

    ''' <summary>J35：对话框带回保存的选择，试听把麦克风经 Speex 送到扬声器，滑块改混音器，确定后保存并停止试听。</summary>
    <Fact>
    Public Sub VoiceSetupLoopsMicToSpeakersAndSavesOnConfirm()
        Dim saved As String = strConfigXMLFile
        ' Config.dat is redirected to a temp file so that saving leaves the real settings alone.
        ' The original path is put back at the end.
        strConfigXMLFile = TempFile("Config.dat")
        Dim capture As String = TempFile("mic.raw"), play As String = TempFile("play.raw")
        Dim pcm As Byte() = Voice(0.8)
        File.WriteAllBytes(capture, pcm)
        ' Microphone input comes from IXRAVEL_CAPTURE_FILE, and speaker output goes to
        ' IXRAVEL_PLAYBACK_FILE, which the timer polls.
        Environment.SetEnvironmentVariable("IXRAVEL_CAPTURE_FILE", capture)
        Environment.SetEnvironmentVariable("IXRAVEL_PLAYBACK_FILE", play)
        ' These saved choices are what the dialog must show when it opens.
        IXRAVELNet.MusicWorld.RecordingDeviceIndex = 1
        IXRAVELNet.MusicWorld.RecordingDeviceVolume = 20000
        IXRAVELNet.MusicWorld.PlaybackDeviceIndex = 0
        IXRAVELNet.MusicWorld.PlaybackDeviceVolume = 40000
        Dim owner As New Form
        ' A visible form on this thread is disabled while the dialog is modal, and it must be
        ' enabled again once the dialog closes.
        owner.Show()
        Dim dlg As New frmVoiceSetup
        Dim shown As String = ""
        Dim played As Byte() = Nothing
        Dim deadline As Date = Now.AddSeconds(15)
        Dim timer As New Timer With {.Interval = 50}
        ' Tick runs on the UI thread during ShowDialog. It waits until the playback file holds the
        ' whole clip or 15 s have passed. It then records what the dialog shows, changes the
        ' volume and playback device, and clicks Confirm.
        AddHandler timer.Tick,
            Sub()
                If (Not File.Exists(play) OrElse New FileInfo(play).Length < pcm.Length) AndAlso Now < deadline Then Return
                timer.Stop()
                played = File.ReadAllBytes(play)
                ' The expected result is "1,20000,20000": the saved device index and volume appear
                ' in the controls, and the recording mixer line is already at 20000.
                shown = dlg.cbxCaptureDevices.SelectedIndex & "," & dlg.tbrCaptureVolume.Value & "," & New Mixers().Recording.UserLines(0).Volume
                dlg.tbrCaptureVolume.Value = 30000
                dlg.cbxPlayDevices.SelectedIndex = 1
                dlg.btnConfirm.PerformClick()
            End Sub
        timer.Start()
        Try
            dlg.ShowDialog()
            Dim size As Long = New FileInfo(play).Length
            ' If Confirm stopped playback, the file does not grow during the next 300 ms.
            Threading.Thread.Sleep(300)
            Assert.Equal(size, New FileInfo(play).Length)
            Assert.True(owner.Enabled)
        Finally
            owner.Dispose()
            Environment.SetEnvironmentVariable("IXRAVEL_CAPTURE_FILE", Nothing)
            Environment.SetEnvironmentVariable("IXRAVEL_PLAYBACK_FILE", Nothing)
        End Try
        Assert.Equal("1,20000,20000", shown)
        ' Up to 1280 bytes (two 640-byte Speex frames) may be lost, and up to 44100 bytes (one
        ' second at 22050 Hz, 16-bit) may be added.
        Assert.InRange(played.Length, pcm.Length - 1280, pcm.Length + 44100)
        ' Over the guaranteed part, loudness must stay within 25% of the source after the Speex
        ' round trip.
        Assert.InRange(Rms(played, pcm.Length - 1280), Rms(pcm, pcm.Length) * 0.75, Rms(pcm, pcm.Length) * 1.25)
        ' The slider change to 30000 reached the mixer. A fresh clsConfigXML and MusicWorld must
        ' both hold the confirmed values.
        Assert.Equal(30000, New Mixers().Recording.UserLines(0).Volume)
        Dim xml As New clsConfigXML
        Assert.Equal("1,30000,1,40000", xml.RecordingDeviceIndex & "," & xml.RecordingDeviceVolume & "," & xml.PlaybackDeviceIndex & "," & xml.PlaybackDeviceVolume)
        With IXRAVELNet.MusicWorld
            Assert.Equal("1,30000,1,40000", .RecordingDeviceIndex & "," & .RecordingDeviceVolume & "," & .PlaybackDeviceIndex & "," & .PlaybackDeviceVolume)
        End With
        strConfigXMLFile = saved
    End Sub

    ''' <summary>J1 的混音器一步：启动时从 Config.dat 读回声音设置，并把合成器线路开到最大。</summary>
    <Fact>
    Public Sub StartReadsVoiceSetupAndMaxesSynthesizer()
        Dim saved As String = strConfigXMLFile
        strConfigXMLFile = TempFile("Config.dat")
        ' Setting clsConfigXML properties writes Config.dat, so these are the values the start-up
        ' load must read back.
        Dim xml As New clsConfigXML
        xml.RecordingDeviceIndex = 1
        xml.RecordingDeviceVolume = 1234
        xml.PlaybackDeviceIndex = 1
        xml.PlaybackDeviceVolume = 4321
        Dim mixers As New Mixers
        Dim synth As MixerLine = mixers.Playback.UserLines(1)
        Assert.Equal(MIXERLINE_COMPONENTTYPE.SRC_SYNTHESIZER, synth.ComponentType)
        synth.Volume = 100
        ' Loading runs before maximizing, in the same order as at start-up.
        InvokeModMain("LoadVoiceSetupInfoXMLFile")
        InvokeModMain("MaxMIDIVolume")
        ' The config path is restored before the asserts, so a failing assert still leaves it
        ' correct.
        strConfigXMLFile = saved
        Assert.Equal(synth.VolumeMax, synth.Volume)
        With IXRAVELNet.MusicWorld
            Assert.Equal("1,1234,1,4321", .RecordingDeviceIndex & "," & .RecordingDeviceVolume & "," & .PlaybackDeviceIndex & "," & .PlaybackDeviceVolume)
        End With
    End Sub

    ''' <summary>录音缓冲的两半按顺序读出，每半一帧，以 NewVoice 交出。</summary>
    <Fact>
    Public Sub CaptureRaisesBufferHalvesInOrder()
        Dim capture As String = TempFile("mic.raw")
        Dim pcm(22050 - 1) As Byte
        ' Sample k holds k+1, so every 16-bit value is distinct and any gap or reordering shows up
        ' in the comparison.
        For i As Integer = 0 To pcm.Length - 1 Step 2
            BitConverter.GetBytes(CShort(i \ 2 + 1)).CopyTo(pcm, i)
        Next
        File.WriteAllBytes(capture, pcm)
        Environment.SetEnvironmentVariable("IXRAVEL_CAPTURE_FILE", capture)
        Dim received As New IO.MemoryStream
        ' Halves are 640 bytes. The 22050-byte file holds 34 whole halves, which is more than the
        ' 12 the test waits for.
        Dim device As New CaptureAudioDevice(Guid.Empty, 640)
        ' NewVoice is raised off the test thread, so the stream is locked both when written and
        ' when read. Halves of any other size are ignored.
        AddHandler device.NewVoice, Sub()
                                        Dim half As Byte() = CType(device.GetCaptureData, Byte())
                                        SyncLock received
                                            If half.Length = 640 Then received.Write(half, 0, 640)
                                        End SyncLock
                                    End Sub
        Try
            device.Start()
            WaitFor(Function() received.Length >= 640 * 12, 10)
        Finally
            device.Stop()
            device.Dispose()
            Environment.SetEnvironmentVariable("IXRAVEL_CAPTURE_FILE", Nothing)
        End Try
        SyncLock received
            Assert.True(received.Length >= 640 * 12, "halves received: " & received.Length \ 640)
            ' The first 12 halves must match the file byte for byte and in order.
            Assert.Equal(pcm.Take(640 * 12).ToArray(), received.ToArray().Take(640 * 12).ToArray())
        End SyncLock
    End Sub

    ''' <summary>Speex 宽带编码再解码：整帧数据长度不变，响度相近。</summary>
    <Fact>
    Public Sub SpeexRoundTripKeepsWholeFrames()
        Dim encoder As New SpeexCodec.SpeexEncoder(SpeexCodec.BandMode.Wide, 8)
        Dim decoder As New SpeexCodec.SpeexDecoder(SpeexCodec.BandMode.Wide)
        ' Frame_Size is used as a byte count here. Ten frames are 6400 bytes (3200 samples), taken
        ' from the 13230 bytes of a 0.3 s voice.
        Dim pcm As Byte() = Voice(0.3).Take(encoder.Frame_Size * 10).ToArray()
        ' Wide band runs at quality 8. Decoding ten whole frames must return exactly the same
        ' number of bytes.
        Dim decoded As Byte() = decoder.Decode(encoder.Encode(pcm))
        Assert.Equal(640, encoder.Frame_Size)
        Assert.Equal(pcm.Length, decoded.Length)
        Assert.InRange(Rms(decoded, decoded.Length), Rms(pcm, pcm.Length) * 0.75, Rms(pcm, pcm.Length) * 1.25)
    End Sub

    ''' <summary>Config.dat：新文件得默认值，写入的值由另一个实例读回。</summary>
    <Fact>
    Public Sub ConfigDatIsWrittenAndReadBack()
        Dim saved As String = strConfigXMLFile
        strConfigXMLFile = TempFile("Config.dat")
        Try
            Dim first As New clsConfigXML
            ' A missing file yields index 0 and volume 65535 for both devices.
            Assert.Equal("0,65535,0,65535", first.RecordingDeviceIndex & "," & first.RecordingDeviceVolume & "," & first.PlaybackDeviceIndex & "," & first.PlaybackDeviceVolume)
            first.RecordingDeviceVolume = 12345
            first.PlaybackDeviceIndex = 1
            ' The second instance sees the first one's changes, so each setter writes the file
            ' without any separate save call.
            Dim second As New clsConfigXML
            Assert.Equal("0,12345,1,65535", second.RecordingDeviceIndex & "," & second.RecordingDeviceVolume & "," & second.PlaybackDeviceIndex & "," & second.PlaybackDeviceVolume)
            Assert.Contains("<RecordingDeviceVolume>12345</RecordingDeviceVolume>", File.ReadAllText(strConfigXMLFile))
        Finally
            strConfigXMLFile = saved
        End Try
    End Sub
End Class
