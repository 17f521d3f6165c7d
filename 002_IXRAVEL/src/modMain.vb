Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports Microsoft.DirectX
Imports WaveLib.AudioMixer

Module modMain
    ''' <summary>
    ''' Comma-terminated list of integers between 21 and 108, the same range the key handlers
    ''' accept; each entry, including the last, is followed by a comma, so a split on commas yields
    ''' a trailing empty item.
    ''' </summary>
    Public Const StrWhite As String = "21,23,24,26,28,29,31,33,35,36,38,40,41,43,45,47,48,50,52,53,55,57,59,60,62,64,65,67,69,71,72,74,76,77,79,81,83,84,86,88,89,91,93,95,96,98,100,101,103,105,107,108,"
    ''' <summary>
    ''' Comma-terminated list of the numbers 0 through 7; like the other lists here, its trailing
    ''' comma leaves an empty last element after a split.
    ''' </summary>
    Public Const strShowInstrument As String = "0,1,2,3,4,5,6,7,"
    ''' <summary>
    ''' Comma-separated instrument names in one string, ending with a comma, so the position of a
    ''' name in the split result gives its index.
    ''' </summary>
    Public Const MIDITone As String = "三角钢琴,亮音钢琴,三角电钢琴,酒吧钢琴,电钢琴1,电钢琴2,大键琴,古钢琴,钢片琴,铁琴,音乐盒,抖音琴,立奏木琴,柔音木琴,管钟,扬琴,爵士风琴,敲击风琴,摇滚风琴,教堂风琴,簧风琴,手风琴,口琴,探戈手风琴,古典吉他,民谣吉他,爵士电吉他,电吉他,闷音电吉他,浊音电吉他,变音电吉他,和音吉他,原音贝司,手弹电贝司,匹克电贝司,颤音贝司,重贝司1,重贝司2,合成贝司1,合成贝司2,小提琴,中提琴,大提琴,低音提琴,颤弓弦乐,弹拨弦乐,竖琴,定音鼓,弦乐合奏1,弦乐合奏2,合成弦乐1,合成弦乐2,(啊)诗歌,(喔)语音,合成人声,打击交响乐,小号,伸缩号,低音号,闷音小号,法国号,铜管乐,合成铜管1,合成铜管2,低音萨克管,中音萨克管,次中音萨克管,上低音萨克管,双簧管,英国管,低音管,单簧管,短笛,长笛,直笛,排笛,吹瓶声,尺八萧,笛哨声,陶笛,方波,锯齿波,诗歌,合成吹管,合成电吉他,人声键盘,五度合音,贝司前奏,新时代,温暖音,合音,合唱,弹弓,金属,光耀,横扫,雨声,音轨,水晶,大气,明亮,倩女幽影,发音,科幻,西塔琴,五弦琴,三味线,十三弦琴,卡利玛钟琴,苏格兰风笛,古提琴,唢呐,叮当铃,阿哥哥鼓,钢鼓,木块,日本太鼓,古高音鼓,合成鼓,钹,磨弦,呼吸,海浪,鸟鸣,电话,直升机,拍手,枪声,"
    ''' <summary>
    ''' The three data file paths are built once, when the module first loads, from the folder of
    ''' the running executable, so they follow the program wherever it is installed rather than the
    ''' current directory.
    ''' </summary>
    Public strLocalMIDIXMLFile As String = System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\LocalMIDI.dat"
    Public strConfigXMLFile As String = System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\Config.dat"
    Public strMemberInfoXMLFile As String = System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\MemberInfo\MemberInfo.dat"

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses further down can bind keyboard, playback and
    ''' network events to the handlers in this module.
    ''' </summary>
    Friend WithEvents IXRAVELInstrument As New Instrument
    Friend WithEvents IXRAVELMidiInfo As New clsMIDIFileInfo
    Friend WithEvents MidiPlayer As New clsMIDIPlayer
    Friend WithEvents IXRAVELNet As New clsNet

    ''' <summary>
    ''' The forms are created eagerly and shared; handlers on other threads reach them only through
    ''' SetControlProperty and the related helpers, which marshal calls onto the UI thread.
    ''' </summary>
    Public _frmMain As New frmMain
    Public _frmMIDIPlayer As New frmMIDIPlayer
    Public _frmMusicWorld As New frmMusicWorld

    Public _device As Direct3D.Device = Nothing
    Public arrayNoteKeyInfo() As stucNoteKeyInfo
    ''' <summary>
    ''' Declared with index 0, so each sprite pool starts with one default (hidden) element;
    ''' MidiPlayerIni later replaces the pools with empty arrays and the key handlers grow
    ''' arrayNoteOnSprite one slot at a time.
    ''' </summary>
    Public arraySprite(0) As stucNoteSprite
    Public arrayNoteOnSprite(0) As stucNoteSprite
    Public arrayHitSprite(0) As stucNoteSprite
    Public arrayBarLineSprite(0) As stucBarLineSprite
    Public arrayBarStaffSprite(0) As stucBarLineSprite
    Public arrayDamperPedalSprite(0) As stucBarLineSprite
    ''' <summary>
    ''' Stays False until set elsewhere; both key handlers ignore every note while it is False, so
    ''' keyboard input during startup has no effect.
    ''' </summary>
    Public bolApplicationBootComplete As Boolean

    Public tspTop As New ToolStripPanel
    Public tsTop As New ToolStrip
    Public _texttureStaffBackImage As Direct3D.Texture
    Public _texttureStaffArrive As Direct3D.Texture

    Public Structure strucNoteColor
        Public red As Color
        Public orange As Color
        Public yellor As Color
        Public green As Color
        Public blue As Color
        Public purple As Color
        ''' <summary>
        ''' Writes into the module-level NoteColor rather than into the instance it is called on, so
        ''' calling it through any value fills the shared palette; Main calls it once before the
        ''' forms are shown.
        ''' </summary>
        Public Sub Initialize()
            NoteColor.red = Color.FromArgb(227, 115, 119)
            NoteColor.orange = Color.FromArgb(239, 182, 98)
            NoteColor.yellor = Color.FromArgb(239, 230, 118)
            NoteColor.green = Color.FromArgb(145, 222, 85)
            NoteColor.blue = Color.FromArgb(126, 167, 211)
            NoteColor.purple = Color.FromArgb(174, 123, 189)
        End Sub
    End Structure

    ''' <summary>
    ''' Shared palette read by drawing code; all its colors stay empty until NoteColor.Initialize
    ''' has run.
    ''' </summary>
    Public NoteColor As strucNoteColor

    ''' <summary>
    ''' Used for bar lines, staff lines and damper pedal marks alike; trackID and eventID tie a
    ''' sprite back to the MIDI event that produced it.
    ''' </summary>
    Public Structure stucBarLineSprite
        Public position As Point
        Public show As Boolean
        Public StartTime As Integer
        Public height As Integer
        Public width As Integer

        Public trackID As Byte
        Public eventID As Integer
    End Structure

    Public Structure stucFingersSprite
        Public position As Point
        Public show As Boolean
        Public fingers As Char
        Public trackID As Byte
        Public eventID As Integer
    End Structure

    ''' <summary>
    ''' A falling note on the play field; position.Y grows as the note falls, and the judging code
    ''' compares it with the play field height to find how near the note is to the keyboard line.
    ''' </summary>
    Public Structure stucNoteSprite
        Public position As Point
        Public white As Boolean
        Public show As Boolean
        Public StartTime As Integer
        Public width As Integer
        Public height As Integer
        Public note As Byte
        Public Velocity As Byte
        Public fingers As Char
        Public hitType As Int16 '-1:未命中;0:飘移;1:错误;2:错过;3:不准;4:一般;5准确
        Public trackID As Byte
        Public eventID As Integer
    End Structure

    ''' <summary>
    ''' Per-key layout, indexed by MIDI note minus 21, so index 0 is note 21 and index 87 is note
    ''' 108.
    ''' </summary>
    Public Structure stucNoteKeyInfo
        Public x As Integer
        Public white As Boolean
        Public width As Integer
    End Structure

    ''' <summary>
    ''' arrayMIDIHead holds the 14-byte file header; each arrayTrk element holds one whole track
    ''' chunk including its 8-byte chunk header.
    ''' </summary>
    Public Structure stucMIDIInfoArray
        Public arrayMIDIHead() As Byte
        Public arrayTrk()() As Byte
    End Structure

    ''' <summary>
    ''' Busy flag shared by the XML read and write helpers; while it is True the other helper polls
    ''' every 100 ms instead of touching the file.
    ''' </summary>
    Private bolLockXML As Boolean

    ''' <summary>
    ''' Startup order matters: the update check may end the process before anything else loads, the
    ''' voice settings are applied before the network starts, and the MIDI devices are chosen and
    ''' opened before the main form is shown modally; once that form closes, the network session is
    ''' ended, a three second pause follows, and the updater is launched if a new client was
    ''' announced.
    ''' </summary>
    <STAThread()> _
    Public Sub Main()
        ' The current process counts itself, so a count above one means another instance with the
        ' same process name is already running.
        If Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName).Length > 1 Then
            MsgBox("IXRAVEL 已经运行！     ", MsgBoxStyle.Exclamation, "禁止运行")
            End
        End If
        CheckUpdateClient()

        LoadVoiceSetupInfoXMLFile()
        ' Any mixer failure is swallowed so a machine without the expected playback mixer still
        ' starts.
        Try
            MaxMIDIVolume()
        Catch ex As Exception

        End Try
        NoteColor.Initialize()

        Try
            IXRAVELNet.InitializeNet()
        Catch ex As Exception
            MsgBox("网络连接失败!(" & ex.Message & ")", MsgBoxStyle.Exclamation, "IXRAVEL")
        End Try

        Dim MIDIInDev As Integer
        Dim MIDIOutDev As Integer
        Dim MIDIInNumber As Integer
        Dim MIDIOutNumber As Integer

        MIDIInNumber = midiInGetNumDevs()
        If MIDIInNumber > 0 Then
            ' Every input device is checked, so when several match one of the two names, the last
            ' match becomes the input device.
            For MIDIInDev = 0 To MIDIInNumber - 1
                If Instrument.InDeviceNames()(MIDIInDev) = "USB Audio Device" Or Instrument.InDeviceNames()(MIDIInDev) = "USB Midi Cable" Then
                    IXRAVELInstrument.InputDeviceName = Instrument.InDeviceNames()(MIDIInDev)
                End If
            Next
        Else
            MsgBox("没有发现MIDI键盘", MsgBoxStyle.Exclamation, "IXRAVEL")
        End If

        MIDIOutNumber = midiOutGetNumDevs()
        If MIDIOutNumber > 0 Then
            Dim MidiOutDevCaps As MIDIOUTCAPS
            ' Only the first nine characters of each output product name are compared, and the
            ' last matching device wins; when none matches, OutputDeviceName keeps whatever the
            ' Instrument object already held.
            For MIDIOutDev = 0 To MIDIOutNumber - 1
                midiOutGetDevCaps(MIDIOutDev, MidiOutDevCaps, Len(MidiOutDevCaps))
                If Mid$(MidiOutDevCaps.szPname, 1, 9) = "Microsoft" Then
                    IXRAVELInstrument.OutputDeviceName = Instrument.OutDeviceNames()(MIDIOutDev)
                End If
            Next
        Else
            MsgBox("没有发现MIDI输出设备", MsgBoxStyle.Exclamation, "IXRAVEL")
        End If

        ' An open failure is reported but startup continues, so the program can still run without
        ' working MIDI hardware.
        Try
            IXRAVELInstrument.Open()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "IXRAVEL")
        End Try

        _frmMain.ShowDialog()

        If IXRAVELNet.MusicWorld.LoginServerStatus = modNet.LoginServerStatusCode.登录成功 Then IXRAVELNet.LogoutServer()
        NetExitApplication()
        ' The three second pause gives the exit message sent by NetExitApplication time to leave
        ' before the process ends.
        System.Threading.Thread.Sleep(3000)
        If _frmMain.bolUpdateClient Then
            Shell(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Application.ExecutablePath), "Update.exe"), AppWinStyle.NormalFocus)
        End If
        End
    End Sub

    ''' <summary>
    ''' Copies the stored recording and playback device indexes and volumes into the network state
    ''' before InitializeNet runs.
    ''' </summary>
    Private Sub LoadVoiceSetupInfoXMLFile()
        Dim XML As New clsConfigXML
        With IXRAVELNet
            .MusicWorld.RecordingDeviceIndex = XML.RecordingDeviceIndex
            .MusicWorld.RecordingDeviceVolume = XML.RecordingDeviceVolume
            .MusicWorld.PlaybackDeviceIndex = XML.PlaybackDeviceIndex
            .MusicWorld.PlaybackDeviceVolume = XML.PlaybackDeviceVolume
        End With
    End Sub

    ''' <summary>
    ''' Uses only the first playback device and raises every synthesizer source line on it to that
    ''' line's maximum volume; other lines are left as they are.
    ''' </summary>
    Private Sub MaxMIDIVolume()
        Dim mixerControl As New Mixers
        mixerControl.Playback.DeviceId = mixerControl.Playback.Devices(0).DeviceId
        Dim userLines As MixerLines = mixerControl.Playback.UserLines
        For i = 0 To userLines.Count - 1
            Dim userLine As MixerLine = userLines(i)
            If userLine.ComponentType = MIXERLINE_COMPONENTTYPE.SRC_SYNTHESIZER Then userLine.Volume = userLine.VolumeMax
        Next
        mixerControl = Nothing
    End Sub

    Private Sub CheckUpdateClient()
        Dim strPath As String = System.IO.Path.GetDirectoryName(Application.ExecutablePath)
        If Not Dir(strPath & "\Update\IXRAVEL.exe", vbNormal) = "" Then
            Dim verNewVersion As Version
            Dim verOldVersion As Version
            Try
                verNewVersion = System.Reflection.AssemblyName.GetAssemblyName(strPath & "\Update\IXRAVEL.exe").Version
            Catch ex As Exception
                verNewVersion = New Version("0.0.0.0")
            End Try
            verOldVersion = Reflection.Assembly.GetExecutingAssembly.GetName.Version
            If verNewVersion > verOldVersion Then
                Shell(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Application.ExecutablePath), "Update.exe"), AppWinStyle.NormalFocus)
                End
            Else
                Kill(strPath & "\Update\IXRAVEL.exe")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sends the first 8 bytes of the session key as the exit notice; Array.Copy throws if the key
    ''' holds fewer than 8 bytes, and nothing is sent when no session key exists.
    ''' </summary>
    Public Sub NetExitApplication()
        If Not IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey Is Nothing Then
            Dim ByteData(7) As Byte
            Array.Copy(IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey, 0, ByteData, 0, 8)
            IXRAVELNet.SendToServer(ModuleID.MemberShip, clsNet.NetSubCode.ExitApplication, ByteData, False)
        End If
    End Sub
    Private Sub MidiPlayer_ABPositionChange() Handles MidiPlayer.ABPositionChange
        _frmMIDIPlayer.trkbarPosition.SegmentStart = MidiPlayer.PositionA
        _frmMIDIPlayer.trkbarPosition.SegmentEnd = MidiPlayer.PositionB
    End Sub

    ''' <summary>
    ''' The trackbar works in scaled ticks: its maximum is the MIDI length times the speed factor,
    ''' so for a length of 10000 at factor 1.5 the maximum becomes 15000, and the A/B segment and
    ''' the current tick are copied back from the bar so the player uses the rescaled values.
    ''' </summary>
    Private Sub MidiPlayer_PlaySpeedParameterChange() Handles MidiPlayer.PlaySpeedParameterChange
        With _frmMain.tspBottom.Items("PlaySpeedStatus")
            .Text = "演奏速度:" & CInt(MidiPlayer.PlaySpeedParameter * 100) & "%"
        End With
        _frmMIDIPlayer.trkbarPosition.Maximum = IXRAVELMidiInfo.MidiInfo.MidiLength * MidiPlayer.PlaySpeedParameter
        MidiPlayer.PositionA = _frmMIDIPlayer.trkbarPosition.SegmentStart
        MidiPlayer.PositionB = _frmMIDIPlayer.trkbarPosition.SegmentEnd
        MidiPlayer.TickNum = _frmMIDIPlayer.trkbarPosition.Value
        _frmMIDIPlayer.ShowStaticNote()
        ' Format returns a string, which VB converts back to a number for the comparison; this
        ' menu item stays enabled above 0.1 and the other one below 4, which keeps the factor
        ' inside those bounds.
        If Format(MidiPlayer.PlaySpeedParameter, "0.#") > 0.1 Then
            DirectCast(DirectCast(_frmMain.ms.Items("ControlMenu"), ToolStripMenuItem).DropDownItems("PlaySpeedMenu"), ToolStripMenuItem).DropDownItems("PlaySpeedQuick").Enabled = True
        Else
            DirectCast(DirectCast(_frmMain.ms.Items("ControlMenu"), ToolStripMenuItem).DropDownItems("PlaySpeedMenu"), ToolStripMenuItem).DropDownItems("PlaySpeedQuick").Enabled = False
        End If
        If Format(MidiPlayer.PlaySpeedParameter, "0.#") < 4 Then
            DirectCast(DirectCast(_frmMain.ms.Items("ControlMenu"), ToolStripMenuItem).DropDownItems("PlaySpeedMenu"), ToolStripMenuItem).DropDownItems("PlaySpeedSlow").Enabled = True
        Else
            DirectCast(DirectCast(_frmMain.ms.Items("ControlMenu"), ToolStripMenuItem).DropDownItems("PlaySpeedMenu"), ToolStripMenuItem).DropDownItems("PlaySpeedSlow").Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' ShowToPlayTime is in milliseconds; CInt rounds halves to even, so 2500 shows as 2 seconds
    ''' and 3500 as 4.
    ''' </summary>
    Private Sub MidiPlayer_ShowToPlayTimeChange() Handles MidiPlayer.ShowToPlayTimeChange
        With _frmMain.tspBottom.Items("DownSpeedStatus")
            .Text = "下落速度:" & CInt(MidiPlayer.ShowToPlayTime / 1000) & "秒"
        End With
        _frmMIDIPlayer.ShowStaticNote()
        ' This item is enabled above 1000 ms and the other below 7000 ms, which limits the fall
        ' time to that range.
        If MidiPlayer.ShowToPlayTime > 1000 Then
            DirectCast(DirectCast(_frmMain.ms.Items("ControlMenu"), ToolStripMenuItem).DropDownItems("DownSpeedMenu"), ToolStripMenuItem).DropDownItems("DownSpeedQuick").Enabled = True
        Else
            DirectCast(DirectCast(_frmMain.ms.Items("ControlMenu"), ToolStripMenuItem).DropDownItems("DownSpeedMenu"), ToolStripMenuItem).DropDownItems("DownSpeedQuick").Enabled = False
        End If
        If MidiPlayer.ShowToPlayTime < 7000 Then
            DirectCast(DirectCast(_frmMain.ms.Items("ControlMenu"), ToolStripMenuItem).DropDownItems("DownSpeedMenu"), ToolStripMenuItem).DropDownItems("DownSpeedSlow").Enabled = True
        Else
            DirectCast(DirectCast(_frmMain.ms.Items("ControlMenu"), ToolStripMenuItem).DropDownItems("DownSpeedMenu"), ToolStripMenuItem).DropDownItems("DownSpeedSlow").Enabled = False
        End If
    End Sub

    Private Sub MIDIPlayer_Tick() Handles MidiPlayer.Tick
        _frmMIDIPlayer.PlayMIDI()
    End Sub

    Private Sub MidiPlayer_PlayStatusChange() Handles MidiPlayer.PlayStatusChange
        _frmMIDIPlayer.MidiPlayerPlayStatusChange()
    End Sub

    ''' <summary>
    ''' Only notes 21 to 108 after startup are handled; the note is forwarded to the room as status
    ''' 144 when the user is in a room with room MIDI on, then marked as held and shown on the
    ''' on-screen keyboard.
    ''' </summary>
    Private Sub YOPOYAinstrument_NoteOn(ByRef Channel As Byte, ByRef Note As Byte, ByRef Velocity As Byte, ByRef Cancel As Boolean) Handles IXRAVELInstrument.NoteOn
        If Note >= 21 And Note <= 108 And bolApplicationBootComplete Then
            Dim i As Integer
            With IXRAVELNet
                If Not .MusicWorld.CurrentUserInfo.RoomID = 0 And .MusicWorld.CurrentUserInfo.IsRoomMIDI Then
                    IXRAVELNet.WriteSendMIDIBuffer(144, Note, Velocity)
                End If
            End With

            MidiPlayer.NoteOn(Note) = True
            keyNoteOn(Note)
            ' While not playing, pressing the expected next note while one of notes 21, 36, 96 or
            ' 108 is held clears the keyboard, hides all held-key sprites and calls
            ' PlayMIDIOperation; during playback, note 96 with 36 held or note 108 with 21 held
            ' calls it as well.
            If Not MidiPlayer.PlayStatus = MidiPlayStatus.Playing Then
                If Note = MidiPlayer.NextNote Then
                    If MidiPlayer.NoteOn(36) Or MidiPlayer.NoteOn(96) Or MidiPlayer.NoteOn(21) Or MidiPlayer.NoteOn(108) Then
                        ClearKeyboard()
                        For i = 0 To arrayNoteOnSprite.Length - 1
                            If arrayNoteOnSprite(i).show Then arrayNoteOnSprite(i).show = False
                        Next
                        MidiPlayer.PlayMIDIOperation()
                    End If
                End If
            Else
                If Note = 96 Then
                    If MidiPlayer.NoteOn(36) Then MidiPlayer.PlayMIDIOperation()
                End If
                If Note = 108 Then
                    If MidiPlayer.NoteOn(21) Then MidiPlayer.PlayMIDIOperation()
                End If
            End If

            ' Judging runs during playback, or while paused with TrainMode on; because And binds
            ' tighter than Or, TrainMode matters only in the paused case.
            Dim HitType As Integer = -1
            With _frmMIDIPlayer
                If MidiPlayer.PlayStatus = MidiPlayStatus.Playing Or
                        MidiPlayer.PlayStatus = MidiPlayStatus.Paused And MidiPlayer.TrainMode Then
                    For i = 0 To arraySprite.Length - 1
                        If arraySprite(i).show Then
                            If arraySprite(i).note = Note And arraySprite(i).hitType = -1 Then
                                ' Distance in pixels between the note sprite's Y position and the
                                ' play field height; the checks then go 5, 10, 15 and 20 for hit
                                ' types 5 down to 2, and 21 to 30 for type 1.
                                Dim intDistance As Integer = Math.Abs(arraySprite(i).position.Y - .pbxMain.Height)
                                If intDistance <= 20 Then
                                    ' Within 20 pixels the score added is 22 minus the distance: a
                                    ' distance of 3 gives type 5 and 19 points, and 12 gives type
                                    ' 3 and 10 points; 21 to 30 pixels always gives 1 point.
                                    If intDistance <= 5 Then
                                        ' When another visible sprite for the same note is
                                        ' strictly closer, this one is skipped so the nearest copy
                                        ' of a repeated note is judged.
                                        If Not HaveCloserHit(Note, i, intDistance) Then
                                            arraySprite(i).hitType = 5
                                            MidiPlayer.HitedNoteInfo.cleanHitCount = MidiPlayer.HitedNoteInfo.cleanHitCount + 1
                                            MidiPlayer.HitedNoteInfo.cleanHitScore = MidiPlayer.HitedNoteInfo.cleanHitScore + 22 - intDistance
                                            HitType = 5
                                            Exit For
                                        End If
                                    ElseIf intDistance <= 10 Then
                                        If Not HaveCloserHit(Note, i, intDistance) Then
                                            arraySprite(i).hitType = 4
                                            MidiPlayer.HitedNoteInfo.hitCount = MidiPlayer.HitedNoteInfo.hitCount + 1
                                            MidiPlayer.HitedNoteInfo.hitScore = MidiPlayer.HitedNoteInfo.hitScore + 22 - intDistance
                                            HitType = 4
                                            Exit For
                                        End If
                                    ElseIf intDistance <= 15 Then
                                        If Not HaveCloserHit(Note, i, intDistance) Then
                                            arraySprite(i).hitType = 3
                                            MidiPlayer.HitedNoteInfo.goodCount = MidiPlayer.HitedNoteInfo.goodCount + 1
                                            MidiPlayer.HitedNoteInfo.goodScore = MidiPlayer.HitedNoteInfo.goodScore + 22 - intDistance
                                            HitType = 3
                                            Exit For
                                        End If
                                    ElseIf intDistance <= 20 Then
                                        If Not HaveCloserHit(Note, i, intDistance) Then
                                            arraySprite(i).hitType = 2
                                            MidiPlayer.HitedNoteInfo.missCount = MidiPlayer.HitedNoteInfo.missCount + 1
                                            MidiPlayer.HitedNoteInfo.missScore = MidiPlayer.HitedNoteInfo.missScore + 22 - intDistance
                                            HitType = 2
                                            Exit For
                                        End If
                                    End If
                                ElseIf intDistance <= 30 Then
                                    If Not HaveCloserHit(Note, i, intDistance) Then
                                        arraySprite(i).hitType = 1
                                        MidiPlayer.HitedNoteInfo.faultCount = MidiPlayer.HitedNoteInfo.faultCount + 1
                                        MidiPlayer.HitedNoteInfo.faultScore = MidiPlayer.HitedNoteInfo.faultScore + 1
                                        HitType = 1
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' A key press that matched no sprite counts as an extra note and costs one
                    ' point.
                    If HitType = -1 Then
                        MidiPlayer.HitedNoteInfo.ExtraNoteCount = MidiPlayer.HitedNoteInfo.ExtraNoteCount + 1
                        MidiPlayer.HitedNoteInfo.ExtraNoteScore = MidiPlayer.HitedNoteInfo.ExtraNoteScore - 1
                    Else
                        ' Exit For left i on the judged sprite, so its stored velocity is compared
                        ' with the pressed velocity; a difference of 10 or less earns one bonus
                        ' point.
                        If Math.Abs(arraySprite(i).Velocity - CInt(Velocity)) <= 10 Then
                            MidiPlayer.HitedNoteInfo.VelocityBonusCount = MidiPlayer.HitedNoteInfo.VelocityBonusCount + 1
                            MidiPlayer.HitedNoteInfo.VelocityBonusScore = MidiPlayer.HitedNoteInfo.VelocityBonusScore + 1
                        End If
                    End If
                End If

                ' Reuses the first hidden held-key sprite; its key position and width come from
                ' arrayNoteKeyInfo at Note minus 21, and its height is the full play field height.
                For i = 0 To arrayNoteOnSprite.Length - 1
                    If Not arrayNoteOnSprite(i).show Then
                        arrayNoteOnSprite(i).StartTime = MidiPlayer.TickNum
                        arrayNoteOnSprite(i).white = arrayNoteKeyInfo(Note - 21).white
                        arrayNoteOnSprite(i).position.X = arrayNoteKeyInfo(Note - 21).x
                        arrayNoteOnSprite(i).width = arrayNoteKeyInfo(Note - 21).width
                        arrayNoteOnSprite(i).height = .pbxMain.Height
                        arrayNoteOnSprite(i).note = Note
                        arrayNoteOnSprite(i).hitType = HitType
                        arrayNoteOnSprite(i).show = True
                        Exit For
                    End If
                Next
                ' When the loop ran to the end without finding a free slot, i equals the array
                ' length; the ReDim adds exactly one element, and that new last slot is filled the
                ' same way.
                If i = arrayNoteOnSprite.Length Then
                    ReDim Preserve arrayNoteOnSprite(arrayNoteOnSprite.Length + 1 - 1)
                    arrayNoteOnSprite(arrayNoteOnSprite.Length - 1).StartTime = MidiPlayer.TickNum
                    arrayNoteOnSprite(arrayNoteOnSprite.Length - 1).white = arrayNoteKeyInfo(Note - 21).white
                    arrayNoteOnSprite(arrayNoteOnSprite.Length - 1).position.X = arrayNoteKeyInfo(Note - 21).x
                    arrayNoteOnSprite(arrayNoteOnSprite.Length - 1).width = arrayNoteKeyInfo(Note - 21).width
                    arrayNoteOnSprite(arrayNoteOnSprite.Length - 1).height = .pbxMain.Height
                    arrayNoteOnSprite(arrayNoteOnSprite.Length - 1).note = Note
                    arrayNoteOnSprite(arrayNoteOnSprite.Length - 1).hitType = HitType
                    arrayNoteOnSprite(arrayNoteOnSprite.Length - 1).show = True
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Returns True when any other visible sprite for the same note lies strictly nearer the
    ''' keyboard line; equal distances do not count, and the other sprite's hitType is not checked.
    ''' </summary>
    Private Function HaveCloserHit(Note As Byte, CurSpriteID As Integer, intCurDistance As Integer) As Boolean
        For i = 0 To arraySprite.Length - 1
            If arraySprite(i).show And i <> CurSpriteID Then
                If arraySprite(i).note = Note Then
                    Dim intDistance As Integer = Math.Abs(arraySprite(i).position.Y - _frmMIDIPlayer.pbxMain.Height)
                    If intDistance < intCurDistance Then Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Mirrors the note-on handler: forwards status 128 to the room, releases the key, then looks
    ''' for the first held-key sprite with the same note.
    ''' </summary>
    Private Sub IXRAVELInstrument_NoteOff(ByRef Channel As Byte, ByRef Note As Byte, ByRef Velocity As Byte, ByRef Cancel As Boolean) Handles IXRAVELInstrument.NoteOff
        If Note >= 21 And Note <= 108 And bolApplicationBootComplete Then
            With IXRAVELNet
                If Not .MusicWorld.CurrentUserInfo.RoomID = 0 And .MusicWorld.CurrentUserInfo.IsRoomMIDI Then
                    IXRAVELNet.WriteSendMIDIBuffer(128, Note, Velocity)
                End If
            End With

            MidiPlayer.NoteOn(Note) = False
            keyNoteOff(Note)
            With _frmMIDIPlayer
                For i = 0 To arrayNoteOnSprite.Length - 1
                    If arrayNoteOnSprite(i).note = Note Then
                        Dim intDistance As Integer
                        For ii = 0 To arraySprite.Length - 1
                            If arraySprite(ii).show And arraySprite(ii).note = Note And arraySprite(ii).hitType > -1 Then
                                ' Measures from the top of each judged sprite (Y minus height), so
                                ' a release within 5 pixels of the note's end earns a key-off
                                ' bonus for each such sprite.
                                intDistance = Math.Abs(arraySprite(ii).position.Y - arraySprite(ii).height - .pbxMain.Height)
                                If intDistance <= 5 Then
                                    MidiPlayer.HitedNoteInfo.KeyOffBonusCount = MidiPlayer.HitedNoteInfo.KeyOffBonusCount + 1
                                    MidiPlayer.HitedNoteInfo.KeyOffBonusScore = MidiPlayer.HitedNoteInfo.KeyOffBonusScore + 1
                                End If
                            End If
                        Next
                        ' Only the first matching held-key sprite is hidden, so one release clears
                        ' one press.
                        arrayNoteOnSprite(i).show = False
                        Exit For
                    End If
                Next
            End With
        End If
    End Sub

    ''' <summary>
    ''' Notes outside 21 to 108 are ignored; otherwise the key control named "Note" plus the number
    ''' is checked through the thread-safe setter.
    ''' </summary>
    Public Sub keyNoteOn(ByVal note As Byte)
        If note >= 21 And note <= 108 Then
            SetControlProperty(_frmMIDIPlayer, _frmMIDIPlayer.panKey.Controls("Note" & note), "checked", True)
        End If
    End Sub
    Public Sub keyNoteOff(ByVal note As Byte)
        If note >= 21 And note <= 108 Then
            SetControlProperty(_frmMIDIPlayer, _frmMIDIPlayer.panKey.Controls("Note" & note), "checked", False)
        End If
    End Sub

    ''' <summary>
    ''' Runs only if the status bar still has its NetStatus item; the color follows the connection
    ''' state, and the text depends on login and room state.
    ''' </summary>
    Public Sub IXRAVELNet_ConnectServerStatusChange() Handles IXRAVELNet.ConnectServerStatusChange
        If Not _frmMain.tspBottom.Items("NetStatus") Is Nothing Then
            Select Case IXRAVELNet.MusicWorld.ConnectServerStatus
                Case ConnectServerStatusCode.连接超时
                    SetControlProperty(_frmMain, _frmMain.tspBottom.Items("NetStatus"), "ForeColor", Color.Red)
                Case ConnectServerStatusCode.连接服务器成功
                    SetControlProperty(_frmMain, _frmMain.tspBottom.Items("NetStatus"), "ForeColor", Color.Green)
            End Select
            If IXRAVELNet.MusicWorld.LoginServerStatus = LoginServerStatusCode.登录成功 Then
                With IXRAVELNet
                    If Not .MusicWorld.CurrentUserInfo.RoomID = 0 Then
                        If Not IsNothing(IXRAVELNet.MusicWorld.UserInfo) Then
                            ' The head count shown is the length of the current user list; if that
                            ' list is Nothing, the line is shown without a count.
                            SetControlProperty(_frmMain, _frmMain.tspBottom.Items("NetStatus"), "text", .MusicWorld.CurrentUserInfo.NickName & "(" & .MusicWorld.CurrentUserInfo.MemberID & ") 已登录房间:" & IXRAVELNet.MusicWorld.RoomInfo(GetRoomArrayID(.MusicWorld.CurrentUserInfo.RoomID)).RoomName & " (" & IXRAVELNet.MusicWorld.UserInfo.Length & "人)")
                        Else
                            SetControlProperty(_frmMain, _frmMain.tspBottom.Items("NetStatus"), "text", .MusicWorld.CurrentUserInfo.NickName & "(" & .MusicWorld.CurrentUserInfo.MemberID & ") 已登录房间:" & IXRAVELNet.MusicWorld.RoomInfo(GetRoomArrayID(.MusicWorld.CurrentUserInfo.RoomID)).RoomName)
                        End If
                    Else
                        SetControlProperty(_frmMain, _frmMain.tspBottom.Items("NetStatus"), "text", .MusicWorld.CurrentUserInfo.NickName & "(" & .MusicWorld.CurrentUserInfo.MemberID & ") 已登录YOPOYA音乐世界")
                    End If
                End With
            Else
                SetControlProperty(_frmMain, _frmMain.tspBottom.Items("NetStatus"), "text", "尚未登录YOPOYA音乐世界")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each login result either shows a message through the thread-safe MessageBox helper or, on
    ''' success, opens the music world view, loads the member's saved chat settings and asks for the
    ''' high score of the current MIDI if it has a resource id.
    ''' </summary>
    Private Sub IXRAVELNet_LoginServerStatusChange() Handles IXRAVELNet.LoginServerStatusChange
        Select Case IXRAVELNet.MusicWorld.LoginServerStatus
            Case LoginServerStatusCode.用户或口令错误
                MessageBox(_frmMain, "登录YOPOYA用户账号或口令错误", vbExclamation, "IXRAVEL - 用户账号或口令错误")
            Case LoginServerStatusCode.登录成功
                SetControlProperty(_frmMain, DirectCast(_frmMain.ms.Items("NetMenu"), ToolStripMenuItem).DropDownItems("EnterMusicWorldMenu"), "text", "显示YOPOYA音乐世界")
                _frmMain.EnterMusicWorld(Nothing, Nothing)
                LoadMemberInfoXMLFile(IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID)
                With IXRAVELMidiInfo.MidiInfo
                    If .MIDIResourceID > 0 Then IXRAVELNet.RequestMIDIHighestScore(.MIDIResourceID, IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID)
                End With
            Case LoginServerStatusCode.账号未激活
                MessageBox(_frmMain, "您的账号尚未被激活,请尽快从您的注册邮箱查找激活邮件,激活您的账号!", vbExclamation, "IXRAVEL - 账号未激活")
            Case LoginServerStatusCode.版本过低
                MessageBox(_frmMain, "YOPOYA客户端版本过低,已不被服务器支持", vbExclamation, "IXRAVEL - 客户单版本过低")
            Case LoginServerStatusCode.账号被封锁
                MessageBox(_frmMain, "您的账号已被封锁!", vbExclamation, "IXRAVEL - 账号被封锁")
            Case LoginServerStatusCode.登录出错
                ' On a login error the login state is cleared and the music world window goes back
                ' to its room list view and is hidden.
                IXRAVELNet.ClearLoginStatus()
                SetControlProperty(_frmMusicWorld, _frmMusicWorld.gbxRoomInfo, "Visible", True)
                SetControlProperty(_frmMusicWorld, _frmMusicWorld.gbxInRoom, "Visible", False)
                SetControlProperty(_frmMusicWorld, _frmMusicWorld, "Visible", False)
            Case LoginServerStatusCode.超时
                MessageBox(_frmMain, "登录服务器超时", vbExclamation, "IXRAVEL - 登录服务器超时")
        End Select
    End Sub

    ''' <summary>
    ''' Each setting falls back to a default when missing: the send key becomes Enter if the stored
    ''' value is not numeric, the font name and size get fixed defaults when empty, and a stored
    ''' color of 0 means black.
    ''' </summary>
    Private Sub LoadMemberInfoXMLFile(intMemberID As Integer)
        Dim XML As New clsMemberInfoXML(intMemberID)
        With IXRAVELNet

            Dim strSendKeyType As String = XML.SendKeyType
            If IsNumeric(strSendKeyType) Then
                .MusicWorld.CurrentUserInfo.SendTextSetupInfo.SendKeyType = CInt(strSendKeyType)
            Else
                .MusicWorld.CurrentUserInfo.SendTextSetupInfo.SendKeyType = Keys.Enter
            End If
        End With
        With _frmMusicWorld
            Dim strFontName As String = XML.FontName
            If strFontName = "" Then
                .cbxFontName.Text = "宋体"
            Else
                .cbxFontName.Text = strFontName
            End If

            Dim strFontSize As String = XML.FontSize
            If strFontSize = "" Then
                .cbxFontSize.Text = "9"
            Else
                .cbxFontSize.Text = strFontSize
            End If

            Dim intForeColor As Integer = XML.ForeColor
            If intForeColor = 0 Then
                .lblColor.ForeColor = Color.Black
                .rtxtSend.ForeColor = Color.Black
            Else
                .lblColor.ForeColor = Color.FromArgb(intForeColor)
                .rtxtSend.ForeColor = Color.FromArgb(intForeColor)
            End If

            ' Tag is set to the opposite of the saved flag (0 when it is set, 1 when not) just
            ' before lbl_Click is run on that label; the resulting style depends on how lbl_Click
            ' reads Tag.
            .lblBold.Tag = IIf(XML.FontBold, 0, 1)
            .lbl_Click(.lblBold, New EventArgs)

            .lblItalic.Tag = IIf(XML.FontItalic, 0, 1)
            .lbl_Click(.lblItalic, New EventArgs)

            .lblUnderline.Tag = IIf(XML.FontUnderLine, 0, 1)
            .lbl_Click(.lblUnderline, New EventArgs)
        End With
    End Sub

    ''' <summary>如果文件目录不存在则创建目录,成功返回文件名,失败返回空</summary>
    Public Function DirAndMd(strPath As String, strFile As String) As String
        ' Returns the found file name, or an empty string when the file is absent; in that case
        ' the folder is also created if it is missing, so a caller may write the file there next.
        Dim strGetFileName As String = Dir(strPath & "\" & strFile, vbNormal)
        If strGetFileName = "" Then
            If Dir(strPath, vbDirectory) = "" Then
                MkDir(strPath)
            End If
        End If
        Return strGetFileName
    End Function

    ''' <summary>
    ''' Unchecks all 88 on-screen keys, sends note-off on all 16 channels for each of them, then
    ''' sends controller 0x40 with value 0 on each channel so the sustain pedal is released.
    ''' </summary>
    Public Sub ClearKeyboard()
        Dim note As Integer
        For note = 21 To 108
            SetControlProperty(_frmMIDIPlayer, _frmMIDIPlayer.panKey.Controls("Note" & note), "checked", False)
            For i = 0 To 15
                IXRAVELInstrument.StopNote(i, CByte(note), 64)
            Next
        Next
        For i = 0 To 15
            IXRAVELInstrument.SendShortMessage("B" & Hex(i) & "4000")
        Next
    End Sub

    ''' <summary>
    ''' Resets everything before a piece starts: position display, keyboard, per-track event
    ''' cursors, channel programs and pedals, sprite pools, counters and scores; NextNote is
    ''' computed last so the start gesture in the note-on handler has a target.
    ''' </summary>
    Public Sub MidiPlayerIni()
        With _frmMIDIPlayer
            SetControlProperty(_frmMIDIPlayer, _frmMIDIPlayer.trkbarPosition, "value", 0)
            If Not _frmMusicWorld.Visible Then SetControlProperty(_frmMIDIPlayer, tsTop.Items("StartPlayMIDI"), "text", "开始")
            SetControlProperty(_frmMIDIPlayer, _frmMIDIPlayer.lblPosition, "text", "00:00")
            ClearKeyboard()
            With IXRAVELMidiInfo.MidiInfo
                For i = 0 To .TrackInfo.Length - 1
                    .TrackInfo(i).showEventID = 0
                    .TrackInfo(i).playEventID = 0
                Next
            End With
            For i = 0 To 15
                ' Program change to 0 and sustain pedal off for each channel, so no instrument or
                ' pedal state is carried over from the previous piece.
                IXRAVELInstrument.SendShortMessage("C" & Hex(i) & "0000")
                IXRAVELInstrument.SendShortMessage("B" & Hex(i) & "4000")
            Next
            IXRAVELInstrument.Volume = 127
            ' The pools are replaced with empty arrays, so sprites from the previous run are
            ' dropped rather than hidden.
            arraySprite = New stucNoteSprite() {}
            arrayNoteOnSprite = New stucNoteSprite() {}
            arrayBarLineSprite = New stucBarLineSprite() {}
            arrayBarStaffSprite = New stucBarLineSprite() {}
            arrayDamperPedalSprite = New stucBarLineSprite() {}
            MidiPlayer.PlayedNoteCount = 0
            MidiPlayer.ClearHitedNoteCount()
            MidiPlayer.ClearHitedNoteScore()
            SetControlProperty(_frmMIDIPlayer, _frmMIDIPlayer.lblScore, "text", "命中率:0% 得分:0")
            MidiPlayer.TickNum = 0
            IXRAVELMidiInfo.ShowBarLineID = 0
            IXRAVELMidiInfo.ShowBarStaffID = 0
            _frmMIDIPlayer.ShowStaticNote()
            MidiPlayer.NextNote = MidiPlayer.GetNextNote
        End With
    End Sub

    ''' <summary>
    ''' Reads the whole file into memory, removing a read-only attribute first; files under 14 bytes
    ''' return Nothing, a bad header returns a structure with both arrays Nothing, and a bad track
    ''' returns the header with a single empty track slot.
    ''' </summary>
    Public Function ReadMIDIFileToArray(ByVal strFileName As String) As stucMIDIInfoArray
        Dim MIDIFileAttr As FileAttribute = FileSystem.GetAttr(strFileName)
        If ((MIDIFileAttr.ToString).IndexOf("ReadOnly") <> -1) Then FileSystem.SetAttr(strFileName, FileAttribute.Normal)
        Dim MIDIFileStream As New FileStream(strFileName, FileMode.Open, FileAccess.Read)
        Dim MIDIBinaryReader As New BinaryReader(MIDIFileStream)
        MIDIBinaryReader.BaseStream.Seek(0, SeekOrigin.Begin)
        Dim BytesMIDI() As Byte = MIDIBinaryReader.ReadBytes(MIDIBinaryReader.BaseStream.Length)
        MIDIBinaryReader.Close()
        MIDIFileStream.Close()
        If BytesMIDI.Length < 14 Then
            Return Nothing
        End If
        Dim arrayMIDIHead(13) As Byte
        Dim arrayTrk(0)() As Byte
        Array.Copy(BytesMIDI, arrayMIDIHead, 14)
        ' Checks the "MThd" chunk id followed by a header length of 6; the track count is then
        ' read big-endian from bytes 10 and 11, and a count of 0 gives an empty track array.
        If BytesMIDI(0) = &H4D And BytesMIDI(1) = &H54 And BytesMIDI(2) = &H68 And BytesMIDI(3) = &H64 And BytesMIDI(4) = &H0 And BytesMIDI(5) = &H0 And BytesMIDI(6) = &H0 And BytesMIDI(7) = &H6 Then
            Dim TrackAmount As UInt16 = BytesMIDI(10) * &H100I + BytesMIDI(11)
            ReDim arrayTrk(TrackAmount - 1)
            Dim Iterance As Integer
            For i As Integer = 0 To TrackAmount - 1
                ' Each track's 32-bit big-endian length follows its 4-byte id, at 14 plus Iterance
                ' plus 8i plus 4: the first track's length is at bytes 18 to 21, and with a first
                ' length of 100 the second track's length is at byte 126.
                Dim TrackLength As Integer = BytesMIDI(14 + Iterance + (i + 1) * 4 + i * 4) * &H1000000I + BytesMIDI(14 + Iterance + (i + 1) * 4 + i * 4 + 1) * &H10000I + BytesMIDI(14 + Iterance + (i + 1) * 4 + i * 4 + 2) * &H100I + BytesMIDI(14 + Iterance + (i + 1) * 4 + i * 4 + 3)
                ' Each copy keeps the 8 header bytes plus the track data, and starts at 14 plus
                ' the lengths of earlier tracks plus 8 per earlier track.
                Dim arrayTrkTemp(8 + TrackLength - 1) As Byte
                arrayTrk(i) = arrayTrkTemp
                For ii As Integer = 0 To arrayTrk(i).Length - 1
                    arrayTrk(i)(ii) = BytesMIDI(14 + Iterance + i * 8 + ii)
                Next
                ' The "MTrk" id of each copied chunk is checked; on a mismatch the user is told
                ' and the whole track list is discarded.
                If (arrayTrk(i)(0) <> &H4D) Or (arrayTrk(i)(1) <> &H54) Or (arrayTrk(i)(2) <> &H72) Or (arrayTrk(i)(3) <> &H6B) Then
                    MsgBox("所选的MIDI文件轨道格式不正确！", MsgBoxStyle.Exclamation, "IXRAVEL")
                    ReDim arrayTrk(0)
                    Return New stucMIDIInfoArray With {.arrayMIDIHead = arrayMIDIHead, .arrayTrk = arrayTrk}
                End If
                Iterance += TrackLength
            Next
            Return New stucMIDIInfoArray With {.arrayMIDIHead = arrayMIDIHead, .arrayTrk = arrayTrk}
        Else
            Return New stucMIDIInfoArray With {.arrayMIDIHead = Nothing, .arrayTrk = Nothing}
        End If
    End Function

    ''' <summary>
    ''' Produces a 10 by 10 bitmap filled with one color, for use as a menu icon.
    ''' </summary>
    Public Function DrawMenuIcon(colorLine As Color) As Bitmap
        Dim bmp As New Bitmap(10, 10)
        Dim g As Graphics = Graphics.FromImage(bmp)
        g.Clear(colorLine)
        Return bmp
    End Function

    Public Sub IXRAVELNet_ReceivedP2PText(ReceivedP2PTextInfo As clsNet.strucReceivedP2PTextInfo) Handles IXRAVELNet.ReceivedP2PText
        Dim strMemberNickName As String = GetMemberNickName(ReceivedP2PTextInfo.SenderMemberID)
        ' Mono's RichTextBox writes its own RTF (no \viewkind4, LF line ends, CJK lost), which the
        ' modRTF merge can't read back, and its SelectedRtf misplaces text, so the history gets the
        ' blue name line and the message's plain text appended.
        Dim rtxMessage As New RichTextBox
        rtxMessage.Rtf = ReceivedP2PTextInfo.ReceivedText
        With _frmMusicWorld.rtxtList
            ' Starts and the title length mark just the title line, so only that line gets the
            ' fixed font and blue color before the caret moves to the end for the message.
            Dim intStart As Integer = .TextLength
            Dim strTitle As String = strMemberNickName & "(" & ReceivedP2PTextInfo.SenderMemberID & ")  " & ReceivedP2PTextInfo.ReceivedTime
            .AppendText(strTitle & vbCrLf)
            .Select(intStart, strTitle.Length)
            .SelectionFont = New Font("宋体", 9)
            .SelectionColor = Color.Blue
            .SelectionStart = .TextLength
            .AppendText(rtxMessage.Text & vbCrLf)
        End With
        ' Messages the user sent are not echoed to the status bar; others show there, cut to at
        ' most 27 characters.
        If Not ReceivedP2PTextInfo.SenderMemberID = IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID Then
            Dim rtx As New RichTextBox
            rtx.Rtf = ReceivedP2PTextInfo.ReceivedText
            Dim strReceivedText As String = rtx.Text
            If strReceivedText.Length > 27 Then
                strReceivedText = strReceivedText.Substring(0, 27)
            End If
            SetControlProperty(_frmMain, _frmMain.tspBottom.Items("rtxtList"), "text", strMemberNickName & "(" & ReceivedP2PTextInfo.SenderMemberID & ") :" & strReceivedText)
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when no resource has that name; GetUserPortrait relies on the two fallback
    ''' image names.
    ''' </summary>
    Public Function GetEmbeddedResource(ByVal strname As String) As System.IO.Stream
        Return System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(strname)
    End Function

    ''' <summary>
    ''' Linear search of the current user list; returns an empty string when no member matches.
    ''' </summary>
    Public Function GetMemberNickName(intMemberID As Integer) As String
        Dim strReturn As String = ""
        With IXRAVELNet
            For i = 0 To .MusicWorld.UserInfo.Length - 1
                If .MusicWorld.UserInfo(i).MemberID = intMemberID Then
                    strReturn = .MusicWorld.UserInfo(i).NickName
                    Return strReturn
                End If
            Next
        End With
        Return strReturn
    End Function

    ''' <summary>
    ''' The same byte array serves as both key and IV, so it must have the key length DES accepts or
    ''' the provider throws.
    ''' </summary>
    Public Function Encrypt(ByVal pToEncrypt As Byte(), ByVal sKey As Byte()) As Byte()
        Dim des As New DESCryptoServiceProvider
        Dim inputByteArray() As Byte
        inputByteArray = pToEncrypt
        des.Key = sKey
        des.IV = sKey
        Dim ms As New MemoryStream()
        Dim cs As CryptoStream = New CryptoStream(ms, des.CreateEncryptor(), CryptoStreamMode.Write)
        cs.Write(inputByteArray, 0, inputByteArray.Length)
        cs.FlushFinalBlock()
        Return ms.ToArray()
    End Function

    ''' <summary>
    ''' Encrypts the text's bytes in the system default code page using ASCII key bytes as key and
    ''' IV, and returns the ciphertext as uppercase hex, two characters per byte.
    ''' </summary>
    Public Function EncryptString(ByVal pToEncrypt As String, ByVal sKey As String) As String
        Dim des As New DESCryptoServiceProvider
        Dim inputByteArray() As Byte
        inputByteArray = Encoding.Default.GetBytes(pToEncrypt)
        des.Key = ASCIIEncoding.ASCII.GetBytes(sKey)
        des.IV = ASCIIEncoding.ASCII.GetBytes(sKey)
        Dim ms As New System.IO.MemoryStream()
        Dim cs As New CryptoStream(ms, des.CreateEncryptor(), CryptoStreamMode.Write)
        cs.Write(inputByteArray, 0, inputByteArray.Length)
        cs.FlushFinalBlock()
        Dim ret As New StringBuilder
        For Each b As Byte In ms.ToArray()
            ret.AppendFormat("{0:X2}", b)
        Next
        Return ret.ToString()
    End Function

    ''' <summary>
    ''' Inverse of EncryptString: every two hex characters become one byte, so a 16-character string
    ''' gives 8 bytes, which are decrypted and decoded with the default code page.
    ''' </summary>
    Public Function DecryptString(ByVal pToDecrypt As String, ByVal sKey As String) As String
        Dim des As New DESCryptoServiceProvider
        Dim iLenth As Integer = CInt(pToDecrypt.Length / 2 - 1)
        Dim inputByteArray(iLenth) As Byte
        For x As Integer = 0 To iLenth '需要对数据转化一下字符串
            Dim i As Integer = Convert.ToInt32(pToDecrypt.Substring(x * 2, 2), 16)
            inputByteArray(x) = CType(i, Byte)
        Next
        des.Key = ASCIIEncoding.ASCII.GetBytes(sKey)
        des.IV = ASCIIEncoding.ASCII.GetBytes(sKey)
        Dim ms As New System.IO.MemoryStream()
        Dim cs As New CryptoStream(ms, des.CreateDecryptor(), CryptoStreamMode.Write)
        cs.Write(inputByteArray, 0, inputByteArray.Length)
        cs.FlushFinalBlock()
        Return System.Text.Encoding.Default.GetString(ms.ToArray)
    End Function

    ''' <summary>
    ''' True only when the member appears in the room's agent list with Activation set and Closed
    ''' not set; the room is found through GetRoomArrayID.
    ''' </summary>
    Public Function IsMasterAgent(intRoomID As Integer, intMemberID As Integer) As Boolean
        With IXRAVELNet.MusicWorld.RoomInfo(GetRoomArrayID(intRoomID))
            For i = 0 To .MasterAgent.Length - 1
                If .MasterAgent(i).MemberID = intMemberID And
                        .MasterAgent(i).Activation And
                        Not .MasterAgent(i).Closed Then
                    Return True
                End If
            Next
        End With
        Return False
    End Function
    ''' <summary>
    ''' Returns the index of the room with that id in the local room list, or -1 when the list is
    ''' Nothing or holds no such room.
    ''' </summary>
    Public Function GetRoomArrayID(intRoomID As Integer) As Integer
        Dim intReturn As Integer = -1
        With IXRAVELNet
            If Not .MusicWorld.RoomInfo Is Nothing Then
                For i = 0 To .MusicWorld.RoomInfo.Length - 1
                    If .MusicWorld.RoomInfo(i).RoomID = intRoomID Then
                        intReturn = i
                        Exit For
                    End If
                Next
            End If
        End With
        Return intReturn
    End Function

    ''' <summary>
    ''' Looks for a cached portrait under the member's folder, named by member id plus the remote
    ''' file's extension; if none is cached it downloads one, and any failure falls back to the
    ''' built-in image chosen by the Sex flag.
    ''' </summary>
    Public Function GetUserPortrait(intMemberID As Integer) As Image
        Dim strUserPortraitRemotePath As String = "http://" & IXRAVELNet.WebServer & "/data/memberdata/" & intMemberID & "/pics/portrait"
        Dim strUserPortraitLocalPath As String = System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\MemberInfo\" & intMemberID & "\Portrait"
        Dim intUserArrayID As Integer = IXRAVELNet.GetUserArrayIDFromMemgerID(intMemberID)

        If Not IXRAVELNet.MusicWorld.UserInfo(intUserArrayID).Portrait = "" Then
            Dim strUserPortraitRemoteFileName As String = IXRAVELNet.MusicWorld.UserInfo(intUserArrayID).Portrait
            Dim strUserPortraitLocalFileName As String = intMemberID & System.IO.Path.GetExtension(strUserPortraitRemoteFileName)
            ' An empty result means no cached file; DirAndMd has then also made sure the folder
            ' exists for the download.
            If DirAndMd(strUserPortraitLocalPath, strUserPortraitLocalFileName) = "" Then
                Try
                    My.Computer.Network.DownloadFile(strUserPortraitRemotePath & "/" & strUserPortraitRemoteFileName, strUserPortraitLocalPath & "\" & strUserPortraitLocalFileName)
                    Return Image.FromStream(System.IO.File.OpenRead(strUserPortraitLocalPath & "\" & strUserPortraitLocalFileName))
                Catch ex As Exception
                    If IXRAVELNet.MusicWorld.UserInfo(intUserArrayID).Sex Then
                        Return Image.FromStream(GetEmbeddedResource("IXRAVEL.Boy.png"))
                    Else
                        Return Image.FromStream(GetEmbeddedResource("IXRAVEL.Girl.png"))
                    End If
                End Try
            Else
                Try
                    Return Image.FromStream(System.IO.File.OpenRead(strUserPortraitLocalPath & "\" & strUserPortraitLocalFileName))
                Catch ex As Exception
                    ' A cached file that cannot be read as an image is deleted, so the next call
                    ' downloads it again.
                    Kill(strUserPortraitLocalPath & "\" & strUserPortraitLocalFileName)
                    If IXRAVELNet.MusicWorld.UserInfo(intUserArrayID).Sex Then
                        Return Image.FromStream(GetEmbeddedResource("IXRAVEL.Boy.png"))
                    Else
                        Return Image.FromStream(GetEmbeddedResource("IXRAVEL.Girl.png"))
                    End If
                End Try
            End If
        Else
            If IXRAVELNet.MusicWorld.UserInfo(intUserArrayID).Sex Then
                Return Image.FromStream(GetEmbeddedResource("IXRAVEL.Boy.png"))
            Else
                Return Image.FromStream(GetEmbeddedResource("IXRAVEL.Girl.png"))
            End If
        End If
    End Function

    ''' <summary>
    ''' Runs a named method on a control through late binding, re-calling itself through Invoke on
    ''' the parent's UI thread when InvokeRequired is True; a null sender does nothing.
    ''' </summary>
    Public Delegate Sub CallControlMethodCallback(ByVal senderParents As Object, ByVal sender As Object, ByVal senderMethod As String, ByVal Param As Object)
    Public Sub CallControlMethod(ByVal senderParents As Object, ByVal sender As Object, ByVal senderMethod As String, ByVal Param As Object)
        If Not IsNothing(sender) Then
            If senderParents.InvokeRequired Then
                Dim d As New CallControlMethodCallback(AddressOf CallControlMethod)
                senderParents.Invoke(d, {senderParents, sender, senderMethod, Param})
            Else
                If Not Param Is Nothing Then
                    CallByName(sender, senderMethod, CallType.Method, Param)
                Else
                    CallByName(sender, senderMethod, CallType.Method)
                End If
            End If
        End If
    End Sub

    Public Delegate Sub SetControlPropertyCallback(ByVal senderParents As Object, ByVal sender As Object, ByVal senderProperty As String, ByVal value As Object)
    ''' <summary>
    ''' Sets a named property through late binding on the UI thread; unlike the other helpers it
    ''' also does nothing when the parent is Nothing.
    ''' </summary>
    Public Sub SetControlProperty(ByVal senderParents As Object, ByVal sender As Object, ByVal senderProperty As String, ByVal value As Object)
        If Not IsNothing(sender) Then
            If Not IsNothing(senderParents) Then
                If senderParents.InvokeRequired Then
                    Dim d As New SetControlPropertyCallback(AddressOf SetControlProperty)
                    senderParents.Invoke(d, {senderParents, sender, senderProperty, value})
                Else
                    CallByName(sender, senderProperty, CallType.Set, value)
                End If
            End If
        End If
    End Sub

    Public Delegate Function GetControlPropertyCallback(ByVal senderParents As Object, ByVal sender As Object, ByVal senderProperty As String)
    ''' <summary>
    ''' Reads a named property on the UI thread; returns Nothing when the sender is Nothing.
    ''' </summary>
    Public Function GetControlProperty(ByVal senderParents As Object, ByVal sender As Object, ByVal senderProperty As String)
        If Not IsNothing(sender) Then
            If senderParents.InvokeRequired Then
                Dim d As New GetControlPropertyCallback(AddressOf GetControlProperty)
                Return senderParents.Invoke(d, {senderParents, sender, senderProperty})
            Else
                Return CallByName(sender, senderProperty, CallType.Get)
            End If
        End If
        Return Nothing
    End Function

    Public Delegate Function MessageBoxCallback(ByVal senderParents As Object, ByVal Prompt As Object, ByVal Buttons As MsgBoxStyle, ByVal Title As Object) As MsgBoxResult
    ''' <summary>
    ''' Shows MsgBox on the parent's UI thread and returns the user's choice across the Invoke call.
    ''' </summary>
    Public Function MessageBox(ByVal senderParents As Object, ByVal Prompt As Object, ByVal Buttons As MsgBoxStyle, ByVal Title As Object) As MsgBoxResult
        If senderParents.InvokeRequired Then
            Dim d As New MessageBoxCallback(AddressOf MessageBox)
            Return senderParents.Invoke(d, {senderParents, Prompt, Buttons, Title})
        Else
            Return MsgBox(Prompt, Buttons, Title)
        End If
    End Function

    Public Delegate Function InputMessageBoxCallback(ByVal senderParents As Object, ByVal Prompt As String, ByVal Title As String, ByVal DefaultResponse As String) As String
    ''' <summary>
    ''' Shows InputBox on the parent's UI thread and returns the entered text.
    ''' </summary>
    Public Function InputMessageBox(ByVal senderParents As Object, ByVal Prompt As String, ByVal Title As String, ByVal DefaultResponse As String) As String
        If senderParents.InvokeRequired Then
            Dim d As New InputMessageBoxCallback(AddressOf InputMessageBox)
            Return senderParents.Invoke(d, {senderParents, Prompt, Title, DefaultResponse})
        Else
            Return InputBox(Prompt, Title, DefaultResponse)
        End If
    End Function

    ''' <summary>
    ''' Only sets the flag; Main launches the updater after the main form has closed.
    ''' </summary>
    Private Sub IXRAVELNet_UpdateClient() Handles IXRAVELNet.UpdateClient
        _frmMain.bolUpdateClient = True
    End Sub

    ''' <summary>
    ''' TickNum is divided by the speed factor to get unscaled ticks, so tick 3000 at factor 1.5 is
    ''' compared as 2000; the first bar with start at or before and end after that time wins, and
    ''' when no bar matches the function ends without Return and yields 0.
    ''' </summary>
    Public Function GetCurrentPlayBarID() As Integer
        For i = 0 To IXRAVELMidiInfo.MidiInfo.BarLine.Length - 1
            If IXRAVELMidiInfo.MidiInfo.BarLine(i).StartTime <=
                    CInt(MidiPlayer.TickNum / MidiPlayer.PlaySpeedParameter) And
                    IXRAVELMidiInfo.MidiInfo.BarLine(i).EndTime >
                    CInt(MidiPlayer.TickNum / MidiPlayer.PlaySpeedParameter) Then
                Return i
            End If
        Next

    End Function

    ''' <summary>
    ''' Waits while the other XML helper holds the flag, then reads data and schema; a failed read
    ''' is swallowed and an empty DataSet is returned.
    ''' </summary>
    Public Function ReadXmlFileToDataSet(strLocalMIDIXMLFile As String) As DataSet
        Dim ds As New DataSet
        While bolLockXML
            System.Threading.Thread.Sleep(100)
        End While
        bolLockXML = True
        Try
            ds.ReadXml(strLocalMIDIXMLFile, System.Data.XmlReadMode.ReadSchema)
        Catch ex As Exception
            bolLockXML = False
        End Try
        bolLockXML = False
        Return ds
    End Function

    ''' <summary>
    ''' Same wait-and-flag pattern as the reader; write errors are swallowed, and the flag is
    ''' cleared in both cases.
    ''' </summary>
    Public Sub WriteXmlFileFromDataSet(strLocalMIDIXMLFile As String, dsDataSet As DataSet)
        While bolLockXML
            System.Threading.Thread.Sleep(100)
        End While
        bolLockXML = True
        Try
            dsDataSet.WriteXml(strLocalMIDIXMLFile, System.Data.XmlWriteMode.WriteSchema)
        Catch ex As Exception
            bolLockXML = False
        End Try
        bolLockXML = False
    End Sub

    Public Function FromBmpToStream(ByVal bmp As Bitmap) As MemoryStream
        Dim ms As New MemoryStream
        bmp.Save(ms, System.Drawing.Imaging.ImageFormat.Bmp)
        ' The stream is rewound so the caller reads the bitmap from its first byte.
        ms.Position = 0
        Return ms
    End Function

    ''' <summary>
    ''' Draws five bars, taller to the right; a lower value lights more bars green: 50 lights the
    ''' three short bars at x 2, 8 and 14 and leaves the taller ones at 20 and 26 gray, while any
    ''' value under 20 lights all five.
    ''' </summary>
    Public Function DrawNetSpeedImage(intNetSpeed As Integer) As Bitmap
        Dim bmp As New Bitmap(33, 5)
        Dim g As Graphics = Graphics.FromImage(bmp)
        If intNetSpeed < 20 Then
            g.DrawLine(New Pen(Brushes.Green, 3), 26, 0, 26, 5)
        Else
            g.DrawLine(New Pen(Brushes.Gray, 3), 26, 0, 26, 5)
        End If
        If intNetSpeed < 40 Then
            g.DrawLine(New Pen(Brushes.Green, 3), 20, 1, 20, 5)
        Else
            g.DrawLine(New Pen(Brushes.Gray, 3), 20, 1, 20, 5)
        End If
        If intNetSpeed < 60 Then
            g.DrawLine(New Pen(Brushes.Green, 3), 14, 2, 14, 5)
        Else
            g.DrawLine(New Pen(Brushes.Gray, 3), 14, 2, 14, 5)
        End If
        If intNetSpeed < 80 Then
            g.DrawLine(New Pen(Brushes.Green, 3), 8, 3, 8, 5)
        Else
            g.DrawLine(New Pen(Brushes.Gray, 3), 8, 3, 8, 5)
        End If
        If intNetSpeed < 100 Then
            g.DrawLine(New Pen(Brushes.Green, 3), 2, 4, 2, 5)
        Else
            g.DrawLine(New Pen(Brushes.Gray, 3), 2, 4, 2, 5)
        End If

        Return bmp
    End Function
End Module
