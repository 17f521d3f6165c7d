' Runs the MIDI player form while a song plays: an on-screen piano of CheckBox keys that sound and
' release notes through IXRAVELInstrument, a toolbar rebuilt on each activation, and a timer that
' renders notes and refreshes the position and score. PlayMIDI moves per-track show and play
' cursors (showEventID, playEventID) and bar-line and staff cursors kept on IXRAVELMidiInfo, so
' that events already handled are not scanned again as MidiPlayer.TickNum grows. ShowStaticNote
' instead rebuilds the sprite arrays from scratch for the current tick; it runs when playback
' pauses. Song time is TickNum divided by PlaySpeedParameter everywhere. UI updates from timer
' code go through SetControlProperty and CallControlMethod.
Imports System.Threading
Imports System.Timers


Partial Public Class frmMIDIPlayer
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each key is a CheckBox whose Tag is passed as the note argument to PlayNote and StopNote;
    ''' WithEvents lets the Handles clauses below bind to these fields.
    ''' </summary>
    Public WithEvents Note100 As System.Windows.Forms.CheckBox
    Public WithEvents Note98 As System.Windows.Forms.CheckBox
    Public WithEvents Note96 As System.Windows.Forms.CheckBox


    ''' <summary>
    ''' Colours a white key light grey while it is checked (held) and pure white when released;
    ''' sender is late-bound, so any control listed here must expose Checked and BackColor.
    ''' </summary>
    Private Sub NoteWhite_CheckedChanged( _
       ByVal sender As System.Object, ByVal e As System.EventArgs _
   ) Handles _
   Note100.CheckedChanged, Note98.CheckedChanged, Note96.CheckedChanged, _
   Note95.CheckedChanged, Note93.CheckedChanged, Note91.CheckedChanged, _
   Note89.CheckedChanged, Note88.CheckedChanged, Note86.CheckedChanged, _
   Note84.CheckedChanged, Note83.CheckedChanged, Note81.CheckedChanged, _
   Note79.CheckedChanged, Note77.CheckedChanged, Note76.CheckedChanged, _
   Note74.CheckedChanged, Note72.CheckedChanged, Note71.CheckedChanged, _
   Note69.CheckedChanged, Note67.CheckedChanged, Note65.CheckedChanged, _
   Note64.CheckedChanged, Note62.CheckedChanged, Note60.CheckedChanged, _
   Note59.CheckedChanged, Note57.CheckedChanged, Note55.CheckedChanged, _
   Note53.CheckedChanged, Note52.CheckedChanged, Note50.CheckedChanged, _
   Note48.CheckedChanged, Note47.CheckedChanged, Note45.CheckedChanged, _
   Note43.CheckedChanged, Note41.CheckedChanged, Note40.CheckedChanged, _
   Note38.CheckedChanged, Note36.CheckedChanged, Note35.CheckedChanged, _
   Note33.CheckedChanged, Note31.CheckedChanged, Note29.CheckedChanged, _
   Note28.CheckedChanged, _
   Note26.CheckedChanged, Note24.CheckedChanged, _
   Note23.CheckedChanged, Note21.CheckedChanged, Note108.CheckedChanged, Note107.CheckedChanged, _
   Note105.CheckedChanged, Note103.CheckedChanged, Note101.CheckedChanged

        If sender.checked = True Then
            sender.BackColor = Drawing.Color.FromArgb(210, 210, 210)
        Else
            sender.BackColor = Drawing.Color.FromArgb(255, 255, 255)
        End If
    End Sub

    ''' <summary>
    ''' Same as the white-key handler, but a held black key turns blue-green and a released one
    ''' returns to near-black.
    ''' </summary>
    Private Sub NoteBlack_CheckedChanged( _
    ByVal sender As System.Object, ByVal e As System.EventArgs _
) Handles _
  Note82.CheckedChanged, Note80.CheckedChanged, Note78.CheckedChanged, _
  Note75.CheckedChanged, Note73.CheckedChanged, _
  Note70.CheckedChanged, Note68.CheckedChanged, Note66.CheckedChanged, _
  Note63.CheckedChanged, Note61.CheckedChanged, Note58.CheckedChanged, Note85.CheckedChanged, _
  Note106.CheckedChanged, Note104.CheckedChanged, Note102.CheckedChanged, Note99.CheckedChanged, _
  Note97.CheckedChanged, Note94.CheckedChanged, Note92.CheckedChanged, Note90.CheckedChanged, _
  Note87.CheckedChanged, _
  Note56.CheckedChanged, Note54.CheckedChanged, Note51.CheckedChanged, Note49.CheckedChanged, _
 Note46.CheckedChanged, Note44.CheckedChanged, Note42.CheckedChanged, Note39.CheckedChanged, _
 Note37.CheckedChanged, Note34.CheckedChanged, Note32.CheckedChanged, Note30.CheckedChanged, _
 Note27.CheckedChanged, Note25.CheckedChanged, Note22.CheckedChanged

        If sender.checked = True Then
            sender.BackColor = Drawing.Color.FromArgb(110, 180, 180)
        Else
            sender.BackColor = Drawing.Color.FromArgb(40, 40, 40)
        End If

    End Sub

    ''' <summary>
    ''' Sounds a key on channel 0 at the instrument's current volume; the Checked test keeps a key
    ''' that is already held from being triggered a second time.
    ''' </summary>
    Private Sub Note_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles _
  Note82.MouseDown, Note80.MouseDown, Note78.MouseDown, _
 Note75.MouseDown, Note73.MouseDown, _
 Note70.MouseDown, Note68.MouseDown, Note66.MouseDown, _
 Note63.MouseDown, Note61.MouseDown, Note58.MouseDown, Note85.MouseDown, _
  Note106.MouseDown, Note104.MouseDown, Note102.MouseDown, Note99.MouseDown, _
  Note97.MouseDown, Note94.MouseDown, Note92.MouseDown, Note90.MouseDown, _
  Note87.MouseDown, _
  Note56.MouseDown, Note54.MouseDown, Note51.MouseDown, Note49.MouseDown, _
 Note46.MouseDown, Note44.MouseDown, Note42.MouseDown, Note39.MouseDown, _
 Note37.MouseDown, Note34.MouseDown, Note32.MouseDown, Note30.MouseDown, _
 Note27.MouseDown, Note25.MouseDown, Note22.MouseDown, _
       Note108.MouseDown, Note107.MouseDown, Note105.MouseDown, _
       Note103.MouseDown, Note101.MouseDown, Note100.MouseDown, _
       Note98.MouseDown, Note96.MouseDown, Note95.MouseDown, _
       Note93.MouseDown, Note91.MouseDown, Note89.MouseDown, Note88.MouseDown, _
       Note86.MouseDown, Note84.MouseDown, Note83.MouseDown, _
       Note81.MouseDown, Note79.MouseDown, Note77.MouseDown, Note76.MouseDown, _
       Note74.MouseDown, Note72.MouseDown, Note71.MouseDown, _
       Note69.MouseDown, Note67.MouseDown, Note65.MouseDown, Note64.MouseDown, _
       Note62.MouseDown, Note60.MouseDown, Note59.MouseDown, _
       Note57.MouseDown, Note55.MouseDown, Note53.MouseDown, Note52.MouseDown, _
       Note50.MouseDown, Note48.MouseDown, Note47.MouseDown, _
       Note45.MouseDown, Note43.MouseDown, Note41.MouseDown, Note40.MouseDown, _
       Note38.MouseDown, Note36.MouseDown, Note35.MouseDown, _
       Note33.MouseDown, Note31.MouseDown, Note29.MouseDown, Note28.MouseDown, _
       Note26.MouseDown, Note24.MouseDown, Note23.MouseDown, _
       Note21.MouseDown
        If sender.Checked = False Then
            sender.Cursor = Cursors.Hand
            IXRAVELInstrument.PlayNote(0, sender.tag, IXRAVELInstrument.Volume)
        End If
    End Sub

    ''' <summary>
    ''' Releases only keys that are checked: it stops the note on channel 0 with release value 64
    ''' and then unchecks the key, which fires the colour handlers above and restores the idle
    ''' colour.
    ''' </summary>
    Private Sub Note_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles _
  Note82.MouseUp, Note80.MouseUp, Note78.MouseUp, _
 Note75.MouseUp, Note73.MouseUp, _
 Note70.MouseUp, Note68.MouseUp, Note66.MouseUp, _
 Note63.MouseUp, Note61.MouseUp, Note58.MouseUp, Note85.MouseUp, _
  Note106.MouseUp, Note104.MouseUp, Note102.MouseUp, Note99.MouseUp, _
  Note97.MouseUp, Note94.MouseUp, Note92.MouseUp, Note90.MouseUp, _
  Note87.MouseUp, _
  Note56.MouseUp, Note54.MouseUp, Note51.MouseUp, Note49.MouseUp, _
 Note46.MouseUp, Note44.MouseUp, Note42.MouseUp, Note39.MouseUp, _
 Note37.MouseUp, Note34.MouseUp, Note32.MouseUp, Note30.MouseUp, _
 Note27.MouseUp, Note25.MouseUp, Note22.MouseUp, _
       Note108.MouseUp, Note107.MouseUp, Note105.MouseUp, _
       Note103.MouseUp, Note101.MouseUp, Note100.MouseUp, _
       Note98.MouseUp, Note96.MouseUp, Note95.MouseUp, _
       Note93.MouseUp, Note91.MouseUp, Note89.MouseUp, Note88.MouseUp, _
       Note86.MouseUp, Note84.MouseUp, Note83.MouseUp, _
       Note81.MouseUp, Note79.MouseUp, Note77.MouseUp, Note76.MouseUp, _
       Note74.MouseUp, Note72.MouseUp, Note71.MouseUp, _
       Note69.MouseUp, Note67.MouseUp, Note65.MouseUp, Note64.MouseUp, _
       Note62.MouseUp, Note60.MouseUp, Note59.MouseUp, _
       Note57.MouseUp, Note55.MouseUp, Note53.MouseUp, Note52.MouseUp, _
       Note50.MouseUp, Note48.MouseUp, Note47.MouseUp, _
       Note45.MouseUp, Note43.MouseUp, Note41.MouseUp, Note40.MouseUp, _
       Note38.MouseUp, Note36.MouseUp, Note35.MouseUp, _
       Note33.MouseUp, Note31.MouseUp, Note29.MouseUp, Note28.MouseUp, _
       Note26.MouseUp, Note24.MouseUp, Note23.MouseUp, _
       Note21.MouseUp
        If sender.Checked = True Then
            sender.Cursor = Cursors.Default
            IXRAVELInstrument.StopNote(0, sender.tag, 64)
            sender.checked = False
        End If
    End Sub

    Private Sub tbVolume_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Rebuilds the toolbar on every activation; the Clear comes first so that returning to the
    ''' form does not add the five buttons again.
    ''' </summary>
    Private Sub frmMIDIPlayer_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        tsTop.Items.Clear()

        tsTop.Items.Add("开始", Nothing, New System.EventHandler(AddressOf StartPlayMIDI))
        tsTop.Items.Add("结束", Nothing, New System.EventHandler(AddressOf StopPlayMIDI))
        tsTop.Items.Add("A", Nothing, New System.EventHandler(AddressOf SetPositionA))
        tsTop.Items.Add("B", Nothing, New System.EventHandler(AddressOf SetPositionb))
        tsTop.Items.Add("A→B", Nothing, New System.EventHandler(AddressOf SetAtoB))

        ' Names are set by index straight after the adds, so the indexes must follow the add
        ' order; all later lookups, including those in MidiPlayerPlayStatusChange, use these names
        ' as keys.
        tsTop.Items(0).Name = "StartPlayMIDI"
        tsTop.Items(1).Name = "StopPlayMIDI"
        tsTop.Items(2).Name = "SetPositionA"
        tsTop.Items(3).Name = "SetPositionB"
        tsTop.Items(4).Name = "SetAtoB"

        tspTop.Join(tsTop)
        tsTop.Size = tsTop.PreferredSize ' Mono 不会让已并入面板的工具条随按钮变宽

        ' Every button starts disabled and is enabled below only as the loaded file and the A/B
        ' state permit, so with no file loaded the whole toolbar stays inactive.
        tsTop.Items("StartPlayMIDI").Enabled = False
        tsTop.Items("StopPlayMIDI").Enabled = False
        tsTop.Items("SetPositionA").Enabled = False
        tsTop.Items("SetPositionB").Enabled = False
        tsTop.Items("SetAtoB").Enabled = False

        If IXRAVELMidiInfo.MIDIFile <> "" Then
            tsTop.Items("StartPlayMIDI").Enabled = True
            tsTop.Items("StopPlayMIDI").Enabled = True
            tsTop.Items("SetPositionA").Enabled = True

            ' When the player is Stopped, the start button keeps the caption it was given when it
            ' was added.
            Select Case MidiPlayer.PlayStatus
                Case MidiPlayStatus.Playing
                    tsTop.Items("StartPlayMIDI").Text = "暂停"
                Case MidiPlayStatus.Paused
                    tsTop.Items("StartPlayMIDI").Text = "继续"
            End Select

            ' B can only be set once A has been moved past tick 0.
            If MidiPlayer.PositionA > 0 Then
                tsTop.Items("SetPositionB").Enabled = True
            End If

            If MidiPlayer.PositionA And MidiPlayer.PositionB > MidiPlayer.PositionA Then
                tsTop.Items("SetAtoB").Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The display timer and the device are released together, and only when a device exists.
    ''' </summary>
    Private Sub frmMIDIPlayer_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        If Not IsNothing(_device) Then
            TimerShow.Dispose()
            _device.Dispose()

        End If
    End Sub

    ''' <summary>
    ''' Sets up the form once: layout first, then the fingers context menu on pbxMain (rebuilt by
    ''' ShowFingersMenu each time it opens, with a separator added here), then the timers, and
    ''' finally the network connection status.
    ''' </summary>
    Private Sub frmMIDIPlayer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ResizeForm()
        AddHandler FingersMenu.Opening, AddressOf ShowFingersMenu
        pbxMain.ContextMenuStrip = FingersMenu
        FingersMenu.Items.Add("-")

        ' The CPU-speed timer fires every 10 s and the display timer every 10 ms.
        TimerGetCPUSpeed.Interval = 10000

        TimerGetCPUSpeed.Start()

        TimerShow.Interval = 10
        TimerShow.Start()

        IXRAVELNet_ConnectServerStatusChange()
    End Sub

    ''' <summary>
    ''' Times 301 DoEvents calls in DateTime ticks (100 ns each), so a larger result means a slower
    ''' or busier message loop; the time taken by any pending messages is included.
    ''' </summary>
    Private Function GetCPUSpeed() As Long
        Dim n As Integer, lngStartTicks As Long = DateAndTime.Now.Ticks

        For n = 0 To 300

            Application.DoEvents()
        Next

        Return DateAndTime.Now.Ticks - lngStartTicks

    End Function

    ''' <summary>
    ''' Elapsed of a Timers.Timer is raised on a pool thread, so a tick can start while the previous
    ''' one is still running. LockTimerShow, tested and set in one atomic step, makes the new tick do
    ''' nothing instead of rendering twice at once.
    ''' </summary>
    Private Sub TimerShow_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerShow.Elapsed
        Dim intPlayedNoteCount As Integer

        If Threading.Interlocked.CompareExchange(LockTimerShow, 1, 0) = 0 Then
            Try

                RenderNote()

                ' Position and score are only refreshed while Playing; in Paused or Stopped the
                ' timer only renders.
                Select Case MidiPlayer.PlayStatus
                    Case MidiPlayStatus.Playing
                        ' Value is only written while TickNum is within the track bar's Maximum,
                        ' since a TrackBar rejects a larger value. It is also only written once
                        ' the bar lags by at least 50 ticks, which limits cross-thread updates:
                        ' with Value 1000, TickNum 1049 does nothing and 1050 updates.
                        If MidiPlayer.TickNum <= trkbarPosition.Maximum Then
                            If trkbarPosition.Value <= MidiPlayer.TickNum - 50 Then
                                UpdateTrackBar(MidiPlayer.TickNum)
                            End If
                        End If
                        intPlayedNoteCount = MidiPlayer.PlayedNoteCount
                        ' With no notes played yet, a divisor of 1 avoids division by zero; with
                        ' no hits this shows 0%. Example: 7 hits out of 8 notes gives 87.5, which
                        ' CInt rounds to 88.
                        If intPlayedNoteCount = 0 Then intPlayedNoteCount = 1

                        SetControlProperty(lblScore.Parent, lblScore, "Text", "命中率:" & CInt(MidiPlayer.GetHitedNoteCount / intPlayedNoteCount * 100) & "% 得分:" & MidiPlayer.GetHitedNoteScore)


                End Select
                System.Threading.Thread.Sleep(1)
            Finally
                ' The reset runs in Finally, so an exception in RenderNote cannot leave the lock
                ' set and silence every later tick.
                LockTimerShow = 0
            End Try

        End If
    End Sub

    ''' <summary>
    ''' TickNum / PlaySpeedParameter is song time in milliseconds, and dividing by 1000 gives
    ''' seconds that are added to midnight and formatted as minutes and seconds; for example,
    ''' TickNum 90000 with PlaySpeedParameter 1 gives 90 s, shown as "01:30".
    ''' </summary>
    Sub UpdateTrackBar(ByVal intTickNum As Integer)
        SetControlProperty(_frmMIDIPlayer, _frmMIDIPlayer.trkbarPosition, "value", intTickNum)
        SetControlProperty(_frmMIDIPlayer, lblPosition, "text", Format(DateAdd(DateInterval.Second, intTickNum / MidiPlayer.PlaySpeedParameter / 1000, CDate("0:0")), "mm:ss"))
    End Sub

    ''' <summary>
    ''' Reacts to a new PlayStatus. Stopped shows the score dialog on the main form and then runs
    ''' MidiPlayerIni. Playing and Paused switch the start button's caption between pause and
    ''' resume, and Paused also redraws a still frame with ShowStaticNote.
    ''' </summary>
    Sub MidiPlayerPlayStatusChange()
        Select Case MidiPlayer.PlayStatus
            Case MidiPlayStatus.Stopped
                CallControlMethod(_frmMain, frmShowScore, "ShowDialog", Nothing)
                MidiPlayerIni()
            Case MidiPlayStatus.Playing
                SetControlProperty(_frmMIDIPlayer, tsTop.Items("StartPlayMIDI"), "text", "暂停")
            Case MidiPlayStatus.Paused
                SetControlProperty(_frmMIDIPlayer, tsTop.Items("StartPlayMIDI"), "text", "继续")
                ShowStaticNote()
        End Select

    End Sub

    Sub ShowStaticNote()
        Dim i As Integer, j As Integer, intMIDIinfoID As Integer
        Dim intCurrentPlayingBarLine As Integer
        Dim intStaffX As Integer, intStaffX2 As Integer, intStaffLength As Integer, intStaffLength2 As Integer
        Dim ShowNote As Boolean, info As clsMIDIFileInfo.stucMIDIInfo = IXRAVELMidiInfo.MidiInfo

        ' Clearing the note and pedal sprite arrays drops everything on screen, so the loops below
        ' recreate only what is visible at the current tick; SpriteExist stops an event from being
        ' added twice in one pass.
        arraySprite = {}
        arrayDamperPedalSprite = {}

        '显示音符
        For i = 0 To info.TrackInfo.Length - 1
            For j = 0 To info.TrackInfo(i).EventInfo.Length - 1
                ' An event is on screen from ShowToPlayTime before its start until its NoteOffTime.
                ' The current song time is TickNum / PlaySpeedParameter.
                If info.TrackInfo(i).EventInfo(j).StartTime - MidiPlayer.ShowToPlayTime <= MidiPlayer.TickNum / MidiPlayer.PlaySpeedParameter And _
                  info.TrackInfo(i).EventInfo(j).NoteOffTime >= MidiPlayer.TickNum / MidiPlayer.PlaySpeedParameter Then
                    If info.TrackInfo(i).Type > 0 Then
                        ' Channels 0 to 15 are the sixteen MIDI channels; a higher ChannelID is
                        ' hidden, and the bound also keeps the usedChannel index in range.
                        If info.TrackInfo(i).EventInfo(j).ChannelID <= 15 Then
                            ShowNote = info.TrackInfo(i).usedChannel(info.TrackInfo(i).EventInfo(j).ChannelID).showNote
                        Else
                            ShowNote = False
                        End If
                    Else
                        ' As in playback, a track with Type 0 shows every event.
                        ShowNote = True
                    End If
                    If ShowNote = True Then
                        If SpriteExist(i, j) = False Then ShowMIDIEvent(i, j, True)

                    End If
                End If
            Next
        Next

        ' The staff cursor is reset along with PlayingBarID, so PlayMIDI resumes drawing staves
        ' from the current bar.
        intCurrentPlayingBarLine = GetCurrentPlayBarID()

        If IXRAVELMidiInfo.PlayingBarID <> intCurrentPlayingBarLine Then
            IXRAVELMidiInfo.PlayingBarID = intCurrentPlayingBarLine
            IXRAVELMidiInfo.ShowBarStaffID = intCurrentPlayingBarLine

        End If
        '显示小节线
        arrayBarLineSprite = {}
        arrayBarStaffSprite = {}
        For i = 0 To info.BarLine.Length - 1
            ' A bar line is drawn when its start lies between now and ShowToPlayTime ahead; with a
            ' song time of 2000 and ShowToPlayTime 3000, a bar at 4500 is drawn, while bars at
            ' 5500 and 1500 are not.
            If info.BarLine(i).StartTime <= CInt(MidiPlayer.TickNum / MidiPlayer.PlaySpeedParameter) + MidiPlayer.ShowToPlayTime And _
               info.BarLine(i).StartTime >= CInt(MidiPlayer.TickNum / MidiPlayer.PlaySpeedParameter) Then
                If BarLineSpriteExist(i) = False Then ShowBarLine(i, True)
            End If

            '显示谱线

            intStaffX = pbxMain.Width * 1 / 3 - (info.BarLine(intCurrentPlayingBarLine).PositionInStaff.X - info.BarLine(i).PositionInStaff.X)
            ' The current bar's staff is pinned at one third of pbxMain's width, and every other
            ' bar is offset by its PositionInStaff.X distance from it; with width 900, current X
            ' 1000 and bar X 1200, the bar lands at 500.
            intStaffX2 = info.BarLine(i).PositionInStaff.X - info.BarLine(intCurrentPlayingBarLine).PositionInStaff.X + pbxMain.Width * 1 / 3
            intStaffLength = info.BarLine(intCurrentPlayingBarLine).StaffWidth
            intStaffLength2 = info.BarLine(i).StaffWidth
            ' Earlier bars are kept from minus the current staff width up to the one-third mark,
            ' and later bars from that mark up to the width plus their own staff width, so partly
            ' visible staves at either edge still appear.
            If (i <= intCurrentPlayingBarLine And intStaffX >= 0 - intStaffLength And intStaffX <= pbxMain.Width * 1 / 3) Or _
                (i >= intCurrentPlayingBarLine And intStaffX2 >= pbxMain.Width * 1 / 3 And intStaffX2 <= pbxMain.Width + intStaffLength2) Then
                If BarStaffSpriteExist(i) = False Then ShowBarStaff(i, True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Scans linearly for a sprite with the same track and event that is still flagged show; if
    ''' none matches, the function returns its default value, False.
    ''' </summary>
    Private Function SpriteExist(ByVal intTrackID As Integer, ByVal intEventID As Integer) As Boolean
        Dim i As Integer

        For i = 0 To arraySprite.Length - 1
            If arraySprite(i).trackID = intTrackID And arraySprite(i).eventID = intEventID And arraySprite(i).show Then
                SpriteExist = True
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Like SpriteExist, but matches only the bar-line index stored in eventID.
    ''' </summary>
    Private Function BarLineSpriteExist(ByVal intBarLineID As Integer) As Boolean
        Dim i As Integer


        For i = 0 To arrayBarLineSprite.Length - 1
            If arrayBarLineSprite(i).eventID = intBarLineID And arrayBarLineSprite(i).show Then
                BarLineSpriteExist = True
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Like BarLineSpriteExist, but searches the staff sprites.
    ''' </summary>
    Private Function BarStaffSpriteExist(ByVal intBarLineID As Integer) As Boolean
        Dim i As Integer

        For i = 0 To arrayBarStaffSprite.Length - 1
            If arrayBarStaffSprite(i).eventID = intBarLineID And arrayBarStaffSprite(i).show Then
                BarStaffSpriteExist = True
                Exit For
            End If
        Next
    End Function


    ''' <summary>
    ''' Like SpriteExist, but searches the damper-pedal sprites by track and event.
    ''' </summary>
    Private Function DamperPedalSpriteExist(ByVal intTrackID As Integer, ByVal intEventID As Integer) As Boolean
        Dim i As Integer

        For i = 0 To arrayDamperPedalSprite.Length - 1
            If arrayDamperPedalSprite(i).trackID = intTrackID And arrayDamperPedalSprite(i).eventID = intEventID And arrayDamperPedalSprite(i).show Then
                DamperPedalSpriteExist = True
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Advances display and playback to the current TickNum. It uses cursors instead of rescans, so
    ''' each call only looks at bar lines, staves and events from where the previous call stopped.
    ''' </summary>
    Sub PlayMIDI()
        Dim blnFinished As Boolean = True, blnShow As Boolean
        Dim i As Integer, intEventCount As Integer, j As Integer, intCurrentPlayingBarLine As Integer
        Dim info As clsMIDIFileInfo.stucMIDIInfo = IXRAVELMidiInfo.MidiInfo
        Dim intStaffX As Integer, intStaffX2 As Integer, intStaffLength As Integer, intStaffLength2 As Integer

        intCurrentPlayingBarLine = GetCurrentPlayBarID()

        If IXRAVELMidiInfo.PlayingBarID <> intCurrentPlayingBarLine Then
            IXRAVELMidiInfo.PlayingBarID = intCurrentPlayingBarLine
        End If

        ' At most one bar line is checked per call, at the ShowBarLineID cursor, with TickNum - 1
        ' as the time; if two bar lines fall due together, the second is drawn on the next call.
        j = IXRAVELMidiInfo.ShowBarLineID
        If j < info.BarLine.Length Then
            If info.BarLine(j).StartTime <= (MidiPlayer.TickNum - 1) / MidiPlayer.PlaySpeedParameter + MidiPlayer.ShowToPlayTime And _
                     info.BarLine(j).StartTime >= (MidiPlayer.TickNum - 1) / MidiPlayer.PlaySpeedParameter Then
                ShowBarLine(j, False)
                IXRAVELMidiInfo.ShowBarLineID = j + 1
            End If
        End If
        ' Staves are only advanced when ShowStaff is on, using the same visibility window as
        ' ShowStaticNote and one staff per call.
        If MidiPlayer.ShowStaff = True Then
            j = IXRAVELMidiInfo.ShowBarStaffID
            If j < info.BarLine.Length Then
                intStaffX = pbxMain.Width * 1 / 3 - (info.BarLine(intCurrentPlayingBarLine).PositionInStaff.X - info.BarLine(j).PositionInStaff.X)
                intStaffX2 = info.BarLine(j).PositionInStaff.X - info.BarLine(intCurrentPlayingBarLine).PositionInStaff.X + pbxMain.Width * 1 / 3
                intStaffLength = info.BarLine(intCurrentPlayingBarLine).StaffWidth
                intStaffLength2 = info.BarLine(j).StaffWidth
                If (j <= intCurrentPlayingBarLine And intStaffX >= 0 - intStaffLength And intStaffX <= pbxMain.Width * 1 / 3) Or _
                    (j >= intCurrentPlayingBarLine And intStaffX2 >= pbxMain.Width * 1 / 3 And intStaffX2 <= pbxMain.Width + intStaffLength2) Then
                    ShowBarStaff(j, False)
                    IXRAVELMidiInfo.ShowBarStaffID = j + 1
                End If
            End If
        End If
        '显示音符
        For i = 0 To info.TrackInfo.Length - 1
            ' Exit For relies on each track's events being ordered by StartTime: the first event
            ' not yet within ShowToPlayTime ends that track's scan.
            For j = info.TrackInfo(i).showEventID To info.TrackInfo(i).EventInfo.Length - 1
                If info.TrackInfo(i).EventInfo(j).StartTime - MidiPlayer.ShowToPlayTime <= MidiPlayer.TickNum / MidiPlayer.PlaySpeedParameter Then
                    If info.TrackInfo(i).EventInfo(j).ChannelID <= 15 Then
                        blnShow = info.TrackInfo(i).usedChannel(info.TrackInfo(i).EventInfo(j).ChannelID).showNote
                    Else
                        blnShow = False
                    End If
                    If blnShow = True Then
                        ShowMIDIEvent(i, j, False)

                    End If
                    ' The cursor moves past hidden events too, so they are not checked again on
                    ' the next call.
                    info.TrackInfo(i).showEventID = j + 1

                Else
                    Exit For
                End If
            Next
        Next

        ' blnFinished becomes False as soon as any track still has an event at or after its play
        ' cursor, whether or not it is due yet; it stays True only when every track's playEventID
        ' has reached the end.
        For i = 0 To info.TrackInfo.Length - 1
            For j = info.TrackInfo(i).playEventID To info.TrackInfo(i).EventInfo.Length - 1
                blnFinished = False
                If info.TrackInfo(i).EventInfo(j).StartTime <= MidiPlayer.TickNum / MidiPlayer.PlaySpeedParameter Then
                    If info.TrackInfo(i).Type > 0 Then

                        If info.TrackInfo(i).EventInfo(j).ChannelID <= 15 Then
                            blnShow = info.TrackInfo(i).usedChannel(info.TrackInfo(i).EventInfo(j).ChannelID).playNote
                        Else
                            blnShow = False
                        End If
                    Else
                        blnShow = True
                    End If

                    If blnShow = True Then
                        DoMIDIEvent(i, j)
                    End If
                    ' A muted event is skipped but the cursor still passes it, so muting a channel
                    ' does not stall its track.
                    info.TrackInfo(i).playEventID = j + 1
                Else
                    Exit For
                End If
            Next
        Next
        ' In A→B mode, reaching PositionB exactly sends TickNum back to PositionA, resyncs the
        ' track bar and the bar-line cursor, and pauses playback.
        If MidiPlayer.AtoB = True Then
            If MidiPlayer.TickNum = MidiPlayer.PositionB Then
                MidiPlayer.TickNum = MidiPlayer.PositionA
                UpdateTrackBar(MidiPlayer.TickNum)
                IXRAVELMidiInfo.ShowBarLineID = MidiPlayer.TickNumToBarLineID(MidiPlayer.TickNum)
                MidiPlayer.PlayStatus = MidiPlayStatus.Paused
            End If
        End If
        ' Stopped is set only when all tracks are exhausted, which leads
        ' MidiPlayerPlayStatusChange down its Stopped path.
        If blnFinished = True Then
            MidiPlayer.PlayStatus = MidiPlayStatus.Stopped
        End If

    End Sub

End Class
