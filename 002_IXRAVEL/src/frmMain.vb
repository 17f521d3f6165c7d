' Loads a MIDI file into the player and builds the main window around it: the menus, the toolbars,
' the status strip, and the Direct3D textures for the staff drawn under the falling notes.
' OpenMIDI is the entry point for every way of opening a file. It resets the player state, records
' the file in the recent-file list, and asks the network layer for the file's server details. It
' then rebuilds the per-track and per-channel menus from IXRAVELMidiInfo.MidiInfo and finally
' calls CreatStaffInfo, which lays out sheet music and has DrawStaff cut it into one texture per
' bar line. Menu handlers find their items by the Name values assigned in frmMain_Load and change
' the shared MidiPlayer and IXRAVELMidiInfo state. Two System.Timers.Timer instances poll the
' network speed and a pending client update every 10 seconds.
Imports Microsoft.DirectX

Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The main menu. OpenMIDI, FileMenu_Opening, NetMenu_Opening and MIDIResourcesMenu_Opening
    ''' find its items by the Name strings set in frmMain_Load, so renaming an item there breaks
    ''' those lookups.
    ''' </summary>
    Public WithEvents ms As New System.Windows.Forms.MenuStrip
    ''' <summary>
    ''' Public because ShowNetSpeed reaches the "NetSpeed" label through _frmMain.tspBottom rather
    ''' than Me.
    ''' </summary>
    Public tspBottom As New System.Windows.Forms.ToolStrip


    ''' <summary>
    ''' Fires every 10 seconds once frmMain_Load starts it. No SynchronizingObject is set, so
    ''' Elapsed runs on a thread-pool thread, not the UI thread.
    ''' </summary>
    Private WithEvents TimerShowNetSpeed As New System.Timers.Timer
    Private OldFormSize As System.Drawing.Size
    ''' <summary>
    ''' Polled by TimerUpdateClient_Elapsed. While it is True, the next tick stops the timer and
    ''' asks the user whether to update.
    ''' </summary>
    Public bolUpdateClient As Boolean
    Private WithEvents TimerUpdateClient As New System.Timers.Timer

    ''' <summary>
    ''' Every caller passes a path: the open dialog, a recent-file menu item, or a menu text. The
    ''' order matters: playback is stopped and the sprite arrays are emptied before the new file's
    ''' data is used. PlaySpeedParameter is reset before the track bar maximum is computed from it,
    ''' and the menus are built before the staff textures.
    ''' </summary>
    Public Sub OpenMIDI(ByVal strFileName As String)
        ' Stopping first keeps the player from drawing sprites out of arrays that are replaced in
        ' the next lines.
        MidiPlayer.PlayStatus = MidiPlayStatus.Stopped
        arraySprite = New stucNoteSprite() {} '清空音符群

        arrayNoteOnSprite = New stucNoteSprite() {}

        '清空小节线
        arrayBarLineSprite = New stucBarLineSprite() {}

        '清空五线谱
        arrayBarStaffSprite = New stucBarLineSprite() {}

        arrayDamperPedalSprite = New stucBarLineSprite() {}

        IXRAVELMidiInfo.MIDIFile = strFileName

        '获取SHOULD读取的本地MIDI文件信息

        If IXRAVELMidiInfo.MIDIFile = "" Then Exit Sub
        ' Moves this path to the top of the recent-file list before any parsing, so a file that
        ' later fails to render is still listed.
        SaveCurrentFile(strFileName)

        Dim local As New clsLocalMIDIFileXML
        Dim MIDIFileInfo As clsLocalMIDIFileXML.strucMIDIFileInfo
        ' Looks up this path in the local XML catalogue. A positive ID means the file is known to
        ' the server, which triggers the three requests below.
        MIDIFileInfo = local.GetMIDIFileInfoFromXML("LocalMIDIFile", strFileName)

        If MIDIFileInfo.ID > 0 Then
            IXRAVELNet.RequestMIDIDetailsInfo(MIDIFileInfo.ID, MIDIFileInfo.EditTime)
            IXRAVELNet.RequestMIDIDynamicInfo(MIDIFileInfo.ID)
            ' The highest-score request needs a member ID, so it is sent only when a user is
            ' logged in (MemberID > 0).
            If IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID > 0 Then
                IXRAVELNet.RequestMIDIHighestScore(MIDIFileInfo.ID, IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID)
            End If
        End If

        Dim trackmenu As System.Windows.Forms.ToolStripMenuItem
        trackmenu = ms.Items.Item("TrackMenu")
        ' The track menu is rebuilt from scratch for each file, so stale track and channel items
        ' from the previous file never remain.
        trackmenu.DropDownItems.Clear()

        Dim controlmenu As System.Windows.Forms.ToolStripMenuItem
        controlmenu = ms.Items.Item("ControlMenu")
        ' The control menu starts disabled in frmMain_Load and stays disabled until a file has
        ' been opened here.
        controlmenu.Enabled = True

        ' Must be set before trkbarPosition.Maximum is computed further down, because that maximum
        ' is MidiLength times this factor.
        MidiPlayer.PlaySpeedParameter = 1
        _frmMIDIPlayer.trkbarPosition.Enabled = True
        CType(controlmenu.DropDownItems.Item("PlaySpeedMenu"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("PlaySpeedSlow").Enabled = True
        CType(controlmenu.DropDownItems.Item("PlaySpeedMenu"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("PlaySpeedQuick").Enabled = True
        CType(controlmenu.DropDownItems.Item("DownSpeedMenu"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("DownSpeedSlow").Enabled = True
        CType(controlmenu.DropDownItems.Item("DownSpeedMenu"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("DownSpeedQuick").Enabled = True
        ' At the start of a file there is no earlier bar, so "previous bar" starts disabled and
        ' "next bar" enabled.
        CType(controlmenu.DropDownItems.Item("CurrentPositionMenu"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("PreBarLine").Enabled = False
        CType(controlmenu.DropDownItems.Item("CurrentPositionMenu"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("NextBarLine").Enabled = True

        ' Clears the track-marker dots on all 88 key labels, named Note21 through Note108 after
        ' MIDI note numbers 21 + 0 to 21 + 87, so markers from the previous file vanish.
        For i As Integer = 0 To 87
            _frmMIDIPlayer.panKey.Controls.Item("Note" & CStr(21 + i)).Text = ""
        Next

        tsTop.Items.Item("StartPlayMIDI").Enabled = True
        tsTop.Items.Item("StartPlayMIDI").Text = "开始"
        tsTop.Items.Item("StopPlayMIDI").Enabled = True

        ' Resets the A-B loop. A returns to 0 and its button stays usable, while the B button and
        ' the A-to-B toggle stay disabled until A has been set again.
        MidiPlayer.PositionA = 0
        tsTop.Items.Item("SetPositionA").Enabled = True

        MidiPlayer.PositionB = 1
        tsTop.Items.Item("SetPositionB").Enabled = False

        MidiPlayer.AtoB = False
        tsTop.Items.Item("SetAtoB").Enabled = False


        Dim strInstrument As String
        strInstrument = ""

        Dim bolChannelItemsAdded As Boolean
        bolChannelItemsAdded = False

        ' Starts at 0 and rises by one for each channel that gets the display items, capped at 5.
        ' The first qualifying channel gets colour 0 (blue), the second 1 (green), and the sixth
        ' and every later one 5.
        Dim intNoteColor As Integer

        Dim intTrack As Integer
        Dim intChannel As Integer

        ' Indexed by the program number stored in usedInstrument, so entry 0 is the first General
        ' MIDI instrument. The trailing comma leaves an empty final element.
        Dim InstrumentToVoice() As String = "三角钢琴,亮音钢琴,三角电钢琴,酒吧钢琴,电钢琴1,电钢琴2,大键琴,古钢琴,钢片琴,铁琴,音乐盒,抖音琴,立奏木琴,柔音木琴,管钟,扬琴,爵士风琴,敲击风琴,摇滚风琴,教堂风琴,簧风琴,手风琴,口琴,探戈手风琴,古典吉他,民谣吉他,爵士电吉他,电吉他,闷音电吉他,浊音电吉他,变音电吉他,和音吉他,原音贝司,手弹电贝司,匹克电贝司,颤音贝司,重贝司1,重贝司2,合成贝司1,合成贝司2,小提琴,中提琴,大提琴,低音提琴,颤弓弦乐,弹拨弦乐,竖琴,定音鼓,弦乐合奏1,弦乐合奏2,合成弦乐1,合成弦乐2,(啊)诗歌,(喔)语音,合成人声,打击交响乐,小号,伸缩号,低音号,闷音小号,法国号,铜管乐,合成铜管1,合成铜管2,低音萨克管,中音萨克管,次中音萨克管,上低音萨克管,双簧管,英国管,低音管,单簧管,短笛,长笛,直笛,排笛,吹瓶声,尺八萧,笛哨声,陶笛,方波,锯齿波,诗歌,合成吹管,合成电吉他,人声键盘,五度合音,贝司前奏,新时代,温暖音,合音,合唱,弹弓,金属,光耀,横扫,雨声,音轨,水晶,大气,明亮,倩女幽影,发音,科幻,西塔琴,五弦琴,三味线,十三弦琴,卡利玛钟琴,苏格兰风笛,古提琴,唢呐,叮当铃,阿哥哥鼓,钢鼓,木块,日本太鼓,古高音鼓,合成鼓,钹,磨弦,呼吸,海浪,鸟鸣,电话,直升机,拍手,枪声,".Split(CChar(","))
        With IXRAVELMidiInfo.MidiInfo
            For intTrack = 0 To .TrackInfo.Length - 1
                ' Example label: track 2 titled "Piano" with 120 notes and Type 2 becomes
                ' "音轨2(Piano) (120个音符) 混轨". The title, note count and 混轨 parts are each added only
                ' when their condition holds.
                Dim trackmenuitem As New System.Windows.Forms.ToolStripMenuItem("音轨" & CStr(intTrack), Nothing)
                trackmenu.DropDownItems.Add(trackmenuitem)

                If IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrack).Title <> "" Then

                    trackmenuitem.Text = "音轨" & CStr(intTrack) & "(" & IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrack).Title & ")"

                End If

                If IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrack).NoteNum > 0 Then
                    trackmenuitem.Text = trackmenuitem.Text & " (" & CStr(IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrack).NoteNum) & "个音符)"
                End If

                ' Channel submenus are built only for tracks with a positive Type. A Type 0 track
                ' gets a bare label with no children.
                If IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrack).Type > 0 Then
                    If IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrack).Type = 2 Then
                        trackmenuitem.Text += " 混轨"
                    End If

                    ' Sixteen MIDI channels. intChannel is zero-based, so channel 10 is intChannel 9.
                    For intChannel = 0 To 15

                        If IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrack).usedChannel(intChannel).used Then
                            ' Both values are per channel: the instrument list restarts and each
                            ' used channel may get its own set of display items.
                            strInstrument = ""
                            bolChannelItemsAdded = False

                            Dim channelmenu As New System.Windows.Forms.ToolStripMenuItem("通道" & CStr(intChannel + 1), Nothing)
                            trackmenuitem.DropDownItems.Add(channelmenu)

                            ' usedInstrument is comma-terminated, such as "0,24,". Split gives
                            ' "0", "24" and "", and the loop stops at Length - 2 to skip that
                            ' empty last piece.
                            Dim arrstrInstrumentID As String() = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrack).usedChannel(intChannel).usedInstrument.Split(CChar(","))
                            For i As Integer = 0 To arrstrInstrumentID.Length - 2

                                ' The string ID is converted implicitly to an array index. For
                                ' "0,24," this builds "三角钢琴 古典吉他 ", which is trimmed when the
                                ' channel label is set.
                                strInstrument += InstrumentToVoice(arrstrInstrumentID(i)) & " "
                                ' Only instruments 0 to 7 outside channel 10, the General MIDI
                                ' percussion channel, get the show/play/staff/pedal items. bolChannelItemsAdded
                                ' ensures one set per channel even when several such instruments
                                ' appear.
                                If strShowInstrument.IndexOf(arrstrInstrumentID(i) & ",") >= 0 And intChannel + 1 <> 10 And bolChannelItemsAdded = False Then

                                    bolChannelItemsAdded = True

                                    Dim chn_shownote As New System.Windows.Forms.ToolStripMenuItem("显示音符", Nothing, AddressOf ShowChannelNote)
                                    ' Every handler decodes the tag as two single hex digits,
                                    ' track then channel. Track 3, channel 10 (index 9) gives
                                    ' "39", and track 12, channel 1 gives "C0". Track indexes
                                    ' above 15 produce a three-character tag the handlers do not
                                    ' split correctly.
                                    chn_shownote.Tag = Hex(intTrack) & Hex(intChannel)
                                    chn_shownote.CheckOnClick = True
                                    chn_shownote.Checked = True
                                    ' The model flag is set together with Checked so the initial
                                    ' menu state and the renderer agree without waiting for a
                                    ' click.
                                    IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrack).usedChannel(intChannel).showNote = True
                                    channelmenu.DropDownItems.Add(chn_shownote)

                                    Dim chn_playnote As System.Windows.Forms.ToolStripMenuItem
                                    chn_playnote = New System.Windows.Forms.ToolStripMenuItem("演奏音符", Nothing, AddressOf PlayChannelNote)
                                    chn_playnote.Tag = Hex(intTrack) & Hex(intChannel)
                                    chn_playnote.CheckOnClick = True
                                    chn_playnote.Checked = True
                                    channelmenu.DropDownItems.Add(chn_playnote)


                                    Dim chn_showstaff As System.Windows.Forms.ToolStripMenuItem
                                    chn_showstaff = New System.Windows.Forms.ToolStripMenuItem("显示五线谱", Nothing, AddressOf ShowChannelStaff)
                                    chn_showstaff.Tag = Hex(intTrack) & Hex(intChannel)
                                    chn_showstaff.CheckOnClick = True
                                    chn_showstaff.Checked = True
                                    IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrack).usedChannel(intChannel).showStaff = True
                                    channelmenu.DropDownItems.Add(chn_showstaff)

                                    Dim chn_damperpedal As System.Windows.Forms.ToolStripMenuItem
                                    chn_damperpedal = New System.Windows.Forms.ToolStripMenuItem("显示延音踏板", Nothing, AddressOf ShowChannelDamperPedal)

                                    ' The pedal item is greyed out when the track has no
                                    ' sustain-on event on this channel, so it can only be ticked
                                    ' for channels that have pedal data.
                                    If HaveDamperPedal(intTrack, intChannel) Then
                                        chn_damperpedal.Enabled = True
                                    Else
                                        chn_damperpedal.Enabled = False
                                    End If

                                    chn_damperpedal.Tag = Hex(intTrack) & Hex(intChannel)
                                    chn_damperpedal.CheckOnClick = True
                                    ' Pedal display starts off, unlike notes and staff, and the
                                    ' model flag is cleared to match.
                                    chn_damperpedal.Checked = False
                                    IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrack).usedChannel(intChannel).showDamperPedal = False
                                    channelmenu.DropDownItems.Add(chn_damperpedal)

                                    ' The colour is stored per track, so a track with several
                                    ' qualifying channels ends up with the colour of its last one,
                                    ' while the counter still advances once for each channel.
                                    IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrack).color = intNoteColor
                                    If intNoteColor < 5 Then intNoteColor += 1
                                    ' Key notes in StrWhite get a 36-point dot and all others an
                                    ' 18-point dot. The control name is built from keyNote, so
                                    ' keyNote must lie in 21 to 108.
                                    If StrWhite.IndexOf(IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrack).keyNote & ",") >= 0 Then
                                        _frmMIDIPlayer.panKey.Controls.Item("Note" & IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrack).keyNote).Font = New Font("宋体", 36)
                                    Else
                                        _frmMIDIPlayer.panKey.Controls.Item("Note" & IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrack).keyNote).Font = New Font("宋体", 18)
                                    End If

                                    ' The dot on the track's key label uses the same colour as the
                                    ' menu icon set on the next lines.
                                    _frmMIDIPlayer.panKey.Controls.Item("Note" & IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrack).keyNote).Text = " ·"

                                    Dim trackColor As System.Drawing.Color

                                    ' intNoteColor never exceeds 5, so each assigned colour hits
                                    ' one of these six cases.
                                    Select Case IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrack).color
                                        Case 0
                                            trackColor = NoteColor.blue
                                        Case 1
                                            trackColor = NoteColor.green
                                        Case 2
                                            trackColor = NoteColor.red
                                        Case 3
                                            trackColor = NoteColor.orange
                                        Case 4
                                            trackColor = NoteColor.purple
                                        Case 5
                                            trackColor = NoteColor.yellor
                                    End Select

                                    _frmMIDIPlayer.panKey.Controls.Item("Note" & IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrack).keyNote).ForeColor = trackColor
                                    trackmenuitem.Image = DrawMenuIcon(trackColor)

                                End If
                            Next

                            ' Channel 10 is labelled as percussion instead of listing its
                            ' instruments, although strInstrument is still collected for it.
                            If intChannel + 1 = 10 Then
                                channelmenu.Text = channelmenu.Text & "(打击乐器)"
                            Else
                                channelmenu.Text = channelmenu.Text & "(" & strInstrument.Trim & ")"
                            End If

                        End If

                    Next

                End If

            Next
        End With

        Dim intLast As Integer
        ' Finds the last path separator of either kind. With no separator, intLast is -1 and the
        ' whole string is kept.
        intLast = IXRAVELMidiInfo.MIDIFile.LastIndexOfAny("\/".ToCharArray)

        Dim strFileTitle As String
        strFileTitle = IXRAVELMidiInfo.MIDIFile.Substring(intLast + 1)
        ' Drops the last four characters, the ".mid" extension the open dialog filters for.
        ' "C:\music\song.mid" becomes "song".
        strFileTitle = strFileTitle.Substring(0, strFileTitle.Length - 4)

        Me.Text = "IXRAVEL - " & strFileTitle

        If IXRAVELMidiInfo.MidiInfo.Title <> "" Then
            Me.Text = Me.Text & "(" & IXRAVELMidiInfo.MidiInfo.Title & ")"
        End If


        ' The track bar runs in speed-scaled units. At the factor of 1 set above this is
        ' MidiLength itself, and a factor of 1.1 would stretch it by 10%.
        _frmMIDIPlayer.trkbarPosition.Maximum = CInt(IXRAVELMidiInfo.MidiInfo.MidiLength * MidiPlayer.PlaySpeedParameter)

        MidiPlayerIni()

        ' The staff is built last because DrawStaff writes positions and textures into the BarLine
        ' entries that the loaded MIDI data already holds.
        CreatStaffInfo(IXRAVELMidiInfo.MIDIFile)
        ' The progress form had the focus; the main window takes it back, as on Windows when a form closes.
        Me.Activate()

    End Sub

    ''' <summary>
    ''' True when the track holds a controller event on this channel for controller 40 hex, the MIDI
    ''' sustain pedal, with a nonzero value. Events are hex strings, and only 6-character ones
    ''' (status byte plus two data bytes) are checked. The channel is written in hex, as in the
    ''' status byte.
    ''' </summary>
    Private Function HaveDamperPedal(ByVal intTrackID As Integer, ByVal intChannel As Integer) As Boolean

        ' Example: intChannel 0 with event "B0407F" matches prefix "B040" and value 7F (127), so
        ' it returns True. "B04000" has value 0 and is skipped. intChannel 9 builds the prefix
        ' "B940".
        With IXRAVELMidiInfo.MidiInfo

            For intEvent As Integer = 0 To .TrackInfo(intTrackID).EventInfo.Length - 1
                If .TrackInfo(intTrackID).EventInfo(intEvent).MIDIevent.Length = 6 Then
                    If .TrackInfo(intTrackID).EventInfo(intEvent).MIDIevent.Substring(0, 4) = "B" & Hex(intChannel) & "40" And CInt("&H" & .TrackInfo(intTrackID).EventInfo(intEvent).MIDIevent.Substring(4, 2)) > 0 Then
                        Return True
                    End If
                End If
            Next

            Return False
        End With
    End Function


    ''' <summary>
    ''' Parses the file again with the SheetMusic classes, lays it out at zoom 1 and sends the
    ''' result to DrawStaff. If parsing fails, it returns and the previous textures stay.
    ''' </summary>
    Private Sub CreatStaffInfo(ByVal filename As String)

        Dim zoom As Single = 1
        Dim midiFile As SheetMusic.MidiFile = OpenMidiFileForStaff(filename)
        If (midiFile Is Nothing) Then
            Return
        End If
        Dim options As SheetMusic.SheetMusicOptions = GetSheetMusicOptions(midiFile)

        ' PageWidth is set on the class before the sheet is constructed. The layout width is 100
        ' times the form width, and DrawStaff slices the result bar by bar rather than by page.
        SheetMusic.SheetMusic.PageWidth = Me.Width * 100
        Dim sheet As New SheetMusic.SheetMusic(midiFile, options)
        sheet.SetZoom(zoom)

        DrawStaff(sheet)
    End Sub

    ''' <summary>
    ''' 画五线谱和小节线
    ''' </summary>
    Public Sub DrawStaff(ByVal sheetmusic As SheetMusic.SheetMusic)

        Dim gap As Integer = 8 ' starting x position for each symbol
        Dim ytop As Integer ' The y pixel of the top of the staff
        Dim currentHeight As Integer = 0 ' The current y pixel in the sheet music
        Dim x As Integer ' The current x pixel
        Dim intWidth As Integer

        '清空小节线
        For i As Integer = 0 To IXRAVELMidiInfo.MidiInfo.BarLine.Length - 1
            IXRAVELMidiInfo.MidiInfo.BarLine(i).ChordInBar = New clsMIDIFileInfo.stucChordInBar() {}
            IXRAVELMidiInfo.MidiInfo.BarLine(i).AboveStaffTexture = Nothing
            IXRAVELMidiInfo.MidiInfo.BarLine(i).BelowStaffTexture = Nothing
        Next

        intWidth = 0
        Dim staffPen As New Pen(Color.Black, 1)

        ' Index of the last bar closed on the current staff. -1 means none yet, so chords seen
        ' before the first bar symbol go into BarLine(0).
        Dim intBarLineID As Integer = -1
        ' Background layer for the whole sheet, holding clefs, key signatures and staff lines. It
        ' is later copied into a bitmap of the final sheet height.
        Dim bmpStaff As New Bitmap(Me.Width, Me.Height)
        Dim g As Graphics = Graphics.FromImage(bmpStaff)
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        g.Clear(Color.WhiteSmoke)
        ' Transparent scratch layer that holds only the symbols of the bar being drawn. It is
        ' cleared each time a bar is captured.
        Dim bmpUpper As New Bitmap(Me.Width, Me.Height)
        Dim gUpper As Graphics = Graphics.FromImage(bmpUpper)
        gUpper.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        gUpper.Clear(Color.Transparent)

        frmProgressBar.Text = "正在创建五线谱"
        frmProgressBar.Show()

        For Each staff As SheetMusic.Staff In sheetmusic.staffs
            ytop = staff.ytop
            ' The left side of sheet music has the clef symbol and time/key signatures.
            g.TranslateTransform(gap, 0)
            staff.clefsym.Draw(g, staffPen, ytop + currentHeight)
            g.TranslateTransform(-gap, 0)
            ' gap advances by each symbol's width, so the next symbol is drawn right after the
            ' previous one.
            gap += staff.clefsym.Width

            For Each sym As SheetMusic.AccidSymbol In staff.keys
                g.TranslateTransform(gap, 0)
                sym.Draw(g, staffPen, ytop + currentHeight)
                g.TranslateTransform(-gap, 0)
                gap += sym.Width
            Next

            ' The last symbol's StartTime is the progress maximum. A staff with no symbols would
            ' make Item(-1) fail, so each staff must have at least one symbol.
            frmProgressBar.myProgress.Maximum = staff.symbols.Item(staff.symbols.Count - 1).StartTime

            frmProgressBar.lblCaption.Text = "正在创建音轨 " & CStr(staff.tracknum) & " 的五线谱"
            ' Note symbols are placed from x 0 in the scratch layer because the clef and key area
            ' lives only on the background.
            gap = 0
            x = 0

            frmProgressBar.myProgress.Value = 0

            For Each sym As SheetMusic.MusicSymbol In staff.symbols

                ' Redraws the progress bar only after about one fiftieth of the range. With a
                ' maximum of 10000 it refreshes each time StartTime has moved at least 200 past
                ' the shown value.
                If sym.StartTime - frmProgressBar.myProgress.Value >= frmProgressBar.myProgress.Maximum / 50 Then
                    frmProgressBar.myProgress.Value = sym.StartTime
                    frmProgressBar.Refresh()
                End If

                gUpper.TranslateTransform(gap, 0)

                ' Drawn at ytop without currentHeight because each bar bitmap covers only this
                ' staff's height. The background instead uses ytop + currentHeight.
                sym.Draw(gUpper, staffPen, ytop)
                gUpper.TranslateTransform(-gap, 0)
                gap += sym.Width

                If TypeOf (sym) Is SheetMusic.ChordSymbol Then
                    Dim Chord As SheetMusic.ChordSymbol
                    Chord = CType(sym, SheetMusic.ChordSymbol)

                    With IXRAVELMidiInfo.MidiInfo
                        With .BarLine(intBarLineID + 1)

                            ' Grows the array by one element, since the new upper bound equals the
                            ' old length. An empty array becomes a one-element array.
                            ReDim Preserve .ChordInBar(.ChordInBar.Length)

                            ' Chords are laid out in ticks, and GetStartTimeOfChord maps the tick
                            ' to the StartTime of the first event or bar line starting on that
                            ' tick.
                            .ChordInBar(.ChordInBar.Length - 1).StartTime = GetStartTimeOfChord(Chord.StartTime)

                            ' The chord's left edge inside the current bar's bitmap, because gap
                            ' has already moved past the chord.
                            .ChordInBar(.ChordInBar.Length - 1).StartPosition = gap - sym.Width

                        End With
                    End With
                End If


                If TypeOf (sym) Is SheetMusic.BarSymbol Then

                    Dim Bar As SheetMusic.BarSymbol
                    Bar = CType(sym, SheetMusic.BarSymbol)

                    ' The bar symbol at time 0 without an ID only opens the staff and closes
                    ' nothing, so nothing is captured for it.
                    If Bar.BarID > 0 Or (Bar.BarID = 0 And Bar.StartTime > 0) Then

                        ' The bar symbol's extra width beyond its minimum is left out of this
                        ' bar's bitmap and becomes the starting gap of the next. Example: gap 300,
                        ' Width 20 and MinWidth 5 give intWidth 15, a 285-pixel bitmap, and the
                        ' next bar starts at 15.
                        intWidth = Bar.Width - Bar.MinWidth
                        Dim bmp As Bitmap
                        bmp = New Bitmap(gap - intWidth, staff.Height)

                        ' Running total of captured widths on this staff. It is stored as the bar
                        ' line's X.
                        x += gap - intWidth

                        ' A bar symbol without an ID after time 0 is taken as the next bar in
                        ' sequence. Every later bar line's X is pushed up to at least the current
                        ' x, so their positions never fall behind this one.
                        If Bar.BarID = 0 And Bar.StartTime > 0 Then

                            intBarLineID += 1

                            For intBar As Integer = intBarLineID To IXRAVELMidiInfo.MidiInfo.BarLine.Length - 1
                                If IXRAVELMidiInfo.MidiInfo.BarLine(intBar).PositionInStaff.X < x Then
                                    IXRAVELMidiInfo.MidiInfo.BarLine(intBar).PositionInStaff.X = x
                                End If
                            Next
                        Else
                            ' Bar IDs from the layout are one-based while the BarLine array is
                            ' zero-based: BarID 5 writes BarLine(4).
                            intBarLineID = Bar.BarID - 1
                        End If


                        '小节高度，可能要用到
                        IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).PositionInStaff.X = x
                        ' Y is the staff's top in the stacked sheet, so each bar knows which staff
                        ' band it belongs to.
                        IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).PositionInStaff.Y = currentHeight

                        IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).StaffWidth = bmp.Width

                        ' gUpper temporarily draws into the cropped bitmap. The left part of the
                        ' scratch layer is copied one-to-one, then gUpper is pointed back at the
                        ' scratch layer below.
                        gUpper = Graphics.FromImage(bmp)
                        gUpper.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                        gUpper.Clear(Color.Transparent)

                        gUpper.DrawImage(bmpUpper, New Rectangle(0, 0, bmp.Width, bmp.Height), New Rectangle(0, 0, bmp.Width, bmp.Height), GraphicsUnit.Pixel)

                        ' Bars of track 0's staff become the upper texture and bars of any other
                        ' staff the lower texture. Each bar line therefore holds at most one
                        ' texture of each kind, and a later non-zero staff overwrites an earlier
                        ' one.
                        If staff.tracknum = 0 Then
                            Try

                                ' Managed-pool textures are kept by the Direct3D runtime across
                                ' device loss. If the direct bitmap conversion throws, the bitmap
                                ' is re-encoded to a stream and loaded with TextureLoader instead.
                                IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).AboveStaffTexture = Direct3D.Texture.FromBitmap(_device, bmp, Direct3D.Usage.None, Direct3D.Pool.Managed)

                            Catch ex As Exception

                                IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).AboveStaffTexture = Direct3D.TextureLoader.FromStream(_device, FromBmpToStream(bmp), bmp.Width, bmp.Height, 1, Direct3D.Usage.None, Direct3D.Format.Unknown, Direct3D.Pool.Managed, Direct3D.Filter.None, Direct3D.Filter.None, 0)

                            End Try

                        Else
                            Try

                                IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).BelowStaffTexture = Direct3D.Texture.FromBitmap(_device, bmp, Direct3D.Usage.None, Direct3D.Pool.Managed)

                            Catch ex As Exception

                                IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).BelowStaffTexture = Direct3D.TextureLoader.FromStream(_device, FromBmpToStream(bmp), bmp.Width, bmp.Height, 1, Direct3D.Usage.None, Direct3D.Format.Unknown, Direct3D.Pool.Managed, Direct3D.Filter.None, Direct3D.Filter.None, 0)
                            End Try

                            ' Chords reach a bar from every staff, so the list is ordered by
                            ' StartTime once a staff other than track 0 closes the bar.
                            Array.Sort(Of clsMIDIFileInfo.stucChordInBar)(IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).ChordInBar, New SortChordInBarByStartTime)
                        End If

                        gUpper = Graphics.FromImage(bmpUpper)
                        gUpper.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                        gUpper.Clear(Color.Transparent)

                        ' The next bar's symbols start after the leftover bar-symbol width
                        ' computed above.
                        gap = intWidth

                    End If

                End If
            Next sym

            ' Each staff after track 0 is drawn one pixel higher, so its lines overlap the
            ' previous staff's bottom by one pixel. Its bars' Y values were already recorded from
            ' the value before this shift.
            If staff.tracknum > 0 Then currentHeight -= 1

            g.TranslateTransform(0, currentHeight)
            staff.DrawHorizLines(g)
            staff.DrawEndLines(g)
            g.TranslateTransform(0, -currentHeight)

            ' Per-staff state is reset. gap returns to 8 so the next staff's clef starts at the
            ' same margin, and intBarLineID returns to -1 so bar numbering restarts.
            gap = 8
            currentHeight += staff.Height
            x = 0

            intBarLineID = -1

        Next staff

        frmProgressBar.Dispose()

        ' The total stacked height is published here and used both to crop the background and to
        ' size the marker texture.
        IXRAVEL.SheetMusic.SheetMusic.SheetMusicHeight = currentHeight

        Dim bmpStaffAndLine As New Bitmap(Me.Width, IXRAVEL.SheetMusic.SheetMusic.SheetMusicHeight)
        g = Graphics.FromImage(bmpStaffAndLine)
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        g.Clear(Color.WhiteSmoke)
        ' bmpStaff is only as large as the form, so the copy takes its top SheetMusicHeight pixels
        ' into a bitmap of exactly that height.
        g.DrawImage(bmpStaff, New Rectangle(0, 0, bmpStaff.Width, IXRAVEL.SheetMusic.SheetMusic.SheetMusicHeight), New Rectangle(0, 0, bmpStaff.Width, IXRAVEL.SheetMusic.SheetMusic.SheetMusicHeight), GraphicsUnit.Pixel)

        Try
            _texttureStaffBackImage = Direct3D.Texture.FromBitmap(_device, bmpStaffAndLine, Direct3D.Usage.None, Direct3D.Pool.Managed)
        Catch ex As Exception
            _texttureStaffBackImage = Direct3D.TextureLoader.FromStream(_device, FromBmpToStream(bmpStaffAndLine), bmpStaffAndLine.Width, bmpStaffAndLine.Height, 1, Direct3D.Usage.None, Direct3D.Format.Unknown, Direct3D.Pool.Managed, Direct3D.Filter.None, Direct3D.Filter.None, 0)
        End Try

        ' A 2-pixel-wide texture with a red vertical line covering the full sheet height, uploaded
        ' with the same fallback as the bar textures.
        Dim bmpArrive As New Bitmap(2, IXRAVEL.SheetMusic.SheetMusic.SheetMusicHeight)
        g = Graphics.FromImage(bmpArrive)
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        g.DrawLine(New Pen(Brushes.Red, 2), 0, 0, 0, IXRAVEL.SheetMusic.SheetMusic.SheetMusicHeight)

        Try

            _texttureStaffArrive = Direct3D.Texture.FromBitmap(_device, bmpArrive, Direct3D.Usage.None, Direct3D.Pool.Managed)
        Catch ex As Exception
            _texttureStaffArrive = Direct3D.TextureLoader.FromStream(_device, FromBmpToStream(bmpArrive), bmpArrive.Width, bmpArrive.Height, 1, Direct3D.Usage.None, Direct3D.Format.Unknown, Direct3D.Pool.Managed, Direct3D.Filter.None, Direct3D.Filter.None, 0)
        End Try

    End Sub

    ''' <summary>
    ''' Returns 0 when no event and no bar line starts on the tick, since StartTime is never
    ''' assigned in that case. Track events are searched before bar lines, and the first match wins.
    ''' </summary>
    Private Function GetStartTimeOfChord(ByVal StartTick As Integer) As Single

        Dim StartTime As Single

        With IXRAVELMidiInfo.MidiInfo

            For Each trackinfo As clsMIDIFileInfo.stucTrackInfo In .TrackInfo

                For Each stuceventinfo As clsMIDIFileInfo.stucMIDIEventInfo In trackinfo.EventInfo

                    If stuceventinfo.StartTick = StartTick Then
                        StartTime = stuceventinfo.StartTime
                        ' GoTo leaves both nested loops at once. An Exit For would only end the
                        ' inner loop.
                        GoTo EndLoop
                    End If

                Next

            Next

            For Each stucBarLine As clsMIDIFileInfo.stucBarLineInfo In .BarLine

                If stucBarLine.StartTick = StartTick Then
                    StartTime = stucBarLine.StartTime
                    GoTo EndLoop
                End If

            Next

        End With

