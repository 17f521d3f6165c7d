Partial Public Class frmMIDIPlayer
    Inherits Form

    ''' <summary>
    ''' Adds a falling bar-line mark for a bar unless one already exists for that ID. It reuses the
    ''' first hidden sprite slot or grows the array by one.
    ''' </summary>
    Private Sub ShowBarLine(ByVal intBarLineID As Short, ByVal bolStaticNote As Boolean)
        If BarLineSpriteExist(intBarLineID) = False Then '记录新的BarLine
            Dim i As Integer
            For i = 0 To UBound(arrayBarLineSprite)    '查找一个新的精灵
                If arrayBarLineSprite(i).show = False Then

                    arrayBarLineSprite(i).position.Y = 0

                    If bolStaticNote = True Then

                        ' Bar lines scale StartTime by PlaySpeedParameter, as notes and pedal
                        ' marks do. Staff marks in ShowBarStaff keep the unscaled time.
                        arrayBarLineSprite(i).StartTime = IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).StartTime * MidiPlayer.PlaySpeedParameter
                    Else

                        arrayBarLineSprite(i).StartTime = IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).StartTime * MidiPlayer.PlaySpeedParameter
                    End If

                    arrayBarLineSprite(i).eventID = IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).BarLineID
                    arrayBarLineSprite(i).show = True
                    Exit For
                End If
            Next

            If i = arrayBarLineSprite.Length Then  'none of the sprite show == false, the array is full
                ' After growth the old Length is the new last index, so i addresses the new slot
                ' in the StartTime lines below, the same slot as Length - 1.
                ReDim Preserve arrayBarLineSprite(arrayBarLineSprite.Length)    '扩充数组
                arrayBarLineSprite(arrayBarLineSprite.Length - 1).position.Y = 0

                If bolStaticNote = True Then
                    '暂停状态下，音符按照SHOW_PAUSE_SPEED下落
                    arrayBarLineSprite(i).StartTime = IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).StartTime * MidiPlayer.PlaySpeedParameter
                Else
                    arrayBarLineSprite(i).StartTime = IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).StartTime * MidiPlayer.PlaySpeedParameter
                End If

                arrayBarLineSprite(arrayBarLineSprite.Length - 1).eventID = IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).BarLineID
                arrayBarLineSprite(arrayBarLineSprite.Length - 1).show = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds a staff mark entering from the right with the bar's StaffWidth. IDs at or past the end
    ''' of BarLine add nothing.
    ''' </summary>
    Private Sub ShowBarStaff(ByVal intBarLineID As Short, ByVal bolStaticNote As Boolean)
        Dim i As Integer

        ' And does not short-circuit, so BarStaffSpriteExist is called even when the ID is past
        ' the end of BarLine. The length test only guards the BarLine reads below.
        If BarStaffSpriteExist(intBarLineID) = False And intBarLineID < IXRAVELMidiInfo.MidiInfo.BarLine.Length Then

            For i = 0 To UBound(arrayBarStaffSprite)
                If arrayBarStaffSprite(i).show = False Then
                    ' Staff marks start at the right edge of pbxMain. Bar lines, notes and pedal
                    ' marks start at the top, Y = 0.
                    arrayBarStaffSprite(i).position.X = pbxMain.Width

                    If bolStaticNote = True Then
                        arrayBarStaffSprite(i).StartTime = IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).StartTime
                    Else

                        arrayBarStaffSprite(i).StartTime = IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).StartTime
                    End If

                    arrayBarStaffSprite(i).eventID = IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).BarLineID
                    arrayBarStaffSprite(i).width = IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).StaffWidth

                    arrayBarStaffSprite(i).show = True
                    Exit For
                End If
            Next

            If i = arrayBarStaffSprite.Length Then  'none of the sprite show == false, the array is full
                ' As with bar lines, i now equals the new last index, so the StartTime lines below
                ' write to the new slot.
                ReDim Preserve arrayBarStaffSprite(arrayBarStaffSprite.Length)    '扩充数组
                arrayBarStaffSprite(arrayBarStaffSprite.Length - 1).position.X = pbxMain.Width

                If bolStaticNote = True Then
                    '暂停状态下，音符按照SHOW_PAUSE_SPEED下落
                    arrayBarStaffSprite(i).StartTime = IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).StartTime
                Else

                    arrayBarStaffSprite(i).StartTime = IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).StartTime
                End If

                arrayBarStaffSprite(arrayBarStaffSprite.Length - 1).eventID = IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).BarLineID
                arrayBarStaffSprite(arrayBarStaffSprite.Length - 1).width = IXRAVELMidiInfo.MidiInfo.BarLine(intBarLineID).StaffWidth

                arrayBarStaffSprite(arrayBarStaffSprite.Length - 1).show = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates the on-screen mark for one event. Piano-range notes on listed instruments get a
    ''' falling note, and damper-pedal presses on channels flagged showDamperPedal get a pedal mark.
    ''' Note Off and meta events draw nothing.
    ''' </summary>
    Private Sub ShowMIDIEvent(ByVal intTrackID As Integer, ByVal intEventID As Integer, ByVal bolStaticNote As Boolean)

        '英文版：
        'Message value 	Parameter 2 ("Key" byte ) 	Parameter 3 ("Velocity" byte)
        '10  	Note Off 	note number 	note velocity
        '11  	Note On 	note number 	note velocity
        Dim strEvent As String = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).MIDIevent

        Dim intMsg As Integer
        Dim bolNoteIsTrackUsed As Boolean
        Dim i As Integer

        ' Status bytes 128 to 239 (80 to EF hex) are channel messages. Everything else, F0 system
        ' exclusive and FF meta events included, goes to the Else branch.
        If CInt("&H" & Mid(strEvent, 1, 2)) >= 128 And CInt("&H" & Mid(strEvent, 1, 2)) <= 239 Then
            ' The whole event string is read as one hex number, so a three-byte message such as
            ' 903C64 becomes &H903C64 and the range tests below match the status nibble on all 16
            ' channels. A two-byte message such as C005 becomes &HC005, matches none of the ranges
            ' and draws nothing.
            intMsg = CInt("&H" & strEvent)
            If intMsg >= &H800000 And intMsg <= &H8FFFFF Then 'Note Off
            ElseIf intMsg >= &H900000 And intMsg <= &H9FFFFF Then 'Note On
                ' ChannelID is zero-based, so this skips channel 10, the General MIDI percussion
                ' channel. Drums never get a falling mark.
                If IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).ChannelID + 1 <> 10 Then
                    ' Only IDs 0 to 7 match. A two-digit ID such as 17 gives "17," and fails,
                    ' because strShowInstrument never has two adjacent digits.
                    If strShowInstrument.IndexOf(IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).InstrumentID & ",") >= 0 Then
                        ' 21 to 108 is the 88-key piano range, so Note - 21 below indexes
                        ' arrayNoteKeyInfo from 0 to 87. Velocity 0 is left out because a Note On
                        ' with velocity 0 ends a note.
                        If IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note >= 21 And IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note <= 108 And IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Velocity > 0 Then

                            'Calculating The Height of The Note
                            Dim intWholeHeight As Integer = (IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).NoteOffTime - IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).StartTime)
                            ' The box is modal. After it closes, the duration is clamped to 0, as
                            ' on the pedal path.
                            If intWholeHeight < 0 Then
                                MsgBox("音符按下时间长度无效", MsgBoxStyle.Exclamation, "IXRAVEL")
                                intWholeHeight = 0
                            End If

                            ' / is floating-point division and the result is rounded into an
                            ' Integer. A duration of 500 with ShowToPlayTime 2000 on a 600-pixel
                            ' box gives 150 pixels, then 147 after the trim below. A
                            ' ShowToPlayTime of 0 makes the quotient infinite or undefined, and
                            ' the Integer conversion throws.
                            Dim intNoteHeight As Integer = intWholeHeight / MidiPlayer.ShowToPlayTime * pbxMain.Height
                            ' Marks over 5 pixels lose 3, so 6 becomes 3. Marks of 5 or less keep
                            ' their height.
                            If intNoteHeight > 5 Then
                                intNoteHeight = intNoteHeight - 3
                            End If

                            '告诉屏幕上应该出现该音符需要击中该音符
                            If MidiPlayer.PlayStatus = MidiPlayStatus.Playing Then    '演奏状态开始时统计音符数
                                MidiPlayer.PlayedNoteCount = MidiPlayer.PlayedNoteCount + 1  '完成演奏的音符数+1
                            End If

                            ' SpriteExist is keyed by track and event, so each event gets at most
                            ' one note sprite.
                            If SpriteExist(intTrackID, intEventID) = False Then '记录新的音符
                                For i = 0 To UBound(arraySprite)    '查找一个新的精灵
                                    If arraySprite(i).show = False Then
                                        arraySprite(i).white = arrayNoteKeyInfo(IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note - 21).white
                                        arraySprite(i).position.X = arrayNoteKeyInfo(IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note - 21).x
                                        arraySprite(i).width = arrayNoteKeyInfo(IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note - 21).width

                                        arraySprite(i).note = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note
                                        arraySprite(i).Velocity = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Velocity
                                        arraySprite(i).position.Y = 0

                                        If bolStaticNote = True Then
                                            '暂停状态下，音符按照SHOW_PAUSE_SPEED下落
                                            arraySprite(i).StartTime = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).StartTime * MidiPlayer.PlaySpeedParameter
                                        Else

                                            arraySprite(i).StartTime = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).StartTime * MidiPlayer.PlaySpeedParameter
                                        End If

                                        arraySprite(i).height = intNoteHeight
                                        arraySprite(i).fingers = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Fingers

                                        arraySprite(i).trackID = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).TrackID
                                        arraySprite(i).eventID = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).EventID
                                        arraySprite(i).hitType = -1
                                        arraySprite(i).show = True
                                        Exit For
                                    End If
                                Next

                                ' When no slot was free the For loop leaves i at UBound + 1, which
                                ' equals Length. This also covers an empty array, where the loop
                                ' never runs and i stays 0.
                                If i = arraySprite.Length Then  'none of the sprite show == false, the array is full
                                    ' Grows by exactly one element and copies the array each time;
                                    ' the new slot is at Length - 1.
                                    ReDim Preserve arraySprite(arraySprite.Length)    '扩充数组
                                    arraySprite(arraySprite.Length - 1).white = arrayNoteKeyInfo(IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note - 21).white
                                    arraySprite(arraySprite.Length - 1).position.X = arrayNoteKeyInfo(IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note - 21).x
                                    arraySprite(arraySprite.Length - 1).width = arrayNoteKeyInfo(IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note - 21).width
                                    arraySprite(arraySprite.Length - 1).note = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note
                                    arraySprite(arraySprite.Length - 1).Velocity = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Velocity
                                    arraySprite(arraySprite.Length - 1).position.Y = 0
                                    arraySprite(arraySprite.Length - 1).hitType = -1

                                    If bolStaticNote = True Then
                                        '暂停状态下，音符按照SHOW_PAUSE_SPEED下落
                                        arraySprite(arraySprite.Length - 1).StartTime = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).StartTime * MidiPlayer.PlaySpeedParameter
                                    Else

                                        arraySprite(arraySprite.Length - 1).StartTime = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).StartTime * MidiPlayer.PlaySpeedParameter
                                    End If

                                    arraySprite(arraySprite.Length - 1).height = intNoteHeight
                                    arraySprite(arraySprite.Length - 1).fingers = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Fingers

                                    arraySprite(arraySprite.Length - 1).trackID = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).TrackID
                                    arraySprite(arraySprite.Length - 1).eventID = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).EventID
                                    arraySprite(arraySprite.Length - 1).show = True
                                End If
                            End If
                        End If
                    End If
                End If

            ElseIf intMsg >= &HB00000 And intMsg <= &HBFFFFF Then 'Control/Mode Change
                ' usedChannel is indexed by ChannelID, so IDs above 15 are refused here rather
                ' than used as an index.
                If IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).ChannelID <= &HF Then     'make sure that channel is 0 ~ 15
                    bolNoteIsTrackUsed = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).usedChannel(IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).ChannelID).showDamperPedal
                Else
                    bolNoteIsTrackUsed = False
                End If

                If bolNoteIsTrackUsed = True Then
                    ' Controller 64 is the damper (sustain) pedal, and any nonzero value counts as
                    ' pressed. Substring needs at least six hex digits in strEvent.
                    If CInt("&H" & strEvent.Substring(2, 2)) = 64 And CInt("&H" & strEvent.Substring(4, 2)) > 0 Then 'Damper pedal on
                        Dim intWholeHeight As Integer = (IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).NoteOffTime - IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).StartTime)
                        ' A negative duration becomes 0, which gives a zero-height pedal mark.
                        If intWholeHeight < 0 Then
                            intWholeHeight = 0
                        End If

                        Dim intNoteHeight As Integer = intWholeHeight / MidiPlayer.ShowToPlayTime * pbxMain.Height
                        If intNoteHeight > 5 Then
                            intNoteHeight = intNoteHeight - 3
                        End If

                        If DamperPedalSpriteExist(intTrackID, intEventID) = False Then '记录新的延音
                            For i = 0 To UBound(arrayDamperPedalSprite)    '查找一个新的精灵
                                If arrayDamperPedalSprite(i).show = False Then
                                    ' The pedal column sits at the right edge of pbxMain and is
                                    ' one Note22 width wide.
                                    arrayDamperPedalSprite(i).position.X = pbxMain.Width - Note22.Width
                                    arrayDamperPedalSprite(i).width = Note22.Width
                                    arrayDamperPedalSprite(i).position.Y = 0

                                    If bolStaticNote = True Then
                                        '暂停状态下，音符按照SHOW_PAUSE_SPEED下落
                                        arrayDamperPedalSprite(i).StartTime = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).StartTime * MidiPlayer.PlaySpeedParameter
                                    Else

                                        arrayDamperPedalSprite(i).StartTime = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).StartTime * MidiPlayer.PlaySpeedParameter
                                    End If

                                    arrayDamperPedalSprite(i).height = intNoteHeight
                                    arrayDamperPedalSprite(i).trackID = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).TrackID
                                    arrayDamperPedalSprite(i).eventID = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).EventID
                                    arrayDamperPedalSprite(i).show = True
                                    Exit For
                                End If
                            Next

                            If i = arrayDamperPedalSprite.Length Then  'none of the sprite show == false, the array is full
                                ReDim Preserve arrayDamperPedalSprite(arrayDamperPedalSprite.Length)    '扩充数组
                                arrayDamperPedalSprite(arrayDamperPedalSprite.Length - 1).position.X = pbxMain.Width - Note22.Width
                                arrayDamperPedalSprite(arrayDamperPedalSprite.Length - 1).width = Note22.Width
                                arrayDamperPedalSprite(arrayDamperPedalSprite.Length - 1).position.Y = 0

                                If bolStaticNote = True Then
                                    '暂停状态下，音符按照SHOW_PAUSE_SPEED下落
                                    arrayDamperPedalSprite(arrayDamperPedalSprite.Length - 1).StartTime = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).StartTime * MidiPlayer.PlaySpeedParameter
                                Else

                                    arrayDamperPedalSprite(arrayDamperPedalSprite.Length - 1).StartTime = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).StartTime * MidiPlayer.PlaySpeedParameter
                                End If

                                arrayDamperPedalSprite(arrayDamperPedalSprite.Length - 1).height = intNoteHeight
                                arrayDamperPedalSprite(arrayDamperPedalSprite.Length - 1).trackID = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).TrackID
                                arrayDamperPedalSprite(arrayDamperPedalSprite.Length - 1).eventID = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).EventID
                                arrayDamperPedalSprite(arrayDamperPedalSprite.Length - 1).show = True
                            End If
                        End If
                    End If
                End If
            End If
        Else 'meta event
            '元事件 
            '   FF 以十六进制，用 FF 表示元事件。
            '   <类型> 元事件的类型，占一个8-Bit Byte。
            '   <长度> 元事件中附加数据的长度，占一个可变长
            '           长度数据。
            '   <数据> 元事件中附加数据本身，所以的数据类型与
            'Meta Event Definitions Common Meta Events
            'Event type Description 	byte 2 	byte 3 	byte 4 	byte 5 	byte 6 	byte 7 	byte 8 	byte 9 	byte 10
            'FFH nn vv Track Sequence Number 	00 	02 	ss ss - - - - -
            'FFH 01 xx Text Event 	text (string of ascii characters) 	- - - - - - - - -
            'FFH 02 xx Copyright Notice 	Text 	- - - - - - - - -
            'FFH 03 xx Sequence/Track Name 	text 	- - - - - - - - -
            'FFH 04 xx Instrument Name 	text 	- - - - - - - - -
            'FFH 05 xx Lyric Text 	text 	- - - - - - - - -
            'FFH 06 xx Marker Text 	text 	- - - - - - - - -
            'FFH 07 xx Cue Point 	text 	- - - - - - - - -
            'FFH 20 01 cc MIDI Channel Prefix 	channel 	- - - - - - - - -
            'FFH 2F 00 End of Track 	no data 	- - - - - - - - -
            'FFH 51 03 tt tt tt Set Tempo (in microseconds per MIDI quarter-note) 	tttttt 	- - - - - - - -
            'FFH 54 05 hr mn se fr ff SMPTE Offset 	hh 	mm 	ss 	fr 	ff 	- - - -
            'FFH 58 04 nn dd cc bb Time Signature 	nn 	dd 	cc 	bb 	- - - - -
            'FFH 59 02 sf mi Key Signature 	sf 	mi 	- - - - - - -
            'FFH 7F xx Sequencer-Specific Meta-Event 	id data 	- - - - - - - - -

            Select Case CInt("&H" & Mid(strEvent, 1, 2))

                Case &HFF
                    Select Case CInt("&H" & Mid(strEvent, 3, 2))
                        Case &H51   'Set Tempo (in microseconds per MIDI quarter-note)
                        Case &H58   'Time Signature
                        Case &H59   'Key Signature
                    End Select

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Plays one event when it is due. It sounds the event on the instrument, lights or releases
    ''' the screen key and queues note events for the network. Meta events only read the tempo
    ''' value.
    ''' </summary>
    Private Sub DoMIDIEvent(ByVal intTrackID As Integer, ByVal intEventID As Integer)

        '英文版：
        'Message value 	Parameter 2 ("Key" byte ) 	Parameter 3 ("Velocity" byte)
        '10  	Note Off 	note number 	note velocity
        '11  	Note On 	note number 	note velocity
        Dim strEvent As String = IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).MIDIevent

        Dim intCh1 As Integer
        Dim intMicroseconds As Integer
        Dim intMsg As Integer
        Dim bolNoteIsTrackUsed As Boolean
        Dim bolChannelIsNote As Boolean

        '实时演奏音频的声音
        If CInt("&H" & Mid(strEvent, 1, 2)) >= 128 And CInt("&H" & Mid(strEvent, 1, 2)) <= 239 Then
            ' Low nibble of the status byte, giving channel 0 to 15; status 93 gives channel 3.
            intCh1 = CInt("&H" & Mid(strEvent, 1, 2)) And &HF
            intMsg = CInt("&H" & strEvent)
            If intMsg >= &H800000 And intMsg <= &H8FFFFF Then 'Note Off
                ' The instrument is silenced for every Note Off, drums and unlisted instruments
                ' included. Only key lighting and the network send are filtered below.
                IXRAVELInstrument.StopNote(intCh1, IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note, IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Velocity)

                ' These filters match ShowMIDIEvent's channel, instrument and range tests, so the
                ' keys that light are the ones that got falling marks. Change both together.
                bolChannelIsNote = (intCh1 + 1 <> 10)
                If bolChannelIsNote = True Then
                    bolNoteIsTrackUsed = strShowInstrument.IndexOf(IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).InstrumentID & ",") >= 0
                    If bolNoteIsTrackUsed = True Then
                        bolChannelIsNote = (IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note >= 21 And IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note <= 108)
                        If bolChannelIsNote = True Then
                            keyNoteOff(IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note)
                            ' The status passed is a bare &H80 with no channel nibble, so only
                            ' note and velocity carry event data.
                            IXRAVELNet.WriteSendMIDIBuffer(&H80, IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note, IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Velocity)
                        End If
                    End If
                End If
            ElseIf intMsg >= &H900000 And intMsg <= &H9FFFFF Then 'Note On
                ' A Note On with velocity 0 is handled as a Note Off. The instrument stops the
                ' note, and the network gets status &H80, not &H90.
                If IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Velocity > 0 Then
                    IXRAVELInstrument.PlayNote(intCh1, IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note, IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Velocity)
                    bolChannelIsNote = (intCh1 + 1 <> 10)
                    If bolChannelIsNote = True Then
                        bolNoteIsTrackUsed = strShowInstrument.IndexOf(IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).InstrumentID & ",") >= 0
                        If bolNoteIsTrackUsed = True Then
                            bolChannelIsNote = (IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note >= 21 And IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note <= 108)
                            If bolChannelIsNote = True Then
                                keyNoteOn(IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note)
                                IXRAVELNet.WriteSendMIDIBuffer(&H90, IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note, IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Velocity)
                            End If
                        End If
                    End If
                Else
                    IXRAVELInstrument.StopNote(intCh1, IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note, IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Velocity)
                    bolChannelIsNote = (intCh1 + 1 <> 10)
                    If bolChannelIsNote = True Then
                        bolNoteIsTrackUsed = strShowInstrument.IndexOf(IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).InstrumentID & ",") >= 0
                        If bolNoteIsTrackUsed = True Then
                            bolChannelIsNote = (IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note >= 21 And IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note <= 108)
                            If bolChannelIsNote = True Then
                                keyNoteOff(IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note)
                                IXRAVELNet.WriteSendMIDIBuffer(&H80, IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Note, IXRAVELMidiInfo.MidiInfo.TrackInfo(intTrackID).EventInfo(intEventID).Velocity)
                            End If
                        End If
                    End If
                End If
            Else 'Other Messge
                ' Reached by aftertouch, control change, program change, channel pressure and
                ' pitch bend. Two-byte messages are padded to six hex digits first.
                IXRAVELInstrument.SendShortMessage(ParseChannelMessage(strEvent))
            End If

        Else 'meta event
            '元事件 
            '   FF 以十六进制，用 FF 表示元事件。
            '   <类型> 元事件的类型，占一个8-Bit Byte。
            '   <长度> 元事件中附加数据的长度，占一个可变长
            '           长度数据。
            '   <数据> 元事件中附加数据本身，所以的数据类型与
            'Meta Event Definitions Common Meta Events
            'Event type Description 	byte 2 	byte 3 	byte 4 	byte 5 	byte 6 	byte 7 	byte 8 	byte 9 	byte 10
            'FFH nn vv Track Sequence Number 	00 	02 	ss ss - - - - -
            'FFH 01 xx Text Event 	text (string of ascii characters) 	- - - - - - - - -
            'FFH 02 xx Copyright Notice 	Text 	- - - - - - - - -
            'FFH 03 xx Sequence/Track Name 	text 	- - - - - - - - -
            'FFH 04 xx Instrument Name 	text 	- - - - - - - - -
            'FFH 05 xx Lyric Text 	text 	- - - - - - - - -
            'FFH 06 xx Marker Text 	text 	- - - - - - - - -
            'FFH 07 xx Cue Point 	text 	- - - - - - - - -
            'FFH 20 01 cc MIDI Channel Prefix 	channel 	- - - - - - - - -
            'FFH 2F 00 End of Track 	no data 	- - - - - - - - -
            'FFH 51 03 tt tt tt Set Tempo (in microseconds per MIDI quarter-note) 	tttttt 	- - - - - - - -
            'FFH 54 05 hr mn se fr ff SMPTE Offset 	hh 	mm 	ss 	fr 	ff 	- - - -
            'FFH 58 04 nn dd cc bb Time Signature 	nn 	dd 	cc 	bb 	- - - - -
            'FFH 59 02 sf mi Key Signature 	sf 	mi 	- - - - - - -
            'FFH 7F xx Sequencer-Specific Meta-Event 	id data 	- - - - - - - - -

            Select Case CInt("&H" & Mid(strEvent, 1, 2))

                Case &HFF
                    Select Case CInt("&H" & Mid(strEvent, 3, 2))
                        Case &H51   'Set Tempo (in microseconds per MIDI quarter-note)
                            ' Tempo data starts at the seventh character, after FF, the type 51
                            ' and the length byte. FF510307A120 gives &H07A120 = 500000
                            ' microseconds per quarter note, which is 120 beats per minute.
                            intMicroseconds = CInt("&H" & Mid(strEvent, 7))
                        Case &H58   'Time Signature

                        Case &H59   'Key Signature

                    End Select

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Returns the event text with zeros appended up to six hex digits, so a two-byte message such
    ''' as C005 becomes C00500 and can go out as three bytes. Strings of six or more digits come
    ''' back unchanged.
    ''' </summary>
    Private Function ParseChannelMessage(ByVal strEvent As String) As String
        '标准MIDI 规范传送信道讯息（Channel Voice Message） 时，透过改变前两个位的值，可制造以下： 

        'n80~8E - 16Hex - 到了 16 个坚莫(ENTR)音符off 的讯息，也就是在 MIDI 电子琴家族键盘上放开坚莫，关掉坚莫发出的音符， 这就是 note off 。 
        'n90~9E - 16Hex - 到了 16 个坚莫(ENTR)音符on 的讯息，也就是在 MIDI 电子琴家族键盘上按下坚莫发出一个音符。 
        'nA0~AE - 16Hex - 到了 16 个坚莫按下后又再加按压力将要改变音调，等于合成器常提到的压后音调变化(Aftertouch) 讯息。 
        'nB0~BE - 16Hex - 到了再 16 个调整音源的控制音波讯息(Controller) 讯息，控制音源上各式音效。 
        'nC0~CE - 16Hex - 到了更 16 个更改某一个信道(Channel) 乐器的节目指令讯息(Program Change)，把第 n 号信道换一枝新乐器来演奏。 
        'nD0~DE - 16Hex - 到了再 16 个更改「通道压力」(Channel Pressure，又称Channel Aftertouch)，与ATouch(Note Aftertouch) 有别，此 ATouch 使用量比较少。
        'nE0~EE - 16Hex - 到了 16 个微调音高(Pitch Bend) 的讯息，是用来控制音高滑动用，127 为中间值。 

        ParseChannelMessage = strEvent

        If strEvent.Length < 6 Then        'All channel message must be at least with 6 Hexadecimal numbers
            ParseChannelMessage = strEvent & New String("0"c, 6 - strEvent.Length)
        End If

    End Function
End Class
