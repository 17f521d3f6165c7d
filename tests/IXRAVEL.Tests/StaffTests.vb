Imports System.Reflection
Imports System.Windows.Forms
Imports IXRAVEL.SheetMusic

''' <summary>
''' 五线谱 (J5, J8, J15)：打开文件时 frmMain.CreatStaffInfo 经 IXRAVEL.SheetMusic 建出五线谱，
''' 各小节的纹理和和弦位置写入 clsMIDIFileInfo 的 BarLine；音轨菜单的“显示五线谱”去掉一个通道的音符。
''' 然后是排版的规则：音高到线间、小节与 BarLine 一致、调号、两行谱表、不是 MIDI 的文件。
''' </summary>
Public Class StaffTests

    ' 两个音轨（右手通道0，左手通道1），4/4，三小节（0、1920、3840 起）
    Private Shared ReadOnly RightHand()() As Integer = {({0, 72}), ({480, 76}), ({960, 79}), ({1440, 55, 67}), ({1920, 72, 76, 79}), ({2880, 77}), ({3840, 72})}
    ''' <summary>
    ''' Each row is {tick, pitch...}. RightHand has seven chords and LeftHand has five. Ticks run
    ''' 480 per beat, as the 500 ms steps checked below show. The {1440, 55, 67} chord puts G3,
    ''' which is below middle C, into the right hand.
    ''' </summary>
    Private Shared ReadOnly LeftHand()() As Integer = {({0, 48}), ({960, 43}), ({1920, 41}), ({2880, 53}), ({3840, 36, 48})}

    <Fact>
    Public Sub OpeningTwoTracksBuildsBothStavesInEveryBar()
        Dim song As String = TwoTracks()
        ' 刚分析完、五线谱还没建时，演奏窗体显示小节已会读各小节的和弦列表：须是空的，不是 Nothing
        Dim fresh As New clsMIDIFileInfo
        ' Assigning MIDIFile on its own analyses the file into BarLine. At that point every
        ' ChordInBar must already be an empty array, because Assert.Empty fails on Nothing.
        fresh.MIDIFile = song
        Assert.All(fresh.MidiInfo.BarLine, Sub(b) Assert.Empty(b.ChordInBar))

        Open(song)

        Dim bars() As clsMIDIFileInfo.stucBarLineInfo = IXRAVELMidiInfo.MidiInfo.BarLine
        ' Bar 0 holds right-hand chords at 0, 480, 960 and 1440 plus left-hand chords at 0 and
        ' 960, giving 6. Bar 1 holds 1920 and 2880 from each hand, giving 4. Bar 2 holds one chord
        ' from each hand, giving 2.
        Assert.Equal({6, 4, 2}, bars.Select(Function(b) b.ChordInBar.Length))
        ' 和弦的时间（毫秒，120拍/分）按时间排好，两行的和弦都在
        Assert.Equal({0.0F, 0.0F, 500.0F, 1000.0F, 1000.0F, 1500.0F}, bars(0).ChordInBar.Select(Function(c) c.StartTime))
        ' Every bar needs both staff textures. PositionInStaff.X must strictly increase, so the
        ' bars are laid out left to right.
        For i As Integer = 0 To bars.Length - 1
            Assert.NotNull(bars(i).AboveStaffTexture)
            Assert.NotNull(bars(i).BelowStaffTexture)
            If i > 0 Then Assert.True(bars(i).PositionInStaff.X > bars(i - 1).PositionInStaff.X)
        Next
        Assert.NotNull(_texttureStaffBackImage)
    End Sub

    <Fact>
    Public Sub ChannelStaffOffRemovesItsNotesButKeepsTheBars()
        Open(TwoTracks())
        ' 音轨菜单“音轨2 > 通道2 > 显示五线谱”的 Tag 是音轨号和通道号（十六进制各一位）
        Dim item As New ToolStripMenuItem("显示五线谱") With {.Tag = "21", .Checked = False}
        OnMain(Sub() CallMain("ShowChannelStaff", item, EventArgs.Empty))

        Dim bars() As clsMIDIFileInfo.stucBarLineInfo = IXRAVELMidiInfo.MidiInfo.BarLine
        ' Only right-hand chords remain: 4, 2 and 1 per bar instead of 6, 4 and 2. The bars
        ' themselves and their lower-staff textures stay.
        Assert.Equal({4, 2, 1}, bars.Select(Function(b) b.ChordInBar.Length))
        Assert.All(bars, Sub(b) Assert.NotNull(b.BelowStaffTexture))
    End Sub

    <Fact>
    Public Sub PitchesSitOnTheirLinesAndSpaces()
        ' 位置：第五线下的半线距数，0 为第五线，8 为第一线，10 为下加一线
        Dim sheet As SheetMusic.SheetMusic = Build(Song(0, {0, 77}, {480, 64}, {960, 60}, {1440, 81}, {1920, 57}, {2400, 43}, {2880, 40}, {3360, 59}))
        ' On the treble staff, F5 (77) on the top line is 0, E4 (64) on the bottom line is 8, C4
        ' (60) on the ledger line below is 10, and A5 (81) on the ledger line above is -2. Notes
        ' below 60 go to the lower staff.
        Assert.Equal({0, 8, 10, -2}, Positions(sheet.staffs(0)).Select(Function(p) p(0)))
        ' On the bass staff, A3 (57) on the top line is 0, G2 (43) on the bottom line is 8, E2
        ' (40) on the ledger line below is 10, and B3 (59) in the space above is -1.
        Assert.Equal({0, 8, 10, -1}, Positions(sheet.staffs(1)).Select(Function(p) p(0)))
    End Sub

    <Fact>
    Public Sub BarSymbolsMeetTheBarLinesAcrossAMeterChange()
        ' 3/4 两小节后换 4/4，最后一小节不满
        Dim events As List(Of Integer()) = Meta(0, 3).Concat(Notes(0, {0, 60}, {480, 64}, {960, 67}, {1440, 65}, {2880, 64}, {3360, 62}, {4800, 48, 72}, {5280, 67})).ToList()
        ' Under 3/4, bars are 1440 ticks long, so the second bar ends at 2880. This appended meta
        ' event switches to four quarter beats there; the denominator byte 2 stands for 2^2 = 4.
        events.Add({2880, &HFF, &H58, 4, 4, 2, 24, 8})
        Dim path As String = WriteMidi(events)
        Dim sheet As SheetMusic.SheetMusic = Build(path)
        Dim info As New clsMIDIFileInfo
        info.MIDIFile = path
        Dim bars() As clsMIDIFileInfo.stucBarLineInfo = info.MidiInfo.BarLine
        ' Bars start at 0 and 1440 (3/4), then 2880 (the first 4/4 bar, 1920 ticks long), then
        ' 4800. The last bar holds only the chords at 4800 and 5280.
        Assert.Equal({0, 1440, 2880, 4800}, bars.Select(Function(b) b.StartTick))

        ' barX maps each BarID to its x offset in the first staff that contains it. Every later
        ' staff must match that offset.
        Dim barX As New Dictionary(Of Integer, Integer)
        For Each staff As Staff In sheet.staffs
            Dim ids As New List(Of Integer)
            ' x is the summed Width of all preceding symbols, which is the left edge of the
            ' current symbol within the staff.
            Dim x As Integer = 0
            For Each sym As MusicSymbol In staff.symbols
                Dim bar As BarSymbol = TryCast(sym, BarSymbol)
                If bar IsNot Nothing Then
                    ids.Add(bar.BarID)
                    ' A bar symbol with BarID k closes bars(k-1), so its StartTime equals that
                    ' bar's EndTick. BarID 0 is the opening line.
                    If bar.BarID > 0 Then Assert.Equal(bars(bar.BarID - 1).EndTick, bar.StartTime)
                    ' 各行同一小节线的 x 相同，DrawStaff 切出的各行小节才对得上
                    If barX.ContainsKey(bar.BarID) Then Assert.Equal(barX(bar.BarID), x) Else barX(bar.BarID) = x
                Else
                    ' 和弦在下一条小节线结束的 BarLine 之内
                    Dim bar0 As clsMIDIFileInfo.stucBarLineInfo = bars(ids.Last())
                    ' ids.Last() throws unless a bar symbol comes before the first non-bar symbol.
                    ' As an example, the chord at 5280 follows BarID 3 and must lie between 4800
                    ' and EndTick - 1.
                    Assert.InRange(sym.StartTime, bar0.StartTick, bar0.EndTick - 1)
                End If
                x += sym.Width
            Next
            ' Four bars give five bar symbols per staff, with BarIDs 0 through 4 in order and none
            ' skipped or repeated.
            Assert.Equal(Enumerable.Range(0, bars.Length + 1), ids)
        Next
    End Sub

    <Fact>
    Public Sub KeySignatureAccidentalsAndAccidentalsWithinABar()
        ' 降B大调：调号降号在 B、E；升号 D 大调：F、C。低音谱表低两个八度（同样的位置上移两个半线距）
        For Each k In {New With {.Key = -2, .Upper = {4, 1}, .Lower = {6, 3}}, New With {.Key = 2, .Upper = {0, 3}, .Lower = {2, 5}}}
            ' A single chord of D5 (74) and D3 (50) puts notes on both staves, so the two-staff
            ' split draws both key signatures.
            Dim sheet As SheetMusic.SheetMusic = Build(Song(k.Key, {0, 74}, {0, 50}))
            Assert.Equal(k.Upper, sheet.staffs(0).keys.Select(Function(a) Field(Of Integer)(a, "Position")))
            Assert.Equal(k.Lower, sheet.staffs(1).keys.Select(Function(a) Field(Of Integer)(a, "Position")))
            ' Accid is -1 for each flat and 1 for each sharp, the same as Math.Sign of the key.
            Assert.All(sheet.staffs(0).keys, Sub(a) Assert.Equal(Math.Sign(k.Key), Field(Of Integer)(a, "Accid")))
        Next

        ' 降B大调中：Bb 不写记号；B 写还原号，同小节再出现不写；Gb 写降号；下一小节 B 又写还原号；Eb 不写
        Dim flat As SheetMusic.SheetMusic = Build(Song(-2, {0, 70}, {480, 71}, {960, 71}, {1440, 66}, {1920, 71}, {2400, 63}))
        ' Each chord becomes the comma-joined Accid values of its AccidSymbols. An empty string
        ' means nothing is drawn, 0 means a natural and -1 means a flat.
        Dim accids = flat.staffs(0).symbols.OfType(Of ChordSymbol).Select(Function(c) String.Join(",", Field(Of List(Of AccidSymbol))(c, "Accids").Select(Function(a) Field(Of Integer)(a, "Accid"))))
        Assert.Equal({"", "0", "", "-1", "0", ""}, accids)
        ' Gb (66) is written on G at position 6 with a flat, not as F sharp. Eb4 (63) sits on the
        ' bottom line at 8.
        Assert.Equal({4, 4, 4, 6, 4, 8}, Positions(flat.staffs(0)).Select(Function(p) p(0)))
    End Sub

    <Fact>
    Public Sub TwoStaffsSplitAtMiddleCOrKeepOneStaffPerTrack()
        ' 一个音轨：合成两行，中音C及以上在上行 (tracknum 0)，以下在下行
        Dim one As SheetMusic.SheetMusic = Build(Song(0, {0, 72}, {480, 55}, {960, 48, 64}))
        Assert.Equal({0, 1}, one.staffs.Select(Function(s) s.tracknum))
        ' On treble, C5 is 3 and E4 is 8. On bass, G3 is 1 and C3 is 5. Single() confirms one note
        ' per chord.
        Assert.Equal({3, 8}, Positions(one.staffs(0)).Select(Function(p) p.Single()))
        Assert.Equal({1, 5}, Positions(one.staffs(1)).Select(Function(p) p.Single()))
        ' Treble is read from the clef symbol's field: true for the upper staff and false for the
        ' lower.
        Assert.True(Field(Of Boolean)(one.staffs(0).clefsym, "Treble"))
        Assert.False(Field(Of Boolean)(one.staffs(1).clefsym, "Treble"))

        ' 不合成（frmMain 对两个有音符的音轨这样设）：每个音轨一行，右手的 G3 也留在上行
        Dim two As SheetMusic.SheetMusic = Build(TwoTracks(), False)
        Assert.Equal({0, 1}, two.staffs.Select(Function(s) s.tracknum))
        ' The seven and five chord symbols match RightHand's seven and LeftHand's five entries, so
        ' no note moves between staves.
        Assert.Equal({7, 5}, two.staffs.Select(Function(s) s.symbols.OfType(Of ChordSymbol).Count()))
        ' G3 (55) stays on the treble staff at position 13, five half-spaces below the bottom
        ' line.
        Assert.Contains(13, Positions(two.staffs(0)).Select(Function(p) p(0)))
    End Sub

    <Fact>
    Public Sub FileThatIsNotMidiThrowsMidiFileException()
        Dim path As String = IO.Path.GetTempFileName()
        ' Four lines of text make a file with no MIDI header, which the MidiFile constructor must
        ' reject with MidiFileException.
        File.WriteAllText(path, String.Concat(Enumerable.Repeat("this is not a midi file" & vbLf, 4)))
        Assert.Throws(Of MidiFileException)(Function() New MidiFile(path))
    End Sub

