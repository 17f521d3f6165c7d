' Handles the MIDI player's play position and on-screen score. It computes how far the current bar
' has scrolled from the play time, removes finished note sprites, and handles seeking, start, stop
' and A-B loop setup. It also sets the redraw timer's interval from the measured CPU speed. The
' shared state is MidiPlayer.TickNum; dividing it by PlaySpeedParameter gives the song time that
' bar and chord times are compared against. The toolbar enforces an order: set A, then B, then the
' A-B loop toggle.
Imports System.Threading
Imports WaveLib.AudioMixer

Partial Public Class frmMIDIPlayer
    Inherits System.Windows.Forms.Form

#Region "函数方法定义"


    ''' <summary>
    ''' 得到当前小节线偏移量
    ''' </summary>
    ''' <param name="intBarID">小节ID</param>
    ''' <returns>偏移量</returns>
    ''' <remarks>当前小节线偏移量不能大于一个音符</remarks>
    Private Function GetCurrentBarOffset(ByVal intBarID As Integer) As Integer
        ' Every branch below returns this base minus the previous chord's position, minus the
        ' distance travelled since that chord.
        Dim intNoteWidth As Integer = 4
        Dim intStartPosition As Integer
        Dim intI As Integer
        Dim intChanggeOfStartPosition As Integer
        Dim fltStartTime As Single
        Dim fltChanggeOfPosition As Single
        Dim fltSpeed As Single
        Dim intReturnValue As Integer

        With IXRAVELMidiInfo.MidiInfo.BarLine(intBarID)
            If .ChordInBar.Length > 0 Then
                For intI = 0 To .ChordInBar.Length - 1
                    ' This finds the first chord that has not yet been reached. The offset is then
                    ' interpolated between that chord and the one before it, or the bar start when
                    ' it is the first chord.
                    If .ChordInBar(intI).StartTime >= MidiPlayer.TickNum / MidiPlayer.PlaySpeedParameter Then
                        If intI = 0 Then
                            fltStartTime = .StartTime
                            intChanggeOfStartPosition = 0
                            intStartPosition = .ChordInBar(intI).StartPosition
                        Else
                            fltStartTime = .ChordInBar(intI - 1).StartTime
                            intChanggeOfStartPosition = .ChordInBar(intI - 1).StartPosition
                            intStartPosition = .ChordInBar(intI).StartPosition - .ChordInBar(intI - 1).StartPosition
                        End If

                        ' Two chords at the same start time would divide by zero, so the speed is
                        ' set to 0 and the bar does not move. The speed is per unit of song time,
                        ' which the play point below is already divided into.
                        If .ChordInBar(intI).StartTime - fltStartTime <> 0 Then
                            fltSpeed = intStartPosition / (.ChordInBar(intI).StartTime - fltStartTime)
                        Else
                            fltSpeed = 0
                        End If

                        ' For example, with the previous chord at position 20 and time 100, the
                        ' next at 50 and 400, and the play time at 200: speed is 30/300 = 0.1, so
                        ' the result is 4 - 20 - 100*0.1 = -26.
                        intReturnValue = intNoteWidth - intChanggeOfStartPosition - (MidiPlayer.TickNum / MidiPlayer.PlaySpeedParameter - fltStartTime) * fltSpeed

                        Return intReturnValue

                    End If
                Next
                ' Every chord has been passed, so the offset is interpolated from the last chord
                ' to the bar's end time across the rest of the staff.
                fltStartTime = .ChordInBar(.ChordInBar.Length - 1).StartTime
                intChanggeOfStartPosition = .ChordInBar(.ChordInBar.Length - 1).StartPosition
                ' After the loop finishes, intI equals the chord count, so intI - 1 is the last
                ' chord.
                intStartPosition = .StaffWidth - .ChordInBar(intI - 1).StartPosition
                If .BarLineID = 0 Then
                    intStartPosition = intStartPosition - 7
                End If
                fltSpeed = intStartPosition / (.EndTime - fltStartTime)
                intReturnValue = intNoteWidth - intChanggeOfStartPosition - (MidiPlayer.TickNum / MidiPlayer.PlaySpeedParameter - fltStartTime) * fltSpeed

                Return intReturnValue

            Else
                ' A bar with no chords scrolls its full staff width evenly from its start time to
                ' its end time.
                fltStartTime = .StartTime
                intChanggeOfStartPosition = 0
                intStartPosition = .StaffWidth
                If .BarLineID = 0 Then
                    intStartPosition = intStartPosition - 7
                End If
                fltSpeed = intStartPosition / (.EndTime - fltStartTime)
                intReturnValue = intNoteWidth - intChanggeOfStartPosition - (MidiPlayer.TickNum / MidiPlayer.PlaySpeedParameter - fltStartTime) * fltSpeed

                Return intReturnValue
            End If
        End With

    End Function

    ''' <summary>
    ''' 关闭已经演奏完毕的音符
    ''' </summary>
    ''' <param name="SpriteID">音符的位置</param>
    Private Sub CloseNoteSprite(ByVal SpriteID As UInt16)
        ' Each later sprite is shifted down one slot, keeping the active sprites contiguous.
        ' Copying front to back reads each element before it is overwritten.
        For intI As UInt16 = SpriteID To arraySprite.Length - 2
            arraySprite(intI) = arraySprite(intI + 1)
        Next
        ' The freed final slot is marked hidden.
        arraySprite(arraySprite.Length - 1).show = False
    End Sub

