' Produces a periodic Tick from the Kernel32 performance counter instead of a winmm timer. The
' constructor measures the cost of one counter read and starts the polling thread. StartTimer
' records the counter frequency and a fresh start count, then enables polling. The thread raises
' Tick whenever the scaled elapsed count reaches Interval, and StopTimer only clears the enable
' flag. StopwatchException is thrown whenever a counter read returns 0.
Imports System.Threading
Public Class StopwatchException
    Inherits ApplicationException
    Public Overrides ReadOnly Property Message As String
        Get
            Return "Stopwatch: QueryPerformanceCounter[Kernel32] returned 0"
        End Get
    End Property
End Class

''' <summary>
''' A polling thread starts in the constructor and never ends; it is a background thread, so it does
''' not keep the program alive. While enabled it spins without pause; otherwise it sleeps 100 ms
''' between checks.
''' </summary>
Public Class clsMIDITickUSTimer
    Dim _start As Long
    Dim _end As Long
    Dim _freq As Long
    ''' <summary>
    ''' The gap between two back-to-back counter reads, subtracted from every elapsed measurement.
    ''' </summary>
    Dim _overhead As Long
    Dim _desc As String

    '   STOPWATCHクラスのフィールド
    Private _interval As Integer
    Event Tick()

    Private _enabled As Boolean
    Private thrMIDITickUSTimer As New Thread(AddressOf MIDITickUSTimer_Tick)
    '   STOPWATCHクラスのプロパティ
    Property Interval() As Integer
        Get
            Return _interval
        End Get
        Set(ByVal Value As Integer)
            _interval = Value
        End Set
    End Property

    '   STOPWATCHクラス
    Public Sub New()
        Me.New("")
    End Sub
    Public Sub New(ByVal description As String)
        If QueryPerformanceCounter(_start) = 0 Then
            Throw New StopwatchException
        End If

        If QueryPerformanceCounter(_end) = 0 Then
            Throw New StopwatchException
        End If

        ' Two consecutive reads give the overhead here; StartTimer measures it again.
        _overhead = _end - _start
        thrMIDITickUSTimer.IsBackground = True
        thrMIDITickUSTimer.Start()
    End Sub
    Public Sub StartTimer(Optional ByVal description As String = "")
        If QueryPerformanceCounter(_start) = 0 Then
            Throw New StopwatchException
        End If

        If QueryPerformanceCounter(_end) = 0 Then
            Throw New StopwatchException
        End If

        _overhead = _end - _start

        _desc = description

        ' _freq is filled in before _enabled is set because the polling loop divides by it.
        QueryPerformanceFrequency(_freq)
        _end = 0
        _enabled = True

        If QueryPerformanceCounter(_start) = 0 Then
            Throw New StopwatchException
        End If
    End Sub

    Public Declare Function QueryPerformanceCounter Lib "Kernel32" (ByRef X As Long) As Short
    Public Declare Function QueryPerformanceFrequency Lib "Kernel32" (ByRef X As Long) As Short
    Private Sub MIDITickUSTimer_Tick()
        While True
            While _enabled And _interval > 0
                QueryPerformanceCounter(_end)
                ' Takes elapsed counts minus overhead, divides by _freq, scales by 1300000 and
                ' compares with Interval. For example, _freq 10,000,000 with 10,000 net counts
                ' gives 1300, so an Interval of 1300 fires at that point.
                If ((_end - _start - _overhead) / _freq * 1300000) >= _interval Then
                    RaiseEvent Tick()
                    ' _start is read after the Tick handlers return, so handler time does not
                    ' count toward the next interval.
                    QueryPerformanceCounter(_start)
                End If
            End While
            ' Reached when the timer is disabled or Interval is 0 or less; the thread then checks
            ' again every 100 ms.
            System.Threading.Thread.Sleep(100)
        End While
    End Sub
    Public Sub StopTimer()
        ' The polling loop exits at its next check, and the thread keeps running in its sleep
        ' loop.
        _enabled = False
    End Sub

End Class
