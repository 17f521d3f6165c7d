Namespace SheetMusic

    ''' <summary>
    ''' 五线谱控件：每行一个谱表，从左到右一行画完，不换行
    ''' </summary>
    Public Class SheetMusic
        Inherits Control

        ''' <summary>
        ''' PageWidth is Shared, so one value applies to every SheetMusic instance.
        ''' </summary>
        Public Shared PageWidth As Integer = 800 '页面宽度，每行至少这么宽
        ''' <summary>
        ''' SheetMusicHeight is Shared and is overwritten by each newly constructed control.
        ''' </summary>
        Public Shared SheetMusicHeight As Integer '全部谱表的高度
        Public staffs As New List(Of Staff)
        Private zoom As Single = 1.0F

        Public Sub New(ByVal file As MidiFile, ByVal options As SheetMusicOptions)
            BackColor = Color.White
            DoubleBuffered = True

            Dim selected As New List(Of MidiTrack)
            For i As Integer = 0 To file.Tracks.Count - 1
                ' options.tracks is indexed by position in file.Tracks. It needs at least
                ' file.Tracks.Count entries.
                If options.tracks(i) Then selected.Add(file.Tracks(i))
            Next

            ' When nothing is selected, this still builds two staffs holding only the clef, key
            ' signature and bar lines.
            If options.two_staffs OrElse selected.Count = 0 Then
                '合成两行：中音C及以上在高音谱表（tracknum 0），以下在低音谱表（tracknum 1）
                Dim upper As New List(Of MidiNote)
                Dim lower As New List(Of MidiNote)
                For Each track As MidiTrack In selected
                    For Each note As MidiNote In ShiftNotes(track, options)
                        ' The split uses pitch after shiftkey. Example: 59 goes to the bass staff
                        ' and 60 to the treble staff.
                        If note.Number >= 60 Then upper.Add(note) Else lower.Add(note)
                    Next
                Next
                ' Staff groups chords by equal start time, so the merged notes must be sorted by
                ' time. OrderBy is stable, so equal times keep track order.
                staffs.Add(New Staff(upper.OrderBy(Function(note) note.StartTime).ToList(), True, 0, file, options))
                staffs.Add(New Staff(lower.OrderBy(Function(note) note.StartTime).ToList(), False, 1, file, options))
            Else
                '每个音轨一行：平均音高在中音C及以上的用高音谱号，没有音符时第一行用高音谱号
                For Each track As MidiTrack In selected
                    Dim notes As List(Of MidiNote) = ShiftNotes(track, options)
                    ' Example: notes 55 and 67 average 61, giving a treble clef. An empty track
                    ' gets treble only if it is the first staff.
                    Dim treble As Boolean = If(notes.Count > 0, notes.Average(Function(note) note.Number) >= 60, staffs.Count = 0)
                    staffs.Add(New Staff(notes, treble, file.Tracks.IndexOf(track), file, options))
                Next
            End If

            ' The line space matches the one Staff picks. Quarter is kept at 1 or more so the
            ' spacing formula never divides by zero.
            AlignSymbols(If(options.large_note_size, 10, 8), Math.Max(1, options.time.Quarter))
            SheetMusicHeight = 0
            For Each staff As Staff In staffs
                SheetMusicHeight += staff.Height
            Next
            SetZoom(zoom)
        End Sub

        ''' <summary>
        ''' 设置各符号的宽度，使各行同一时间的符号上下对齐（各行的小节宽度因此相同）。
        ''' 间距按时间，一个四分音符4个线距，但至少放得下前一列的符号和后一列左边的变音记号
        ''' </summary>
        Private Sub AlignSymbols(ByVal lineSpace As Integer, ByVal quarter As Integer)
            '列：时间*2，同一时间小节线在前、和弦在后
            Dim columnSet As New SortedSet(Of Long)
            For Each staff As Staff In staffs
                For Each sym As MusicSymbol In staff.symbols
                    ' Columns are the distinct keys across all staffs, so each staff gets the same
                    ' x for the same tick.
                    columnSet.Add(ColumnKey(sym))
                Next
            Next
            Dim columns As List(Of Long) = columnSet.ToList()
            Dim index As New Dictionary(Of Long, Integer)
            For c As Integer = 0 To columns.Count - 1
                index(columns(c)) = c
            Next
            Dim rightSpace(columns.Count - 1) As Integer
            Dim leftSpace(columns.Count - 1) As Integer
            For Each staff As Staff In staffs
                For Each sym As MusicSymbol In staff.symbols
                    Dim c As Integer = index(ColumnKey(sym))
                    ' Each column takes the widest clearance any staff needs at that tick.
                    rightSpace(c) = Math.Max(rightSpace(c), sym.RightSpace)
                    leftSpace(c) = Math.Max(leftSpace(c), sym.LeftSpace)
                Next
            Next
            Dim x(columns.Count - 1) As Integer
            For c As Integer = 1 To columns.Count - 1
                ' Shifting right by 1 undoes the *2 in ColumnKey. A bar line and a chord at the
                ' same tick give 0 ticks, so only the clearance term applies. Example: quarter
                ' 480, line space 8 and 240 ticks give 240*32/480 = 16 px, unless the clearance
                ' sum is larger.
                Dim ticks As Long = (columns(c) >> 1) - (columns(c - 1) >> 1)
                x(c) = x(c - 1) + Math.Max(CInt(ticks * 4 * lineSpace / quarter), rightSpace(c - 1) + leftSpace(c) + lineSpace \ 2)
            Next

            For Each staff As Staff In staffs
                Dim last As Integer = staff.symbols.Count - 1
                For i As Integer = 0 To last - 1
                    ' A staff's next symbol can skip columns used only by other staffs. Its Width
                    ' still spans all of them, keeping later symbols aligned.
                    staff.symbols(i).Width = x(index(ColumnKey(staff.symbols(i + 1)))) - x(index(ColumnKey(staff.symbols(i))))
                Next
                staff.symbols(last).Width = staff.symbols(last).RightSpace + lineSpace
                ' The 8 px offset matches the starting x in OnPaint. Each key accidental takes
                ' lineSpace + 2.
                staff.Width = 8 + staff.clefsym.Width + staff.keys.Length * (lineSpace + 2) + x(index(ColumnKey(staff.symbols(last)))) + staff.symbols(last).Width
                staff.Width = Math.Max(PageWidth, staff.Width)
            Next
        End Sub

        Private Shared Function ColumnKey(ByVal sym As MusicSymbol) As Long
            ' Example: tick 480 gives key 960 for a bar and 961 for a chord, so the bar line sorts
            ' before the chord at the same tick.
            Return CLng(sym.StartTime) * 2 + If(TypeOf sym Is ChordSymbol, 1, 0)
        End Function

        ''' <summary>
        ''' 按shifttime和shiftkey移动音符
        ''' </summary>
        Private Shared Function ShiftNotes(ByVal track As MidiTrack, ByVal options As SheetMusicOptions) As List(Of MidiNote)
            Dim notes As New List(Of MidiNote)
            ' MidiNote is a Structure, so the loop variable is a copy and track.Notes is left
            ' unchanged. Shifted pitches may leave 0–127; Staff clamps them to 12–127.
            For Each note As MidiNote In track.Notes
                note.StartTime += options.shifttime
                note.Number += options.shiftkey
                notes.Add(note)
            Next
            Return notes
        End Function

        ''' <summary>
        ''' 设置缩放比例，控件大小随之改变
        ''' </summary>
        Public Sub SetZoom(ByVal value As Single)
            zoom = value
            Dim w As Integer = 0
            Dim h As Integer = 0
            For Each staff As Staff In staffs
                w = Math.Max(w, staff.Width)
                h += staff.Height
            Next
            ' The control is as wide as its widest staff and as tall as all staffs stacked, both
            ' scaled by zoom.
            Size = New Size(CInt(w * zoom), CInt(h * zoom))
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            ' Scaling comes first, so all later translations and symbol sizes stay in unscaled
            ' pixels.
            g.ScaleTransform(zoom, zoom)
            Dim pen As New Pen(Color.Black, 1)
            Dim y As Integer = 0
            For Each staff As Staff In staffs
                ' Each staff is drawn at the sum of the heights above it, and the translation is
                ' undone after the staff.
                g.TranslateTransform(0, y)
                staff.DrawHorizLines(g)
                staff.DrawEndLines(g)
                Dim all As New List(Of MusicSymbol)
                all.Add(staff.clefsym)
                all.AddRange(staff.keys)
                all.AddRange(staff.symbols)
                ' x starts at 8, the same offset AlignSymbols includes in the staff width. After
                ' the clef and key, the symbols sit at the aligned column positions.
                Dim x As Integer = 8
                For Each sym As MusicSymbol In all
                    g.TranslateTransform(x, 0)
                    sym.Draw(g, pen, staff.ytop)
                    g.TranslateTransform(-x, 0)
                    x += sym.Width
                Next
                g.TranslateTransform(0, -y)
                y += staff.Height
            Next
        End Sub
    End Class

End Namespace
