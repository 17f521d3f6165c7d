' Lets the user attach a fingering mark (right-hand "1"–"5" or left-hand "①"–"⑤") to note sprites
' under the mouse, then writes all marks back into the MIDI file as an extra track.
' ShowFingersMenu hit-tests the drawn sprites, stores the hits in the shared FingerSprite array
' and builds one submenu per hit, and each submenu's finger and clear items carry that hit's index
' in Tag. MarkFingers uses that index to change the Fingers string of the event in
' IXRAVELMidiInfo.MidiInfo and of the matching sprite, so FingerSprite must stay unchanged between
' opening the menu and the click. SaveFingers packs the marks with GetFingersArray and rebuilds
' the file from its header and tracks, leaving out any track titled "YOPOYA指法". It then appends a
' new track whose length fields come from GetLengthArray and GetVarLengthArray.
Imports WaveLib.AudioMixer
Imports System.IO
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Partial Public Class frmMIDIPlayer
    Inherits Form
    ''' <summary>
    ''' Runs when the fingering menu is about to open and rebuilds its items from the sprites under
    ''' the mouse; the CancelEventArgs is not used, so the menu is never cancelled here.
    ''' </summary>
    Private Sub ShowFingersMenu(sender As Object, e As System.ComponentModel.CancelEventArgs)
        Dim bolFingerSprite As Boolean
        ' Marks can be edited only while playback is stopped or paused; while playing, the menu
        ' keeps whatever items it had before.
        If MidiPlayer.PlayStatus = MidiPlayStatus.Stopped Or MidiPlayer.PlayStatus = MidiPlayStatus.Paused Then
            ' The mouse position is converted to pbxMain client coordinates so it can be compared
            ' with sprite positions in the same space.
            Dim intMouseX As Integer = pbxMain.PointToClient(MousePosition).X '鼠标的坐标
            Dim intMouseY As Integer = pbxMain.PointToClient(MousePosition).Y
            For i As Integer = 0 To arraySprite.Length - 1
                If arraySprite(i).show Then
                    ' A sprite's position is its bottom-left corner: it covers X to X+width and
                    ' position.Y−height to position.Y. For example, a sprite at (100, 50) with
                    ' width 20 and height 10 matches mouse points with X 100–120 and Y 40–50.
                    If arraySprite(i).position.X <= intMouseX And arraySprite(i).position.X + arraySprite(i).width >= intMouseX And arraySprite(i).position.Y >= intMouseY And arraySprite(i).position.Y - arraySprite(i).height <= intMouseY Then
                        If Not bolFingerSprite Then
                            ' The first hit replaces whatever FingerSprite held from an earlier
                            ' opening, so its indices always refer to this menu's items.
                            ReDim FingerSprite(0)
                            bolFingerSprite = True
                        Else
                            ' Each further hit grows the array by one slot, keeping earlier hits;
                            ' overlapping sprites therefore each get their own menu entry.
                            ReDim Preserve FingerSprite(FingerSprite.Length)
                        End If
                        ' Only the track ID, event ID and current fingering are copied;
                        ' MarkFingers uses the IDs to find the event and sprite again.
                        FingerSprite(FingerSprite.Length - 1).trackID = arraySprite(i).trackID
                        FingerSprite(FingerSprite.Length - 1).eventID = arraySprite(i).eventID
                        FingerSprite(FingerSprite.Length - 1).fingers = arraySprite(i).fingers
                    End If
                End If
            Next
            ' With no hits, the else branch hides and empties the menu instead of showing an empty
            ' one.
            If bolFingerSprite Then
                'OK，这里要建立相应的菜单了
                FingersMenu.Items.Clear()
                FingersMenu.Visible = True
                For i As Integer = 0 To FingerSprite.Length - 1
                    Dim tsmiFingersCaption As New ToolStripMenuItem("音轨:" & FingerSprite(i).trackID & " 事件:" & FingerSprite(i).eventID)
                    Dim TrackColor As Color
                    With IXRAVELMidiInfo.MidiInfo
                        ' The track's color index 0–5 picks the icon color; any other index leaves
                        ' TrackColor at its default Color value.
                        Select Case .TrackInfo(FingerSprite(i).trackID).color
                            Case 0
                                TrackColor = NoteColor.blue
                            Case 1
                                TrackColor = NoteColor.green
                            Case 2
                                TrackColor = NoteColor.red
                            Case 3
                                TrackColor = NoteColor.orange
                            Case 4
                                TrackColor = NoteColor.purple
                            Case 5
                                TrackColor = NoteColor.yellor
                        End Select
                    End With
                    tsmiFingersCaption.Image = DrawMenuIcon(TrackColor)
                    FingersMenu.Items.Add(tsmiFingersCaption)
                    Dim tsmiMarkFingers As New ToolStripMenuItem("标记指法")
                    tsmiFingersCaption.DropDownItems.Add(tsmiMarkFingers)
                    Dim tsmiClearFingers As New ToolStripMenuItem("清除指法")
                    ' Tag holds the index into FingerSprite, which is how MarkFingers knows which
                    ' hit the click belongs to.
                    tsmiClearFingers.Tag = i
                    ' The name "FingerR0" makes MarkFingers set Fingers to "0", which
                    ' GetFingersArray treats as unmarked.
                    tsmiClearFingers.Name = "FingerR0"
                    AddHandler tsmiClearFingers.Click, AddressOf MarkFingers
                    tsmiFingersCaption.DropDownItems.Add(tsmiClearFingers)
                    Dim tsmiSaveFingers As New ToolStripMenuItem("保存指法")
                    ' The save item has no Tag, because SaveFingers writes the marks of every
                    ' event, not just this hit.
                    AddHandler tsmiSaveFingers.Click, AddressOf SaveFingers
                    tsmiFingersCaption.DropDownItems.Add(tsmiSaveFingers)

                    Dim tsmiRStyle As New ToolStripMenuItem("右手指法")
                    Dim tsmiLStyle As New ToolStripMenuItem("左手指法")
                    tsmiMarkFingers.DropDownItems.Add(tsmiRStyle)
                    tsmiMarkFingers.DropDownItems.Add(tsmiLStyle)
                    Dim tsmiRFinger1 As New ToolStripMenuItem("1大拇指")
                    tsmiRFinger1.Tag = i
                    tsmiRFinger1.Name = "FingerR1"
                    AddHandler tsmiRFinger1.Click, AddressOf MarkFingers
                    tsmiRStyle.DropDownItems.Add(tsmiRFinger1)
                    Dim tsmiRFinger2 As New ToolStripMenuItem("2食指")
                    tsmiRFinger2.Tag = i
                    tsmiRFinger2.Name = "FingerR2"
                    AddHandler tsmiRFinger2.Click, AddressOf MarkFingers
                    tsmiRStyle.DropDownItems.Add(tsmiRFinger2)
                    Dim tsmiRFinger3 As New ToolStripMenuItem("3中指")
                    tsmiRFinger3.Tag = i
                    tsmiRFinger3.Name = "FingerR3"
                    AddHandler tsmiRFinger3.Click, AddressOf MarkFingers
                    tsmiRStyle.DropDownItems.Add(tsmiRFinger3)
                    Dim tsmiRFinger4 As New ToolStripMenuItem("4无名指")
                    tsmiRFinger4.Tag = i
                    tsmiRFinger4.Name = "FingerR4"
                    AddHandler tsmiRFinger4.Click, AddressOf MarkFingers
                    tsmiRStyle.DropDownItems.Add(tsmiRFinger4)
                    Dim tsmiRFinger5 As New ToolStripMenuItem("5小指")
                    tsmiRFinger5.Tag = i
                    tsmiRFinger5.Name = "FingerR5"
                    AddHandler tsmiRFinger5.Click, AddressOf MarkFingers
                    tsmiRStyle.DropDownItems.Add(tsmiRFinger5)
                    ' Right-hand marks are stored as the strings "1"–"5"; a match ticks both the
                    ' right-hand submenu and the finger item so the current mark is visible.
                    If FingerSprite(i).fingers = "1" Then
                        tsmiRStyle.Checked = True
                        tsmiRFinger1.Checked = True
                    End If
                    If FingerSprite(i).fingers = "2" Then
                        tsmiRStyle.Checked = True
                        tsmiRFinger2.Checked = True
                    End If
                    If FingerSprite(i).fingers = "3" Then
                        tsmiRStyle.Checked = True
                        tsmiRFinger3.Checked = True
                    End If
                    If FingerSprite(i).fingers = "4" Then
                        tsmiRStyle.Checked = True
                        tsmiRFinger4.Checked = True
                    End If
                    If FingerSprite(i).fingers = "5" Then
                        tsmiRStyle.Checked = True
                        tsmiRFinger5.Checked = True
                    End If

                    Dim tsmiLFinger1 As New ToolStripMenuItem("①大拇指")
                    tsmiLFinger1.Tag = i
                    tsmiLFinger1.Name = "FingerL1"
                    AddHandler tsmiLFinger1.Click, AddressOf MarkFingers
                    tsmiLStyle.DropDownItems.Add(tsmiLFinger1)
                    Dim tsmiLFinger2 As New ToolStripMenuItem("②食指")
                    tsmiLFinger2.Tag = i
                    tsmiLFinger2.Name = "FingerL2"
                    AddHandler tsmiLFinger2.Click, AddressOf MarkFingers
                    tsmiLStyle.DropDownItems.Add(tsmiLFinger2)
                    Dim tsmiLFinger3 As New ToolStripMenuItem("③中指")
                    tsmiLFinger3.Tag = i
                    tsmiLFinger3.Name = "FingerL3"
                    AddHandler tsmiLFinger3.Click, AddressOf MarkFingers
                    tsmiLStyle.DropDownItems.Add(tsmiLFinger3)
                    Dim tsmiLFinger4 As New ToolStripMenuItem("④无名指")
                    tsmiLFinger4.Tag = i
                    tsmiLFinger4.Name = "FingerL4"
                    AddHandler tsmiLFinger4.Click, AddressOf MarkFingers
                    tsmiLStyle.DropDownItems.Add(tsmiLFinger4)
                    Dim tsmiLFinger5 As New ToolStripMenuItem("⑤小指")
                    tsmiLFinger5.Tag = i
                    tsmiLFinger5.Name = "FingerL5"
                    AddHandler tsmiLFinger5.Click, AddressOf MarkFingers
                    tsmiLStyle.DropDownItems.Add(tsmiLFinger5)
                    ' Left-hand marks use the circled digits "①"–"⑤", so one Fingers string can
                    ' also tell which hand is meant.
                    If FingerSprite(i).fingers = "①" Then
                        tsmiLStyle.Checked = True
                        tsmiLFinger1.Checked = True
                    End If
                    If FingerSprite(i).fingers = "②" Then
                        tsmiLStyle.Checked = True
                        tsmiLFinger2.Checked = True
                    End If
                    If FingerSprite(i).fingers = "③" Then
                        tsmiLStyle.Checked = True
                        tsmiLFinger3.Checked = True
                    End If
                    If FingerSprite(i).fingers = "④" Then
                        tsmiLStyle.Checked = True
                        tsmiLFinger4.Checked = True
                    End If
                    If FingerSprite(i).fingers = "⑤" Then
                        tsmiLStyle.Checked = True
                        tsmiLFinger5.Checked = True
                    End If
                Next
            Else
                ' The menu is also emptied so stale items from an earlier hit cannot be clicked.
                FingersMenu.Visible = False
                FingersMenu.Items.Clear()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Rebuilds the whole MIDI file in memory and overwrites it on disk, with all current marks in
    ''' one appended track.
    ''' </summary>
    Private Sub SaveFingers(sender As Object, e As EventArgs)
        Dim bytFingers As Byte() = GetFingersArray()
        ' GetFingersArray returns Nothing when no event has a mark other than "0", so nothing is
        ' written in that case.
        If bytFingers Is Nothing Then
            MsgBox("您尚未标记任何指法,所以不能保存指法。", MsgBoxStyle.Exclamation, "YOPOYA保存指法")
            Exit Sub
        End If
        ' The header is taken as 14 bytes and the tracks as separate byte arrays. Their order must
        ' match TrackInfo, because the loop below indexes bytTracks by the TrackInfo index.
        Dim arrayMidiFile As stucMIDIInfoArray = ReadMIDIFileToArray(IXRAVELMidiInfo.MIDIFile)
        Dim bytHead As Byte() = arrayMidiFile.arrayMIDIHead '文件头
        Dim bytTracks As Byte()() = arrayMidiFile.arrayTrk '音轨队列
        Dim intTrack As Integer
        ' Stays −1 unless a track titled "YOPOYA指法" is found; it decides whether the header's
        ' track count must grow.
        Dim sintFingerMenu As Short = -1 'YOPOYA指法菜单
        With IXRAVELMidiInfo.MidiInfo
            For tintTrackID As UShort = 0 To .TrackInfo.Length - 1
                If .TrackInfo(tintTrackID).Title = "YOPOYA指法" Then
                    sintFingerMenu = tintTrackID
                    Exit For
                End If
            Next
            Dim tintTracksCount As Integer = .NumberOfTracks
            Dim bytMIDIFile As Byte() = {}
            ReDim bytMIDIFile(13)
            ' Only the first 14 bytes of the header are copied; the track count sits at offsets
            ' 10–11.
            Array.Copy(bytHead, bytMIDIFile, 14)
            '添加音轨数
            If sintFingerMenu < 0 Then
                ' A new fingering track raises the count by one, which is written big-endian
                ' because BitConverter yields little-endian on the usual platforms. For example, 3
                ' tracks become 4 and are written as 00 04. When an old fingering track exists, it
                ' is dropped below and replaced, so the count stays the same.
                tintTracksCount += 1
                Dim tbytTracksCount As Byte() = BitConverter.GetBytes(CUShort(tintTracksCount))
                Array.Reverse(tbytTracksCount)
                tbytTracksCount.CopyTo(bytMIDIFile, 10)
            End If
            ' Track bytes are appended right after the 14 header bytes.
            Dim intWritePosition As Integer = 14
            For tintTrackID As UShort = 0 To .TrackInfo.Length - 1
                ' Every track except an existing fingering track is copied unchanged, so repeated
                ' saves replace the old marks rather than adding tracks.
                If Not .TrackInfo(tintTrackID).Title = "YOPOYA指法" Then
                    ReDim Preserve bytMIDIFile(bytMIDIFile.Length + bytTracks(tintTrackID).Length - 1)
                    For tintEvent = 0 To bytTracks(tintTrackID).Length - 1
                        bytMIDIFile(intWritePosition + tintEvent) = bytTracks(tintTrackID)(tintEvent)
                    Next
                    ' The buffer was grown by exactly this track's length, so its new length is
                    ' the next write position.
                    intWritePosition = bytMIDIFile.Length
                End If
            Next


            ' The text event's length is a MIDI variable-length number, so it may take 1–4 bytes
            ' depending on how many marks there are.
            Dim bytVarLengthArray As Byte() = GetVarLengthArray(bytFingers.Length) '指法长度，不计头信息
            ' The fixed 25 bytes are the chunk header (8), the name event (14) and the text
            ' event's delta and type (3); the 4 trailing bytes are the end-of-track event. For
            ' example, 3 marks give 12 data bytes and a 1-byte length, so the total is 25+1+12+4 =
            ' 42.
            Dim lngTotalLength As Integer = 25 + bytVarLengthArray.Length + bytFingers.Length + 4
            ' The chunk length excludes the 8-byte "MTrk" header, so the 42-byte example stores
            ' 34.
            Dim bytByteLength As Byte() = GetLengthArray(lngTotalLength - 8)
            Dim bytNewTrack(lngTotalLength - 1) As Byte
            ' These four bytes are the ASCII chunk ID "MTrk".
            bytNewTrack(0) = &H4D
            bytNewTrack(1) = &H54
            bytNewTrack(2) = &H72
            bytNewTrack(3) = &H6B

            ' GetLengthArray returns only as many bytes as needed, so they are right-aligned into
            ' the fixed 4-byte big-endian field with leading zeros. The example length 34 becomes
            ' 00 00 00 22.
            If bytByteLength.Length = 1 Then
                bytNewTrack(4) = 0
                bytNewTrack(5) = 0
                bytNewTrack(6) = 0
                bytNewTrack(7) = bytByteLength(0)
            ElseIf bytByteLength.Length = 2 Then
                bytNewTrack(4) = 0
                bytNewTrack(5) = 0
                bytNewTrack(6) = bytByteLength(0)
                bytNewTrack(7) = bytByteLength(1)
            ElseIf bytByteLength.Length = 3 Then
                bytNewTrack(4) = 0
                bytNewTrack(5) = bytByteLength(0)
                bytNewTrack(6) = bytByteLength(1)
                bytNewTrack(7) = bytByteLength(2)
            ElseIf bytByteLength.Length = 4 Then
                bytNewTrack(4) = bytByteLength(0)
                bytNewTrack(5) = bytByteLength(1)
                bytNewTrack(6) = bytByteLength(2)
                bytNewTrack(7) = bytByteLength(3)
            End If
            ' Delta time 0 followed by meta event FF 03 (track name) with a 10-byte length.
            bytNewTrack(8) = 0
            bytNewTrack(9) = &HFF
            bytNewTrack(10) = &H3
            bytNewTrack(11) = &HA

            ' The ten name bytes fill offsets 12–21, matching the length byte 0A above.
            bytNewTrack(12) = &H59
            bytNewTrack(13) = &H4F
            bytNewTrack(14) = &H50
            bytNewTrack(15) = &H4F
            bytNewTrack(16) = &H59
            bytNewTrack(17) = &H41
            bytNewTrack(18) = &HD6
            bytNewTrack(19) = &HB8
            bytNewTrack(20) = &HB7
            bytNewTrack(21) = &HA8
            ' A second event at delta 0: meta FF 01 (text), whose payload is the packed fingering
            ' records.
            bytNewTrack(22) = 0
            bytNewTrack(23) = &HFF
            bytNewTrack(24) = 1
            Dim tintByte As Integer
            ' The variable-length size goes at offset 25, right after the text event's type byte.
            For tintByte = 0 To bytVarLengthArray.Length - 1
                bytNewTrack(25 + tintByte) = bytVarLengthArray(tintByte)
            Next

            ' Each 4-byte record from GetFingersArray follows the size bytes without change.
            For tintByte = 0 To bytFingers.Length - 1
                bytNewTrack(25 + bytVarLengthArray.Length + tintByte) = bytFingers(tintByte)
            Next
            ' After the For loop, tintByte equals bytFingers.Length, so this is the first offset
            ' after the data, 38 in the 42-byte example.
            intTrack = 25 + bytVarLengthArray.Length + tintByte
            ' Delta 0 followed by FF 2F 00, the end-of-track meta event that closes the chunk.
            bytNewTrack(intTrack) = 0
            bytNewTrack(intTrack + 1) = &HFF
            bytNewTrack(intTrack + 2) = &H2F
            bytNewTrack(intTrack + 3) = 0

            ' The new track is appended after all copied tracks, so it is always the last track in
            ' the file.
            intWritePosition = bytMIDIFile.Length
            ReDim Preserve bytMIDIFile(bytMIDIFile.Length + bytNewTrack.Length - 1)
            For tintEvent = 0 To bytNewTrack.Length - 1
                bytMIDIFile(intWritePosition + tintEvent) = bytNewTrack(tintEvent)
            Next
            ' FileMode.Truncate requires the file to exist and empties it before the rebuilt bytes
            ' are written.
            Dim FileSteam = New System.IO.FileStream(IXRAVELMidiInfo.MIDIFile, System.IO.FileMode.Truncate)
            Dim writer As New BinaryWriter(FileSteam)
            writer.Write(bytMIDIFile)
            writer.Close()
            FileSteam.Close()
            MsgBox("指法保存完毕", MsgBoxStyle.Information, "YOPOYA保存指法")
        End With
    End Sub
    ''' <summary>
    ''' 获得表示事件长度的可变长度数字,目前只写了0~2097151范围的
    ''' </summary>
    ''' <param name="intLength">事件长度</param>
    ''' <returns>字节组</returns>
    ''' <remarks></remarks>
    Private Function GetVarLengthArray(ByVal intLength As Integer) As Byte()
        ' Encodes the value 7 bits per byte, most significant group first, and sets the 0x80
        ' continuation bit on every byte except the last, as MIDI variable-length numbers require.
        Dim bytReturnArray As Byte()
        ' Values above 2097151 need four 7-bit groups, split by 2097152, 16384 and 128.
        If intLength > 2097151 Then
            bytReturnArray = {}
            ReDim bytReturnArray(3)
            '我暂时做一个4的
            Dim uint2MiByte As UInt16 = intLength \ 2097152
            Dim uint16kByte As UInt16 = (intLength - 2097152 * uint2MiByte) \ 16384
            Dim uint128Byte As UInt16 = (intLength - 2097152 * uint2MiByte - 16384 * uint16kByte) \ 128
            Dim uint1Byte As UInt16 = intLength - 2097152 * uint2MiByte - 16384 * uint16kByte - 128 * uint128Byte
            bytReturnArray(0) = uint2MiByte Or &H80
            bytReturnArray(1) = uint16kByte Or &H80
            bytReturnArray(2) = uint128Byte Or &H80
            bytReturnArray(3) = uint1Byte
        ElseIf intLength > 16383 Then
            bytReturnArray = {}
            ReDim bytReturnArray(2)
            ' Values 16384–2097151 take three bytes. For example, 20000 gives 1, then
            ' (20000−16384)\128 = 28, then 32, which is written 81 9C 20.
            Dim uint16kByte As UInt16 = intLength \ 16384
            Dim uint128Byte As UInt16 = (intLength - 16384 * uint16kByte) \ 128
            Dim uint1Byte As UInt16 = intLength - 16384 * uint16kByte - 128 * uint128Byte
            bytReturnArray(0) = uint16kByte Or &H80
            bytReturnArray(1) = uint128Byte Or &H80
            bytReturnArray(2) = uint1Byte
        ElseIf intLength > 127 Then
            bytReturnArray = {}
            ReDim bytReturnArray(1)
            ' Values 128–16383 take two bytes. For example, 300 gives 300\128 = 2 and a remainder
            ' of 44, which is written 82 2C.
            Dim uint128Byte As UInt16 = intLength \ 128
            Dim uint1Byte As UInt16 = intLength - 128 * uint128Byte
            bytReturnArray(0) = uint128Byte Or &H80
            bytReturnArray(1) = uint1Byte
        Else
            ' Values 0–127 fit in a single byte with no continuation bit.
            bytReturnArray = {}
            ReDim bytReturnArray(0)
            Dim uint1Byte As UInt16 = intLength
            bytReturnArray(0) = uint1Byte
        End If
        Return bytReturnArray
    End Function
    ''' <summary>
    ''' Splits a value into plain big-endian base-256 bytes with no continuation bits, using the
    ''' fewest bytes needed (1–4). SaveFingers pads the result to the 4-byte chunk length field.
    ''' </summary>
    Private Function GetLengthArray(ByVal intLength As Integer) As Byte()
        Dim bytReturnArray As Byte()
        ' Values above 16777215 need all four bytes, split by 16777216, 65536 and 256.
        If intLength > 16777215 Then
            bytReturnArray = {}
            ReDim bytReturnArray(3)
            '我暂时做一个4的
            Dim uint16MiByte As UInt16 = intLength \ 16777216
            Dim uint64kByte As UInt16 = (intLength - 16777216 * uint16MiByte) \ 65536
            Dim uint256Byte As UInt16 = (intLength - 16777216 * uint16MiByte - 65536 * uint64kByte) \ 256
            Dim uint1Byte As UInt16 = intLength - 16777216 * uint16MiByte - 65536 * uint64kByte - 256 * uint256Byte
            bytReturnArray(0) = uint16MiByte
            bytReturnArray(1) = uint64kByte
            bytReturnArray(2) = uint256Byte
            bytReturnArray(3) = uint1Byte
        ElseIf intLength > 65535 Then
            ' Values 65536–16777215 take three bytes. For example, 70000 gives 1, then 17, then
            ' 112, which is 01 11 70.
            bytReturnArray = {}
            ReDim bytReturnArray(2)
            Dim uint64kByte As UInt16 = intLength \ 65536
            Dim uint256Byte As UInt16 = (intLength - 65536 * uint64kByte) \ 256
            Dim uint1Byte As UInt16 = intLength - 65536 * uint64kByte - 256 * uint256Byte
            bytReturnArray(0) = uint64kByte
            bytReturnArray(1) = uint256Byte
            bytReturnArray(2) = uint1Byte
        ElseIf intLength > 255 Then
            ' Values 256–65535 take two bytes. For example, 300 gives 01 2C.
            bytReturnArray = {}
            ReDim bytReturnArray(1)
            Dim uint256Byte As UInt16 = intLength \ 256
            Dim uint1Byte As UInt16 = intLength - 256 * uint256Byte
            bytReturnArray(0) = uint256Byte
            bytReturnArray(1) = uint1Byte
        Else
            ' Values 0–255 fit in one byte.
            bytReturnArray = {}
            ReDim bytReturnArray(0)
            Dim uint1Byte As UInt16 = intLength
            bytReturnArray(0) = uint1Byte
        End If

        Return bytReturnArray
    End Function
    ''' <summary>
    ''' Packs every marked event into 4-byte records: track ID, event ID high byte, event ID low
    ''' byte and finger code. It returns Nothing when no event is marked.
    ''' </summary>
    Private Function GetFingersArray() As Byte()
        Dim tbytFingers As Byte()
        '暂时先根据所有的指法生成
        With IXRAVELMidiInfo.MidiInfo
            For tinttrack As Integer = 0 To .TrackInfo.Length - 1
                For tintEvent As Integer = 0 To .TrackInfo(tinttrack).EventInfo.Length - 1
                    ' Only events whose MIDIevent text starts with "9" are considered, and a
                    ' Fingers value of "0" means unmarked.
                    If Mid(.TrackInfo(tinttrack).EventInfo(tintEvent).MIDIevent, 1, 1) = "9" Then
                        If Not .TrackInfo(tinttrack).EventInfo(tintEvent).Fingers = "0" Then
                            Dim tintLastPoint As Integer
                            Dim tbytFinger As Byte
                            Dim strEventID As String
                            ' The array grows by 4 bytes per marked event; the first record
                            ' creates it, which is why an empty result stays Nothing.
                            If Not tbytFingers Is Nothing Then
                                tintLastPoint = tbytFingers.Length
                                ReDim Preserve tbytFingers(tbytFingers.Length + 3)
                            Else
                                tintLastPoint = 0
                                ReDim Preserve tbytFingers(3)
                            End If
                            ' The track ID must fit in one byte for this record layout.
                            tbytFingers(tintLastPoint) = .TrackInfo(tinttrack).EventInfo(tintEvent).TrackID
                            ' The event ID is split into two bytes through a 4-digit hex string,
                            ' so it must fit in four hex digits. For example, event 300 is "12C",
                            ' padded to "012C", which gives bytes 01 and 2C.
                            strEventID = Hex(.TrackInfo(tinttrack).EventInfo(tintEvent).EventID)
                            strEventID = New String("0"c, 4 - strEventID.Length) & strEventID
                            tbytFingers(tintLastPoint + 1) = CInt("&h" & Mid(strEventID, 1, 2))
                            tbytFingers(tintLastPoint + 2) = CInt("&h" & Mid(strEventID, 3, 2))
                            ' Right-hand marks "1"–"5" become codes 1–5 and left-hand "①"–"⑤"
                            ' become 6–10, so one byte holds both hand and finger. A mark of "③"
                            ' on track 2, event 300 gives the record 02 01 2C 08.
                            Select Case .TrackInfo(tinttrack).EventInfo(tintEvent).Fingers
                                Case "1"
                                    tbytFinger = 1
                                Case "2"
                                    tbytFinger = 2
                                Case "3"
                                    tbytFinger = 3
                                Case "4"
                                    tbytFinger = 4
                                Case "5"
                                    tbytFinger = 5
                                Case "①"
                                    tbytFinger = 6
                                Case "②"
                                    tbytFinger = 7
                                Case "③"
                                    tbytFinger = 8
                                Case "④"
                                    tbytFinger = 9
                                Case "⑤"
                                    tbytFinger = 10
                            End Select
                            tbytFingers(tintLastPoint + 3) = tbytFinger
                        End If
                    End If
                Next
            Next
        End With

        Return tbytFingers
    End Function

    ''' <summary>
    ''' Handles every finger item and the clear item. Their Name picks the new Fingers string, and
    ''' their Tag picks which FingerSprite entry it applies to.
    ''' </summary>
    Private Sub MarkFingers(sender As Object, e As EventArgs)
        Dim sintFingerSprite As Integer
        Dim tsmiSender As ToolStripMenuItem = sender
        ' Tag was set to the index of the hit when the menu was built, so it is valid only while
        ' FingerSprite is unchanged.
        sintFingerSprite = CInt(tsmiSender.Tag)
        With IXRAVELMidiInfo.MidiInfo
            Dim tintTrack As Integer = FingerSprite(sintFingerSprite).trackID '赋值
            Dim tintEventID As Integer = FingerSprite(sintFingerSprite).eventID '赋值
            ' EventInfo is indexed by the event ID, so an event's ID must equal its position in
            ' its track's EventInfo array. Both "R0" and "L0" clear the mark to "0".
            Select Case tsmiSender.Name
                Case "FingerR0"
                    .TrackInfo(tintTrack).EventInfo(tintEventID).Fingers = "0"
                Case "FingerR1"
                    .TrackInfo(tintTrack).EventInfo(tintEventID).Fingers = "1"
                Case "FingerR2"
                    .TrackInfo(tintTrack).EventInfo(tintEventID).Fingers = "2"
                Case "FingerR3"
                    .TrackInfo(tintTrack).EventInfo(tintEventID).Fingers = "3"
                Case "FingerR4"
                    .TrackInfo(tintTrack).EventInfo(tintEventID).Fingers = "4"
                Case "FingerR5"
                    .TrackInfo(tintTrack).EventInfo(tintEventID).Fingers = "5"
                Case "FingerL0"
                    .TrackInfo(tintTrack).EventInfo(tintEventID).Fingers = "0"
                Case "FingerL1"
                    .TrackInfo(tintTrack).EventInfo(tintEventID).Fingers = "①"
                Case "FingerL2"
                    .TrackInfo(tintTrack).EventInfo(tintEventID).Fingers = "②"
                Case "FingerL3"
                    .TrackInfo(tintTrack).EventInfo(tintEventID).Fingers = "③"
                Case "FingerL4"
                    .TrackInfo(tintTrack).EventInfo(tintEventID).Fingers = "④"
                Case "FingerL5"
                    .TrackInfo(tintTrack).EventInfo(tintEventID).Fingers = "⑤"
            End Select
            ' The first visible sprite with the same track and event is updated so the display
            ' shows the new mark without recomputing sprites; hidden sprites are skipped.
            For tintSprite As Integer = 0 To arraySprite.Length - 1
                If arraySprite(tintSprite).show And arraySprite(tintSprite).trackID = FingerSprite(sintFingerSprite).trackID And arraySprite(tintSprite).eventID = FingerSprite(sintFingerSprite).eventID Then
                    arraySprite(tintSprite).fingers = .TrackInfo(tintTrack).EventInfo(tintEventID).Fingers
                    Exit For
                End If
            Next
        End With
    End Sub
End Class
