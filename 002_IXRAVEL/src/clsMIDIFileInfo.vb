Option Explicit On
Imports System.IO
Imports Microsoft.DirectX.Direct3D
''' <summary>
''' Parses a Standard MIDI File into one stucMIDIInfo value. It reads the header, the events of
''' every track, per-channel usage, an absolute tick and millisecond time for every event, the tempo
''' map, the bar lines, note lengths, fingering marks and per-track pitch statistics. It also
''' exposes that value and a few playback-position properties to the main form.
''' </summary>
Public Class clsMIDIFileInfo
    ''' <summary>
    ''' Holds the time signature in force during the tick sweep in AnalysisEvent. The tick and track
    ''' it came from decide which of several time-signature events at the same tick wins.
    ''' </summary>
    Private Structure strucTimeSignature
        Dim Time1 As Byte
        ''' <summary>
        ''' Denominator as an actual note value (2, 4, 8 ...), already converted from the file's
        ''' power-of-two exponent.
        ''' </summary>
        Dim Time2 As Byte
        Dim StartTick As Integer
        Dim TrackID As Byte
    End Structure
    ''' <summary>
    ''' Result of decoding a MIDI variable-length quantity: the decoded value and how many bytes it
    ''' used, which callers add to their read position.
    ''' </summary>
    Private Structure stucVarLength
        ''' <summary>
        ''' Number of bytes consumed; 0 when no byte below 128 was found before the end of the
        ''' array.
        ''' </summary>
        Dim LengthOfLength As UInt16
        Dim Length As Integer
    End Structure
    ''' <summary>
    ''' Raw fingering records copied out of the text event of a track whose title is the
    ''' fingering-track title. GetFingers reads them in groups of 4 bytes, and the field is set back
    ''' to Nothing once a file has been analysed.
    ''' </summary>
    Private arrayFingers() As Byte
    ''' <summary>
    ''' MIDI通道结构
    ''' </summary>
    Public Structure strucMIDIChannelInfo
        ''' <summary>
        ''' Set only by OpenMIDIfile, for channels that carry at least one note-on event in the
        ''' owning track.
        ''' </summary>
        Dim used As Boolean '是否被使用过
        Dim showNote As Boolean '是否显示(MIDI做点菜工具)
        Dim playNote As Boolean '是否播放(MIDI做点菜工具)
        Dim showStaff As Boolean 'Staff状态
        Dim showDamperPedal As Boolean 'Damper状态
        ''' <summary>
        ''' Comma-terminated list of the program numbers seen on note-on events of this channel,
        ''' e.g. "0,41,".
        ''' </summary>
        Dim usedInstrument As String '本通道使用到的乐器
        ''' <summary>
        ''' Resets the display and playback flags but leaves used and the others untouched. A
        ''' freshly dimensioned array element therefore keeps used = False until OpenMIDIfile marks
        ''' it.
        ''' </summary>
        Public Sub InitializeChannelInfo()
            Me.showNote = True
            Me.playNote = True
            Me.showStaff = True
            Me.showDamperPedal = False
            Me.usedInstrument = ""
        End Sub
    End Structure
#Region "结构"
    ''' <summary>
    ''' MIDI信息结构
    ''' </summary>
    Public Structure stucMIDIInfo
        ''' <summary>
        ''' MIDI文件名
        ''' </summary>
        Dim MidiFile As String 'MIDI文件名
        ''' <summary>
        ''' MIDI文件的格式
        ''' </summary>
        ''' <remarks>0:单音轨，1：多音轨，2：多乐段</remarks>
        Dim MidiFormat As Byte 'MIDI文件的格式
        ''' <summary>
        ''' MIDI文件的音轨数
        ''' </summary>
        Dim NumberOfTracks As Integer
        ''' <summary>
        ''' MIDI文件中的乐符数量
        ''' </summary>
        Dim NumberOfNotes As Integer
        ''' <summary>
        ''' Semicolon-terminated list of the distinct note numbers played anywhere in the file, e.g.
        ''' "60;62;64;", merged from every track's NoteType.
        ''' </summary>
        Dim NoteType As String
        ''' <summary>
        ''' Count of entries in NoteType; MidiDifficulty adds it to the note rate.
        ''' </summary>
        Dim NumberOfNoteType As Integer
        ''' <summary>
        ''' MIDI文件的节拍
        ''' </summary>
        Dim Division As Short
        ''' <summary>
        ''' Filled from a 12-byte marker meta event that matches the resource pattern; reset to 0 on
        ''' every open.
        ''' </summary>
        Dim MIDIResourceID As UInt32
        ''' <summary>
        ''' Reset to -1 on every open; nothing in this class assigns any other value.
        ''' </summary>
        Dim MIDIResourceLevel As Integer
        ''' <summary>
        ''' MIDI文件中钢琴曲的名称
        ''' </summary>
        Dim Title As String
        ''' <summary>
        ''' MIDI文件的时间长度,单位毫秒
        ''' </summary>
        Dim MidiLength As Single
        ''' <summary>
        ''' Largest StartTick among the last events of all tracks.
        ''' </summary>
        Dim MidiTickLength As Single
        Dim PlaySpeed As Single
        ''' <summary>
        ''' One entry per track chunk returned by ReadMIDIFileToArray, in file order; sized from the
        ''' chunks read, not from NumberOfTracks.
        ''' </summary>
        Dim TrackInfo() As stucTrackInfo
        ''' <summary>
        ''' 小节信息
        ''' </summary>
        Dim BarLine() As stucBarLineInfo
        ''' <summary>
        ''' 当前钢琴曲演奏到的小节号
        ''' </summary>
        Dim PlayingBarID As UInt16
        Dim ShowBarLineID As UInt16
        Dim ShowBarStaffID As UInt16
        ''' <summary>
        ''' Tempo map built in AnalysisEvent. Entry 0 is the default 500000 µs per quarter at tick
        ''' 0, and later entries are appended in tick order. Each entry's deltaTime is the tick gap
        ''' to the next entry, and 0 for the last one.
        ''' </summary>
        Dim Tempo() As stucTempoInfo
        ''' <summary>
        ''' True when any track's title exactly equals the fingering-track title.
        ''' </summary>
        Dim Fingers As Boolean
    End Structure
    Public Structure stucBarLineInfo
        ''' <summary>
        ''' 小节的启动时间点
        ''' </summary>
        Dim StartTick As Integer
        ''' <summary>
        ''' Milliseconds from song start, computed from StartTick through GetStartTimeFromStartTick.
        ''' </summary>
        Dim StartTime As Single
        ''' <summary>
        ''' 小节的终止时间点
        ''' </summary>
        Dim EndTick As Integer
        ''' <summary>
        ''' Set when the following bar opens, or at the end of the sweep for the final bar.
        ''' </summary>
        Dim EndTime As Single
        ''' <summary>
        ''' 小节ID
        ''' </summary>
        Dim BarLineID As Integer
        ''' <summary>
        ''' 节奏
        ''' </summary>
        Dim Tempo As Integer
        ''' <summary>
        ''' 拍号分子
        ''' </summary>
        Dim Time1 As Byte
        ''' <summary>
        ''' 拍号分母
        ''' </summary>
        Dim Time2 As Byte
        ''' <summary>
        ''' 调号，-7~7
        ''' </summary>
        Dim KeySignature As Byte
        ''' <summary>
        ''' 小节在五线谱中的位置
        ''' </summary>
        Dim PositionInStaff As System.Drawing.Point
        ''' <summary>
        ''' 五线谱下的小节线
        ''' </summary>
        Dim AboveStaffTexture As Texture
        Dim BelowStaffTexture As Texture
        Dim StaffWidth As Integer
        ''' <summary>
        ''' Created as an empty array for every bar in AnalysisEvent; nothing here adds entries.
        ''' </summary>
        Dim ChordInBar() As stucChordInBar
    End Structure
    Public Structure stucChordInBar
        Dim StartTime As Single
        Dim StartPosition As Integer
    End Structure
    ''' <summary>
    ''' OpenMIDIfile sets Type from the number of distinct channels that carry note-on events in the
    ''' track: 0 for none, 1 for exactly one, 2 for more than one.
    ''' </summary>
    Public Structure stucTrackInfo
        ''' <summary>
        ''' 音轨类型
        ''' </summary>
        ''' <remarks>0:保留信息，1：（钢琴）音轨，2：（钢琴）控制信息</remarks>
        Dim Type As Byte
        Dim Title As String
        ''' <summary>
        ''' Sixteen entries, indexed by MIDI channel number 0–15.
        ''' </summary>
        Dim usedChannel() As strucMIDIChannelInfo
        ''' <summary>
        ''' 音轨中每个Event被播放的次序
        ''' </summary>
        Dim showEventID As UInt16
        ''' <summary>
        ''' Cursor into EventInfo. AnalysisEvent advances it past every event it has timed, then
        ''' resets it to 0 when done, so later users start from the first event.
        ''' </summary>
        Dim playEventID As UInt16
        Dim SumTime As Single
        ''' <summary>
        ''' Most frequent counted note in the track. Ties go to the highest pitch, and a track with
        ''' no counted notes gets 108.
        ''' </summary>
        Dim keyNote As Byte
        ''' <summary>
        ''' Semicolon-terminated list of the distinct note numbers (21–108) the track plays.
        ''' </summary>
        Dim NoteType As String
        Dim color As Integer
        ''' <summary>
        ''' Number of note-on events that found a release and were not discarded as duplicates.
        ''' </summary>
        Dim NoteNum As Integer
        ''' <summary>
        ''' MIDI Event信息
        ''' </summary>
        Dim EventInfo() As stucMIDIEventInfo

    End Structure
    ''' <summary>
    ''' One parsed track event. MIDIevent holds the event's bytes as uppercase hex, two characters
    ''' per byte, and running-status events are rewritten to include their status byte. Most
    ''' analysis here reads fields by character position, e.g. "903C40" is note-on, channel 0, note
    ''' 60, velocity 64.
    ''' </summary>
    Public Structure stucMIDIEventInfo
        ''' <summary>
        ''' Ticks since the previous event of the same track, decoded from a variable-length
        ''' quantity.
        ''' </summary>
        Dim deltaTime As Integer
        Dim MIDIevent As String
        Dim desc As String
        ''' <summary>
        ''' For a note-on, the StartTime of its matching release; for a damper-pedal press, the
        ''' StartTime of the pedal release.
        ''' </summary>
        Dim NoteOffTime As Single
        Dim StartTime As Single
        Dim EndTime As Single
        ''' <summary>
        ''' Absolute tick, assigned during AnalysisEvent's sweep.
        ''' </summary>
        Dim StartTick As Integer
        Dim TrackID As Byte
        ''' <summary>
        ''' Index of the event in its track's array. It is set for note-on, controller and
        ''' running-status note events.
        ''' </summary>
        Dim EventID As Integer
        ''' <summary>
        ''' Left at 255 for meta and system-exclusive events.
        ''' </summary>
        Dim ChannelID As Byte '0~15
        ''' <summary>
        ''' Program that was active on the event's channel when the event played; set only for
        ''' note-on and note-off events.
        ''' </summary>
        Dim InstrumentID As Byte
        Dim Note As Byte ' 21~108; 中音C=60
        Dim Velocity As Byte     ' 0~127
        ''' <summary>
        ''' "0" when the event has no fingering, otherwise one of the characters GetFingers returns.
        ''' </summary>
        Dim Fingers As Char
    End Structure
    ''' <summary>
    ''' One tempo change: its start tick, microseconds per quarter note, and tick span until the
    ''' next change.
    ''' </summary>
    Public Structure stucTempoInfo
        Dim StartTick As Integer
        Dim Tempo As Integer
        Dim deltaTime As Integer
    End Structure
#End Region
    ''' <summary>
    ''' Assigning a file name parses the whole file synchronously behind a progress window and
    ''' rebuilds all of _MIDIInfo. The name is stored first so the progress caption can show it, and
    ''' OpenMIDIfile clears it again if the file is rejected.
    ''' </summary>
    Public Property MIDIFile() As String
        Set(ByVal strFileName As String)
            _MIDIInfo.MidiFile = strFileName
            Call OpenMIDIfile(strFileName)
        End Set
        Get
            Return (_MIDIInfo.MidiFile)
        End Get
    End Property
    Public ReadOnly Property MidiDifficulty() As Single
        Get
            ' Notes per second plus distinct pitches. For example, 600 notes over 120000 ms gives
            ' 600 / 120000 × 1000 = 5; with 40 distinct notes the result is 45.
            MidiDifficulty = ((_MIDIInfo.NumberOfNotes / _MIDIInfo.MidiLength) * 1000 + _MIDIInfo.NumberOfNoteType)
        End Get
    End Property
    ''' <summary>
    ''' Structures are value types, so this returns a copy. Array fields inside the copy still refer
    ''' to the arrays this class holds, so element changes made through either one are visible to
    ''' both.
    ''' </summary>
    Public ReadOnly Property MidiInfo() As stucMIDIInfo
        Get
            Return (_MIDIInfo)
        End Get
    End Property
    ''' <summary>
    ''' The single piece of state in the class; every parse stage reads and writes it, and the
    ''' public properties expose parts of it.
    ''' </summary>
    Private _MIDIInfo As stucMIDIInfo
    Public Property PlayingBarID() As UInt16
        Set(ByVal Value As UInt16)
            ' Setting the bar also updates the main form through SetControlProperty. The
            ' previous-bar menu item is enabled only after bar 0, and the next-bar item only while
            ' a later bar exists.
            _MIDIInfo.PlayingBarID = Value
            If _MIDIInfo.PlayingBarID > 0 Then
                SetControlProperty(_frmMain, CType(CType(_frmMain.ms.Items("ControlMenu"), ToolStripMenuItem).DropDownItems("CurrentPositionMenu"), ToolStripMenuItem).DropDownItems("PreBarLine"), "Enabled", True)
            Else
                SetControlProperty(_frmMain, CType(CType(_frmMain.ms.Items("ControlMenu"), ToolStripMenuItem).DropDownItems("CurrentPositionMenu"), ToolStripMenuItem).DropDownItems("PreBarLine"), "Enabled", False)
            End If
            If _MIDIInfo.PlayingBarID < _MIDIInfo.BarLine.Length - 1 Then
                SetControlProperty(_frmMain, CType(CType(_frmMain.ms.Items("ControlMenu"), ToolStripMenuItem).DropDownItems("CurrentPositionMenu"), ToolStripMenuItem).DropDownItems("NextBarLine"), "Enabled", True)
            Else
                SetControlProperty(_frmMain, CType(CType(_frmMain.ms.Items("ControlMenu"), ToolStripMenuItem).DropDownItems("CurrentPositionMenu"), ToolStripMenuItem).DropDownItems("NextBarLine"), "Enabled", False)
            End If
            If _MIDIInfo.PlayingBarID < _MIDIInfo.BarLine.Length - 1 Then
                ' Tempo is microseconds per quarter note, so 60000000 divided by it gives beats
                ' per minute, e.g. 500000 → 120. The status text is refreshed only while the
                ' playing bar is not the last one.
                SetControlProperty(_frmMain, _frmMain.tspBottom.Items.Item("TempoStatus"), "text", "节奏:" & CStr(CInt(60000000 / _MIDIInfo.BarLine(_MIDIInfo.PlayingBarID).Tempo)) & "拍/分钟")
            End If
        End Set
        Get
            Return (_MIDIInfo.PlayingBarID)
        End Get
    End Property
    Public Property ShowBarStaffID() As UInt16
        Set(ByVal Value As UInt16)
            _MIDIInfo.ShowBarStaffID = Value
        End Set
        Get
            Return (_MIDIInfo.ShowBarStaffID)
        End Get
    End Property
    Public Property ShowBarLineID() As UInt16
        Set(ByVal Value As UInt16)
            _MIDIInfo.ShowBarLineID = Value
        End Set
        Get
            Return (_MIDIInfo.ShowBarLineID)
        End Get
    End Property
    ''' <summary>
    ''' 打开MIDI文件的主函数
    ''' </summary>
    ''' <param name="strFileName">MIDI文件的完整目录</param>
    Private Sub OpenMIDIfile(ByVal strFileName As String)
        '首先读取MIDI信息到数组中
        Dim stucMIDIInfoArray As stucMIDIInfoArray = ReadMIDIFileToArray(strFileName)
        '开始分析MIDI信息中的MIDI Head部分
        If stucMIDIInfoArray.arrayMIDIHead Is Nothing Then
            ' A missing header array is treated as a non-MIDI file. The user is warned, the stored
            ' name is cleared, and none of the previously analysed data is touched.
            MsgBox(strFileName & " 不是MIDI格式！", MsgBoxStyle.Exclamation, "IXRAVEL - 文件不是MIDI格式")
            _MIDIInfo.MidiFile = "" '取消文件名
            Exit Sub
        End If
        _MIDIInfo.MIDIResourceLevel = -1 '重设和弦级别为不存在
        ' From here the analysis runs in a fixed order: parse each track and classify its
        ' channels, time everything in AnalysisEvent, pair notes in AnalysisNoteOffAndKeyNote,
        ' then total the results. Each stage reads fields the earlier ones filled.
        Dim arrayMIDIHead As Byte() = stucMIDIInfoArray.arrayMIDIHead
        Dim arrayTrk As Byte()() = stucMIDIInfoArray.arrayTrk
        ' Header fields are big-endian 16-bit values following the 8-byte chunk header: bytes 8–9
        ' hold the format, 10–11 the track count, and 12–13 the division. The division is used
        ' everywhere as ticks per quarter note, e.g. 480.
        _MIDIInfo.MidiFormat = CByte(arrayMIDIHead(8) * 256 + arrayMIDIHead(9))  'MIDI文件的格式，0-单轨，1多轨，2-多乐段
        _MIDIInfo.NumberOfTracks = arrayMIDIHead(10) * 256 + arrayMIDIHead(11) 'MIDI文件中的音轨数
        _MIDIInfo.Division = arrayMIDIHead(12) * 256 + arrayMIDIHead(13) 'MIDI文件的节拍
        ' The progress window is shown here and reused by AnalysisTrack, AnalysisNoteOffAndKeyNote
        ' and the loops below; it is disposed only at the end of this method.
        frmProgressBar.Text = "正在分析MIDI文件 - " & Path.GetFileName(_MIDIInfo.MidiFile)
        frmProgressBar.Show()
        _MIDIInfo.Title = ""
        _MIDIInfo.NoteType = ""
        '初始化分析的变量
        _MIDIInfo.MIDIResourceID = 0
        _MIDIInfo.MIDIResourceLevel = -1
        ' TrackInfo is sized from the chunks actually read, so a header track count that differs
        ' from them does not change the number of tracks analysed.
        ReDim _MIDIInfo.TrackInfo(arrayTrk.Length - 1) '分析的每个音轨的信息
        Dim channelArray(-1) As String
        For i As Integer = 0 To arrayTrk.Length - 1
            _MIDIInfo.TrackInfo(i).NoteType = ""
            ReDim _MIDIInfo.TrackInfo(i).EventInfo(arrayTrk.Length - 1) '分析每个音轨的信息
            ' AnalysisTrack may also set this track's Title, the resource ID and arrayFingers as
            ' side effects of meta events.
            _MIDIInfo.TrackInfo(i).EventInfo = AnalysisTrack(CByte(i), arrayTrk(i)) '分析每个音轨的信息
            frmProgressBar.myProgress.Maximum = _MIDIInfo.TrackInfo(i).EventInfo.Length - 1
            frmProgressBar.lblCaption.Text = "正在分析音轨 " & CStr(i) & " 所使用的通道"
            Dim tempString As String = ""
            frmProgressBar.myProgress.Value = 0
            For j As Integer = 0 To _MIDIInfo.TrackInfo(i).EventInfo.Length - 1
                ' The bar is only moved when at least a fiftieth of the range has passed, so the
                ' window is redrawn about 50 times per pass instead of once per event.
                If j - frmProgressBar.myProgress.Value >= frmProgressBar.myProgress.Maximum / 50 Then
                    frmProgressBar.myProgress.Value = j
                    frmProgressBar.Refresh()
                End If
                ' An event whose first hex digit is 9 is a note-on. Its channel is appended once
                ' to a comma-terminated list such as "0,9,".
                If CInt("&h" & Mid(_MIDIInfo.TrackInfo(i).EventInfo(j).MIDIevent, 1, 1)) = 9 AndAlso tempString.IndexOf(CStr(_MIDIInfo.TrackInfo(i).EventInfo(j).ChannelID) & ",") < 0 Then tempString &= CStr(_MIDIInfo.TrackInfo(i).EventInfo(j).ChannelID) & ","
            Next
            ' A fresh 16-element array is made per track, so used starts False for every channel
            ' before the flags below are set.
            ReDim _MIDIInfo.TrackInfo(i).usedChannel(15) '16 channel = 0 ~ 15
            For j As Integer = 0 To 15
                _MIDIInfo.TrackInfo(i).usedChannel(j).InitializeChannelInfo()
            Next
            Dim ChannelNum As Byte
            If tempString.Length > 0 Then
                ' Drops the trailing comma so Split yields exactly the channel numbers: "0,9,"
                ' becomes "0,9", which gives 2 channels.
                tempString = Mid(tempString, 1, tempString.Length - 1)
                channelArray = tempString.Split(CChar(","))
                ChannelNum = CByte(channelArray.Length)
            Else
                ChannelNum = 0
            End If
            If ChannelNum = 0 Then
                _MIDIInfo.TrackInfo(i).Type = 0
            ElseIf ChannelNum = 1 Then
                _MIDIInfo.TrackInfo(i).Type = 1
                ' With a single channel, tempString is just that channel's number, so it converts
                ' directly to the index.
                _MIDIInfo.TrackInfo(i).usedChannel(CInt(tempString)).used = True
            Else
                _MIDIInfo.TrackInfo(i).Type = 2
                For j As Integer = 0 To channelArray.Length - 1
                    _MIDIInfo.TrackInfo(i).usedChannel(CInt(channelArray(j))).used = True
                Next
            End If
        Next
        ' AnalysisEvent needs every track's parsed events and fills their StartTick and StartTime.
        ' AnalysisNoteOffAndKeyNote pairs notes by those times and reads arrayFingers, which
        ' AnalysisTrack filled. Both calls must therefore stay after the parsing loop, in this
        ' order.
        Call AnalysisEvent()
        Call AnalysisNoteOffAndKeyNote()

        Dim NumberOfNotes As Integer '音符的个数
        Dim ArrayNoteType As String() '全部的音符种类数组
        Dim bolFingers As Boolean
        '检查每个通道的乐器
        For i As Integer = 0 To _MIDIInfo.TrackInfo.Length - 1
            frmProgressBar.myProgress.Maximum = _MIDIInfo.TrackInfo(i).EventInfo.Length - 1
            frmProgressBar.lblCaption.Text = "正在分析音轨 " & CStr(i) & " 所使用的乐器"
            For j As Integer = 0 To _MIDIInfo.TrackInfo(i).EventInfo.Length - 1
                If j - frmProgressBar.myProgress.Value >= frmProgressBar.myProgress.Maximum / 50 Then
                    frmProgressBar.myProgress.Value = j
                    frmProgressBar.Refresh()
                End If
                If Mid(_MIDIInfo.TrackInfo(i).EventInfo(j).MIDIevent, 1, 1) = "9" Then
                    ' The program list is searched with commas on both sides. For example, ",41,"
                    ' is looked for in ",0,41,", so program 4 cannot match inside 41. The channel
                    ' index comes from the event's second hex digit.
                    If ("," & _MIDIInfo.TrackInfo(i).usedChannel(CByte("&h" & Mid(_MIDIInfo.TrackInfo(i).EventInfo(j).MIDIevent, 2, 1))).usedInstrument).IndexOf("," & CStr(_MIDIInfo.TrackInfo(i).EventInfo(j).InstrumentID) & ",") < 0 Then
                        _MIDIInfo.TrackInfo(i).usedChannel(CByte("&h" & Mid(_MIDIInfo.TrackInfo(i).EventInfo(j).MIDIevent, 2, 1))).usedInstrument &= CStr(_MIDIInfo.TrackInfo(i).EventInfo(j).InstrumentID) & ","
                    End If
                End If
            Next
            NumberOfNotes += _MIDIInfo.TrackInfo(i).NoteNum '=这个音轨中出现的演奏音符的个数
            ArrayNoteType = _MIDIInfo.TrackInfo(i).NoteType.Split(CChar(";"))
            '检查每个音轨中演奏的不同音符种类数量
            For j As Integer = 0 To ArrayNoteType.Length - 1
                If ArrayNoteType(j) <> "" Then
                    ' A pitch is appended to the file-wide list only if "pitch;" is not already in
                    ' it, so each pitch appears once across all tracks.
                    If _MIDIInfo.NoteType.IndexOf(ArrayNoteType(j) & ";") < 0 Then
                        _MIDIInfo.NoteType &= ArrayNoteType(j) & ";"
                    End If
                End If
            Next
            ' The title must match exactly. A track whose name events were joined with " - " by
            ' AnalysisTrack does not count as a fingering track.
            If _MIDIInfo.TrackInfo(i).Title = "YOPOYA指法" Then
                bolFingers = True
            End If
        Next
        _MIDIInfo.NumberOfNotes = NumberOfNotes
        ArrayNoteType = _MIDIInfo.NoteType.Split(CChar(";"))
        ' Split leaves an empty last piece after the final ";", so Length - 1 is the count. For
        ' example, "60;62;" splits into 3 pieces, giving 2; an empty list gives 0.
        _MIDIInfo.NumberOfNoteType = ArrayNoteType.Length - 1
        _MIDIInfo.Fingers = bolFingers
        frmProgressBar.Dispose()
        ' The fingering records are only needed while notes are paired, so they are released once
        ' the file is analysed.
        arrayFingers = Nothing
    End Sub
    ''' <summary>
    ''' 分析Event中的速度转换信息和节拍信息
    ''' </summary>
    Private Sub AnalysisEvent()
        ' Walks the song one tick at a time across all tracks together. It stamps each event with
        ' its absolute tick, time in milliseconds and instrument, builds the tempo map, and cuts
        ' bar lines from the signature in force. Each track's playEventID marks how far that track
        ' has been consumed.
        Dim BarLineIDTemp As Integer
        ' Start tick of the bar that is currently open; the first bar starts at 0.
        Dim BarLineStartTick As Single
        Dim BarLineStarted As Boolean
        ' Remains True for a tick only when no track had an unconsumed event left; that ends the
        ' sweep.
        Dim NotOver As Boolean
        Dim KeySignature As Byte
        ' Current program of each channel, updated by program-change events and copied onto note
        ' events.
        Dim arrayChannelInstrument(15) As Byte
        Dim TimeSignature As strucTimeSignature
        TimeSignature.Time1 = 4
        TimeSignature.Time2 = 4
        ReDim _MIDIInfo.Tempo(0)
        '初始化参数
        Dim StartTime As Integer
        ' 500000 µs per quarter note is 120 beats per minute; this value applies until a tempo
        ' event appears.
        Dim Tempo As Integer = 500000 '速度，缺省为120拍/分钟
        _MIDIInfo.Tempo(0).StartTick = 0 '该变量起始一直为0
        _MIDIInfo.Tempo(0).Tempo = Tempo
        _MIDIInfo.Tempo(0).deltaTime = 0 '以后检查最后一个之后的deltatime
        StartTime = 0 '音轨中Tick的起始时间，用以遍历所有的Tick
        Dim TickStart As Integer
        ' The upper bound stays one below Integer.MaxValue, so the loop counter's final increment
        ' cannot overflow; in practice the NotOver exit ends the loop.
        For TickStart = 0 To 2147483646
            NotOver = True
            For TrackID As Integer = 0 To _MIDIInfo.TrackInfo.Length - 1
                With _MIDIInfo.TrackInfo(TrackID)
                    ' Each track resumes at its cursor. The loop stops at the first event that
                    ' lies after the current tick, so every event is handled at exactly its own
                    ' tick.
                    For EventID As Integer = .playEventID To .EventInfo.Length - 1
                        NotOver = False
                        Dim StartTick As Integer
                        ' An event's absolute tick is the previous event's StartTick plus its own
                        ' delta. The previous StartTick is already final, because that event was
                        ' handled at an earlier tick or earlier in this one.
                        If EventID = 0 Then
                            StartTick = .EventInfo(EventID).deltaTime
                        Else
                            StartTick = .EventInfo(EventID - 1).StartTick + .EventInfo(EventID).deltaTime
                        End If
                        If StartTick <= TickStart Then
                            Dim myEvent As String = .EventInfo(EventID).MIDIevent
                            ' A high nibble of C (12) is a program change; for example, "C105"
                            ' sets channel 1 to program 5.
                            If CInt("&H" & Mid(myEvent, 1, 1)) = 12 Then
                                arrayChannelInstrument(CInt("&h" & Mid(myEvent, 2, 1))) = CByte("&h" & Mid(myEvent, 3))
                            End If
                            ' 65361 is FF51, the tempo meta event: FF 51 03 followed by three
                            ' tempo bytes. The tempo therefore starts at character 7, e.g.
                            ' "FF510307A120" gives &H07A120 = 500000.
                            If CInt("&H" & Mid(myEvent, 1, 4)) = 65361 Then
                                Tempo = CInt("&H" & Mid(myEvent, 7))
                                If _MIDIInfo.Tempo Is Nothing Then
                                    ReDim _MIDIInfo.Tempo(0)
                                Else
                                    ' Appends a tempo entry at this tick and closes the previous
                                    ' entry's tick span. GetStartTimeFromStartTick relies on that
                                    ' span for every segment before the last.
                                    ReDim Preserve _MIDIInfo.Tempo(_MIDIInfo.Tempo.Length)
                                End If
                                _MIDIInfo.Tempo(_MIDIInfo.Tempo.Length - 1).StartTick = TickStart
                                _MIDIInfo.Tempo(_MIDIInfo.Tempo.Length - 1).Tempo = Tempo
                                If _MIDIInfo.Tempo.Length > 1 Then _MIDIInfo.Tempo(_MIDIInfo.Tempo.Length - 2).deltaTime = _MIDIInfo.Tempo(_MIDIInfo.Tempo.Length - 1).StartTick - _MIDIInfo.Tempo(_MIDIInfo.Tempo.Length - 2).StartTick
                            End If
                            ' 65368 is FF58, the time signature. Characters 7–8 are the numerator
                            ' and 9–10 the denominator exponent, e.g. "FF580406031808" gives 6 and
                            ' 2^3 = 8.
                            If CInt("&H" & Mid(myEvent, 1, 4)) = 65368 Then
                                ' A new signature replaces the held one in three cases: the held
                                ' one is still the untouched 4/4 at tick 0, the new one comes at a
                                ' later tick, or it comes at the same tick from a lower-numbered
                                ' track.
                                If (TickStart = 0 And TimeSignature.Time1 = 4 And TimeSignature.Time2 = 4) Or TickStart > TimeSignature.StartTick Or (TickStart = TimeSignature.StartTick And TrackID < TimeSignature.TrackID) Then
                                    TimeSignature.Time1 = CByte(CInt("&h" & Mid(myEvent, 7, 2)))
                                    TimeSignature.Time2 = CByte(2 ^ CInt("&h" & Mid(myEvent, 9, 2)))
                                    TimeSignature.StartTick = TickStart
                                    TimeSignature.TrackID = CByte(TrackID)
                                End If
                            End If
                            '用于获取调号
                            If CInt("&H" & Mid(myEvent, 1, 4)) = 65369 Then
                                ' 65369 is FF59, the key signature. The sharps/flats byte at
                                ' characters 7–8 is kept unsigned, so flat keys appear as values
                                ' above 127; one flat is 255.
                                KeySignature = CByte(CInt("&h" & Mid(myEvent, 7, 2)))
                            End If
                            ' Note-on and note-off events take the program currently set on their
                            ' channel.
                            If Mid(myEvent, 1, 1) = "8" Or Mid(myEvent, 1, 1) = "9" Then
                                .EventInfo(EventID).InstrumentID = arrayChannelInstrument(CInt("&h" & Mid(myEvent, 2, 1)))
                            End If
                            .EventInfo(EventID).StartTick = TickStart
                            .EventInfo(EventID).StartTime = GetStartTimeFromStartTick(TickStart)
                            ' EndTime adds the event's own delta ticks, converted through the
                            ' tempo map as a span counted from tick 0.
                            .EventInfo(EventID).EndTime = .EventInfo(EventID).StartTime + GetStartTimeFromStartTick(.EventInfo(EventID).deltaTime)
                            .playEventID += CUShort(1)
                        Else
                            Exit For
                        End If
                    Next
                End With
            Next
            ' Bars are cut only while the signature's numerator and denominator and the tempo are
            ' all non-zero.
            If TimeSignature.Time1 > 0 And TimeSignature.Time2 > 0 And Tempo > 0 Then
                ' The first pass through here opens bar 0 at the current tick with the held
                ' signature, tempo and key.
                If Not BarLineStarted Then
                    ReDim _MIDIInfo.BarLine(0)
                    With _MIDIInfo.BarLine(0)
                        .BarLineID = BarLineIDTemp
                        .StartTick = TickStart
                        .StartTime = GetStartTimeFromStartTick(TickStart)
                        .Tempo = Tempo
                        .Time1 = TimeSignature.Time1
                        .Time2 = TimeSignature.Time2
                        .KeySignature = KeySignature
                        .ChordInBar = New stucChordInBar() {}
                    End With
                    BarLineIDTemp += 1
                    BarLineStarted = True
                Else
                    With _MIDIInfo.BarLine(_MIDIInfo.BarLine.Length - 1)
                        Dim intTime1 As Integer
                        Dim intTime2 As Integer
                        Dim jinruqi As Boolean = False
                        ' A bar lasts Division / (Time2 / 4) × Time1 ticks. With Division 480, 3/4
                        ' gives 480 / 1 × 3 = 1440 and 6/8 gives 480 / 2 × 6 = 1440. The open
                        ' bar's own signature governs if its length has already elapsed.
                        If BarLineStartTick + _MIDIInfo.Division / (.Time2 / 4) * .Time1 <= TickStart Then
                            intTime1 = .Time1
                            intTime2 = .Time2
                        ElseIf BarLineStartTick + _MIDIInfo.Division / (TimeSignature.Time2 / 4) * TimeSignature.Time1 <= TickStart Then
                            intTime1 = TimeSignature.Time1
                            intTime2 = TimeSignature.Time2
                            jinruqi = True
                        ElseIf _MIDIInfo.Division / (.Time2 / 4) * .Time1 <= _MIDIInfo.Division / (TimeSignature.Time2 / 4) * TimeSignature.Time1 Then
                            intTime1 = .Time1
                            intTime2 = .Time2
                        Else
                            intTime1 = TimeSignature.Time1
                            intTime2 = TimeSignature.Time2
                        End If
                        ' A new bar starts once the chosen length has elapsed since the open bar's
                        ' start tick.
                        If BarLineStartTick + _MIDIInfo.Division / (intTime2 / 4) * intTime1 <= TickStart Then
                            ReDim Preserve _MIDIInfo.BarLine(_MIDIInfo.BarLine.Length)
                            With _MIDIInfo.BarLine(_MIDIInfo.BarLine.Length - 1)
                                .BarLineID = BarLineIDTemp
                                .StartTick = TickStart
                                .StartTime = GetStartTimeFromStartTick(TickStart)
                                .Tempo = Tempo
                                .KeySignature = KeySignature
                                .ChordInBar = New stucChordInBar() {}
                                ' The new bar takes the held signature whenever it differs from
                                ' the previous bar's, so a signature change takes effect at the
                                ' first bar boundary after it.
                                If _MIDIInfo.BarLine(_MIDIInfo.BarLine.Length - 2).Time1 <> TimeSignature.Time1 Or _MIDIInfo.BarLine(_MIDIInfo.BarLine.Length - 2).Time2 <> TimeSignature.Time2 Then
                                    .Time1 = TimeSignature.Time1
                                    .Time2 = TimeSignature.Time2
                                Else
                                    .Time1 = _MIDIInfo.BarLine(_MIDIInfo.BarLine.Length - 2).Time1
                                    .Time2 = _MIDIInfo.BarLine(_MIDIInfo.BarLine.Length - 2).Time2
                                End If
                            End With
                            ' When the new signature's shorter length closed the bar, the bar just
                            ' closed is relabelled with that signature too.
                            If jinruqi Then
                                _MIDIInfo.BarLine(_MIDIInfo.BarLine.Length - 2).Time1 = TimeSignature.Time1
                                _MIDIInfo.BarLine(_MIDIInfo.BarLine.Length - 2).Time2 = TimeSignature.Time2
                            End If
                            '更新上一小节的EndTick和EndTime
                            _MIDIInfo.BarLine(_MIDIInfo.BarLine.Length - 2).EndTick = _MIDIInfo.BarLine(_MIDIInfo.BarLine.Length - 1).StartTick
                            _MIDIInfo.BarLine(_MIDIInfo.BarLine.Length - 2).EndTime = _MIDIInfo.BarLine(_MIDIInfo.BarLine.Length - 1).StartTime
                            BarLineIDTemp += 1
                            ' Later length checks count from this tick.
                            BarLineStartTick = TickStart
                        End If
                    End With
                End If
            End If
            ' When every track is used up, the last bar is closed at this tick. Its end time is
            ' forced to at least 1 ms past its start so its length is never zero or negative.
            If NotOver Then
                StartTime = GetStartTimeFromStartTick(TickStart)
                If StartTime <= _MIDIInfo.BarLine(_MIDIInfo.BarLine.Length - 1).StartTime Then StartTime = CInt(_MIDIInfo.BarLine(_MIDIInfo.BarLine.Length - 1).StartTime + 1)
                _MIDIInfo.BarLine(_MIDIInfo.BarLine.Length - 1).EndTime = StartTime
                _MIDIInfo.BarLine(_MIDIInfo.BarLine.Length - 1).EndTick = TickStart
                '到达末尾
                Exit For
            End If
        Next
        '设播放排序变量归0
        Dim sumTime As Integer
        Dim MidiTickLength As Integer
        ' Cursors go back to 0 so later users of playEventID begin at each track's first event.
        ' Song length, in milliseconds and in ticks, is the latest last-event time across tracks.
        For TrackID As Integer = 0 To _MIDIInfo.TrackInfo.Length - 1
            _MIDIInfo.TrackInfo(TrackID).playEventID = 0
            If _MIDIInfo.TrackInfo(TrackID).EventInfo(_MIDIInfo.TrackInfo(TrackID).EventInfo.Length - 1).StartTime > sumTime Then
                sumTime = CInt(_MIDIInfo.TrackInfo(TrackID).EventInfo(_MIDIInfo.TrackInfo(TrackID).EventInfo.Length - 1).StartTime)
            End If
            If _MIDIInfo.TrackInfo(TrackID).EventInfo(_MIDIInfo.TrackInfo(TrackID).EventInfo.Length - 1).StartTick > MidiTickLength Then
                MidiTickLength = _MIDIInfo.TrackInfo(TrackID).EventInfo(_MIDIInfo.TrackInfo(TrackID).EventInfo.Length - 1).StartTick
            End If
        Next
        _MIDIInfo.MidiLength = sumTime
        _MIDIInfo.MidiTickLength = MidiTickLength
    End Sub
    ''' <summary>
    ''' Counts the events of one track whose StartTick lies between the start of bar intBarLineID −
    ''' 1 and the start of bar intBarLineID, with both ends included, so intBarLineID must be at
    ''' least 1. The scan stops at the first event past the end, which relies on events being in
    ''' tick order.
    ''' </summary>
    Private Function GetNoteNumPerBar(ByVal intTrackID As Integer, ByVal intEventID As Integer, ByVal intBarLineID As Integer) As Integer
        Dim i As Integer
        Dim intStartTick As Integer = _MIDIInfo.BarLine(intBarLineID - 1).StartTick
        Dim intEndTick As Integer = _MIDIInfo.BarLine(intBarLineID).StartTick
        With _MIDIInfo.TrackInfo(intTrackID)
            For i = 0 To .EventInfo.Length - 1
                If .EventInfo(i).StartTick >= intStartTick Then
                    If .EventInfo(i).StartTick <= intEndTick Then
                        GetNoteNumPerBar += 1
                    Else
                        Exit For
                    End If
                End If
            Next
        End With
    End Function
    ''' <summary>
    ''' Converts an absolute tick to milliseconds: each tempo segment contributes ticks × (tempo /
    ''' Division) / 1000, rounded per segment. Earlier segments contribute their whole deltaTime and
    ''' the last contributes intTick minus its start. Example: Division 480 at 500000, tick 960 →
    ''' 1000 ms; adding 250000 at tick 960, tick 1440 → 1000 + 250 = 1250 ms.
    ''' </summary>
    Private Function GetStartTimeFromStartTick(ByVal intTick As Integer) As Integer
        ' With no tempo map the result stays 0. Because earlier segments are summed in full, the
        ' result follows the map only when intTick is at or after the last entry's start; during
        ' AnalysisEvent's sweep no entry lies beyond the current tick.
        If Not _MIDIInfo.Tempo Is Nothing Then
            For i As Integer = 0 To _MIDIInfo.Tempo.Length - 1
                If intTick >= _MIDIInfo.Tempo(i).StartTick Then
                    If i < _MIDIInfo.Tempo.Length - 1 Then
                        GetStartTimeFromStartTick = CInt(GetStartTimeFromStartTick + _MIDIInfo.Tempo(i).deltaTime * (_MIDIInfo.Tempo(i).Tempo / _MIDIInfo.Division) / 1000)
                    Else
                        GetStartTimeFromStartTick = CInt(GetStartTimeFromStartTick + (intTick - _MIDIInfo.Tempo(i).StartTick) * (_MIDIInfo.Tempo(i).Tempo / _MIDIInfo.Division) / 1000)
                    End If
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' 分析每个音轨中按下和松开的音符
    ''' </summary>
    Private Sub AnalysisNoteOffAndKeyNote()
        ' For every note-on, finds its release later in the same track and records the release
        ' time, the fingering and a per-pitch count. Damper-pedal presses get their release time
        ' the same way, and the counts then give the track's key note and pitch list.
        Dim k As Integer
        For i As Integer = 0 To _MIDIInfo.TrackInfo.Length - 1 '分析每个音轨
            ' One counter per piano key: note 21 is at index 0 and note 108 at index 87.
            Dim NoteNumber(87) As Integer
            frmProgressBar.myProgress.Maximum = _MIDIInfo.TrackInfo(i).EventInfo.Length - 1
            frmProgressBar.lblCaption.Text = "正在分析音轨 " & CStr(i) & " 中的关键音符"
            With _MIDIInfo.TrackInfo(i)
                For j As Integer = 0 To .EventInfo.Length - 1
                    If j - frmProgressBar.myProgress.Value >= frmProgressBar.myProgress.Maximum / 50 Then
                        frmProgressBar.myProgress.Value = j
                        frmProgressBar.Refresh()
                    End If
                    ' Only three-byte channel messages, six hex characters long, take part; meta,
                    ' text and system-exclusive events are never paired.
                    If .EventInfo(j).MIDIevent.Length = 6 Then ' 一个定位字符串为6个定位符
                        ' A note-on with velocity above 0 starts a note. Its release is the next
                        ' note-off, or note-on with velocity 0, whose characters 2–4 (channel
                        ' digit and note byte) match.
                        If Mid(.EventInfo(j).MIDIevent, 1, 1) = "9" And CInt("&H" & Mid(.EventInfo(j).MIDIevent, 5, 2)) > 0 Then
                            For k = j + 1 To .EventInfo.Length - 1
                                If .EventInfo(k).MIDIevent.Length = 6 Then
                                    If (Mid(.EventInfo(k).MIDIevent, 1, 1) = "8" And Mid(.EventInfo(k).MIDIevent, 2, 3) = Mid(.EventInfo(j).MIDIevent, 2, 3)) Or (Mid(.EventInfo(k).MIDIevent, 1, 1) = "9" And CInt("&H" & Mid(.EventInfo(k).MIDIevent, 5, 2)) = 0 And Mid(.EventInfo(k).MIDIevent, 2, 3) = Mid(.EventInfo(j).MIDIevent, 2, 3)) Then
                                        ' If an earlier event at the same tick, with identical
                                        ' bytes, already ends at this release time, this note is a
                                        ' doubled copy. It gets zero length and is not counted.
                                        If Not DuplicateNote(i, j, .EventInfo(k).StartTime) Then
                                            .EventInfo(j).NoteOffTime = .EventInfo(k).StartTime
                                            .EventInfo(j).Fingers = GetFingers(i, j)
                                            ' Only notes 21–108 enter the pitch counts, while
                                            ' NoteNum counts every paired note.
                                            If .EventInfo(j).Note >= 21 And .EventInfo(j).Note <= 108 Then NoteNumber(.EventInfo(j).Note - 21) += 1
                                            .NoteNum += 1
                                        Else
                                            .EventInfo(j).NoteOffTime = .EventInfo(j).StartTime
                                        End If
                                        If .EventInfo(j).NoteOffTime < .EventInfo(j).StartTime Then
                                            MsgBox("按键抬起时间小于按键按下时间", MsgBoxStyle.Exclamation, "IXRAVEL")
                                        End If
                                        Exit For
                                    End If
                                End If
                            Next
                            ' Reaching the final index after the scan is treated as no release
                            ' found. The user is warned with the note's time in seconds, and the
                            ' note is given a length of 1 ms.
                            If k >= .EventInfo.Length - 1 Then
                                MsgBox("未找到" & Strings.Format(.EventInfo(j).StartTime / 1000, "0.##") & "秒演奏音符的抬起事件", MsgBoxStyle.Exclamation, "IXRAVEL")
                                .EventInfo(j).NoteOffTime = .EventInfo(j).StartTime + 1
                            End If
                        ElseIf Mid(.EventInfo(j).MIDIevent, 1, 1) = "B" And CInt("&H" & Mid(.EventInfo(j).MIDIevent, 3, 2)) = 64 And CInt("&H" & Mid(.EventInfo(j).MIDIevent, 5, 2)) > 0 Then
                            For k = j + 1 To .EventInfo.Length - 1
                                If .EventInfo(k).MIDIevent.Length = 6 Then
                                    If Mid(.EventInfo(k).MIDIevent, 1, 1) = "B" And Mid(.EventInfo(k).MIDIevent, 2, 3) = Mid(.EventInfo(j).MIDIevent, 2, 3) And CInt("&H" & Mid(.EventInfo(k).MIDIevent, 5, 2)) = 0 Then
                                        .EventInfo(j).NoteOffTime = .EventInfo(k).StartTime
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
                ' A sorted, reversed copy puts the highest count at element 0 while the original
                ' keeps its pitch order.
                Dim NoteNumberTemp(87) As Integer
                Array.Copy(NoteNumber, NoteNumberTemp, NoteNumber.Length)
                Array.Sort(NoteNumberTemp)
                Array.Reverse(NoteNumberTemp)
                For j As Integer = 0 To NoteNumber.Length - 1
                    ' The loop runs upward and overwrites, so ties go to the highest pitch. With
                    ' no counted notes the highest count is 0, every slot matches, and keyNote
                    ' ends at 108.
                    If NoteNumber(j) = NoteNumberTemp(0) Then
                        .keyNote = CByte(j + 21)
                    End If
                    ' Each pitch played at least once is listed once, e.g. "60;64;67;".
                    If NoteNumber(j) <> 0 Then .NoteType &= CStr(j + 21) & ";"
                Next
            End With
        Next
        arrayFingers = Nothing
    End Sub
    ''' <summary>
    ''' Looks among earlier events of the same track for one at the same tick, with identical event
    ''' bytes, whose NoteOffTime equals the given release time. Those earlier notes are already
    ''' paired because AnalysisNoteOffAndKeyNote handles events in index order.
    ''' </summary>
    Private Function DuplicateNote(ByVal TrackID As Integer, ByVal EventID As Integer, ByVal NoteOffTime As Single) As Boolean
        For i As Integer = 0 To EventID - 1
            With _MIDIInfo.TrackInfo(TrackID)
                If .EventInfo(i).StartTick = .EventInfo(EventID).StartTick Then
                    If .EventInfo(i).MIDIevent = .EventInfo(EventID).MIDIevent Then
                        If .EventInfo(i).NoteOffTime = NoteOffTime Then
                            '如果抬起指令相同，必定为误典
                            DuplicateNote = True
                            Exit Function
                        End If
                    End If
                End If
            End With
        Next
    End Function
    ''' <summary>
    ''' Scans 4-byte records: the track, the event index as a big-endian 16-bit number, then a code.
    ''' Codes 1–5 give "1"–"5" and codes 6–10 give circled digits, and the first matching record
    ''' wins. No data, no match or any other code gives "0". For example, 02 01 2C 03 means track 2,
    ''' event 300, "3".
    ''' </summary>
    Private Function GetFingers(ByVal intTrackID As Integer, ByVal intEventID As Integer) As Char
        GetFingers = "0"
        If Not arrayFingers Is Nothing Then
            For i As Integer = 0 To arrayFingers.Length - 1 Step 4
                If arrayFingers(i) = intTrackID Then
                    If arrayFingers(i + 1) * 256 + arrayFingers(i + 2) = intEventID Then
                        Select Case arrayFingers(i + 3)
                            Case 1
                                Return ("1")
                            Case 2
                                Return ("2")
                            Case 3
                                Return ("3")
                            Case 4
                                Return ("4")
                            Case 5
                                Return ("5")
                            Case 6
                                Return ("①")
                            Case 7
                                Return ("②")
                            Case 8
                                Return ("③")
                            Case 9
                                Return ("④")
                            Case 10
                                Return ("⑤")
                        End Select
                    End If
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Parses one track chunk into an event array. Starting after the 8-byte chunk header, it
    ''' alternates between reading a delta time and reading one event, storing the event's bytes as
    ''' hex and filling the description and note fields. Meta events also set the track title,
    ''' fingering data and resource ID.
    ''' </summary>
    Private Function AnalysisTrack(ByVal TrackID As Byte, ByVal arrayTrk() As Byte) As stucMIDIEventInfo()
        ' Index of the last event that carried its own channel status byte; running-status data
        ' reuse that event's status and length.
        Dim KeyNum As Integer
        frmProgressBar.myProgress.Maximum = arrayTrk.Length - 1
        frmProgressBar.lblCaption.Text = "正在分析音轨 " & CStr(TrackID) & ""
        ' Starts as a zero-length array rather than Nothing, so growth always goes through the
        ' Length branch.
        Dim NoteDissected(-1) As stucMIDIEventInfo '乐谱控制部分
        Dim isTimeStamp As Boolean = True
        ' The loop index is also advanced inside the body. Each branch leaves i on the last byte
        ' it consumed, and the loop's own step moves to the next byte.
        For i As Integer = 8 To arrayTrk.Length - 1
            If i - frmProgressBar.myProgress.Value >= frmProgressBar.myProgress.Maximum / 50 Then
                frmProgressBar.myProgress.Value = i
                frmProgressBar.Refresh()
            End If
            If isTimeStamp Then
                If NoteDissected Is Nothing Then
                    ReDim Preserve NoteDissected(0)
                Else
                    ReDim Preserve NoteDissected(NoteDissected.Length)
                End If
                Dim VarLengthTemp As stucVarLength = GetVarLength(arrayTrk, i)
                NoteDissected(NoteDissected.Length - 1).deltaTime = VarLengthTemp.Length
                i += VarLengthTemp.LengthOfLength - 1 ' For  循环会自动+1，所以这里只加LengthOfLength-1
                isTimeStamp = False
            Else
                ' Preset for every event. Only channel messages overwrite it, so meta and
                ' system-exclusive events keep 255.
                NoteDissected(NoteDissected.Length - 1).ChannelID = 255
                Select Case arrayTrk(i)
                    Case 128 To 143 '松开音符第二个数据，第三个数据是力度(release velocity)，一般不需要管
                        Dim EndPoint As Integer = i + 2
                        For j As Integer = i To EndPoint
                            ' Each byte becomes two uppercase hex digits, with a leading 0 when
                            ' needed, so later code can read fields by character position.
                            NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                        Next j
                        NoteDissected(NoteDissected.Length - 1).desc = "松开音符"
                        ' The channel is the second hex digit of the status byte, e.g. 93 gives
                        ' channel 3.
                        NoteDissected(NoteDissected.Length - 1).ChannelID = CByte(CInt("&h" & Mid(Hex(arrayTrk(i)), 2, 1)))
                        NoteDissected(NoteDissected.Length - 1).Note = CByte(CInt("&H" & Mid(NoteDissected(NoteDissected.Length - 1).MIDIevent, 3, 2)))
                        NoteDissected(NoteDissected.Length - 1).Velocity = CByte(CInt("&H" & Mid(NoteDissected(NoteDissected.Length - 1).MIDIevent, 5, 2)))
                        KeyNum = NoteDissected.Length - 1
                        i = EndPoint '一共有2B，一个是音符，一个是力度，范围0 ~ 127
                    Case 144 To 159 '按下音符第二个数据，第三个数据是力度
                        Dim EndPoint As Integer = i + 2
                        For j As Integer = i To EndPoint
                            NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                        Next j
                        NoteDissected(NoteDissected.Length - 1).desc = "按下音符"
                        NoteDissected(NoteDissected.Length - 1).ChannelID = CByte("&h" & Mid(Hex(arrayTrk(i)), 2, 1))
                        NoteDissected(NoteDissected.Length - 1).Note = CByte(CInt("&H" & Mid(NoteDissected(NoteDissected.Length - 1).MIDIevent, 3, 2)))
                        NoteDissected(NoteDissected.Length - 1).Velocity = CByte(CInt("&H" & Mid(NoteDissected(NoteDissected.Length - 1).MIDIevent, 5, 2)))
                        NoteDissected(NoteDissected.Length - 1).Fingers = "0"
                        NoteDissected(NoteDissected.Length - 1).TrackID = TrackID
                        ' EventID equals the event's index in this track, which GetFingers
                        ' compares against the fingering records.
                        NoteDissected(NoteDissected.Length - 1).EventID = NoteDissected.Length - 1
                        KeyNum = NoteDissected.Length - 1
                        i = EndPoint
                    Case 160 To 175 '触后音符
                        Dim EndPoint As Integer = i + 2
                        For j As Integer = i To EndPoint ' 在 接下来的2个字节
                            NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                        Next j
                        NoteDissected(NoteDissected.Length - 1).desc = "触后音符"
                        NoteDissected(NoteDissected.Length - 1).ChannelID = CByte("&h" & Mid(Hex(arrayTrk(i)), 2, 1))
                        KeyNum = NoteDissected.Length - 1
                        i = EndPoint
                    Case 176 To 191 'Controllers (0 - 124)
                        Dim EndPoint As Integer = i + 2
                        For j As Integer = i To EndPoint ' 在 接下来的2个字节
                            NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                        Next j
                        NoteDissected(NoteDissected.Length - 1).desc = "控制器"
                        NoteDissected(NoteDissected.Length - 1).ChannelID = CByte("&h" & Mid(Hex(arrayTrk(i)), 2, 1))
                        NoteDissected(NoteDissected.Length - 1).TrackID = TrackID
                        NoteDissected(NoteDissected.Length - 1).EventID = NoteDissected.Length - 1
                        KeyNum = NoteDissected.Length - 1
                        i = EndPoint
                    Case 192 To 207
                        Dim EndPoint As Integer = i + 1
                        For j As Integer = i To EndPoint
                            NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                        Next j
                        NoteDissected(NoteDissected.Length - 1).desc = "改变乐器"
                        NoteDissected(NoteDissected.Length - 1).ChannelID = CByte("&h" & Mid(Hex(arrayTrk(i)), 2, 1))
                        KeyNum = NoteDissected.Length - 1
                        i = EndPoint
                    Case 208 To 223
                        Dim EndPoint As Integer = i + 1
                        For j As Integer = i To EndPoint
                            NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                        Next j
                        NoteDissected(NoteDissected.Length - 1).desc = "触后通道"
                        NoteDissected(NoteDissected.Length - 1).ChannelID = CByte("&h" & Mid(Hex(arrayTrk(i)), 2, 1))
                        KeyNum = NoteDissected.Length - 1
                        i = EndPoint
                    Case 224 To 239 '滑音
                        Dim EndPoint As Integer = i + 2
                        For j As Integer = i To EndPoint
                            NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                        Next j
                        NoteDissected(NoteDissected.Length - 1).desc = "滑音"
                        NoteDissected(NoteDissected.Length - 1).ChannelID = CByte("&h" & Mid(Hex(arrayTrk(i)), 2, 1))
                        KeyNum = NoteDissected.Length - 1
                        i = EndPoint
                    Case 240 'System Exclusive Message
                        ' System-exclusive data is taken up to the first F7 (247) byte after the
                        ' status, and the whole span is stored as one event.
                        Dim k As Integer = i + 1
                        Dim EndPoint As Integer
                        Do While k <= arrayTrk.Length - 1
                            If arrayTrk(k) = 247 Then
                                EndPoint = k
                                Exit Do
                            Else
                                k += 1
                            End If
                        Loop
                        For j As Integer = i To EndPoint
                            NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                        Next j
                        NoteDissected(NoteDissected.Length - 1).desc = "系统码"
                        i = EndPoint
                    Case 255 'Meta信息
                        ' Meta events are FF, a type byte, then usually a variable-length size and
                        ' the data; the type selects the branch below.
                        Dim ThisMIDImessage As Byte = arrayTrk(i + 1)
                        If ThisMIDImessage = &H0 Then '音序
                            Dim EndPoint As Integer = i + 2
                            For j As Integer = i To EndPoint
                                NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                            Next j
                            NoteDissected(NoteDissected.Length - 1).desc = "音轨音序"
                            i = EndPoint '2B
                        ElseIf ThisMIDImessage = &H1 Then  '文本
                            ' The size is a variable-length quantity after the type byte. The data
                            ' runs from StartPoint for Length bytes, and i is left on the last
                            ' data byte.
                            Dim VarLengthTemp As stucVarLength = GetVarLength(arrayTrk, i + 2)
                            Dim StartPoint As Integer = i + 2 + VarLengthTemp.LengthOfLength
                            Dim EndPoint As Integer = StartPoint + VarLengthTemp.Length
                            ' In a track whose name is the fingering-track title, text events hold
                            ' fingering records rather than text. The bytes go to arrayFingers and
                            ' the event is stored under a fixed string. This applies only when the
                            ' track-name event came earlier in the same track.
                            If _MIDIInfo.TrackInfo(TrackID).Title <> "YOPOYA指法" Then
                                For j As Integer = i To EndPoint - 1
                                    NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                                Next j
                                ' A zero-length text gives an empty array here, and so an empty
                                ' description.
                                Dim StringTemp(EndPoint - StartPoint - 1) As Byte
                                For j As Integer = 0 To StringTemp.Length - 1
                                    StringTemp(j) = arrayTrk(StartPoint + j)
                                Next
                                ' Text is decoded with the system's default code page and cut at
                                ' the first NUL.
                                NoteDissected(NoteDissected.Length - 1).desc = CStringToVBString(System.Text.Encoding.Default.GetString(StringTemp))
                            Else
                                NoteDissected(NoteDissected.Length - 1).MIDIevent = "FF0110"
                                NoteDissected(NoteDissected.Length - 1).desc = "YOPOYA指法"
                                ReDim arrayFingers(EndPoint - StartPoint - 1)
                                For j As Integer = i + 2 + VarLengthTemp.LengthOfLength To EndPoint - 1
                                    arrayFingers(j - i - 2 - VarLengthTemp.LengthOfLength) = arrayTrk(j)
                                Next
                            End If
                            i = EndPoint - 1
                        ElseIf ThisMIDImessage = &H2 Then '版权信息
                            Dim VarLengthTemp As stucVarLength = GetVarLength(arrayTrk, i + 2)
                            Dim StartPoint As Integer = i + 2 + VarLengthTemp.LengthOfLength
                            Dim EndPoint As Integer = StartPoint + VarLengthTemp.Length
                            For j As Integer = i To EndPoint - 1
                                NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                            Next j
                            Dim StringTemp(EndPoint - StartPoint - 1) As Byte
                            For j As Integer = 0 To StringTemp.Length - 1
                                StringTemp(j) = arrayTrk(StartPoint + j)
                            Next
                            NoteDissected(NoteDissected.Length - 1).desc = CStringToVBString(System.Text.Encoding.Default.GetString(StringTemp))
                            i = EndPoint - 1
                        ElseIf ThisMIDImessage = &H3 Then '音轨名
                            Dim VarLengthTemp As stucVarLength = GetVarLength(arrayTrk, i + 2)
                            Dim StartPoint As Integer = i + 2 + VarLengthTemp.LengthOfLength
                            Dim EndPoint As Integer = StartPoint + VarLengthTemp.Length
                            For j As Integer = i To EndPoint - 1
                                NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                            Next j
                            Dim StringTemp(EndPoint - StartPoint - 1) As Byte
                            For j As Integer = 0 To StringTemp.Length - 1
                                StringTemp(j) = arrayTrk(StartPoint + j)
                            Next
                            ' Track names are decoded with code page 936, unlike the other texts.
                            ' A second or later name event in the same track is appended to Title
                            ' after " - ".
                            NoteDissected(NoteDissected.Length - 1).desc = CStringToVBString(System.Text.Encoding.GetEncoding(936).GetString(StringTemp))
                            i = EndPoint - 1
                            If _MIDIInfo.TrackInfo(TrackID).Title = "" Then
                                _MIDIInfo.TrackInfo(TrackID).Title = NoteDissected(NoteDissected.Length - 1).desc
                            Else
                                _MIDIInfo.TrackInfo(TrackID).Title &= " - " & NoteDissected(NoteDissected.Length - 1).desc
                            End If
                        ElseIf ThisMIDImessage = &H4 Then '乐器名
                            Dim VarLengthTemp As stucVarLength = GetVarLength(arrayTrk, i + 2)
                            Dim StartPoint As Integer = i + 2 + VarLengthTemp.LengthOfLength
                            Dim EndPoint As Integer = StartPoint + VarLengthTemp.Length
                            For j As Integer = i To EndPoint - 1
                                NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                            Next j
                            Dim StringTemp(EndPoint - StartPoint - 1) As Byte
                            For j As Integer = 0 To StringTemp.Length - 1
                                StringTemp(j) = arrayTrk(StartPoint + j)
                            Next
                            ' Instrument, lyric, cue and the type-9 texts get a trailing ";" on
                            ' their description.
                            NoteDissected(NoteDissected.Length - 1).desc = CStringToVBString(System.Text.Encoding.Default.GetString(StringTemp)) & ";"
                            i = EndPoint - 1
                        ElseIf ThisMIDImessage = &H5 Or ThisMIDImessage = &H7 Then '歌词、开始点
                            Dim VarLengthTemp As stucVarLength = GetVarLength(arrayTrk, i + 2)
                            Dim StartPoint As Integer = i + 2 + VarLengthTemp.LengthOfLength
                            Dim EndPoint As Integer = StartPoint + VarLengthTemp.Length
                            For j As Integer = i To EndPoint - 1
                                NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                            Next j
                            Dim StringTemp(EndPoint - StartPoint - 1) As Byte
                            For j As Integer = 0 To StringTemp.Length - 1
                                StringTemp(j) = arrayTrk(StartPoint + j)
                            Next
                            NoteDissected(NoteDissected.Length - 1).desc = CStringToVBString(System.Text.Encoding.Default.GetString(StringTemp)) & ";"
                            i = EndPoint - 1
                        ElseIf ThisMIDImessage = &H6 Then 'maker点
                            Dim VarLengthTemp As stucVarLength = GetVarLength(arrayTrk, i + 2)
                            Dim StartPoint As Integer = i + 2 + VarLengthTemp.LengthOfLength
                            Dim EndPoint As Integer = StartPoint + VarLengthTemp.Length
                            For j As Integer = i To EndPoint - 1
                                NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                            Next j
                            Dim StringTemp(EndPoint - StartPoint - 1) As Byte
                            For j As Integer = 0 To StringTemp.Length - 1
                                StringTemp(j) = arrayTrk(StartPoint + j)
                            Next
                            ' The resource mark is 12 bytes: FF59FF50FF59, the 4-byte ID, FF41.
                            If StringTemp.Length = 12 Then
                                ' When the pattern matches, the four ID bytes at offset 6 are read
                                ' by BitConverter in the machine's byte order.
                                If StringTemp(0) = 255 And StringTemp(1) = 89 And StringTemp(2) = 255 And StringTemp(3) = 80 And StringTemp(4) = 255 And StringTemp(5) = 89 And StringTemp(10) = 255 And StringTemp(11) = 65 Then
                                    _MIDIInfo.MIDIResourceID = BitConverter.ToUInt32(StringTemp, 6)
                                End If
                            End If
                            NoteDissected(NoteDissected.Length - 1).desc = CStringToVBString(System.Text.Encoding.Default.GetString(StringTemp))
                            i = EndPoint - 1
                        ElseIf ThisMIDImessage = &H9 Then '设置速度的歌词
                            Dim VarLengthTemp As stucVarLength = GetVarLength(arrayTrk, i + 2)
                            Dim StartPoint As Integer = i + 2 + VarLengthTemp.LengthOfLength
                            Dim EndPoint As Integer = StartPoint + VarLengthTemp.Length
                            For j As Integer = i To EndPoint - 1
                                NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                            Next j
                            Dim StringTemp(EndPoint - StartPoint - 1) As Byte
                            For j As Integer = 0 To StringTemp.Length - 1
                                StringTemp(j) = arrayTrk(StartPoint + j)
                            Next
                            NoteDissected(NoteDissected.Length - 1).desc = CStringToVBString(System.Text.Encoding.Default.GetString(StringTemp)) & ";"
                            i = EndPoint - 1
                        ElseIf ThisMIDImessage = &H20 Then 'the MIDI event chanel pefix
                            Dim VarLengthTemp As stucVarLength = GetVarLength(arrayTrk, i + 2)
                            Dim StartPoint As Integer = i + 2 + VarLengthTemp.LengthOfLength
                            Dim EndPoint As Integer = StartPoint + VarLengthTemp.Length
                            For j As Integer = i To EndPoint
                                NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                            Next j
                            NoteDissected(NoteDissected.Length - 1).desc = "IMA Channeel Prefix"
                            i = EndPoint - 1
                        ElseIf ThisMIDImessage = &H21 Then 'the MIDI event port (IMA)
                            Dim VarLengthTemp As stucVarLength = GetVarLength(arrayTrk, i + 2)
                            Dim StartPoint As Integer = i + 2 + VarLengthTemp.LengthOfLength
                            Dim EndPoint As Integer = StartPoint + VarLengthTemp.Length
                            For j As Integer = i To EndPoint - 1
                                NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                            Next j
                            NoteDissected(NoteDissected.Length - 1).desc = "CW Rogue Port"
                            i = EndPoint - 1
                        ElseIf ThisMIDImessage = &H2F Then '音轨结束标记
                            '终止，只有3B，没有deltatime
                            Dim EndPoint As Integer = i + 2
                            ' End of track: i jumps to the last byte, which ends the loop, so any
                            ' bytes after this event are ignored.
                            For j As Integer = i To EndPoint
                                NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                            Next j
                            NoteDissected(NoteDissected.Length - 1).desc = "音轨结束"
                            i = arrayTrk.Length - 1
                        ElseIf ThisMIDImessage = &H51 Then '速度改变
                            Dim VarLengthTemp As stucVarLength = GetVarLength(arrayTrk, i + 2)
                            Dim StartPoint As Integer = i + 2 + VarLengthTemp.LengthOfLength
                            Dim EndPoint As Integer = StartPoint + VarLengthTemp.Length
                            For j As Integer = i To EndPoint - 1
                                NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                            Next j
                            NoteDissected(NoteDissected.Length - 1).desc = "速度"
                            i = EndPoint - 1
                        ElseIf ThisMIDImessage = &H54 Then   'SMPTE Offset
                            Dim VarLengthTemp As stucVarLength = GetVarLength(arrayTrk, i + 2)
                            Dim StartPoint As Integer = i + 2 + VarLengthTemp.LengthOfLength
                            Dim EndPoint As Integer = StartPoint + VarLengthTemp.Length
                            For j As Integer = i To EndPoint - 1
                                NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                            Next j
                            NoteDissected(NoteDissected.Length - 1).desc = "SMPTE Offset"
                            i = EndPoint - 1
                        ElseIf ThisMIDImessage = &H58 Then '节拍
                            ' Time and key signatures read their size as the single byte at i + 2
                            ' rather than as a variable-length quantity.
                            Dim StartPoint As Integer = i + 3
                            Dim EndPoint As Integer = StartPoint + arrayTrk(i + 2)
                            For j As Integer = i To EndPoint - 1 '以后为5个，以前为4个
                                NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                            Next j
                            NoteDissected(NoteDissected.Length - 1).desc = "节拍"
                            i = EndPoint - 1
                        ElseIf ThisMIDImessage = &H59 Then '调号
                            Dim StartPoint As Integer = i + 3
                            Dim EndPoint As Integer = StartPoint + arrayTrk(i + 2)
                            For j As Integer = i To EndPoint - 1
                                NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                            Next j
                            NoteDissected(NoteDissected.Length - 1).desc = "调号"
                            i = EndPoint - 1
                        ElseIf ThisMIDImessage = &H7F Then   'Proprietary
                            Dim VarLengthTemp As stucVarLength = GetVarLength(arrayTrk, i + 2)
                            Dim StartPoint As Integer = i + 2 + VarLengthTemp.LengthOfLength
                            Dim EndPoint As Integer = StartPoint + VarLengthTemp.Length
                            For j As Integer = i To EndPoint - 1
                                NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                            Next j
                            NoteDissected(NoteDissected.Length - 1).desc = "Proprietary"
                            i = EndPoint - 1
                        Else
                            '检查什么地方出了问题
                            MsgBox("无法识别的Meta信息", MsgBoxStyle.Exclamation, "IXRAVEL")
                            ' Every meta event carries its length, so the parse goes on after it.
                            Dim VarLengthTemp As stucVarLength = GetVarLength(arrayTrk, i + 2)
                            ' An unknown meta type is skipped by its stated length, so parsing
                            ' resumes at the next delta time.
                            Dim EndPoint As Integer = i + 2 + VarLengthTemp.LengthOfLength + VarLengthTemp.Length
                            For j As Integer = i To EndPoint - 1
                                NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                            Next j
                            i = EndPoint - 1
                        End If
                    Case 0 To 127
                        ' Running status: a data byte sits where a status byte was expected. The
                        ' data length comes from the KeyNum event's string as (length − 2) / 2
                        ' bytes, so "903C40" gives 2 and "C005" gives 1. KeyNum's status is then
                        ' prefixed so the string reads like a full event.
                        Dim EndPoint As Integer = CInt(i + ((NoteDissected(KeyNum).MIDIevent.Length - 2) / 2 - 1))
                        For j As Integer = i To EndPoint
                            NoteDissected(NoteDissected.Length - 1).MIDIevent &= IIf(Len(Hex(arrayTrk(j))) = 1, "0" & Hex(arrayTrk(j)), Hex(arrayTrk(j)))
                        Next j
                        NoteDissected(NoteDissected.Length - 1).MIDIevent = Mid(NoteDissected(KeyNum).MIDIevent, 1, 2) & NoteDissected(NoteDissected.Length - 1).MIDIevent
                        NoteDissected(NoteDissected.Length - 1).desc = NoteDissected(KeyNum).desc
                        NoteDissected(NoteDissected.Length - 1).ChannelID = NoteDissected(KeyNum).ChannelID
                        ' Running-status note events get the same note, velocity, fingering and
                        ' index fields as events with their own status.
                        If NoteDissected(NoteDissected.Length - 1).desc = "按下音符" Or NoteDissected(NoteDissected.Length - 1).desc = "松开音符" Then
                            NoteDissected(NoteDissected.Length - 1).Note = CByte(CInt("&H" & Mid(NoteDissected(NoteDissected.Length - 1).MIDIevent, 3, 2)))
                            NoteDissected(NoteDissected.Length - 1).Velocity = CByte(CInt("&H" & Mid(NoteDissected(NoteDissected.Length - 1).MIDIevent, 5, 2)))
                            NoteDissected(NoteDissected.Length - 1).Fingers = "0"
                            NoteDissected(NoteDissected.Length - 1).TrackID = TrackID
                            NoteDissected(NoteDissected.Length - 1).EventID = NoteDissected.Length - 1
                        End If
                        i = EndPoint
                    Case Else
                        ' Any other status byte (F1–FE except FF) consumes just that one byte
                        ' before the next delta time is read.
                        MsgBox("无法识别的MIDI事件", MsgBoxStyle.Exclamation, "IXRAVEL")
                        '检查什么地方出了问题
                End Select
                ' After any event the next bytes are read as a delta time.
                isTimeStamp = True
            End If
        Next
        Return (NoteDissected)
    End Function
    ''' <summary>
    ''' Decodes a variable-length quantity, where each byte gives 7 bits and the high bit is set on
    ''' every byte but the last. Bytes 81 48 give 1 × 128 + 72 = 200 with LengthOfLength 2; a single
    ''' 40 gives 64 with LengthOfLength 1.
    ''' </summary>
    Private Function GetVarLength(ByVal arraySource() As Byte, ByVal intLengthStart As Integer) As stucVarLength
        Dim VarLength As Integer
        Dim VarByteLength1 As Integer = VarByteLength(arraySource, intLengthStart)
        Dim VarByteLength2 As Integer = intLengthStart + VarByteLength1 - 1
        For j As Integer = intLengthStart To VarByteLength2
            VarLength = VarLength + 128 ^ (VarByteLength2 - j) * IIf(arraySource(j) >= 128, arraySource(j) - 128, arraySource(j))
        Next
        GetVarLength.LengthOfLength = CUShort(VarByteLength1) '使用的字节个数
        GetVarLength.Length = VarLength
    End Function
    ''' <summary>
    ''' Counts the bytes up to and including the first byte below 128; the result stays 0 if the
    ''' array ends first.
    ''' </summary>
    Private Function VarByteLength(ByVal arrayTemp() As Byte, ByVal intStart As Integer) As Integer
        For i As Integer = intStart To arrayTemp.Length - 1
            If arrayTemp(i) < 128 Then
                VarByteLength = i - intStart + 1
                Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' Every decoded meta text passes through here, so descriptions and track titles end at the
    ''' first NUL byte.
    ''' </summary>
    Private Function CStringToVBString(ByRef psCString As String) As String
        ' Convert a string terminated by a Chr$(0) to the same string
        ' without the Chr$(0)
        Dim iPosZero As Short


        ' Get position of first chr$(0) in string:
        iPosZero = CShort(InStr(psCString, Chr(0)))


        If iPosZero > 0 Then
            ' If there is a Chr$(0) remove it and everything after it.
            CStringToVBString = Left(psCString, iPosZero - 1)
        Else
            ' Otherwise return source string.
            CStringToVBString = psCString
        End If
    End Function
End Class
