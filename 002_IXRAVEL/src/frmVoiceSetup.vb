' Runs a voice settings dialog: the user picks a capture device and a playback device, sets each
' one's mixer volume, and hears their own voice played straight back as a test. On load, both
' combo boxes are filled with a sound-mapper entry followed by the mixer devices, and the saved
' indices and volumes are restored. Each selection change calls LoadLines, which binds the
' matching mixer line to a trackbar through its Tag, and then StartTest, which rebuilds the
' capture and playback devices. Captured frames go through a Speex encoder and decoder and are
' written to playback. mAvoidEvents stops trackbar changes made by the code itself from being
' written back to the mixer.
Imports WaveLib.AudioMixer
Imports Microsoft.DirectX.DirectSound
Imports IXRAVEL.CaptureAndPlayAudio

Public Class frmVoiceSetup
    ''' <summary>
    ''' DirectSound capture devices; StartTest indexes this collection with the capture combo box's
    ''' SelectedIndex.
    ''' </summary>
    Private CaptureDevicesCollection As New CaptureDevicesCollection()
    Private PlayDevicesCollection As New DevicesCollection()

    ''' <summary>
    ''' WithEvents is what lets CaptureAudioDevice_NewVoice receive the NewVoice event.
    ''' </summary>
    Friend WithEvents CaptureAudioDevice As CaptureAudioDevice

    Private PlayAudioDevice As PlayAudioDevice
    Private SpeexEncoder As SpeexCodec.SpeexEncoder
    Private SpeexDecoder As SpeexCodec.SpeexDecoder
    Private mMixers As Mixers
    ''' <summary>
    ''' True while the form itself sets a trackbar value, so tBar_ValueChanged returns without
    ''' writing that value to the mixer line.
    ''' </summary>
    Private mAvoidEvents As Boolean

    Private Sub frmVoiceSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '创建混音器并设置事件
        mMixers = New Mixers
        ' Both mixers share one handler, which finds the affected trackbar by comparing each
        ' trackbar's Tag with the changed line.
        AddHandler mMixers.Recording.MixerLineChanged, AddressOf mMixer_MixerLineChanged
        AddHandler mMixers.Playback.MixerLineChanged, AddressOf mMixer_MixerLineChanged

        'Mixer devices
        Dim SoundMapperDetail As New MixerDetail ' 临时的mixer设备变量
        SoundMapperDetail = New MixerDetail      ' 创建一个新对象,并将它分配给一个MixerDetail类型的临时mixer设备变量  
        ' Added first, so index 0 of the combo box is always the mapper entry and is the default
        ' selection.
        SoundMapperDetail.DeviceId = -1 ' USE MICROSOFT SOUND MAPPER - Input or Output device -1表示麦克风或者扬声器
        SoundMapperDetail.MixerName = "主声音捕获驱动程序"
        ' 因为是麦克风,所以 类型 = "输入".
        SoundMapperDetail.SupportWaveIn = True
        cbxCaptureDevices.Items.Add(SoundMapperDetail) ' 将SoundMapperDetail对象添加到outputmixerdevices  

        ' Add recording devices
        For Each device As MixerDetail In mMixers.Recording.Devices
            cbxCaptureDevices.Items.Add(device)
        Next

        ' Setting SelectedIndex raises SelectedIndexChanged, which runs LoadLines and StartTest.
        ' The playback box has no items yet (SelectedIndex -1), so StartTest does nothing at this
        ' point.
        cbxCaptureDevices.SelectedIndex = 0

        '-------------------------------------------

        SoundMapperDetail = New MixerDetail
        SoundMapperDetail.DeviceId = -1 ' USE MICROSOFT SOUND MAPPER - Input or Output device -1表示麦克风或者扬声器
        SoundMapperDetail.MixerName = "主声音驱动程序"
        ' 因为是扬声器,所以 类型 = "输出"
        SoundMapperDetail.SupportWaveOut = True
        cbxPlayDevices.Items.Add(SoundMapperDetail) ' 将SoundMapperDetail对象添加到outputmixerdevices  

        ' Add play devices
        For Each device As MixerDetail In mMixers.Playback.Devices
            cbxPlayDevices.Items.Add(device)
        Next

        ' Both boxes now have a selection, so the SelectedIndexChanged raised here makes StartTest
        ' build the capture and playback devices.
        cbxPlayDevices.SelectedIndex = 0

        With IXRAVELNet
            ' Only the upper bound is checked. With 3 items, a saved index of 2 is used; a saved
            ' index of 5 falls back to 0 and the default volume.
            If .MusicWorld.RecordingDeviceIndex <= cbxCaptureDevices.Items.Count - 1 Then
                cbxCaptureDevices.SelectedIndex = .MusicWorld.RecordingDeviceIndex
                ' TrackBar.Value must lie within Minimum..Maximum or the setter throws. The range
                ' is 0..65535 once LoadLines has found a matching mixer line, and stays at the
                ' designer's 0..255 otherwise, so the value is kept within Maximum.
                tbrCaptureVolume.Value = Math.Min(.MusicWorld.RecordingDeviceVolume, tbrCaptureVolume.Maximum)
            Else
                cbxCaptureDevices.SelectedIndex = 0
                ' The default is capped by Maximum: with the designer's 0..255 range it becomes
                ' 255; after LoadLines has set 0..65535 it stays 25308.
                tbrCaptureVolume.Value = Math.Min(25308, tbrCaptureVolume.Maximum)
            End If

            If .MusicWorld.PlaybackDeviceIndex <= cbxPlayDevices.Items.Count - 1 Then
                cbxPlayDevices.SelectedIndex = .MusicWorld.PlaybackDeviceIndex
                tbrPlayVolume.Value = Math.Min(.MusicWorld.PlaybackDeviceVolume, tbrPlayVolume.Maximum)
            Else
                cbxPlayDevices.SelectedIndex = 0
                tbrPlayVolume.Value = Math.Min(25308, tbrPlayVolume.Maximum)
            End If
        End With
    End Sub

    ''' <summary>
    ''' The mixer reports a line change here. The matching trackbar is updated from the line's
    ''' current volume without writing the value back.
    ''' </summary>
    Private Sub mMixer_MixerLineChanged(ByVal sourceMixer As Mixer, ByVal line As MixerLine)
        mAvoidEvents = True
        Try
            ' 取左、右声道的音量,才能设置左右声道的平衡 Values from mixer
            Dim Value As Single = -1 ' 设置初始值为 -1

            ' 使用循环语句需要处理两个音量控件的Trackbar控件
            Dim i As Integer
            Dim tbrVolume As New TrackBar
            For i = 0 To 1
                ' 使用循环语句需要处理两个音量控件的Trackbar控件 ( 输入音量,输出音量)

                If i = 0 Then ' 第一次循环,赋值"输入音量"做处理
                    tbrVolume = tbrCaptureVolume
                Else ' 第二次循环,赋值"输出音量"做处理
                    tbrVolume = tbrPlayVolume
                End If
                ' Tag holds Nothing until LoadLines finds a matching line, so a trackbar with no
                ' line never matches.
                Dim barLine As MixerLine = tbrVolume.Tag ' 从TrackBar的tag属性,取TrackBar对应的MixerLine

                ' 如果Trackbar对应的MixerLine对象 = mixer传入的line参数, 就更新Trackbar的值
                If barLine Is line Then
                    ' 得到左右声道声音的大小,进行比较.如果一致,就取单声道，否则需要进一步确定左右声道的平衡情况
                    Dim maxValue As Integer = 0

                    ' 仅有单个声道的处理
                    If line.Channels <> 2 Then
                        ' 只有一个声道,不需要确定左右声道的平衡情况,即,使用单声道处理即可
                        maxValue = line.Volume
                    Else
                        ' 注意: 每个声道都可以指定音量的大小.分别处理左右声道
                        ' 得到左声道和右声道的音量大小
                        line.Channel = Channel.Left
                        ' Volume is read for whichever channel was selected just before, so the
                        ' channel must be switched before each read.
                        Dim leftValue As Integer = line.Volume
                        line.Channel = Channel.Right
                        Dim rightValue As Integer = line.Volume

                        ' The louder channel sets the trackbar. For example, left 40000 and right
                        ' 20000 give maxValue 40000 and Value -(1 - 0.5) = -0.5.
                        If leftValue > rightValue Then ' 左声道声音大于右声道
                            maxValue = leftValue
                            If leftValue <> 0 AndAlso rightValue <> 0 Then ' 左声道、右声道均不等于0
                                ' 由传入声道大小,得到声道平衡值 Back是负值
                                Value = If(maxValue > 0, -(1 - CSng(rightValue) / CSng(leftValue)), 0)
                            End If
                        Else  ' 右声道声音大于左声道 或者    左右声道声音相同
                            maxValue = rightValue
                            If leftValue <> 0 AndAlso rightValue <> 0 Then
                                Value = If(maxValue > 0, 1 - CSng(leftValue) / CSng(rightValue), 0)
                            End If
                        End If
                    End If

                    ' Setting Value raises ValueChanged, but mAvoidEvents is True here, so nothing
                    ' is written back.
                    If maxValue >= 0 Then ' 仅设置正值
                        tbrVolume.Value = maxValue
                    End If

                    ' A line is bound to at most one trackbar, so the search stops at the first
                    ' match.
                    Exit For
                End If

            Next

        Finally
            ' Finally clears the flag even if the Value setter throws, so later user changes still
            ' reach the mixer.
            mAvoidEvents = False
        End Try
    End Sub

    ''' <summary>
    ''' Points the recording or playback mixer at the selected device, then scans its user lines.
    ''' For a source, it looks for a microphone or wave-in line; for a destination, a wave-out line.
    ''' If several lines match, the last one ends up in Tag and on the trackbar. If none match, the
    ''' Tag and range from before stay in place.
    ''' </summary>
    Private Sub LoadLines(ByVal targetType As MixerType)
        ' 使用循环语句处理输入控件和输出控件.

        ' 处理前的清理工作
        Dim tbrVolume As New TrackBar ' 当前使用的trackbar控件,放在一个变量里. 定义一个空的新控件变量
        If targetType = MixerType.Source Then
            tbrVolume = tbrCaptureVolume
        ElseIf targetType = MixerType.Destination Then
            tbrVolume = tbrPlayVolume
        End If


        Dim userLines As MixerLines
        If targetType = MixerType.Source Then
            ' The mapper entry gives DeviceId -1.
            mMixers.Recording.DeviceId = CType(cbxCaptureDevices.SelectedItem, MixerDetail).DeviceId
            userLines = mMixers.Recording.UserLines
        Else
            mMixers.Playback.DeviceId = CType(cbxPlayDevices.SelectedItem, MixerDetail).DeviceId
            userLines = mMixers.Playback.UserLines
        End If

        ' 循环处理输入控件对应的mixerLines(一般为3个: 麦克风、线路输入、混音)
        For i As Integer = 0 To userLines.Count - 1

            Dim currentLine As MixerLine = userLines(i)
            ' And and Or here do not short-circuit, so every comparison is evaluated for each
            ' line.
            If (targetType = MixerType.Source And currentLine.ComponentType = MIXERLINE_COMPONENTTYPE.SRC_MICROPHONE) Or _
               (targetType = MixerType.Source And currentLine.ComponentType = MIXERLINE_COMPONENTTYPE.DST_WAVEIN) Or _
               (targetType = MixerType.Destination And currentLine.ComponentType = MIXERLINE_COMPONENTTYPE.SRC_WAVEOUT) Then

                ' 循环处理输入控件,设置相关属性
                tbrVolume.LargeChange = 10000
                ' The full 16-bit range is used. SmallChange and TickFrequency are both 65536 \ 10
                ' = 6553.
                tbrVolume.Maximum = UInt16.MaxValue '一般设置为65535  
                tbrVolume.SmallChange = (UInt16.MaxValue + 1) \ 10
                tbrVolume.TickFrequency = (UInt16.MaxValue + 1) \ 10
                ' The Tag reference is how tBar_ValueChanged and mMixer_MixerLineChanged find the
                ' line.
                tbrVolume.Tag = currentLine ' 在Tag属性处，记录mixline用于调用

                ' 得到左右声道声音的大小,进行比较.如果一致,就取单声道，否则需要进一步确定左右声道的平衡情况
                Dim maxValue As Integer = 0
                Dim Value As Single = 0 ' 平衡的意义,可以不用

                ' 仅有单个声道的处理
                If userLines(i).Channels <> 2 Then
                    ' 只有一个声道,不需要确定左右声道的平衡情况,即,使用单声道处理即可
                    maxValue = userLines(i).Volume
                Else
                    ' 注意: 每个声道都可以指定音量的大小.分别处理左右声道
                    ' 得到左声道和右声道的音量大小
                    userLines(i).Channel = Channel.Left
                    Dim leftValue As Integer = userLines(i).Volume
                    userLines(i).Channel = Channel.Right
                    Dim rightValue As Integer = userLines(i).Volume

                    If leftValue > rightValue Then ' 左声道声音大于右声道
                        maxValue = leftValue
                        ' 由传入声道大小,得到声道平衡值 Back是负值
                        Value = If(maxValue > 0, -(1 - CSng(rightValue) / CSng(leftValue)), 0)
                    Else  ' 右声道声音大于左声道 或者    左右声道声音相同
                        maxValue = rightValue
                        Value = If(maxValue > 0, 1 - CSng(leftValue) / CSng(rightValue), 0)
                    End If
                End If

                ' A negative volume disables the trackbar instead of assigning it.
                If maxValue >= 0 Then
                    ' Shown without writing it back, so ValueChanged keeps the line's balance.
                    mAvoidEvents = True
                    tbrVolume.Value = maxValue
                    mAvoidEvents = False
                Else
                    tbrVolume.Enabled = False
                End If
            End If
        Next i ' 循环处理输入控件对应的mixerLines

    End Sub

    ''' <summary>
    ''' Shared by both trackbars; the sender tells which one changed.
    ''' </summary>
    Private Sub tBar_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbrCaptureVolume.ValueChanged, tbrPlayVolume.ValueChanged
        If mAvoidEvents Then
            Return
        End If
        Dim tbar As TrackBar = CType(sender, TrackBar)
        ' Without a MixerLine that LoadLines stored in Tag there is no line to set.
        Dim barLine As MixerLine = CType(tbar.Tag, MixerLine)
        If barLine Is Nothing Then Return
        ' Channel.All writes the same volume to every channel, so dragging the trackbar replaces
        ' any left/right difference the line had.
        barLine.Channel = Channel.All
        barLine.Volume = tbar.Value
    End Sub

    Private Sub frmVoiceSetup_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        CaptureAudioDevice.Dispose()

        PlayAudioDevice.Dispose()
    End Sub

    '-------------------------------------------------------------
    Private Sub btnConfirm_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnConfirm.Click
        ' Filled with the same four values that are stored in MusicWorld below.
        Dim xml As New clsConfigXML

        xml.RecordingDeviceIndex = cbxCaptureDevices.SelectedIndex
        xml.RecordingDeviceVolume = tbrCaptureVolume.Value

        xml.PlaybackDeviceIndex = cbxPlayDevices.SelectedIndex
        xml.PlaybackDeviceVolume = tbrPlayVolume.Value

        With modMain.IXRAVELNet

            ' Load reads these MusicWorld values the next time the dialog opens.
            .MusicWorld.RecordingDeviceIndex = cbxCaptureDevices.SelectedIndex
            .MusicWorld.RecordingDeviceVolume = tbrCaptureVolume.Value

            .MusicWorld.PlaybackDeviceIndex = cbxPlayDevices.SelectedIndex
            .MusicWorld.PlaybackDeviceVolume = tbrPlayVolume.Value

        End With

        ' Disposing raises Disposed, which releases both audio devices.
        Me.Close()
        ' Dispose raises Disposed, which releases the test capture and playback devices.
        Me.Dispose()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.Close()
        Me.Dispose()
    End Sub


    '-------------------------------------------------------------
    Private Sub cbxCaptureDevices_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxCaptureDevices.SelectedIndexChanged
        ' The line is reloaded first so the trackbar shows the new device's volume, then the
        ' loopback test is restarted on it.
        LoadLines(MixerType.Source)
        StartTest()
    End Sub

    Private Sub cbxPlayDevices_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxPlayDevices.SelectedIndexChanged
        LoadLines(MixerType.Destination)
        StartTest()
    End Sub

    '-------------------------------------------------------------
    Private Sub StartTest()
        ' Both boxes need a selection, because each device is looked up by its box's index.
        If (cbxCaptureDevices.SelectedIndex >= 0) And (cbxPlayDevices.SelectedIndex >= 0) Then
            If Not (CaptureAudioDevice Is Nothing) Then
                ' The previous capture device is disposed before a new one is created, so only one
                ' capture runs at a time.
                CaptureAudioDevice.Dispose()
            End If

            ' Wide band, quality 8. The encoder's Frame_Size sets the size of each captured block,
            ' so every NewVoice buffer is one encoder frame.
            SpeexEncoder = New SpeexCodec.SpeexEncoder(SpeexCodec.BandMode.Wide, 8)
            CaptureAudioDevice = New CaptureAudioDevice(CaptureDevicesCollection(cbxCaptureDevices.SelectedIndex).DriverGuid, SpeexEncoder.Frame_Size)

            If Not (PlayAudioDevice Is Nothing) Then
                PlayAudioDevice.Dispose()
            End If

            SpeexDecoder = New SpeexCodec.SpeexDecoder(SpeexCodec.BandMode.Wide)
            PlayAudioDevice = New PlayAudioDevice(PlayDevicesCollection(cbxPlayDevices.SelectedIndex).DriverGuid, Me.Handle, SpeexDecoder.Frame_Size)

            ' Only capture is started; playback is fed frame by frame from NewVoice.
            CaptureAudioDevice.Start()
        End If
    End Sub

    ''' <summary>
    ''' Each captured frame is encoded and decoded straight away and then played, so the user hears
    ''' the codec's output.
    ''' </summary>
    Private Sub CaptureAudioDevice_NewVoice() Handles CaptureAudioDevice.NewVoice
        Dim buffer() As Byte = CType(CaptureAudioDevice.GetCaptureData, Byte())

        Dim bytespeex As Byte() = SpeexEncoder.Encode(buffer)

        Dim decodedBytes As Byte() = Nothing

        Try
            ' If decoding fails, the message is printed and decodedBytes stays Nothing when it is
            ' passed to Write.
            decodedBytes = SpeexDecoder.Decode(bytespeex)
        Catch ex As Exception
            Debug.Print(ex.Message)
        End Try

        PlayAudioDevice.Write(decodedBytes)
    End Sub

End Class
