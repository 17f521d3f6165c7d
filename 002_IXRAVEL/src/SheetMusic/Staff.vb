Namespace SheetMusic

    ''' <summary>
    ''' 一行五线谱：谱号、调号，以及按时间排列的和弦和小节线（一行到底，不换行）
    ''' </summary>
    Public Class Staff
        Public ytop As Integer '第五线（最上面的线）在本行中的y
        Public Height As Integer '本行的高度
        Public tracknum As Integer '音轨号；两行合谱时上行为0，下行为1
        Public clefsym As ClefSymbol '谱号
        Public keys() As AccidSymbol '调号
        Public symbols As New List(Of MusicSymbol) '和弦和小节线，按时间排序
        Friend Width As Integer '本行的宽度，至少为SheetMusic.PageWidth（由SheetMusic排列宽度时设置）
        Private LineSpace As Integer

        ''' <summary>
        ''' The semitone above C for each letter index, 0 for C up to 6 for B.
        ''' </summary>
        Private Shared ReadOnly NaturalPc() As Integer = {0, 2, 4, 5, 7, 9, 11} 'C D E F G A B
        Private Shared ReadOnly SharpOrder() As Integer = {3, 0, 4, 1, 5, 2, 6} '升号的次序F C G D A E B，降号反过来
        Private Shared ReadOnly SharpSteps() As Integer = {38, 35, 39, 36, 33, 37, 34} '高音谱表上升号的音级
        Private Shared ReadOnly FlatSteps() As Integer = {34, 37, 33, 36, 32, 35, 31} '高音谱表上降号的音级

        ''' <param name="notes">本行的音符，按时间排序</param>
        ''' <param name="treble">True：高音谱号，False：低音谱号</param>
        Friend Sub New(ByVal notes As List(Of MidiNote), ByVal treble As Boolean, ByVal tracknum As Integer, ByVal file As MidiFile, ByVal options As SheetMusicOptions)
            Me.tracknum = tracknum
            LineSpace = If(options.large_note_size, 10, 8)
            Dim topStep As Integer = If(treble, 38, 26) '第五线：F5或A3
            clefsym = New ClefSymbol(treble, LineSpace)

            '调号；低音谱表的位置比高音谱表低两个八度
            Dim key As Integer = Math.Max(-7, Math.Min(7, file.KeySignature))
            Dim keyAlter(6) As Integer '调号中各音名的升降
            ReDim keys(Math.Abs(key) - 1)
            For i As Integer = 0 To Math.Abs(key) - 1
                If key > 0 Then
                    ' Example: key 2 marks F and C as +1. On the treble staff they sit at
                    ' positions 38-38 = 0 and 38-35 = 3.
                    keyAlter(SharpOrder(i)) = 1
                    ' Example: on the bass staff (topStep 26), the first sharp is at 26-38+14 = 2,
                    ' which is F on the fourth line.
                    keys(i) = New AccidSymbol(1, topStep - SharpSteps(i) + If(treble, 0, 14), LineSpace)
                Else
                    ' Flats use SharpOrder in reverse. Example: i = 0 takes SharpOrder(6) = 6,
                    ' which is B.
                    keyAlter(SharpOrder(6 - i)) = -1
                    keys(i) = New AccidSymbol(-1, topStep - FlatSteps(i) + If(treble, 0, 14), LineSpace)
                End If
            Next

            '开头，然后每小节的和弦和结束小节的小节线（BarID为k的结束BarLine(k-1)）
            symbols.Add(New BarSymbol(0, 0, LineSpace))
            Dim bars() As clsMIDIFileInfo.stucBarLineInfo = file.Bars
            Dim n As Integer = 0
            Dim barAlter As New Dictionary(Of Integer, Integer) '本小节中各音级当前的升降
            For k As Integer = 1 To bars.Length
                ' Each bar ends at the next bar's StartTick. The last bar ends at its own EndTick,
                ' and notes from that tick on are not placed.
                Dim barEnd As Integer = If(k < bars.Length, bars(k).StartTick, bars(k - 1).EndTick)
                barAlter.Clear()
                Do While n < notes.Count AndAlso notes(n).StartTime < barEnd
                    Dim startTime As Integer = notes(n).StartTime
                    Dim numbers As New SortedSet(Of Integer)
                    ' Notes with equal start time form one chord. The SortedSet drops duplicate
                    ' pitches and orders them low to high. Clamping to 12 keeps the step
                    ' non-negative.
                    Do While n < notes.Count AndAlso notes(n).StartTime = startTime
                        numbers.Add(Math.Max(12, Math.Min(127, notes(n).Number)))
                        n += 1
                    Loop
                    Dim steps(numbers.Count - 1) As Integer
                    Dim accids As New List(Of AccidSymbol)
                    Dim j As Integer = 0
                    For Each number As Integer In numbers
                        Dim alter As Integer
                        steps(j) = NoteStep(number, key, keyAlter, alter)
                        '和调号或本小节前面的记号不同时才写变音记号
                        Dim current As Integer
                        ' The current accidental for a step comes from an earlier one in the same
                        ' bar, otherwise from the key for that letter (step Mod 7). Example: in C
                        ' major, F#4 (66) gets a sharp; a later F#4 in the same bar gets none; a
                        ' later F4 gets a natural.
                        If Not barAlter.TryGetValue(steps(j), current) Then current = keyAlter(steps(j) Mod 7)
                        If alter <> current Then
                            accids.Add(New AccidSymbol(alter, topStep - steps(j), LineSpace))
                            barAlter(steps(j)) = alter
                        End If
                        j += 1
                    Next
                    ' Accids are in low-to-high order, which ChordSymbol relies on when it lays
                    ' out accidental columns from the top down.
                    symbols.Add(New ChordSymbol(startTime, steps, topStep, accids, LineSpace))
                Loop
                ' The bar line for bar k is placed at barEnd, after any chords that start before
                ' it.
                symbols.Add(New BarSymbol(k, barEnd, LineSpace))
            Next

            '上下留出谱号、符干和加线的位置
            Dim highStep As Integer = topStep + 6
            Dim lowStep As Integer = topStep - 14
            For Each sym As MusicSymbol In symbols
                If TypeOf sym Is ChordSymbol Then
                    highStep = Math.Max(highStep, CType(sym, ChordSymbol).HighStep)
                    lowStep = Math.Min(lowStep, CType(sym, ChordSymbol).LowStep)
                End If
            Next
            ' Example: line space 8 with nothing beyond the default range gives ytop = 6*8\2+2 =
            ' 26 and Height = 26+14*8\2+2 = 84.
            ytop = (highStep - topStep) * LineSpace \ 2 + 2
            Height = ytop + (topStep - lowStep) * LineSpace \ 2 + 2
        End Sub

        ''' <summary>
        ''' 音高换成音级（八度*7+音名，C4=28）。调内音用调号的写法；调外音白键写还原，
        ''' 黑键在升号调中写成升号，在降号调中写成降号
        ''' </summary>
        ''' <param name="alter">返回升降：1升，-1降，0还原</param>
        Private Shared Function NoteStep(ByVal number As Integer, ByVal key As Integer, ByVal keyAlter() As Integer, ByRef alter As Integer) As Integer
            ' Letters altered by the key are tried first. Example: key -1 with pc 10 matches B-1,
            ' so letter 6 and alter -1.
            Dim pc As Integer = number Mod 12
            Dim letter As Integer = -1
            For l As Integer = 0 To 6
                If (NaturalPc(l) + keyAlter(l) + 12) Mod 12 = pc Then
                    letter = l
                    alter = keyAlter(l)
                End If
            Next
            ' A pitch outside the key is a natural if it is a white key. A black key becomes a
            ' sharp for key ≥ 0 and a flat otherwise. Example: key 0 with pc 10 gives alter 1 and
            ' letter A.
            If letter < 0 Then
                alter = 0
                If Array.IndexOf(NaturalPc, pc) < 0 Then alter = If(key >= 0, 1, -1)
                letter = Array.IndexOf(NaturalPc, pc - alter)
            End If
            ' Alter is subtracted before taking the octave, so an altered letter stays in its
            ' written octave. Example: Cb with number 71 gives (72)\12 = 6, so step 35 (C5), not a
            ' step in octave 4.
            Return ((number - alter) \ 12 - 1) * 7 + letter
        End Function

        ''' <summary>
        ''' 画五条线
        ''' </summary>
        Public Sub DrawHorizLines(ByVal g As Graphics)
            Dim pen As New Pen(Color.Black, 1)
            For i As Integer = 0 To 4
                ' The lines span Width, which AlignSymbols sets to at least PageWidth.
                g.DrawLine(pen, 0, ytop + i * LineSpace, Width - 1, ytop + i * LineSpace)
            Next
        End Sub

        ''' <summary>
        ''' 画两端的竖线
        ''' </summary>
        Public Sub DrawEndLines(ByVal g As Graphics)
            Dim pen As New Pen(Color.Black, 1)
            ' The end lines sit at x = 0 and Width - 1, so both stay inside the staff width.
            g.DrawLine(pen, 0, ytop, 0, ytop + 4 * LineSpace)
            g.DrawLine(pen, Width - 1, ytop, Width - 1, ytop + 4 * LineSpace)
        End Sub
    End Class

End Namespace