#End Region


#Region "控件事件"

    ''' <summary>
    ''' 定位操作
    ''' </summary>
    Private Sub trkbarPosition_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkbarPosition.Scroll
        MidiPlayer.TickNum = trkbarPosition.Value
        ' Ticks divided by PlaySpeedParameter are treated as milliseconds. For example, a value of
        ' 90000 at speed 1 is 90 seconds, shown as "01:30".
        lblPosition.Text = Format(DateAdd(DateInterval.Second, trkbarPosition.Value / MidiPlayer.PlaySpeedParameter / 1000.0, CDate("0:0")), "mm:ss") & " / " & Format(DateAdd(DateInterval.Second, trkbarPosition.Maximum / MidiPlayer.PlaySpeedParameter / 1000.0, CDate("0:0")), "mm:ss")
        '需要刷新整个界面
        modMain.ClearKeyboard()
        ' After a seek, the displayed bar is found again from the new tick, so the static notes
        ' are redrawn at the right bar.
        IXRAVELMidiInfo.ShowBarLineID = MidiPlayer.TickNumToBarLineID(MidiPlayer.TickNum)
        Call ShowStaticNote()

        MidiPlayer.UploadScore = False
    End Sub

    ''' <summary>
    ''' 开始演奏
    ''' </summary>
    Private Sub StartPlayMIDI(ByVal sender As Object, ByVal e As System.EventArgs)
        MidiPlayer.PlayMIDIOperation()
    End Sub

    Public Sub StopPlayMIDI(ByVal sender As Object, ByVal e As System.EventArgs)
        MidiPlayer.PlayStatus = MidiPlayStatus.Stopped
    End Sub

    Private Sub SetPositionA(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Setting A enables the B button, so B cannot be set first.
        MidiPlayer.PositionA = MidiPlayer.TickNum
        tsTop.Items("SetPositionB").Enabled = True

    End Sub

    Private Sub SetPositionb(ByVal sender As Object, ByVal e As System.EventArgs)
        ' B must lie after A, otherwise the loop range would be empty or reversed. Only a valid B
        ' enables the loop toggle.
        If MidiPlayer.TickNum > MidiPlayer.PositionA Then
            MidiPlayer.PositionB = MidiPlayer.TickNum
            tsTop.Items("SetAtoB").Enabled = True
        Else
            MsgBox("B的位置必须大于A", MsgBoxStyle.Exclamation, "IXRAVEL")
        End If
    End Sub

    Private Sub SetAtoB(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The segment colour tells the user whether A-B looping is on (red) or off (green).
        MidiPlayer.AtoB = Not MidiPlayer.AtoB
        If MidiPlayer.AtoB Then
            trkbarPosition.SegmentColor = NoteColor.red
        Else
            trkbarPosition.SegmentColor = NoteColor.green
        End If
    End Sub

#End Region


#Region "定时器"

    Private Sub TimerGetCPUSpeed_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerGetCPUSpeed.Elapsed
        Dim intCurrentinterval As Int32

        ' The scaled CPU speed is clamped to 10–80 ms. For example, 500000 gives 50, while 2000000
        ' gives 200, which is capped to 80.
        intCurrentinterval = CType(GetCPUSpeed() / 10000, Int32)
        If intCurrentinterval < 10 Then
            intCurrentinterval = 10
        ElseIf intCurrentinterval > 80 Then
            intCurrentinterval = 80
        End If

        TimerShow.Interval = intCurrentinterval
    End Sub

#End Region

End Class
