Namespace SheetMusic

    ''' <summary>
    ''' 文件不是MIDI格式，或者无法分析
    ''' </summary>
    Public Class MidiFileException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>
    ''' 拍号
    ''' </summary>
    Public Class TimeSignature
        Public Numerator As Integer '拍号分子
        Public Denominator As Integer '拍号分母
        Public Quarter As Integer '每个四分音符的Tick数
    End Class

    ''' <summary>
    ''' 一个音符
    ''' </summary>
    Public Structure MidiNote
        Public StartTime As Integer '按下音符的Tick
        Public Number As Integer '音高，中音C=60
    End Structure

    ''' <summary>
    ''' 一个有音符的音轨
    ''' </summary>
    Public Class MidiTrack
        Public Number As Integer 'MIDI文件中的音轨号
        Public Notes As New List(Of MidiNote) '按时间排序
    End Class

    ''' <summary>
    ''' 五线谱用的MIDI文件：音轨、音符、拍号、调号和小节，全部取自clsMIDIFileInfo的分析结果，
    ''' 所以小节和clsMIDIFileInfo的BarLine一致
    ''' </summary>
    Public Class MidiFile
        ''' <summary>
        ''' Only tracks with NoteNum &gt; 0 are listed. List position can therefore differ from
        ''' MidiTrack.Number. SheetMusicOptions.tracks is indexed by list position.
        ''' </summary>
        Public Tracks As New List(Of MidiTrack) '有音符的音轨
        Public Time As TimeSignature '开头的拍号
        Friend KeySignature As Integer '开头的调号，-7~7（负数为降号）
        ''' <summary>
        ''' Bars refers to the analysis array itself. Staff reads StartTick and EndTick from it to
        ''' cut the notes into bars.
        ''' </summary>
        Friend Bars() As clsMIDIFileInfo.stucBarLineInfo '小节

        ''' <summary>
        ''' The shared IXRAVELMidiInfo analysis is reused when it is for the same file name (exact
        ''' string comparison). Otherwise the header is checked first, then a new clsMIDIFileInfo is
        ''' filled. Any exception from that step is rethrown as MidiFileException.
        ''' </summary>
        Public Sub New(ByVal filename As String)
            '正在播放的文件已经分析过，直接使用（包括音轨菜单设置的“显示五线谱”）
            Dim info As clsMIDIFileInfo = IXRAVELMidiInfo
            If info.MidiInfo.MidiFile <> filename Then
                If ReadMIDIFileToArray(filename).arrayMIDIHead Is Nothing Then
                    Throw New MidiFileException(filename & " 不是MIDI格式！")
                End If
                info = New clsMIDIFileInfo
                Try
                    info.MIDIFile = filename
                Catch ex As Exception
                    Throw New MidiFileException(ex.Message)
                End Try
            End If

            Dim mi As clsMIDIFileInfo.stucMIDIInfo = info.MidiInfo
            ' Bars(0) is read below, so an analysis with no bar lines is rejected here.
            If mi.MidiFile = "" OrElse mi.BarLine Is Nothing OrElse mi.BarLine.Length = 0 Then
                Throw New MidiFileException(filename & " 无法分析！")
            End If

            Bars = mi.BarLine
            Time = New TimeSignature
            Time.Numerator = Bars(0).Time1
            Time.Denominator = Bars(0).Time2
            Time.Quarter = mi.Division
            KeySignature = Bars(0).KeySignature
            ' The key is stored as an unsigned byte. Example: 253 becomes -3, three flats.
            If KeySignature > 127 Then KeySignature -= 256

            For i As Integer = 0 To mi.TrackInfo.Length - 1
                If mi.TrackInfo(i).NoteNum > 0 Then
                    Dim track As New MidiTrack
                    track.Number = i
                    ' Only 6-character events starting with "9" and having velocity > 0 become
                    ' notes. Note-offs are skipped because only start times are drawn. Notes keep
                    ' the order of EventInfo.
                    For Each ev As clsMIDIFileInfo.stucMIDIEventInfo In mi.TrackInfo(i).EventInfo
                        '按下音符；“显示五线谱”关闭的通道的音符不进入五线谱
                        If Len(ev.MIDIevent) = 6 AndAlso Mid(ev.MIDIevent, 1, 1) = "9" AndAlso ev.Velocity > 0 AndAlso mi.TrackInfo(i).usedChannel(ev.ChannelID).showStaff Then
                            Dim note As MidiNote
                            note.StartTime = ev.StartTick
                            note.Number = ev.Note
                            track.Notes.Add(note)
                        End If
                    Next
                    Tracks.Add(track)
                End If
            Next
        End Sub
    End Class

End Namespace
