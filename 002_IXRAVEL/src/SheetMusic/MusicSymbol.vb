Namespace SheetMusic

    ''' <summary>
    ''' 五线谱上的符号。Draw从x=0开始画（调用者先平移到符号的位置），ytop是第五线的y；
    ''' 尺寸都是未缩放的像素
    ''' </summary>
    Public MustInherit Class MusicSymbol
        ''' <summary>
        ''' SheetMusic.ColumnKey uses StartTime so that symbols at the same tick line up across all
        ''' staffs.
        ''' </summary>
        Public StartTime As Integer '开始的Tick
        ''' <summary>
        ''' Width is the distance to the next symbol, set by SheetMusic.AlignSymbols. OnPaint
        ''' advances x by this amount after each Draw.
        ''' </summary>
        Public Width As Integer '宽度
        Friend LineSpace As Integer '五线谱的线距
        Friend LeftSpace As Integer '画在x=0左边的宽度
        Friend RightSpace As Integer 'x=0右边至少要占的宽度

        ''' <summary>
        ''' Implementations assume the caller has already translated the origin horizontally.
        ''' Vertical position comes only from ytop.
        ''' </summary>
        Public MustOverride Sub Draw(ByVal g As Graphics, ByVal pen As Pen, ByVal ytop As Integer)
    End Class

    ''' <summary>
    ''' 高音谱号或低音谱号
    ''' </summary>
    Public Class ClefSymbol
        Inherits MusicSymbol
        Friend Treble As Boolean

        ''' <summary>
        ''' LeftSpace and RightSpace stay 0 because the clef is placed before the aligned columns.
        ''' Example: line space 8 gives Width 32.
        ''' </summary>
        Friend Sub New(ByVal treble As Boolean, ByVal lineSpace As Integer)
            Me.Treble = treble
            Me.LineSpace = lineSpace
            Width = 4 * lineSpace '两种谱号同宽，各行的符号才能上下对齐
        End Sub

        Public Overrides Sub Draw(ByVal g As Graphics, ByVal pen As Pen, ByVal ytop As Integer)
            ' Every shape coordinate is multiplied by s, so the clef scales with the line space.
            Dim s As Single = LineSpace
            Dim brush As New SolidBrush(pen.Color)
            Dim thick As New Pen(pen.Color, s / 5)
            If Treble Then
                '以第二线(G)为原点，单位为线距：中心的旋涡、向上的圈、穿过五线向下的尾巴
                Dim units() As Single = {0.2F, -0.1F, -0.25F, 0.35F, 0.3F, 0.85F, 1.0F, 0.35F, 0.7F, -0.7F, -0.45F, -0.85F,
                                         -0.9F, 0.2F, -0.2F, 1.15F, 1.0F, 1.1F, 1.3F, 0.2F, 0.8F, -1.0F, 0.0F, -2.0F,
                                         -0.35F, -3.3F, 0.1F, -4.4F, 0.55F, -3.9F, 0.35F, -2.8F, -0.05F, -0.8F,
                                         0.2F, 1.5F, 0.3F, 2.5F, -0.1F, 3.0F, -0.6F, 2.7F}
                ' The units are read as x,y pairs, giving units.Length \ 2 points. The origin is x
                ' = 1.4s, y = ytop + 3s, which is the second line from the bottom.
                Dim points((units.Length \ 2) - 1) As PointF
                For i As Integer = 0 To points.Length - 1
                    points(i) = New PointF(1.4F * s + units(2 * i) * s, ytop + 3 * s + units(2 * i + 1) * s)
                Next
                ' A tension of 0.5 draws one smooth cardinal spline through all the points.
                g.DrawCurve(thick, points, 0.5F)
                g.FillEllipse(brush, 1.4F * s - 0.9F * s, ytop + 3 * s + 2.35F * s, 0.6F * s, 0.6F * s)
            Else
                '以第四线(F)为原点：左边的圆点、向右下弯的弧线和右边的两个点
                Dim units() As Single = {0.35F, 0.0F, 0.6F, -0.75F, 1.4F, -1.0F, 2.2F, -0.5F, 2.4F, 0.4F, 2.0F, 1.4F, 1.2F, 2.2F, 0.1F, 2.9F}
                ' The origin here is ytop + s, the fourth line, which the bass clef wraps around.
                Dim points((units.Length \ 2) - 1) As PointF
                For i As Integer = 0 To points.Length - 1
                    points(i) = New PointF(0.3F * s + units(2 * i) * s, ytop + s + units(2 * i + 1) * s)
                Next
                g.DrawCurve(New Pen(pen.Color, s / 4), points, 0.5F)
                g.FillEllipse(brush, 0.3F * s, ytop + s - 0.45F * s, 0.9F * s, 0.9F * s)
                ' The top of this dot is at ytop + 0.3s and it is 0.4s tall, so it centres in the
                ' space above the fourth line. The next dot centres in the space below.
                g.FillEllipse(brush, 3.0F * s, ytop + s - 0.7F * s, 0.4F * s, 0.4F * s)
                g.FillEllipse(brush, 3.0F * s, ytop + s + 0.3F * s, 0.4F * s, 0.4F * s)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' 升号、降号或还原号（调号和和弦里的变音记号）
    ''' </summary>
    Public Class AccidSymbol
        Inherits MusicSymbol
        Friend Accid As Integer '1：升号，-1：降号，0：还原号
        Friend Position As Integer '在第五线下面的半线距数：0为第五线，8为第一线

        Friend Sub New(ByVal accid As Integer, ByVal position As Integer, ByVal lineSpace As Integer)
            Me.Accid = accid
            Me.Position = position
            Me.LineSpace = lineSpace
            ' Width lineSpace + 2 matches the per-accidental width Staff uses for key signatures
            ' and ChordSymbol uses for accidental columns.
            Width = lineSpace + 2
        End Sub

        Public Overrides Sub Draw(ByVal g As Graphics, ByVal pen As Pen, ByVal ytop As Integer)
            Dim s As Single = LineSpace
            ' Each Position unit is half a line space. Example: Position 8 gives ytop + 4s, the
            ' first line.
            Dim y As Single = ytop + Position * s / 2
            Dim thick As New Pen(pen.Color, s / 4)
            Select Case Accid
                ' A sharp has two offset verticals and two thick bars rising to the right. Accid
                ' values other than 1, -1 and 0 draw nothing.
                Case 1
                    g.DrawLine(pen, 0.35F * s, y - 1.3F * s, 0.35F * s, y + 1.4F * s)
                    g.DrawLine(pen, 0.75F * s, y - 1.4F * s, 0.75F * s, y + 1.3F * s)
                    g.DrawLine(thick, 0.05F * s, y - 0.3F * s, 1.05F * s, y - 0.6F * s)
                    g.DrawLine(thick, 0.05F * s, y + 0.6F * s, 1.05F * s, y + 0.3F * s)
                Case -1
                    g.DrawLine(pen, 0.2F * s, y - 1.8F * s, 0.2F * s, y + 0.5F * s)
                    ' A flat's bowl is a Bezier that starts on the stem and ends at the stem's
                    ' foot.
                    g.DrawBezier(New Pen(pen.Color, s / 5), 0.2F * s, y - 0.1F * s, 0.7F * s, y - 0.7F * s, 1.3F * s, y - 0.2F * s, 0.2F * s, y + 0.5F * s)
                Case 0
                    g.DrawLine(pen, 0.25F * s, y - 1.4F * s, 0.25F * s, y + 0.6F * s)
                    g.DrawLine(pen, 0.8F * s, y - 0.6F * s, 0.8F * s, y + 1.4F * s)
                    g.DrawLine(thick, 0.25F * s, y - 0.2F * s, 0.8F * s, y - 0.45F * s)
                    g.DrawLine(thick, 0.25F * s, y + 0.45F * s, 0.8F * s, y + 0.2F * s)
            End Select
        End Sub
    End Class

    ''' <summary>
    ''' 同时按下的一组音符：符头、加线、符干和变音记号。x=0是符头中心（发音的位置），
    ''' 变音记号画在左边
    ''' </summary>
    Public Class ChordSymbol
        Inherits MusicSymbol
        Private Steps() As Integer '各音符的音级（八度*7+音名，C4=28），从低到高
        Private TopStep As Integer '第五线的音级
        Private HeadX() As Integer '各符头中心的x
        Private HeadWidth As Integer
        Private StemUp As Boolean
        Private Accids As List(Of AccidSymbol)
        Private AccidX() As Integer
        Friend HighStep As Integer '连符干在内的最高处（音级）
        Friend LowStep As Integer '连符干在内的最低处（音级）

        ''' <summary>
        ''' Steps must hold at least one entry, because steps(0) and steps(last) are read. Staff
        ''' always passes at least one.
        ''' </summary>
        Friend Sub New(ByVal startTime As Integer, ByVal steps() As Integer, ByVal topStep As Integer, ByVal accids As List(Of AccidSymbol), ByVal lineSpace As Integer)
            Me.StartTime = startTime
            Me.Steps = steps
            Me.TopStep = topStep
            Me.Accids = accids
            Me.LineSpace = lineSpace
            ' Example: line space 8 gives CInt(10.4) = 10; line space 10 gives 13.
            HeadWidth = CInt(lineSpace * 1.3)
            Dim last As Integer = steps.Length - 1

            '在第三线以下的和弦符干向上
            StemUp = steps(0) + steps(last) < 2 * (topStep - 4)
            ' The sum of the lowest and highest steps is compared with twice the middle line.
            ' Example: treble topStep 38 puts the middle line at 34 (B4). C4 + E4 gives 28 + 30 =
            ' 58 < 68, so the stem goes up.
            If StemUp Then
                ' Seven steps is 3.5 line spaces, the stem length Draw uses. This way Staff
                ' reserves room for the stem.
                HighStep = steps(last) + 7
                LowStep = steps(0) - 1
            Else
                HighStep = steps(last) + 1
                LowStep = steps(0) - 7
            End If

            '相差二度的符头放到符干的另一边
            ReDim HeadX(last)
            If StemUp Then
                For i As Integer = 1 To last
                    ' Walking upward, a head a second above an unshifted head moves right by
                    ' HeadWidth - 1 so the two touch. In a cluster the next head stays put.
                    ' Example: steps 30, 31, 32 with HeadWidth 10 give HeadX 0, 9, 0.
                    If steps(i) - steps(i - 1) = 1 AndAlso HeadX(i - 1) = 0 Then HeadX(i) = HeadWidth - 1
                Next
            Else
                For i As Integer = last - 1 To 0 Step -1
                    ' With the stem down, the mirror case applies: walk downward and shift the
                    ' lower head of each second to the left.
                    If steps(i + 1) - steps(i) = 1 AndAlso HeadX(i + 1) = 0 Then HeadX(i) = -(HeadWidth - 1)
                Next
            End If

            '变音记号从上到下排在符头左边，离上一个太近的排到再左一列
            Dim left As Integer = HeadX.Min() - HeadWidth \ 2 - 1
            Dim columns As New List(Of Integer) '每列最后一个记号的位置
            ReDim AccidX(accids.Count - 1)
            ' Accids are built from low to high, so iterating backwards places the highest
            ' accidental first. Each accidental goes in the first column whose previous entry is
            ' at least 6 half-spaces higher. Example: positions 10 then 13 differ by 3, so 13
            ' moves to column 1.
            For i As Integer = accids.Count - 1 To 0 Step -1
                Dim c As Integer = 0
                Do While c < columns.Count AndAlso accids(i).Position - columns(c) < 6
                    c += 1
                Loop
                If c = columns.Count Then columns.Add(0)
                columns(c) = accids(i).Position
                AccidX(i) = left - (c + 1) * accids(i).Width
            Next
            ' Each column is lineSpace + 2 wide, the same as AccidSymbol.Width, so LeftSpace
            ' covers every column.
            LeftSpace = -left + columns.Count * (lineSpace + 2)
            ' RightSpace reaches the right edge of any head shifted to the right of the stem.
            RightSpace = HeadX.Max() + HeadWidth \ 2 + 1
        End Sub

        Public Overrides Sub Draw(ByVal g As Graphics, ByVal pen As Pen, ByVal ytop As Integer)
            Dim s As Single = LineSpace
            Dim last As Integer = Steps.Length - 1
            Dim brush As New SolidBrush(pen.Color)

            '加线
            Dim x1 As Single = HeadX.Min() - HeadWidth / 2.0F - 3
            ' Ledger lines reach 3 px beyond the outermost heads on each side.
            Dim x2 As Single = HeadX.Max() + HeadWidth / 2.0F + 3
            ' Ledger lines above start one line above the fifth line. Example: treble topStep 38
            ' with C6 (step 42) draws lines at 40 and 42. No lines are drawn if the top note is
            ' lower.
            For st As Integer = TopStep + 2 To Steps(last) Step 2
                g.DrawLine(pen, x1, StepY(st, ytop), x2, StepY(st, ytop))
            Next
            ' The first line is TopStep - 8, so lines below start at TopStep - 10. Example: treble
            ' C4 (step 28) gets a single line at 28.
            For st As Integer = TopStep - 10 To Steps(0) Step -2
                g.DrawLine(pen, x1, StepY(st, ytop), x2, StepY(st, ytop))
            Next

            '符头
            For i As Integer = 0 To last
                Dim state As Drawing2D.GraphicsState = g.Save()
                ' Save and Restore undo the translation and the -20° tilt, so each head is
                ' positioned from the symbol's own origin.
                g.TranslateTransform(HeadX(i), StepY(Steps(i), ytop))
                g.RotateTransform(-20)
                g.FillEllipse(brush, -HeadWidth / 2.0F, -0.42F * s, HeadWidth, 0.84F * s)
                g.Restore(state)
            Next

            '符干
            If StemUp Then
                ' An up stem sits on the right edge of unshifted heads and rises 3.5 line spaces
                ' above the top head. A down stem sits on the left edge and falls 3.5 line spaces
                ' below the bottom head.
                g.DrawLine(pen, HeadWidth / 2.0F - 1, StepY(Steps(0), ytop), HeadWidth / 2.0F - 1, StepY(Steps(last), ytop) - 3.5F * s)
            Else
                g.DrawLine(pen, -HeadWidth / 2.0F + 1, StepY(Steps(last), ytop), -HeadWidth / 2.0F + 1, StepY(Steps(0), ytop) + 3.5F * s)
            End If

            '变音记号
            For i As Integer = 0 To Accids.Count - 1
                ' AccidSymbol.Draw starts at x = 0, so it is shifted into its column and then
                ' shifted back.
                g.TranslateTransform(AccidX(i), 0)
                Accids(i).Draw(g, pen, ytop)
                g.TranslateTransform(-AccidX(i), 0)
            Next
        End Sub

        Private Function StepY(ByVal st As Integer, ByVal ytop As Integer) As Single
            ' One step is half a line space, and TopStep maps to ytop. Example: step 34 with
            ' TopStep 38 gives ytop + 2s, the middle line.
            Return ytop + (TopStep - st) * LineSpace / 2.0F
        End Function
    End Class

    ''' <summary>
    ''' 小节线。BarID从1开始，BarID为k的小节线结束clsMIDIFileInfo的BarLine(k-1)，StartTime是
    ''' BarLine(k)的StartTick；BarID为0的是开头，不画线。线画在MinWidth之内，其余宽度是下一小节
    ''' 开头的空白
    ''' </summary>
    Public Class BarSymbol
        Inherits MusicSymbol
        Public BarID As Integer
        Public MinWidth As Integer

        ''' <summary>
        ''' LeftSpace stays 0 and RightSpace equals MinWidth, so a bar line only needs 2 px before
        ''' the next column.
        ''' </summary>
        Friend Sub New(ByVal barID As Integer, ByVal startTime As Integer, ByVal lineSpace As Integer)
            Me.BarID = barID
            Me.StartTime = startTime
            Me.LineSpace = lineSpace
            MinWidth = 2
            RightSpace = MinWidth
        End Sub

        Public Overrides Sub Draw(ByVal g As Graphics, ByVal pen As Pen, ByVal ytop As Integer)
            ' The line at x = 1 lies inside MinWidth 2 and runs from the fifth line to the first.
            If BarID > 0 Then g.DrawLine(pen, 1, ytop, 1, ytop + 4 * LineSpace)
        End Sub
    End Class

End Namespace