#Region "帮助"

    Private Shared Function CallMain(ByVal name As String, ByVal ParamArray args() As Object) As Object
        ' Calls a non-public instance method of _frmMain by reflection. An unknown name makes
        ' GetMethod return Nothing, so the call fails with NullReferenceException. Exceptions
        ' thrown inside the method arrive wrapped in TargetInvocationException.
        Return GetType(frmMain).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(_frmMain, args)
    End Function

    Private Shared Function Field(Of T)(ByVal o As Object, ByVal name As String) As T
        ' Reads a public or non-public instance field by its exact name and casts it to T.
        ' Properties are not found, and a missing field makes GetField return Nothing.
        Return CType(o.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(o), T)
    End Function

    ''' <summary>主窗口已在自己的界面线程上运行时（PlayerTests 启动过）在那里执行，否则就地执行</summary>
    Private Shared Sub OnMain(ByVal action As Action)
        ' Invoke runs the action synchronously on the window's UI thread, so callers can read its
        ' results right afterwards.
        If bolApplicationBootComplete AndAlso _frmMain.Visible Then _frmMain.Invoke(action) Else action()
    End Sub

    ''' <summary>同 frmMain.OpenMIDI 的这一段：clsMIDIFileInfo 分析文件，然后 CreatStaffInfo 建五线谱（主窗口在运行时就调 OpenMIDI）</summary>
    Private Shared Sub Open(ByVal path As String)
        ' Either path leaves IXRAVELMidiInfo analysed and the staves built. MIDIFile is set before
        ' CreatStaffInfo, so BarLine exists when the staff data is written into it.
        OnMain(Sub()
                   If bolApplicationBootComplete AndAlso _frmMain.Visible Then
                       _frmMain.OpenMIDI(path)
                   Else
                       IXRAVELMidiInfo.MIDIFile = path
                       CallMain("CreatStaffInfo", IXRAVELMidiInfo.MIDIFile)
                   End If
               End Sub)
    End Sub

    ''' <summary>同 frmSheetMusicTest：MidiFile 自己分析文件（不动程序里打开的文件），全部音轨，调用者定 two_staffs</summary>
    Private Shared Function Build(ByVal path As String, Optional ByVal twoStaffs As Boolean = True) As SheetMusic.SheetMusic
        Dim file As New MidiFile(path)
        ' Every track is selected, two_staffs comes from the caller, and time is the file's own,
        ' so the layout follows the file's tempo and meter.
        Dim options As New SheetMusicOptions With {.tracks = Enumerable.Repeat(True, file.Tracks.Count).ToArray(), .two_staffs = twoStaffs, .time = file.Time}
        Return New SheetMusic.SheetMusic(file, options)
    End Function

    ''' <summary>每个和弦各音在第五线下的半线距数，从低到高</summary>
    Private Shared Function Positions(ByVal staff As Staff) As List(Of Integer())
        ' For each chord symbol, TopStep minus each entry of Steps gives the number of half-spaces
        ' below the top line.
        Return staff.symbols.OfType(Of ChordSymbol).Select(Function(c) Field(Of Integer())(c, "Steps").Select(Function(st) Field(Of Integer)(c, "TopStep") - st).ToArray()).ToList()
    End Function

    ''' <summary>一个音轨（通道0）的文件，调号 key</summary>
    Private Shared Function Song(ByVal key As Integer, ByVal ParamArray chords()() As Integer) As String
        ' Meta and note events are concatenated into one list, so the file has a single track with
        ' the meta events first.
        Return WriteMidi(Meta(key).Concat(Notes(0, chords)).ToList())
    End Function

    Private Shared Function TwoTracks() As String
        ' The file has three tracks: the tempo, meter and key events alone, then RightHand on
        ' channel 0, then LeftHand on channel 1.
        Return WriteMidi(Meta(0), Notes(0, RightHand), Notes(1, LeftHand))
    End Function

    ''' <summary>节奏 120拍/分、拍号 num/4、调号 key（负数为降号）</summary>
    Private Shared Function Meta(ByVal key As Integer, Optional ByVal num As Integer = 4) As List(Of Integer())
        ' The tempo bytes 07 A1 20 are 500000 microseconds per quarter, which is 120 beats per
        ' minute. key And &HFF stores a negative key as its two's-complement byte, so -2 becomes
        ' &HFE.
        Return New List(Of Integer()) From {({0, &HFF, &H51, 3, 7, &HA1, &H20}), ({0, &HFF, &H58, 4, num, 2, 24, 8}), ({0, &HFF, &H59, 2, key And &HFF, 0})}
    End Function

    ''' <summary>每项 {tick, 音高...}：同时按下，各长 470 tick</summary>
    Private Shared Function Notes(ByVal channel As Integer, ByVal ParamArray chords()() As Integer) As List(Of Integer())
        Dim events As New List(Of Integer())
        For Each chord As Integer() In chords
            For Each note As Integer In chord.Skip(1)
                ' Note-on uses velocity 80 and the note-off comes 470 ticks later. Each note
                ' therefore ends 10 ticks before the next 480-tick beat, so repeated beats never
                ' overlap on a channel.
                events.Add({chord(0), &H90 Or channel, note, 80})
                events.Add({chord(0) + 470, &H80 Or channel, note, 0})
            Next
        Next
        Return events
    End Function

    ''' <summary>写出 MIDI 文件（经 Player.Smf），每个事件 {tick, 字节...}</summary>
    Private Shared Function WriteMidi(ByVal ParamArray tracks() As List(Of Integer())) As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "ixravel-staff-" & Guid.NewGuid().ToString("N") & ".mid")
        ' Each event becomes "tick HEXBYTES"; for example, {480, &H90, 72, 80} gives "480 904850".
        ' Each track becomes one string array passed to Smf.
        File.WriteAllBytes(path, Smf(tracks.Select(Function(t) t.Select(Function(ev) ev(0) & " " & String.Concat(ev.Skip(1).Select(Function(b) b.ToString("X2")))).ToArray()).ToArray()))
        Return path
    End Function

#End Region
End Class
