Namespace SheetMusic

    ''' <summary>
    ''' 五线谱的显示选项
    ''' </summary>
    Public Class SheetMusicOptions
        Public tracks() As Boolean '每个音轨是否显示，下标同MidiFile.Tracks
        Public large_note_size As Boolean '大号音符
        Public two_staffs As Boolean 'True：所有音轨合成高音、低音两行；False：每个音轨一行
        Public shifttime As Integer '音符移动的Tick数
        Public shiftkey As Integer '音符移调的半音数
        Public time As TimeSignature '拍号（四分音符的Tick数决定音符间距）
    End Class

End Namespace