EndLoop:


        Return StartTime

    End Function

    ''' <summary>
    ''' Returns Nothing after showing a message box when the SheetMusic parser rejects the file or
    ''' an I/O error occurs. CreatStaffInfo treats Nothing as "skip the staff".
    ''' </summary>
    Private Function OpenMidiFileForStaff(ByVal filename As String) As SheetMusic.MidiFile
        Try
            Return New SheetMusic.MidiFile(filename)
        Catch e As SheetMusic.MidiFileException
            filename = System.IO.Path.GetFileName(filename)
            Dim msg As String = ""
            msg = msg + ("MidiSheetMusic was unable to open the file " + filename)
            msg += vbLf & "It does not appear to be a valid midi file." & vbLf
            MsgBox("Error Opening File", MsgBoxStyle.OkOnly, MessageBoxIcon.Hand)
            Return Nothing
        Catch e As System.IO.IOException
            filename = System.IO.Path.GetFileName(filename)
            Dim msg As String = ""
            msg = msg + ("MidiSheetMusic was unable to open the file " + filename)
            msg = msg + "because:" + vbLf + e.Message + vbLf
            MsgBox("Error Opening File", MsgBoxStyle.OkOnly, MessageBoxIcon.Hand)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Every track is shown. two_staffs depends on how many loaded tracks have notes: 1 or more
    ''' than 2 gives True, exactly 2 gives False, and 0 leaves the value the options object was
    ''' created with.
    ''' </summary>
    Private Function GetSheetMusicOptions(ByVal midifile As SheetMusic.MidiFile) As SheetMusic.SheetMusicOptions
        Dim options As New SheetMusic.SheetMusicOptions()
        ' Set the default options
        options.tracks = New Boolean(midifile.Tracks.Count - 1) {}
        ' true if the given track should be displayed
        For i As Integer = 0 To midifile.Tracks.Count - 1
            options.tracks(i) = True
        Next
        options.large_note_size = False
        Dim count As Integer = 0
        For Each trackinfo As clsMIDIFileInfo.stucTrackInfo In IXRAVELMidiInfo.MidiInfo.TrackInfo
            If trackinfo.NoteNum > 0 Then count += 1
        Next
        Select Case count
            Case 1
                options.two_staffs = True
            Case 2
                options.two_staffs = False
            Case Is > 2
                options.two_staffs = True
        End Select

        options.shifttime = 0
        options.shiftkey = 0

        ' Time signature and tempo data are taken as parsed from the file, with no shift in time
        ' or key.
        options.time = midifile.Time

        Return options
    End Function

    ''' <summary>
    ''' Tag "39" sets the flag for track 3, channel index 9. ShowStaticNote then redraws so the
    ''' change shows without playback moving.
    ''' </summary>
    Private Sub ShowChannelNote(ByVal sender As Object, ByVal e As System.EventArgs)
        IXRAVELMidiInfo.MidiInfo.TrackInfo(CInt("&H" & Mid(sender.tag, 1, 1))).usedChannel(CInt("&H" & Mid(sender.tag, 2, 1))).showNote = sender.checked
        _frmMIDIPlayer.ShowStaticNote()
    End Sub

    ''' <summary>
    ''' Changes only the model flag, with no redraw, because it affects playback and not the
    ''' display.
    ''' </summary>
    Private Sub PlayChannelNote(ByVal sender As Object, ByVal e As System.EventArgs)
        IXRAVELMidiInfo.MidiInfo.TrackInfo(CInt("&H" & Mid(sender.tag, 1, 1))).usedChannel(CInt("&H" & Mid(sender.tag, 2, 1))).playNote = sender.checked
    End Sub

    ''' <summary>
    ''' Toggling one channel rebuilds every staff texture by parsing the file again, which is the
    ''' slowest of these handlers.
    ''' </summary>
    Private Sub ShowChannelStaff(ByVal sender As Object, ByVal e As System.EventArgs)
        IXRAVELMidiInfo.MidiInfo.TrackInfo(CInt("&H" & Mid(sender.tag, 1, 1))).usedChannel(CInt("&H" & Mid(sender.tag, 2, 1))).showStaff = sender.checked
        CreatStaffInfo(IXRAVELMidiInfo.MidiInfo.MidiFile)
    End Sub

    Private Sub ShowChannelDamperPedal(ByVal sender As Object, ByVal e As System.EventArgs)
        IXRAVELMidiInfo.MidiInfo.TrackInfo(CInt("&H" & Mid(sender.tag, 1, 1))).usedChannel(CInt("&H" & Mid(sender.tag, 2, 1))).showDamperPedal = sender.checked
        _frmMIDIPlayer.ShowStaticNote()
    End Sub

    Private Sub frmMain_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
    End Sub

    ''' <summary>
    ''' Disposing the player form ends its rendering along with the main window.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal snder As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Playing is set to Stopped before the player form is disposed.
        If MidiPlayer.PlayStatus = MidiPlayStatus.Playing Then MidiPlayer.PlayStatus = MidiPlayStatus.Stopped
        _frmMIDIPlayer.Dispose()

    End Sub

    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode

            Case Keys.Space
                If Not _frmMusicWorld.Visible Then MidiPlayer.PlayMIDIOperation()

        End Select

    End Sub

    ''' <summary>
    ''' Builds the whole UI while a welcome form is shown and the main form is hidden. It shows the
    ''' main form only after every strip and menu exists, then attaches and shows the player child.
    ''' The network and update timers are started last, after bolApplicationBootComplete is set.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim WelecomeForm As New frmWelecom
        WelecomeForm.Show()
        WelecomeForm.Refresh()

        Me.Hide()
        IsMdiContainer = True '将 Windows 窗体标记为子窗口的容器
        ' The track bar stays disabled until OpenMIDI enables it, so it cannot be dragged with no
        ' file loaded.
        _frmMIDIPlayer.trkbarPosition.Enabled = False

        '添加顶部菜单
        tspTop.Dock = Windows.Forms.DockStyle.Top
        tspTop.Join(tsTop)
        tspTop.Name = "tspTop"
        tsTop.Name = "tsTop"

        Me.Controls.Add(tspTop)


        '添加底部状态栏
        tspBottom.Dock = Windows.Forms.DockStyle.Bottom

        Dim PlaySpeedStatus As New System.Windows.Forms.ToolStripStatusLabel
        PlaySpeedStatus.Text = "演奏速度:100%"
        PlaySpeedStatus.Name = "PlaySpeedStatus"
        PlaySpeedStatus.BorderSides = ToolStripStatusLabelBorderSides.All
        PlaySpeedStatus.BorderStyle = Border3DStyle.Etched

        Me.tspBottom.Items.Add(PlaySpeedStatus)

        Dim DownSpeedStatus As New System.Windows.Forms.ToolStripStatusLabel
        DownSpeedStatus.Text = "下落速度:4秒"
        DownSpeedStatus.Name = "DownSpeedStatus"
        DownSpeedStatus.BorderSides = ToolStripStatusLabelBorderSides.All
        DownSpeedStatus.BorderStyle = Border3DStyle.Etched

        Me.tspBottom.Items.Add(DownSpeedStatus)

        Dim TempoStatus As New System.Windows.Forms.ToolStripStatusLabel
        TempoStatus.Text = "节奏:拍/分钟"
        TempoStatus.Name = "TempoStatus"
        TempoStatus.BorderSides = ToolStripStatusLabelBorderSides.All
        TempoStatus.BorderStyle = Border3DStyle.Etched

        Me.tspBottom.Items.Add(TempoStatus)

        Dim NetSpeedStatus As New System.Windows.Forms.ToolStripStatusLabel
        NetSpeedStatus.Name = "NetSpeed"
        NetSpeedStatus.BorderSides = ToolStripStatusLabelBorderSides.All
        NetSpeedStatus.BorderStyle = Border3DStyle.Etched

        ' 1000 is the same value ShowNetSpeed uses when no server connection is found, so the icon
        ' starts in that state.
        NetSpeedStatus.Image = DrawNetSpeedImage(1000)

        Me.tspBottom.Items.Add(NetSpeedStatus)

        Dim NetStatus As New System.Windows.Forms.ToolStripStatusLabel
        NetStatus.Text = "尚未登录YOPOYA音乐世界"
        NetStatus.Name = "NetStatus"
        NetStatus.BorderSides = ToolStripStatusLabelBorderSides.All
        NetStatus.BorderStyle = Border3DStyle.Etched
        Me.tspBottom.Items.Add(NetStatus)

        Dim rtxtListStatus As New System.Windows.Forms.ToolStripStatusLabel
        rtxtListStatus.Text = ""
        ' Names like "NetSpeed" on these labels are the keys other code uses to find them in
        ' tspBottom.Items.
        rtxtListStatus.Name = "rtxtList"
        rtxtListStatus.BorderSides = ToolStripStatusLabelBorderSides.All
        rtxtListStatus.BorderStyle = Border3DStyle.Etched
        Me.tspBottom.Items.Add(rtxtListStatus)

        Me.Controls.Add(tspBottom)

        Dim filemenu As New System.Windows.Forms.ToolStripMenuItem("文件", Nothing)
        AddHandler filemenu.DropDownOpening, AddressOf FileMenu_Opening
        filemenu.Name = "FileMenu"
        ms.Items.Add(filemenu)

        Dim openmidimenu As New System.Windows.Forms.ToolStripMenuItem("打开MIDI文件", Nothing, AddressOf MIDIOpenFile)
        openmidimenu.ShortcutKeyDisplayString = "Ctr+O"
        openmidimenu.ShortcutKeys = Keys.Control Or Keys.O
        filemenu.DropDownItems.Add(openmidimenu)

        Dim midifileattrmenu As New System.Windows.Forms.ToolStripMenuItem("属性(&I)", Nothing, AddressOf MIDIFileAttribute)
        midifileattrmenu.Name = "MIDIFileAttributeMenu"
        filemenu.DropDownItems.Add(midifileattrmenu)

        Dim CurrentFileMenu As New System.Windows.Forms.ToolStripMenuItem("最近的文件(&F)")
        CurrentFileMenu.Name = "CurrentFileMenu"
        filemenu.DropDownItems.Add(CurrentFileMenu)

        Dim exitmenu As New System.Windows.Forms.ToolStripMenuItem("退出(&X)", Nothing, AddressOf ExitApp)
        filemenu.DropDownItems.Add(exitmenu)

        Dim trackmenu As New System.Windows.Forms.ToolStripMenuItem("音轨")
        trackmenu.Name = "TrackMenu"
        ms.Items.Add(trackmenu)

        Dim controlmenu As New System.Windows.Forms.ToolStripMenuItem("控制", Nothing, AddressOf ShowControlMenuText)
        controlmenu.Name = "ControlMenu"
        ' Disabled until a file is loaded. OpenMIDI enables it, because its items act on the
        ' loaded file.
        controlmenu.Enabled = False
        ms.Items.Add(controlmenu)

        Dim playspeedmenu As New System.Windows.Forms.ToolStripMenuItem("演奏速度")
        playspeedmenu.Name = "PlaySpeedMenu"
        controlmenu.DropDownItems.Add(playspeedmenu)

        Dim downspeedmenu As New System.Windows.Forms.ToolStripMenuItem("下落速度")
        downspeedmenu.Name = "DownSpeedMenu"
        controlmenu.DropDownItems.Add(downspeedmenu)

        Dim currentpositionmenu As New System.Windows.Forms.ToolStripMenuItem("当前位置")
        currentpositionmenu.Name = "CurrentPositionMenu"
        controlmenu.DropDownItems.Add(currentpositionmenu)

        Dim showstaffmenu As New System.Windows.Forms.ToolStripMenuItem("显示五线谱", Nothing, AddressOf ChangeShowStaff)
        ' Tag is the toggle state read by ChangeShowStaff: 0 means the staff is hidden, 1 means
        ' shown. TrainMenu uses the same pattern with ChangeTrainMode.
        showstaffmenu.Tag = 0
        showstaffmenu.ShortcutKeyDisplayString = "Ctr+S"
        showstaffmenu.ShortcutKeys = Keys.Control Or Keys.S
        controlmenu.DropDownItems.Add(showstaffmenu)

        Dim TrainMenu As New System.Windows.Forms.ToolStripMenuItem("开启训练模式", Nothing, AddressOf ChangeTrainMode)
        TrainMenu.Tag = 0
        controlmenu.DropDownItems.Add(TrainMenu)


        Dim netmenu As New System.Windows.Forms.ToolStripMenuItem("网络")
        AddHandler netmenu.DropDownOpening, AddressOf NetMenu_Opening
        netmenu.Name = "NetMenu"
        ms.Items.Add(netmenu)

        Dim EnterMusicWorldMenu As New System.Windows.Forms.ToolStripMenuItem("登录YOPOYA音乐世界", Nothing, AddressOf EnterMusicWorld)
        EnterMusicWorldMenu.Name = "EnterMusicWorldMenu"
        netmenu.DropDownItems.Add(EnterMusicWorldMenu)

        Dim LogoutMusicWorldMenu As New System.Windows.Forms.ToolStripMenuItem("退出YOPOYA音乐世界", Nothing, AddressOf LogoutMusicWorld)
        LogoutMusicWorldMenu.Name = "LogoutMusicWorldMenu"
        ' NetMenu_Opening re-enables this each time the menu opens while logged in.
        LogoutMusicWorldMenu.Enabled = False
        netmenu.DropDownItems.Add(LogoutMusicWorldMenu)

        Dim MemberMenu As New System.Windows.Forms.ToolStripMenuItem("会员")
        MemberMenu.Name = "MemberMenu"
        ms.Items.Add(MemberMenu)

        Dim MemberCenterMenu As New System.Windows.Forms.ToolStripMenuItem("IXRAVEL 会员中心", Nothing, AddressOf MemberCenterMenu_Click)
        MemberCenterMenu.Name = "MemberCenterMenu"
        MemberCenterMenu.Enabled = True
        MemberMenu.DropDownItems.Add(MemberCenterMenu)

        Dim MemberRankMenu As New System.Windows.Forms.ToolStripMenuItem("会员排行榜(前100名)", Nothing, AddressOf MemberRankMenu_Click)

        MemberRankMenu.Name = "MemberRankMenu"
        MemberRankMenu.Enabled = True
        MemberMenu.DropDownItems.Add(MemberRankMenu)

        Dim MIDIResourcesMenu As New System.Windows.Forms.ToolStripMenuItem("资源")
        AddHandler MIDIResourcesMenu.DropDownOpening, AddressOf MIDIResourcesMenu_Opening
        MIDIResourcesMenu.Name = "MIDIResourcesMenu"
        ms.Items.Add(MIDIResourcesMenu)

        Dim LocalMIDIResourcesMenu As New System.Windows.Forms.ToolStripMenuItem("本地MIDI资源", Nothing, AddressOf LocalMIDIResourceMenu_Click)
        LocalMIDIResourcesMenu.Name = "LocalMIDIResourcesMenu"

        ' Images are read from resources embedded in the assembly, so these names must match the
        ' embedded resource names exactly.
        LocalMIDIResourcesMenu.Image = Image.FromStream(GetEmbeddedResource("IXRAVEL.LocalMIDIResource.png"))
        MIDIResourcesMenu.DropDownItems.Add(LocalMIDIResourcesMenu)

        Dim NetMIDIResourcesMenu As New System.Windows.Forms.ToolStripMenuItem("网络MIDI资源", Nothing)

        NetMIDIResourcesMenu.Name = "NetMIDIResourcesMenu"
        NetMIDIResourcesMenu.Image = Image.FromStream(GetEmbeddedResource("IXRAVEL.NetMIDIResource.png"))
        MIDIResourcesMenu.DropDownItems.Add(NetMIDIResourcesMenu)

        Dim DownloadMIDIMenu As New System.Windows.Forms.ToolStripMenuItem("下载 MIDI", Nothing, AddressOf DownloadMIDIMenu_Click)
        DownloadMIDIMenu.Name = "DownloadMIDIMenu"
        DownloadMIDIMenu.Image = Image.FromStream(GetEmbeddedResource("IXRAVEL.Download.png"))
        NetMIDIResourcesMenu.DropDownItems.Add(DownloadMIDIMenu)

        Dim UploadMIDIMenu As New System.Windows.Forms.ToolStripMenuItem("上传 MIDI", Nothing, AddressOf UploadMIDIMenu_Click)
        UploadMIDIMenu.Name = "UploadMIDIMenu"
        UploadMIDIMenu.Image = Image.FromStream(GetEmbeddedResource("IXRAVEL.Upload.png"))
        NetMIDIResourcesMenu.DropDownItems.Add(UploadMIDIMenu)

        Dim helpmenu As New System.Windows.Forms.ToolStripMenuItem("帮助")

        helpmenu.Name = "HelpMenu"
        ms.Items.Add(helpmenu)

        Dim ManualMenu As New System.Windows.Forms.ToolStripMenuItem("用户手册", Nothing, AddressOf ManualMenu_Click)
        ManualMenu.Name = "ManualMenu"
        helpmenu.DropDownItems.Add(ManualMenu)

        Dim IXRAVELSiteMenu As New System.Windows.Forms.ToolStripMenuItem("IXRAVEL 网站", Nothing, AddressOf IXRAVELSiteMenu_Click)
        IXRAVELSiteMenu.Name = "IXRAVELSiteMenu"
        helpmenu.DropDownItems.Add(IXRAVELSiteMenu)

        Dim AboutboxMenu As New System.Windows.Forms.ToolStripMenuItem("关于 IXRAVEL", Nothing, AddressOf AboutBoxMenu_Click)
        AboutboxMenu.Name = "AboutBoxMenu"
        helpmenu.DropDownItems.Add(AboutboxMenu)

        helpmenu.DropDownItems.Add("-")

        Dim VoiceSetupMenu As New System.Windows.Forms.ToolStripMenuItem("声音设置", Nothing, AddressOf VoiceSetupMenu_Click)
        VoiceSetupMenu.Name = "VoiceSetupMenu"
        helpmenu.DropDownItems.Add(VoiceSetupMenu)

        ' "Slow" increases PlaySpeedParameter, which stretches tick positions, and "quick" reduces
        ' it. Both stay disabled until OpenMIDI enables them.
        Dim normalplayspeedmenu As New System.Windows.Forms.ToolStripMenuItem("正常(100%)", Nothing, AddressOf ChangePlaySpeed)
        Dim slowplayspeedmenu As New System.Windows.Forms.ToolStripMenuItem("减慢(+10%)", Nothing, AddressOf ChangePlaySpeed)
        Dim quickplayspeedmenu As New System.Windows.Forms.ToolStripMenuItem("加快(-10%)", Nothing, AddressOf ChangePlaySpeed)

        playspeedmenu.DropDownItems.Add(normalplayspeedmenu)
        normalplayspeedmenu.Name = "PlaySpeedNormal"

        slowplayspeedmenu.Enabled = False
        slowplayspeedmenu.Name = "PlaySpeedSlow"
        slowplayspeedmenu.ShortcutKeyDisplayString = "Ctr+↓"
        slowplayspeedmenu.ShortcutKeys = Keys.Control Or Keys.Down
        ' Added after ShortcutKeys is set: Mono registers a shortcut only for an item added with it.
        playspeedmenu.DropDownItems.Add(slowplayspeedmenu)

        quickplayspeedmenu.Enabled = False
        quickplayspeedmenu.Name = "PlaySpeedQuick"
        quickplayspeedmenu.ShortcutKeyDisplayString = "Ctr+↑"
        quickplayspeedmenu.ShortcutKeys = Keys.Control Or Keys.Up
        playspeedmenu.DropDownItems.Add(quickplayspeedmenu)

        Dim normaldownspeedmenu As New System.Windows.Forms.ToolStripMenuItem("中速(4秒)", Nothing, AddressOf ChangeDownSpeed)
        Dim slowdownspeedmenu As New System.Windows.Forms.ToolStripMenuItem("减慢(+1秒)", Nothing, AddressOf ChangeDownSpeed)
        Dim quickdownspeedmenu As New System.Windows.Forms.ToolStripMenuItem("加快(-1秒)", Nothing, AddressOf ChangeDownSpeed)

        downspeedmenu.DropDownItems.Add(normaldownspeedmenu)
        normaldownspeedmenu.Name = "DownSpeedNormal"
        slowdownspeedmenu.Enabled = False
        slowdownspeedmenu.Name = "DownSpeedSlow"
        slowdownspeedmenu.ShortcutKeyDisplayString = "Ctr+←"
        slowdownspeedmenu.ShortcutKeys = Keys.Control Or Keys.Left
        downspeedmenu.DropDownItems.Add(slowdownspeedmenu)

        quickdownspeedmenu.Enabled = False
        quickdownspeedmenu.Name = "DownSpeedQuick"
        quickdownspeedmenu.ShortcutKeyDisplayString = "Ctr+→"
        quickdownspeedmenu.ShortcutKeys = Keys.Control Or Keys.Right
        downspeedmenu.DropDownItems.Add(quickdownspeedmenu)


        ' Both bar-jump items start disabled. OpenMIDI enables "next" only.
        Dim PreBarLine As New System.Windows.Forms.ToolStripMenuItem("上一小节", Nothing, AddressOf ChangeCurrentPostion)
        Dim NextBarLine As New System.Windows.Forms.ToolStripMenuItem("下一小节", Nothing, AddressOf ChangeCurrentPostion)

        PreBarLine.Enabled = False
        PreBarLine.Name = "PreBarLine"
        PreBarLine.ShortcutKeyDisplayString = "Ctr+PgUp"
        PreBarLine.ShortcutKeys = Keys.Control Or Keys.PageUp
        currentpositionmenu.DropDownItems.Add(PreBarLine)

        NextBarLine.Enabled = False
        NextBarLine.Name = "NextBarLine"
        NextBarLine.ShortcutKeyDisplayString = "Ctr+PgDn"
        NextBarLine.ShortcutKeys = Keys.Control Or Keys.PageDown
        currentpositionmenu.DropDownItems.Add(NextBarLine)

        ms.Dock = DockStyle.Top
        Me.MainMenuStrip = ms
        Me.Controls.Add(ms)

        WelecomeForm.Dispose()

        Me.Show()

        ' Both child forms are sized to fill the area between the strips, less a 60-pixel margin.
        ' Only the player is shown. The music-world form waits for EnterMusicWorld.
        _frmMIDIPlayer.MdiParent = Me
        _frmMIDIPlayer.Width = Me.Width - 10
        _frmMIDIPlayer.Height = Me.Height - tspTop.Height - tspBottom.Height - 60

        _frmMIDIPlayer.Show()

        _frmMusicWorld.MdiParent = Me
        _frmMusicWorld.Width = Me.Width - 10
        _frmMusicWorld.Height = Me.Height - tspTop.Height - tspBottom.Height - 60

        TimerShowNetSpeed.Interval = 10000
        TimerShowNetSpeed.Start()

        ' Called once immediately, because the timer's first tick arrives only after 10 seconds.
        ShowNetSpeed()

        bolApplicationBootComplete = True

        TimerUpdateClient.Interval = 10000
        TimerUpdateClient.Start()

    End Sub

    ''' <summary>
    ''' Rebuilt every time the File menu opens. It reads slots 1 to 5 of the CurrentFile settings
    ''' section and lists only paths that are non-empty and still exist, since Dir returns ""
    ''' otherwise. Each item's text is the full path, which OpenCurrentFile hands back to OpenMIDI.
    ''' </summary>
    Private Sub WriteCurrentFileMenu()
        Dim filemenu As System.Windows.Forms.ToolStripMenuItem
        filemenu = CType(ms.Items("FileMenu"), System.Windows.Forms.ToolStripMenuItem)
        Dim currentfilemenu As System.Windows.Forms.ToolStripMenuItem
        currentfilemenu = CType(filemenu.DropDownItems.Item("CurrentFileMenu"), System.Windows.Forms.ToolStripMenuItem)
        currentfilemenu.DropDownItems.Clear()
        Dim strFile As String

        strFile = ""

        For i As Integer = 1 To 5
            strFile = GetSetting("IXRAVEL", "CurrentFile", CStr(i), "")
            If strFile <> "" Then
                If Dir(strFile, FileAttribute.Normal) <> "" Then
                    currentfilemenu.DropDownItems.Add(strFile, Nothing, AddressOf OpenCurrentFile)
                End If
            End If
        Next

    End Sub

    Private Sub OpenCurrentFile(ByVal sender As Object, ByVal e As System.EventArgs)
        OpenMIDI(sender.text)
    End Sub

    ''' <summary>
    ''' 查看MIDI属性
    ''' </summary>
    Private Sub MIDIFileAttribute(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Does nothing when no file is loaded. FileMenu_Opening also greys this item out in that
        ' case.
        If IXRAVELMidiInfo.MIDIFile = "" Then Exit Sub
        Dim MIDIFileAttributeForm As New frmMIDIFileAttribute
        MIDIFileAttributeForm.strType = "LocalMIDIFile"
        MIDIFileAttributeForm.MIDIFileName = IXRAVELMidiInfo.MIDIFile
        MIDIFileAttributeForm.ShowDialog()
    End Sub

    ''' <summary>
    ''' 退出软件
    ''' </summary>
    Private Sub ExitApp(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()

    End Sub

    Private Sub FileMenu_Opening(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Runs each time the File menu drops down, so the attribute item and the recent-file list
        ' reflect the current state.
        If IXRAVELMidiInfo.MIDIFile = "" Then
            CType(ms.Items("FileMenu"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("MIDIFileAttributeMenu").Enabled = False
        Else
            CType(ms.Items("FileMenu"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("MIDIFileAttributeMenu").Enabled = True
        End If
        WriteCurrentFileMenu()
    End Sub

    Private Sub LocalMIDIResourceMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        frmLocalMIDIResource.ShowDialog()
    End Sub

    Private Sub DownloadMIDIMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        frmDownloadMIDI.ShowDialog()
    End Sub

    Private Sub UploadMIDIMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        frmUploadMIDI.ShowDialog()
    End Sub

    Private Sub VoiceSetupMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        frmVoiceSetup.ShowDialog()
    End Sub

    Private Sub ManualMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim strHomepage As String

        ' The URL is wrapped in quotes so the shell passes it as a single argument to explorer,
        ' which opens it in the default browser.
        strHomepage = """http://" & IXRAVELNet.WebServer & "/Manual/Manual.aspx"""

        Shell("explorer  " & strHomepage, AppWinStyle.NormalFocus)
    End Sub

    Private Sub IXRAVELSiteMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim strHomepage As String

        strHomepage = """http://" & IXRAVELNet.WebServer & """"

        Shell("explorer  " & strHomepage, AppWinStyle.NormalFocus)
    End Sub

    Private Sub AboutBoxMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        frmAboutBox.ShowDialog()
    End Sub
    Private Sub ChangeShowStaff(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Tag 0 means off: the click turns it on and relabels the item "关闭". Tag 1 does the
        ' reverse.
        If sender.tag = 0 Then
            sender.tag = 1
            MidiPlayer.ShowStaff = True
            sender.text = "关闭五线谱"
        Else
            sender.tag = 0
            MidiPlayer.ShowStaff = False
            sender.text = "显示五线谱"
        End If

    End Sub

    Private Sub ChangeTrainMode(ByVal sender As Object, ByVal e As System.EventArgs)

        If sender.tag = 0 Then
            sender.tag = 1
            MidiPlayer.TrainMode = True
            sender.text = "关闭训练模式"
        Else
            sender.tag = 0
            MidiPlayer.TrainMode = False
            sender.text = "开启训练模式"
        End If

    End Sub

    Private Sub LogoutMusicWorld(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Logout is sent and the login menu text restored only while logged in.
        If IXRAVELNet.MusicWorld.LoginServerStatus = LoginServerStatusCode.登录成功 Then

            IXRAVELNet.LogoutServer()
            CType(ms.Items("NetMenu"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("EnterMusicWorldMenu").Text = "登录YOPOYA音乐世界"
        End If

    End Sub
    Private Sub MemberCenterMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim strHomepage As String
        ' Passes the member ID and the session key to the member page. BitConverter.ToString
        ' renders the key bytes as dash-separated hex pairs, and EncryptString encrypts that text
        ' before it goes into the query.
        strHomepage = """http://" & IXRAVELNet.WebServer & "/MemberInfo/MemberDomain.aspx?MemberID=" & IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID & "&Key=" & EncryptString(BitConverter.ToString(IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey), "KEY_HERE") & """"
        Shell("explorer  " & strHomepage, AppWinStyle.NormalFocus)
    End Sub

    Private Sub MemberRankMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        frmViewMemberRank.ShowDialog()
    End Sub

    Friend Sub EnterMusicWorld(ByVal sender As Object, ByVal e As System.EventArgs)
        ' When logged in, the music-world child is raised in front of the player. Otherwise a
        ' modal login dialog is shown instead.
        If IXRAVELNet.MusicWorld.LoginServerStatus = LoginServerStatusCode.登录成功 Then
            _frmMusicWorld.Show()
            _frmMusicWorld.Focus()
            ' Under Mono the shown child can stay behind the player, which BringToFront alone does not lower.
            _frmMIDIPlayer.SendToBack()
            _frmMusicWorld.BringToFront()
        Else
            Dim frmLogin As New frmLoginNet
            frmLogin.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the submenu labels each time the Control menu is clicked. A factor of 1.1 shows
    ''' "110%", and a ShowToPlayTime of 5000 shows "5秒".
    ''' </summary>
    Private Sub ShowControlMenuText(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim controlmenu As System.Windows.Forms.ToolStripMenuItem
        controlmenu = sender
        controlmenu.DropDownItems.Item("PlaySpeedMenu").Text = "演奏速度(" & CStr(CInt(MidiPlayer.PlaySpeedParameter * 100)) & "%)"
        controlmenu.DropDownItems.Item("DownSpeedMenu").Text = "下落速度(" & CStr(CInt(MidiPlayer.ShowToPlayTime / 1000)) & "秒)"
    End Sub

    Private Sub ChangePlaySpeed(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim playspeedmenu As System.Windows.Forms.ToolStripMenuItem
        playspeedmenu = CType(sender, System.Windows.Forms.ToolStripMenuItem)

        ' Items are told apart by Name, which is why frmMain_Load names each one.
        Select Case playspeedmenu.Name

            Case "PlaySpeedNormal"

                MidiPlayer.PlaySpeedParameter = 1

            Case "PlaySpeedSlow"

                ' Steps up by 0.1 while below 4. Slowing down also clears UploadScore.
                If MidiPlayer.PlaySpeedParameter < 4 Then
                    MidiPlayer.PlaySpeedParameter += 0.1
                    MidiPlayer.UploadScore = False
                End If

            Case "PlaySpeedQuick"

                ' Steps down by 0.1 while at least 0.1.
                If MidiPlayer.PlaySpeedParameter >= 0.1 Then
                    MidiPlayer.PlaySpeedParameter -= 0.1
                End If

        End Select
    End Sub

    Private Sub ChangeDownSpeed(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim downspeedmenu As System.Windows.Forms.ToolStripMenuItem
        downspeedmenu = CType(sender, System.Windows.Forms.ToolStripMenuItem)

        Select Case downspeedmenu.Name

            Case "DownSpeedNormal"

                ' ShowToPlayTime is in milliseconds: 4000 is the 4-second default, and
                ' ShowControlMenuText divides by 1000 for its label.
                MidiPlayer.ShowToPlayTime = 4000
            Case "DownSpeedSlow"

                ' Adds a second while below 7000, so from 4000 the largest reachable value is
                ' 7000.
                If MidiPlayer.ShowToPlayTime < 7000 Then
                    MidiPlayer.ShowToPlayTime += 1000
                End If
            Case "DownSpeedQuick"

                ' Removes a second while at least 1000.
                If MidiPlayer.ShowToPlayTime >= 1000 Then
                    MidiPlayer.ShowToPlayTime -= 1000
                End If

        End Select
    End Sub

    Private Sub ChangeCurrentPostion(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim currentpositionmenu As System.Windows.Forms.ToolStripMenuItem
        currentpositionmenu = CType(sender, System.Windows.Forms.ToolStripMenuItem)

        ' The bar currently playing. Positions below are bar start times scaled by
        ' PlaySpeedParameter, the same scaling as the track bar.
        Dim intBarLineID As Integer = IXRAVELMidiInfo.PlayingBarID

        Select Case currentpositionmenu.Name

            Case "PreBarLine"

                If intBarLineID > 0 Then

                    ' The first press inside a bar returns to its start, and a press exactly at
                    ' the start goes one bar back. At factor 1, with bar 3 starting at 4000 and
                    ' TickNum at 4500, the first press gives 4000 and the next gives bar 2's
                    ' start.
                    If MidiPlayer.TickNum <> CInt(GetTickNumOfBarLine(intBarLineID) * MidiPlayer.PlaySpeedParameter) Then
                        MidiPlayer.TickNum = CInt(GetTickNumOfBarLine(intBarLineID) * MidiPlayer.PlaySpeedParameter)
                    Else
                        MidiPlayer.TickNum = CInt(GetTickNumOfBarLine(intBarLineID - 1) * MidiPlayer.PlaySpeedParameter)
                    End If
                    _frmMIDIPlayer.UpdateTrackBar(MidiPlayer.TickNum)

                    ' ShowBarLineID is recomputed from the new position before the static notes
                    ' are redrawn. UploadScore is cleared after any jump.
                    IXRAVELMidiInfo.ShowBarLineID = CType(MidiPlayer.TickNumToBarLineID(MidiPlayer.TickNum), UShort)

                    _frmMIDIPlayer.ShowStaticNote()
                    MidiPlayer.UploadScore = False
                End If

            Case "NextBarLine"

                ' Moves forward only while the current bar's ID is below the BarLineID of the last
                ' entry in BarLine.
                If intBarLineID < IXRAVELMidiInfo.MidiInfo.BarLine(IXRAVELMidiInfo.MidiInfo.BarLine.Length - 1).BarLineID Then

                    MidiPlayer.TickNum = CInt(GetTickNumOfBarLine(intBarLineID + 1) * MidiPlayer.PlaySpeedParameter)

                    _frmMIDIPlayer.UpdateTrackBar(MidiPlayer.TickNum)

                    IXRAVELMidiInfo.ShowBarLineID = CType(MidiPlayer.TickNumToBarLineID(MidiPlayer.TickNum), UShort)
                    _frmMIDIPlayer.ShowStaticNote()
                    MidiPlayer.UploadScore = False
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Returns the bar's StartTime rounded to Integer. Callers multiply it by PlaySpeedParameter to
    ''' get a player position.
    ''' </summary>
    Private Function GetTickNumOfBarLine(ByVal intBarLineID As Integer) As Integer
        Return CInt(IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).StartTime)
    End Function

    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

    End Sub


    Private Sub frmMain_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

    End Sub

    Private Sub MIDIOpenFile(ByVal sender As Object, ByVal e As System.EventArgs)

        ofdOpenMIDIFile.Title = "打开MIDI文件"
        ofdOpenMIDIFile.Filter = "MIDI文件 (*.mid)|*.mid"
        ofdOpenMIDIFile.FilterIndex = 1
        If ofdOpenMIDIFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Lets the form repaint where the closed dialog was before the long load in OpenMIDI
            ' starts.
            Application.DoEvents()
            OpenMIDI(ofdOpenMIDIFile.FileName)
        End If

    End Sub


    ''' <summary>
    ''' Keeps a most-recent-first list of five paths in settings slots 1 to 5. Index 0 of the array
    ''' is never used.
    ''' </summary>
    Private Sub SaveCurrentFile(ByVal strFileName As String)

        Dim currentfile(5) As String
        Dim i As Integer
        Dim newindex As Integer

        For i = 1 To 5
            currentfile(i) = GetSetting("IXRAVEL", "CurrentFile", CStr(i), "")
            ' Any existing copy of the path is blanked so it reappears only once, in slot 1.
            If currentfile(i) = strFileName Then
                currentfile(i) = ""
            End If
        Next

        ' For each blank slot, the later entries are shifted down one place to close the gap.
        For i = 1 To 5
            If currentfile(i) = "" Then
                For newindex = i To 4
                    currentfile(newindex) = currentfile(newindex + 1)
                Next
            End If
        Next

        ' Everything moves down one slot and the new path goes into slot 1, so the old slot 5
        ' entry is dropped.
        currentfile(5) = currentfile(4)
        currentfile(4) = currentfile(3)
        currentfile(3) = currentfile(2)
        currentfile(2) = currentfile(1)

        currentfile(1) = strFileName

        For i = 1 To 5
            SaveSetting("IXRAVEL", "CurrentFile", CStr(i), currentfile(i))
        Next
    End Sub

    ''' <summary>
    ''' The logout item is enabled only while the login status reports success.
    ''' </summary>
    Private Sub NetMenu_Opening(ByVal sender As Object, ByVal e As System.EventArgs)
        If IXRAVELNet.MusicWorld.LoginServerStatus = LoginServerStatusCode.登录成功 Then
            CType(ms.Items("NetMenu"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("LogoutMusicWorldMenu").Enabled = True
        Else
            CType(ms.Items("NetMenu"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("LogoutMusicWorldMenu").Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Download and upload need a logged-in session, so both are enabled only while login has
    ''' succeeded.
    ''' </summary>
    Private Sub MIDIResourcesMenu_Opening(ByVal sender As Object, ByVal e As System.EventArgs)
        If IXRAVELNet.MusicWorld.LoginServerStatus = LoginServerStatusCode.登录成功 Then
            CType(CType(ms.Items("MIDIResourcesMenu"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("NetMIDIResourcesMenu"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("DownloadMIDIMenu").Enabled = True
            CType(CType(ms.Items("MIDIResourcesMenu"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("NetMIDIResourcesMenu"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("UploadMIDIMenu").Enabled = True
        Else
            CType(CType(ms.Items("MIDIResourcesMenu"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("NetMIDIResourcesMenu"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("DownloadMIDIMenu").Enabled = False
            CType(CType(ms.Items("MIDIResourcesMenu"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("NetMIDIResourcesMenu"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("UploadMIDIMenu").Enabled = False
        End If
    End Sub

    Private Sub TimerShowNetSpeed_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerShowNetSpeed.Elapsed
        ShowNetSpeed()
    End Sub

    ''' <summary>
    ''' Shows the latency of the first UDP connection whose target is the server endpoint. With no
    ''' client, no connection list or no match, the value stays 1000. Both the icon and the tooltip
    ''' go through SetControlProperty, because this can run on the timer's thread-pool thread.
    ''' </summary>
    Private Sub ShowNetSpeed()

        Dim NetSpeed As Integer = 1000
        Dim ToolTipText As String
        Dim intUDT As Integer

        If Not IsNothing(IXRAVELNet.UDPClient) Then

            If Not IsNothing(IXRAVELNet.UDPClient.arrayUDTConnect) Then

                For intUDT = 0 To IXRAVELNet.UDPClient.arrayUDTConnect.Length - 1

                    With IXRAVELNet.UDPClient.arrayUDTConnect(intUDT)

                        If Not IsNothing(.TargetIPEndPoint) Then

                            If .TargetIPEndPoint.Equals(IXRAVELNet.ServerIPEndPoint) Then
                                ' The connection's NetSpeed is divided by 10000 for the figure
                                ' shown as milliseconds: 250000 shows 25. The raw value is also
                                ' kept on MusicWorld.
                                NetSpeed = CInt(.NetSpeed / 10000)
                                IXRAVELNet.MusicWorld.ServertNetSpeed = .NetSpeed
                                Exit For
                            End If

                        End If
                    End With

                Next

            End If

        End If

        SetControlProperty(_frmMain, _frmMain.tspBottom.Items("NetSpeed"), "Image", DrawNetSpeedImage(NetSpeed))
        With IXRAVELNet
            ToolTipText = "网络速度：" & CStr(NetSpeed) & "毫秒"
            ' The address and NAT type are appended only once the user's endpoints are known, and
            ' only the first endpoint is shown.
            If Not IsNothing(.MusicWorld.CurrentUserInfo.UserEP) Then
                ToolTipText += " IP：" & .MusicWorld.CurrentUserInfo.UserEP(0).ToString & " " & .MusicWorld.CurrentUserInfo.NATType
            End If

        End With

        SetControlProperty(_frmMain, _frmMain.tspBottom.Items("NetSpeed"), "ToolTipText", ToolTipText)

    End Sub

    Private Sub TimerUpdateClient_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerUpdateClient.Elapsed
        If bolUpdateClient Then
            ' The timer is stopped before the prompt, so no second prompt stacks up while the
            ' first is open. It is not restarted here, so a No answer also ends prompting from
            ' this handler.
            TimerUpdateClient.Stop()
            If modMain.MessageBox(_frmMain, "IXRAVEL 最新版升级程序已经下载,是否立即更新?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "升级 IXRAVEL 客户端") = MsgBoxResult.Yes Then
                ' Disposing the main form is routed through CallControlMethod, because this
                ' handler can run off the UI thread.
                CallControlMethod(_frmMain, _frmMain, "Dispose", Nothing)
            Else
                bolUpdateClient = False
            End If
        End If
    End Sub
End Class
