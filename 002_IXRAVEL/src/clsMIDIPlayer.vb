''' <summary>
''' Drives playback of the loaded MIDI data and keeps the player's score tally. A 1 ms winmm
''' periodic timer advances TickNum and raises Tick; the PlayStatus setter starts and stops that
''' timer. Seeking by setting TickNum moves each track's show and play cursors in IXRAVELMidiInfo,
''' using TickNum divided by PlaySpeedParameter and offset by ShowToPlayTime. PlayMIDIOperation is
''' the user toggle: Stopped goes to Playing, Playing to Paused, and Paused back to Playing. Hit
''' counts and scores live in the public HitedNoteInfo structure, which the two Clear methods reset
''' and the Get properties read or sum.
''' </summary>
Public Enum MidiPlayStatus As Byte
    Stopped = 0
    Playing = 1
    Paused = 2
End Enum

Public Class clsMIDIPlayer
    Private Declare Function timeKillEvent Lib "winmm.dll" (ByVal uID As Integer) As Integer
    ''' <summary>
    ''' timeSetEvent returns an event id that timeKillEvent needs later, so the id is kept in
    ''' MIDITimerID.
    ''' </summary>
    Private Declare Function timeSetEvent Lib "winmm.dll" (ByVal interval_Ms As Integer, ByVal resolution_Ms As Integer, ByVal lpFunction As timeSetEventCallback, ByVal dwUser As Integer, ByVal uFlags As Integer) As Integer
    Private Const elapse_OneTime As Integer = 0
    ''' <summary>
    ''' These are combined with Or into uFlags; elapse_Periodically Or timer_UseCallbackFuntion is
    ''' 1, so the callback repeats until it is killed.
    ''' </summary>
    Private Const elapse_Periodically As Integer = 1
    Private Const timer_UseCallbackFuntion = 0

    ''' <summary>
    ''' The four change events are raised by their property setters, while Tick is raised from the
    ''' timer callback.
    ''' </summary>
    Public Event Tick()
    Public Event PlayStatusChange()
    Public Event PlaySpeedParameterChange()
    Public Event ShowToPlayTimeChange()
    Public Event ABPositionChange()

    ''' <summary>
    ''' Id of the running periodic timer; it is overwritten each time Playing is set and passed to
    ''' timeKillEvent on stop or pause.
    ''' </summary>
    Private MIDITimerID As Integer

    Private Structure strucPlayerStatus
        Public PlayStatus As Byte
        Public TickNum As Integer
        Public ShowToPlayTime, PlaySpeedParameter As Single
        Public PositionA, PositionB As Integer
        Public AtoB As Boolean
        ''' <summary>
        ''' Only the two nonzero defaults are set; TickNum, the A/B positions and AtoB stay at zero
        ''' or False, and PlayStatus stays at 0, which is Stopped.
        ''' </summary>
        Public Sub Initialize()
            ShowToPlayTime = 4000 '譜面を流れる速度
            PlaySpeedParameter = 1
        End Sub
    End Structure

    Private PlayerStatus As strucPlayerStatus

    ''' <summary>
    ''' Resets the nine score fields but leaves the counts alone, so a full reset also needs
    ''' ClearHitedNoteCount.
    ''' </summary>
    Sub ClearHitedNoteScore()
        HitedNoteInfo.hitScore = 0
        HitedNoteInfo.goodScore = 0
        HitedNoteInfo.faultScore = 0
        HitedNoteInfo.missScore = 0
        HitedNoteInfo.cleanHitScore = 0
        HitedNoteInfo.NotPlayScore = 0
        HitedNoteInfo.ExtraNoteScore = 0
        HitedNoteInfo.KeyOffBonusScore = 0
        HitedNoteInfo.VelocityBonusScore = 0

    End Sub
    ''' <summary>
    ''' Resets the nine count fields; it is the counterpart of ClearHitedNoteScore.
    ''' </summary>
    Sub ClearHitedNoteCount()
        HitedNoteInfo.hitCount = 0
        HitedNoteInfo.goodCount = 0
        HitedNoteInfo.faultCount = 0
        HitedNoteInfo.missCount = 0
        HitedNoteInfo.cleanHitCount = 0
        HitedNoteInfo.NotPlayCount = 0
        HitedNoteInfo.ExtraNoteCount = 0
        HitedNoteInfo.KeyOffBonusCount = 0
        HitedNoteInfo.VelocityBonusCount = 0

    End Sub

    Private m_NextNote As Integer

    Property NextNote() As Integer
        Get
            Return m_NextNote
        End Get
        Set(ByVal value As Integer)
            m_NextNote = value
        End Set
    End Property

    Private bolUploadScore As Boolean
    Property UploadScore() As Boolean
        Get
            Return bolUploadScore
        End Get
        Set(ByVal value As Boolean)
            bolUploadScore = value
        End Set
    End Property

    ''' <summary>
    ''' Holds one flag per key, indices 0 to 87 for 88 notes, reached through NoteOn with an offset
    ''' of 21.
    ''' </summary>
    Private m_NoteState(87) As Boolean
    ''' <summary>
    ''' This is the default property, so instance(60) reads the flag at index 39; note 21 maps to
    ''' index 0 and note 108 to index 87, and any note outside 21 to 108 throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Default Property NoteOn(ByVal Note As Integer) As Boolean
        Get
            Return m_NoteState(Note - 21)
        End Get
        Set(ByVal value As Boolean)
            m_NoteState(Note - 21) = value
        End Set
    End Property

    ''' <summary>
    ''' Finds the first bar line, in array order, whose StartTime minus ShowToPlayTime is at or past
    ''' MidiPlayer's TickNum / PlaySpeedParameter. With ShowToPlayTime 4000, TickNum 3000 and speed
    ''' 1.5, the position is 2000, so a bar at 5000 (giving 1000) is skipped and a bar at 7000
    ''' (giving 3000) is returned. If no bar line qualifies, the loop falls through and the property
    ''' returns 0.
    ''' </summary>
    ReadOnly Property TickNumToBarLineID(ByVal intTickNum) As Integer
        Get
            For MI As Integer = 0 To IXRAVELMidiInfo.MidiInfo.BarLine.Length - 1
                If IXRAVELMidiInfo.MidiInfo.BarLine(MI).StartTime - MidiPlayer.ShowToPlayTime >= (MidiPlayer.TickNum / MidiPlayer.PlaySpeedParameter) Then
                    Return MI
                End If
            Next
        End Get
    End Property

    Public Structure strucHitedNoteInfo
        Public cleanHitCount As Integer
        Public cleanHitScore As Integer
        Public hitCount As Integer
        Public hitScore As Integer
        Public goodCount As Integer
        Public goodScore As Integer
        Public missCount As Integer
        Public missScore As Integer
        Public faultCount As Integer
        Public faultScore As Integer
        Public NotPlayCount As Integer
        Public NotPlayScore As Integer
        Public ExtraNoteCount As Integer
        Public ExtraNoteScore As Integer
        Public KeyOffBonusCount As Integer
        Public KeyOffBonusScore As Integer
        Public VelocityBonusCount As Integer
        Public VelocityBonusScore As Integer
    End Structure

    Public HitedNoteInfo As strucHitedNoteInfo

    Public ReadOnly Property GetHitedNoteScore() As Integer
        Get
            ' Adds up all nine score fields, including the bonus, NotPlay and ExtraNote scores.
            Return HitedNoteInfo.VelocityBonusScore + HitedNoteInfo.KeyOffBonusScore + HitedNoteInfo.ExtraNoteScore + HitedNoteInfo.NotPlayScore + HitedNoteInfo.faultScore + HitedNoteInfo.missScore + HitedNoteInfo.goodScore + HitedNoteInfo.hitScore + HitedNoteInfo.cleanHitScore

        End Get
    End Property

    Public ReadOnly Property GetHitedNoteCount() As Integer
        Get
            ' Sums only the five judged categories, unlike the score total; the NotPlay,
            ' ExtraNote, KeyOffBonus and VelocityBonus counts are left out.
            Return HitedNoteInfo.faultCount + HitedNoteInfo.missCount + HitedNoteInfo.goodCount + HitedNoteInfo.hitCount + HitedNoteInfo.cleanHitCount

        End Get
    End Property

    Public ReadOnly Property GetHitNoteCount() As Integer
        Get
            Return HitedNoteInfo.hitCount
        End Get
    End Property

    Public ReadOnly Property GetHitNoteScore() As Integer
        Get
            Return HitedNoteInfo.hitScore
        End Get
    End Property

    Public ReadOnly Property GetGoodNoteCount() As Integer
        Get
            Return HitedNoteInfo.goodCount
        End Get
    End Property

    Public ReadOnly Property GetGoodNoteScore() As Integer
        Get
            Return HitedNoteInfo.goodScore
        End Get
    End Property

    Public ReadOnly Property GetFaultNoteCount() As Integer
        Get
            Return HitedNoteInfo.faultCount
        End Get
    End Property

    Public ReadOnly Property GetFaultNoteScore() As Integer
        Get
            Return HitedNoteInfo.faultScore
        End Get
    End Property
    Public ReadOnly Property GetMissNoteCount() As Integer
        Get
            Return HitedNoteInfo.missCount
        End Get
    End Property


    Public ReadOnly Property GetMissNoteScore() As Integer
        Get
            Return HitedNoteInfo.missScore
        End Get
    End Property

    Public ReadOnly Property GetNotPlayCount() As Integer
        Get
            Return HitedNoteInfo.NotPlayCount
        End Get
    End Property

    Public ReadOnly Property GetNotPlayScore() As Integer
        Get
            Return HitedNoteInfo.NotPlayScore
        End Get
    End Property

    Public ReadOnly Property GetExtraNoteCount() As Integer
        Get
            Return HitedNoteInfo.ExtraNoteCount
        End Get
    End Property

    Public ReadOnly Property GetExtraNoteScore() As Integer
        Get
            Return HitedNoteInfo.ExtraNoteScore
        End Get
    End Property

    Public ReadOnly Property GetKeyOffBonusCount() As Integer
        Get
            Return HitedNoteInfo.KeyOffBonusCount
        End Get
    End Property

    Public ReadOnly Property GetKeyOffBounsScore() As Integer
        Get
            Return HitedNoteInfo.KeyOffBonusScore
        End Get
    End Property


    Public ReadOnly Property GetVelocityCount() As Integer
        Get
            Return HitedNoteInfo.VelocityBonusCount
        End Get
    End Property

    Public ReadOnly Property GetVelocityScore() As Integer
        Get
            Return HitedNoteInfo.VelocityBonusScore
        End Get
    End Property

    Public ReadOnly Property GetCleanHitNoteCount() As Integer
        Get
            Return HitedNoteInfo.cleanHitCount
        End Get
    End Property

    Public ReadOnly Property GetCleanHitNoteScore() As Integer
        Get
            Return HitedNoteInfo.cleanHitScore
        End Get
    End Property

    Property PositionA() As Integer
        Get
            Return PlayerStatus.PositionA
        End Get
        Set(ByVal value As Integer)
            PlayerStatus.PositionA = value
            ' Any assignment to either A/B endpoint raises ABPositionChange, even when the value
            ' is unchanged.
            RaiseEvent ABPositionChange()
        End Set
    End Property

    Property PositionB() As Integer
        Get
            Return PlayerStatus.PositionB
        End Get
        Set(ByVal value As Integer)
            PlayerStatus.PositionB = value
            RaiseEvent ABPositionChange()
        End Set
    End Property

    Property AtoB() As Boolean
        Get
            Return PlayerStatus.AtoB
        End Get
        Set(ByVal value As Boolean)
            ' Unlike the two positions, setting AtoB raises no event.
            PlayerStatus.AtoB = value

        End Set
    End Property

    Private bolShowStaff As Boolean
    Property ShowStaff() As Boolean
        Get
            Return bolShowStaff
        End Get
        Set(ByVal value As Boolean)
            bolShowStaff = value
        End Set
    End Property

    Private bolTrainMode As Boolean
    Property TrainMode() As Boolean
        Get
            Return bolTrainMode
        End Get
        Set(ByVal value As Boolean)
            bolTrainMode = value
        End Set
    End Property

    Private intPlayedNoteCount As Integer
    Property PlayedNoteCount() As Integer
        Get
            Return intPlayedNoteCount
        End Get
        Set(ByVal value As Integer)
            intPlayedNoteCount = value
        End Set
    End Property

    '表示するTickNum
    Property TickNum() As Integer
        Get
            Return PlayerStatus.TickNum
        End Get
        Set(ByVal value As Integer)
            ' The new position is stored first, and the loops below derive each track's cursors
            ' from TickNum / PlaySpeedParameter.
            PlayerStatus.TickNum = value
            For TrackIndex As Integer = 0 To IXRAVELMidiInfo.MidiInfo.TrackInfo.Length - 1 'Trackを順番に処理 
                For EventIndex = 0 To IXRAVELMidiInfo.MidiInfo.TrackInfo(TrackIndex).EventInfo.Length - 1
                    ' showEventID becomes the first event whose StartTime plus ShowToPlayTime
                    ' reaches the position. With TickNum 6000 and speed 2 the position is 3000, so
                    ' an event at StartTime 0 (0 + 4000) already qualifies.
                    If (IXRAVELMidiInfo.MidiInfo.TrackInfo(TrackIndex).EventInfo(EventIndex).StartTime + MidiPlayer.ShowToPlayTime) >= (MidiPlayer.TickNum / MidiPlayer.PlaySpeedParameter) Then
                        IXRAVELMidiInfo.MidiInfo.TrackInfo(TrackIndex).showEventID = EventIndex

                        ' Each time a track finds its show cursor, every sprite in arraySprite is
                        ' hidden.
                        For IDI As Integer = 0 To arraySprite.Length - 1
                            arraySprite(IDI).show = False
                        Next

                        Exit For
                    End If
                Next

                ' The play cursor starts at the first event not yet due, so events before the new
                ' position are not played again.
                For EventIndex = 0 To IXRAVELMidiInfo.MidiInfo.TrackInfo(TrackIndex).EventInfo.Length - 1
                    ' If no event reaches the position, playEventID keeps its previous value, and
                    ' the same holds for showEventID above.
                    If IXRAVELMidiInfo.MidiInfo.TrackInfo(TrackIndex).EventInfo(EventIndex).StartTime >= (MidiPlayer.TickNum / MidiPlayer.PlaySpeedParameter) Then
                        IXRAVELMidiInfo.MidiInfo.TrackInfo(TrackIndex).playEventID = EventIndex

                        Exit For
                    End If
                Next

            Next
        End Set
    End Property

    '速度のパラメータ 基本値 = 1
    Property PlaySpeedParameter() As Single
        Get
            Return PlayerStatus.PlaySpeedParameter
        End Get
        Set(ByVal value As Single)
            ' Positions are TickNum divided by this value, so with 2 a TickNum of 6000 maps to
            ' position 3000. PlayMIDIOperation turns off score upload for any value above 1.
            PlayerStatus.PlaySpeedParameter = value
            RaiseEvent PlaySpeedParameterChange()
        End Set
    End Property

    '譜面を流れる速度
    Property ShowToPlayTime() As Single
        Get
            Return PlayerStatus.ShowToPlayTime
        End Get
        Set(ByVal value As Single)
            ' This lead time is added to an event's StartTime, or subtracted from a bar line's,
            ' when deciding what to show; Initialize sets it to 4000.
            PlayerStatus.ShowToPlayTime = value
            RaiseEvent ShowToPlayTimeChange()
        End Set
    End Property

    Property PlayStatus() As Byte
        Get
            Return PlayerStatus.PlayStatus
        End Get
        Set(ByVal value As Byte)
            ' The old value is kept so that PlayStatusChange fires only on a real change, although
            ' the Select below still runs for a repeated value.
            Dim bytOldStatus As Byte = PlayerStatus.PlayStatus
            PlayerStatus.PlayStatus = value
            Select Case value
                Case MidiPlayStatus.Stopped  '停止
                    ' Rewinds by writing the field directly, so the TickNum setter's per-track
                    ' cursor search does not run here.
                    PlayerStatus.TickNum = 0
                    timeKillEvent(MIDITimerID)
                    m_NextNote = GetNextNote()
                Case MidiPlayStatus.Playing  '再生
                    ' Starts a periodic 1 ms callback with resolution 0, and the returned id
                    ' replaces MIDITimerID.
                    MIDITimerID = timeSetEvent(1, 0, timer, Nothing, elapse_Periodically Or timer_UseCallbackFuntion)
                Case MidiPlayStatus.Paused  '一時停止
                    timeKillEvent(MIDITimerID)
                    ' Pausing calls ClearKeyboard before the next note is computed; stopping does
                    ' not.
                    ClearKeyboard()
                    m_NextNote = GetNextNote()
            End Select
            If PlayerStatus.PlayStatus <> bytOldStatus Then
                RaiseEvent PlayStatusChange()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Scans arraySprite in index order and returns the note of the first shown sprite whose Y is
    ''' not below the height of pbxMain. If no sprite matches, the function ends without Return and
    ''' yields 0.
    ''' </summary>
    Function GetNextNote() As Integer
        '再生ポジションを超えるフレームをcolselectedノートに設定
        For IDI As Integer = 0 To arraySprite.Length - 1
            If arraySprite(IDI).show Then
                If arraySprite(IDI).position.Y <= _frmMIDIPlayer.pbxMain.Height Then
                    Return arraySprite(IDI).note
                End If
            End If
        Next
    End Function

    Private Delegate Sub timeSetEventCallback(ByVal uID As Integer, ByVal uMsg As Integer, ByVal dwUser As Integer, ByVal dw1 As Integer, ByVal dw2 As Integer)

    ''' <summary>
    ''' The delegate is held in a field so it stays reachable while winmm holds the callback
    ''' pointer; a delegate passed only inline could be garbage-collected while the timer still
    ''' calls it.
    ''' </summary>
    Private timer As New timeSetEventCallback(AddressOf MIDITimer)

    ''' <summary>
    ''' Runs on a winmm timer thread, not the UI thread, so Tick handlers must marshal any control
    ''' access. TickNum is raised in one atomic step, so a seek or reset made meanwhile is kept.
    ''' </summary>
    Private Sub MIDITimer(ByVal uID As Integer, ByVal uMsg As Integer, ByVal dwUser As Integer, ByVal dw1 As Integer, ByVal dw2 As Integer)

        ' Called once per 1 ms period, so TickNum rises by roughly 1000 per second of playback.
        Threading.Interlocked.Increment(PlayerStatus.TickNum)
        ' Handlers see TickNum after it has been incremented.
        RaiseEvent Tick()

    End Sub

    Sub PlayMIDIOperation()
        ' Does nothing until TrackInfo has been filled.
        If IXRAVELMidiInfo.MidiInfo.TrackInfo IsNot Nothing Then
            Select Case MidiPlayer.PlayStatus
                Case MidiPlayStatus.Stopped
                    ' Starting from Stopped, PlayNote(9, 81, 128) runs three times with 900 ms
                    ' sleeps, which blocks the caller for about 2.7 s before playback starts.
                    For i = 1 To 3
                        IXRAVELInstrument.PlayNote(9, 81, 128)
                        System.Threading.Thread.Sleep(900)
                    Next
                    ' Upload stays on at speed 1 or below and is turned off above 1; for example,
                    ' a speed of 1.5 sets UploadScore to False.
                    If MidiPlayer.PlaySpeedParameter > 1 Then
                        MidiPlayer.UploadScore = False
                    Else
                        MidiPlayer.UploadScore = True
                    End If
                    ' Setting Playing starts the 1 ms timer through the PlayStatus setter.
                    MidiPlayer.PlayStatus = MidiPlayStatus.Playing
                Case MidiPlayStatus.Paused
                    MidiPlayer.PlayStatus = MidiPlayStatus.Playing
                Case MidiPlayStatus.Playing
                    MidiPlayer.PlayStatus = MidiPlayStatus.Paused
            End Select
        End If
    End Sub

    Sub New()
        ' Sets ShowToPlayTime to 4000 and PlaySpeedParameter to 1; every other status field keeps
        ' its default value.
        PlayerStatus.Initialize()
    End Sub

End Class
