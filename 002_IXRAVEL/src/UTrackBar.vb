''' <summary>
''' 演奏位置滑块：TrackBar 之外在滑道下方以 SegmentColor 画出 A–B 段（SegmentStart 到 SegmentEnd，单位同 Value）。
''' Scroll 事件只在用户拖动或按键时发生，程序设置 Value 不会引发。
''' </summary>
Public Class UTrackBar
    Inherits TrackBar

    Private Const WM_PAINT As Integer = &HF
    Private m_SegmentStart, m_SegmentEnd As Integer
    Private m_SegmentColor As Color = Color.LimeGreen

    Public Property SegmentStart() As Integer
        Get
            Return m_SegmentStart
        End Get
        Set(ByVal value As Integer)
            m_SegmentStart = value
            Invalidate()
        End Set
    End Property

    Public Property SegmentEnd() As Integer
        Get
            Return m_SegmentEnd
        End Get
        Set(ByVal value As Integer)
            m_SegmentEnd = value
            Invalidate()
        End Set
    End Property

    Public Property SegmentColor() As Color
        Get
            Return m_SegmentColor
        End Get
        Set(ByVal value As Color)
            m_SegmentColor = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub WndProc(ByRef m As Message)
        MyBase.WndProc(m)
        ' The segment is drawn only when it has positive length and the range is non-empty, which
        ' also keeps the division below from being by zero.
        If m.Msg = WM_PAINT And m_SegmentEnd > m_SegmentStart And Maximum > Minimum Then
            ' 滑块中心的可移动范围两端各留出半个滑块宽
            Dim intMargin As Integer = 12
            ' Pixels per Value unit. For example, Width 212 and a range of 0..100 give (212 − 24)
            ' / 100 = 1.88.
            Dim sngScale As Single = (Width - 2 * intMargin) / (Maximum - Minimum)
            ' Both ends are clamped to the range so the bar stays inside the track. With the scale
            ' above, SegmentStart 25 gives x1 = 12 + CInt(25 × 1.88) = 59.
            Dim x1 As Integer = intMargin + CInt((Math.Max(m_SegmentStart, Minimum) - Minimum) * sngScale)
            Dim x2 As Integer = intMargin + CInt((Math.Min(m_SegmentEnd, Maximum) - Minimum) * sngScale)
            ' The bar is painted after MyBase.WndProc has finished its own painting, so it sits on
            ' top of the control. The next WM_PAINT redraws it, and each property setter triggers
            ' one through Invalidate.
            Using g As Graphics = CreateGraphics(), br As New SolidBrush(m_SegmentColor)
                ' The bar is a 4-pixel strip starting 5 pixels above the bottom edge. Its width is
                ' at least 1, so a very short segment is still visible.
                g.FillRectangle(br, x1, Height - 5, Math.Max(1, x2 - x1), 4)
            End Using
        End If
    End Sub
End Class
