Imports System.Windows.Forms
Imports IXRAVEL.modMain

''' <summary>问题 5：从 winmm 替身的 MIDI 输入弹奏、判定、训练模式、成绩框、指法。</summary>
Public Class PlayAlongTests
    Implements IDisposable

    ''' <summary>
    ''' Boot runs its setup only on the first call in the process, so every test instance here
    ''' shares one main window, one player and one open MIDI keyboard.
    ''' </summary>
    Public Sub New()
        Boot()
    End Sub

    ''' <summary>每个测试后关掉 MIDI 键盘、清空输入再打开：下一个测试从空的输入开始。</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit calls Dispose after each test. The keyboard is closed before the input file is
        ' truncated and reopened afterwards, so the next test starts with nothing queued.
        IXRAVELInstrument.Close()
        File.WriteAllText(MidiInFile, "")
        IXRAVELInstrument.Open()
    End Sub

    ''' <summary>在 MIDI 键盘上弹：一行一个消息写进替身读的输入文件。</summary>
    Private Sub Keys(ByVal ParamArray messages() As String)
        ' Each message is hex "status data1 data2", and every line ends in LF. All messages passed
        ' in one call go out in a single append, so a chord such as a held low key plus a note
        ' arrives together.
        File.AppendAllText(MidiInFile, String.Join(vbLf, messages) & vbLf)
    End Sub

    Private Function Field(ByVal name As String) As Object
        ' Reads a private instance field of the shared player form through reflection, without
        ' marshalling to the UI thread. If the name is wrong, GetField returns Nothing and
        ' GetValue then throws.
        Return GetType(IXRAVEL.frmMIDIPlayer).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(_frmMIDIPlayer)
    End Function

    ''' <summary>只留通道1 的四个音（C4 D4 E4 F4）落下。</summary>
    Private Sub OpenMelody(Optional ByVal song As String = Nothing)
        ' The If operator only evaluates WriteSong when no song is passed in.
        Open(If(song, WriteSong()))
        ' Track item 1 is the Piano track, its item 1 is channel 2, and that channel's item 0 is
        ' its show-notes toggle. One click hides channel 2's C3 and C8, so only channel 1's
        ' falling notes stay.
        Ui(Sub() CType(CType(MenuItem("TrackMenu").DropDownItems(1), ToolStripMenuItem).DropDownItems(1), ToolStripMenuItem).DropDownItems(0).PerformClick())
    End Sub

    <Fact>
    Public Sub KeyboardNotesLightKeysAndAreJudged()
        OpenMelody()
        Toolbar("StartPlayMIDI")
        Keys("90 3C 64")   ' C4 在开始时正落到线上
        WaitUntil(Function() MidiPlayer.GetHitedNoteCount = 1)
        Assert.True(Ui(Function() CType(_frmMIDIPlayer.panKey.Controls("Note60"), CheckBox).Checked))
        ' The song writes C4 with velocity 64 hex, the same as the press, so this hit also earns
        ' one velocity match.
        Assert.Equal(1, MidiPlayer.GetVelocityCount)
        Keys("90 3C 00")   ' 力度 0 的按下即抬起
        WaitUntil(Function() Not Ui(Function() CType(_frmMIDIPlayer.panKey.Controls("Note60"), CheckBox).Checked))
        Keys("90 6C 40")   ' 没有音符可打的键是多余音符
        WaitUntil(Function() MidiPlayer.GetExtraNoteCount = 1)
        ' Hit rate is 100 divided by the played-note count, rounded by CInt, with Math.Max keeping
        ' the divisor at least 1. For example, 2 played notes gives "命中率:50%". The wait is capped
        ' at 5 seconds.
        WaitUntil(Function() Ui(Function() _frmMIDIPlayer.lblScore.Text) = "命中率:" & CInt(100 / Math.Max(1, MidiPlayer.PlayedNoteCount)) & "% 得分:" & MidiPlayer.GetHitedNoteScore, 5)
        ' Releases the extra key so that no key is still held when the score box is closed.
        Keys("80 6C 40")
        ' StopPlay only posts the click, because the score box it opens is modal; CloseScore then
        ' waits for that box and dismisses it.
        StopPlay()
        CloseScore()
    End Sub

    <Fact>
    Public Sub LowAndHighKeyChordsStartAndPause()
        OpenMelody()
        ' 停止时：按住 C2 再弹下一个要弹的音开始（先有三下预备拍）
        Dim first As String = Hex(MidiPlayer.NextNote)
        ' Both messages go in one append, so C2 (24 hex) is already down when the next note
        ' arrives.
        Keys("90 24 40", "90 " & first & " 40")
        WaitUntil(Function() MidiPlayer.PlayStatus = MidiPlayStatus.Playing)
        Keys("80 " & first & " 40")
        ' 演奏中：按住 C2 弹 C7 暂停；按住 A0 弹 C8 继续
        Keys("90 60 40")
        WaitUntil(Function() MidiPlayer.PlayStatus = MidiPlayStatus.Paused)
        ' Lets the pause's clean-up output finish before the next chord is sent.
        WaitQuiet()
        ' Releases C7 and C2, then holds A0 (15 hex) and plays the note now due, which resumes
        ' play.
        Keys("80 60 40", "80 24 40", "90 15 40", "90 " & Hex(MidiPlayer.NextNote) & " 40")
        WaitUntil(Function() MidiPlayer.PlayStatus = MidiPlayStatus.Playing)
        ' With A0 still held, C8 (6C hex) pauses again.
        Keys("90 6C 40")
        WaitUntil(Function() MidiPlayer.PlayStatus = MidiPlayStatus.Paused)
        WaitQuiet()
        Keys("80 6C 40", "80 15 40", "80 " & Hex(MidiPlayer.NextNote) & " 40")
        StopPlay()
        CloseScore()
    End Sub

    <Fact>
    Public Sub TrainingModeWaitsForEachNote()
        OpenMelody()
        ' The training toggle is found by its text, not by a name. The same item is clicked again
        ' in Finally to turn the mode back off.
        Dim train As ToolStripItem = Ui(Function() MenuItem("ControlMenu").DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = "开启训练模式"))
        Ui(Sub() train.PerformClick())
        Try
            ' 画面在 Xvfb 上每帧可到 80 毫秒：放慢演奏和下落，让音符每帧走不到到达线判定的 ±5 像素
            For i = 1 To 10
                ' Each slow click adds 10% to play speed (30 clicks reach 400%), so 10 clicks give
                ' 200%. Three clicks slow the falling speed.
                Click("ControlMenu", "PlaySpeedMenu", "PlaySpeedSlow")
                If i <= 3 Then Click("ControlMenu", "DownSpeedMenu", "DownSpeedSlow")
            Next
            Toolbar("StartPlayMIDI")
            For Each note In {"3C", "3E", "40"}
                ' In training mode play pauses on each due note until it is played.
                WaitUntil(Function() MidiPlayer.PlayStatus = MidiPlayStatus.Paused)
                Dim held As Integer = MidiPlayer.TickNum
                Threading.Thread.Sleep(300)
                ' An unchanged TickNum after 300 ms shows the player is really waiting, not just
                ' slow.
                Assert.Equal(held, MidiPlayer.TickNum)
                Keys("90 " & note & " 64", "80 " & note & " 40")
                ' Waiting until 200 ticks have passed keeps the next loop pass from catching the
                ' same pause again.
                WaitUntil(Function() MidiPlayer.TickNum > held + 200)
            Next
            ' F4 is never played, so only the three notes pressed count.
            Assert.Equal(3, MidiPlayer.GetHitedNoteCount)
            StopPlay()
            CloseScore()
        Finally
            Ui(Sub() train.PerformClick())
            ' Normal resets the speed whatever number of slow clicks ran before a failure.
            Click("ControlMenu", "PlaySpeedMenu", "PlaySpeedNormal")
            Click("ControlMenu", "DownSpeedMenu", "DownSpeedNormal")
        End Try
    End Sub

    <Fact>
    Public Sub StopShowsScoreBesideBestScores()
        Dim song As String = WriteSong()
        ' Looks up the song's ID in the local MIDI file record, so the seeded best score is stored
        ' under this song.
        Dim id As Integer = New IXRAVEL.clsLocalMIDIFileXML().GetMIDIFileInfoFromXML("LocalMIDIFile", song).ID
        Dim best As New IXRAVEL.clsLocalMIDIFileXML.strucHighestScore With {.CreatTime = #1/2/2026 3:04:00 AM#, .HitRate = 88, .Score = 321, .Rank = 1}
        best.Creater.MemberID = 7
        best.Creater.NickName = "lin"
        Call New IXRAVEL.clsLocalMIDIFileXML().SaveHighestScore(id, "", -1, best, Nothing)
        OpenMelody(song)
        Toolbar("StartPlayMIDI")
        Keys("90 3C 64", "80 3C 40")
        WaitUntil(Function() MidiPlayer.GetHitedNoteCount = 1)
        ' The texts are joined with spaces in a fixed order: c(0) is your score, c(1) to c(5) are
        ' the clean/hit/good/miss/fault counts, c(6) is not played, c(7) and c(8) are the best hit
        ' rate and score, and c(9) is the player's score. The Split below only lines up if no
        ' label text contains a space.
        Dim shown As String = CloseScore(Function(f) String.Join(" ", {"lblYourScore", "lblCleanHit", "lblHit", "lblGood", "lblMiss", "lblFault", "lblNotPlay", "lblMemberHighestHitRate", "lblMemberHighestScore"}.Select(Function(n) f.Controls.Find(n, True)(0).Text)) & " " & MidiPlayer.GetHitedNoteScore)
        ' 歌曲自己放完：4 个音弹了 1 个，3 个没弹（各 -5）；旁边是 LocalMIDI.dat 里的最好成绩
        Dim c = shown.Split(" "c)
        ' One note was hit, so the five judged counts must sum to 1.
        Assert.Equal(1, Enumerable.Range(1, 5).Sum(Function(k) CInt(c(k))))
        Assert.Equal({"3", "88", "321"}, {c(6), c(7), c(8)})
        ' The shown score must equal the player's own total.
        Assert.Equal(c(9), c(0))
    End Sub

    <Fact>
    Public Sub JudgingBandsCloserNoteExtraNotesAndBonuses()
        ' Takes the private draw timer before the song is opened, so it can be stopped and
        ' restarted around the hand-placed sprites.
        Dim timer As Timers.Timer = CType(Field("_TimerShow"), Timers.Timer)
        OpenMelody()
        timer.Stop()   ' 停住画面，音符位置不再随时间重算
        Threading.Thread.Sleep(200)
        MidiPlayer.TrainMode = True
        MidiPlayer.PlayStatus = MidiPlayStatus.Paused   ' 训练模式暂停时也判定
        WaitQuiet()
        Try
            ' The picture box height is the arrival line, because a sprite whose bottom Y equals
            ' it sits on the line. Each sprite below gets bottom Y = h + d.
            Dim h As Integer = _frmMIDIPlayer.pbxMain.Height
            ' 音符底边离到达线的像素：≤5 精确，≤10 命中，≤15 好，≤20 错过最佳，≤30 严重错过，更远是多余音符
            Dim notes = {New With {.n = 60, .d = 3}, New With {.n = 62, .d = -8}, New With {.n = 64, .d = 13}, New With {.n = 65, .d = -18},
                         New With {.n = 67, .d = 25}, New With {.n = 69, .d = 40}, New With {.n = 72, .d = 12}, New With {.n = 72, .d = -4}, New With {.n = 74, .d = 2}}
            ' hitType -1 marks a sprite as not yet judged. D5 (74) is only 4 px tall, so its top
            ' edge is at h+2-4 = h-2, 2 px from the line; that is why the D5 released right after
            ' its press earns the key-off bonus.
            arraySprite = notes.Select(Function(s) New stucNoteSprite With {.show = True, .note = CByte(s.n), .position = New Drawing.Point(0, h + s.d), .height = If(s.n = 74, 4, 30), .Velocity = 100, .hitType = -1}).ToArray()
            ' Clears counts and scores so that only the presses below are tallied.
            MidiPlayer.ClearHitedNoteCount()
            MidiPlayer.ClearHitedNoteScore()
            ' C5 (48 hex) is pressed at 50 hex, which is 80 against the sprite's 100.
            Keys("90 3C 64", "90 3E 64", "90 40 64", "90 41 64", "90 43 64", "90 45 64", "90 48 50", "90 4A 64", "80 4A 40")
            WaitUntil(Function() MidiPlayer.GetKeyOffBonusCount = 1)
            With MidiPlayer.HitedNoteInfo
                ' 两个 C5 里近的那个（差 4）判为精确
                Assert.Equal({3, 1, 1, 1, 1, 1}, {.cleanHitCount, .hitCount, .goodCount, .missCount, .faultCount, .ExtraNoteCount})
                Assert.Equal({19 + 18 + 20, 14, 9, 4, 1, -1}, {.cleanHitScore, .hitScore, .goodScore, .missScore, .faultScore, .ExtraNoteScore})
                ' Sprite 6 is the farther C5, at 12 px, and it stays unjudged.
                Assert.Equal(-1, arraySprite(6).hitType)
                ' 力度差不超过 10 才有力度奖励（C5 按 80 对 100 没有），抬键时音符顶边到线上有抬键奖励
                Assert.Equal({6, 1}, {.VelocityBonusCount, .KeyOffBonusCount})
            End With
            Keys("80 3C 40", "80 3E 40", "80 40 40", "80 41 40", "80 43 40", "80 45 40", "80 48 40")
        Finally
            MidiPlayer.TrainMode = False
            arraySprite = {}
            ' Setting the state is posted to the UI thread and not awaited, because stopping opens
            ' the modal score box that CloseScore then closes.
            _frmMain.BeginInvoke(New Action(Sub() MidiPlayer.PlayStatus = MidiPlayStatus.Stopped))
            CloseScore()
            timer.Start()
        End Try
    End Sub

    <Fact>
    Public Sub FingeringIsMarkedSavedIntoTheFileAndReadBack()
        OpenMelody()
        ' 停止时在 C4 的落下音符上按右键（等画面算出它的位置：底边在到达线上）
        WaitUntil(Function() arraySprite.Any(Function(s) s.show And s.note = 60 And s.position.Y = _frmMIDIPlayer.pbxMain.Height))
        Dim c4 As stucNoteSprite = arraySprite.First(Function(s) s.show And s.note = 60)
        ' The sprite's Y is its bottom edge, so its centre is X + width/2 and Y - height/2.
        Dim p As Drawing.Point = ScreenPoint(_frmMIDIPlayer.pbxMain, c4.position.X + c4.width \ 2, c4.position.Y - c4.height \ 2)
        ' Button 3 is the right button, which opens the fingering menu.
        Xdo("mousemove " & p.X & " " & p.Y & " click 3")
        Dim menu As ContextMenuStrip = CType(Field("FingersMenu"), ContextMenuStrip)
        Dim caption As ToolStripMenuItem
        Try
            ' The menu's first item only becomes a menu item once the menu has been built for the
            ' clicked note.
            WaitUntil(Function() Ui(Function() TypeOf menu.Items(0) Is ToolStripMenuItem), 5)
            caption = Ui(Function() CType(menu.Items(0), ToolStripMenuItem))
            ' Caption, then sub-item 0, then sub-item 0 again, then the item named FingerR3: this
            ' sets finger "3" on the C4 sprite.
            Ui(Sub() CType(CType(caption.DropDownItems(0), ToolStripMenuItem).DropDownItems(0), ToolStripMenuItem).DropDownItems("FingerR3").PerformClick())
        Finally
            ' Closing in Finally keeps a failed wait from leaving the popup open for later tests.
            Ui(Sub() menu.Close())
        End Try
        Assert.Equal("3"c, arraySprite.First(Function(s) s.show And s.note = 60).fingers)
        ' 保存指法：写入文件后弹出确认框
        _frmMain.BeginInvoke(New Action(Sub() caption.DropDownItems(2).PerformClick()))
        Dim saved As Form = Nothing
        WaitUntil(Function()
                      saved = Ui(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Text = "YOPOYA保存指法" AndAlso f.Visible))
                      Return saved IsNot Nothing
                  End Function)
        Ui(Sub() saved.Close())
        ' Reopens the same file from disk, so the assertions check what was written, not what is
        ' in memory.
        Open(IXRAVELMidiInfo.MIDIFile)
        ' The test song has tracks 0 to 2, so the saved fingering track is index 3.
        Assert.Equal("YOPOYA指法", IXRAVELMidiInfo.MidiInfo.TrackInfo(3).Title)
        Assert.Equal("3"c, IXRAVELMidiInfo.MidiInfo.TrackInfo(1).EventInfo.First(Function(e) e.MIDIevent = "903C64").Fingers)
        Assert.Equal("3"c, arraySprite.First(Function(s) s.show And s.note = 60).fingers)
    End Sub

    ''' <summary>J19：标了指法的音超过 4095 个时，指法数据的长度占三个字节，存进文件后每个音的指法都读得回来。</summary>
    <Fact>
    Public Sub ManyFingeringsAreSavedAndReadBack()
        Dim notes As New List(Of String)
        For i As Integer = 0 To 4099
            ' There are 4100 notes: eight pitches from 48 cycle, eight note-ons every 60 ticks,
            ' each released 50 ticks later. The last one, i=4099, starts at 512×60 = 30720.
            ' Because 4100 is more than 4095, the length takes three bytes.
            notes.Add((i \ 8) * 60 & " 90" & Hex(48 + i Mod 8) & "64")
            notes.Add((i \ 8) * 60 + 50 & " 80" & Hex(48 + i Mod 8) & "40")
        Next
        Dim song As String = Path.Combine(Path.GetTempPath(), "ixravel-fingers-" & Guid.NewGuid().ToString("N") & ".mid")
        ' The first track holds only a tempo event, so the notes are in track 1.
        File.WriteAllBytes(song, Smf({"0 FF51 03 07A120"}, notes.ToArray()))
        Open(song)
        Ui(Sub()
               With IXRAVELMidiInfo.MidiInfo.TrackInfo(1)
                   For j As Integer = 0 To .EventInfo.Length - 1
                       ' Only note-ons, whose status starts with 9, get finger "2". The note-offs
                       ' written as 80 are left without one.
                       If .EventInfo(j).MIDIevent.StartsWith("9") Then .EventInfo(j).Fingers = "2"
                   Next
               End With
           End Sub)
        ' Calls the private save handler directly through reflection. It is posted because it ends
        ' in a modal confirmation box.
        _frmMain.BeginInvoke(New Action(Sub() GetType(IXRAVEL.frmMIDIPlayer).GetMethod("SaveFingers", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(_frmMIDIPlayer, {Nothing, EventArgs.Empty})))
        Dim saved As Form = Nothing
        WaitUntil(Function()
                      saved = Ui(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Text = "YOPOYA保存指法" AndAlso f.Visible))
                      ' Saving thousands of fingerings gets a 60-second limit.
                      Return saved IsNot Nothing
                  End Function, 60)
        Ui(Sub() saved.Close())
        Dim info As New IXRAVEL.clsMIDIFileInfo
        ' A fresh parse of the saved file, done on the UI thread.
        Ui(Sub() info.MIDIFile = song)
        ' This file has two tracks, so the appended fingering track is index 2.
        Assert.Equal("YOPOYA指法", info.MidiInfo.TrackInfo(2).Title)
        Assert.Equal(4100, info.MidiInfo.TrackInfo(1).EventInfo.Count(Function(e) e.MIDIevent.StartsWith("9") AndAlso e.Fingers = "2"c))
    End Sub
End Class
