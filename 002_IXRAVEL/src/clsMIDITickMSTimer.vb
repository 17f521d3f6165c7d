''' <summary>
''' Divides a 1 ms winmm periodic callback down to a slower Tick event. Each callback is counted,
''' and every _interval-th one raises Tick and restarts the count. StartTimer starts the callback,
''' and StopTimer kills it and zeroes the count so the next start begins a full period.
''' </summary>
Public Class clsMIDITickMSTimer

    Private Declare Function timeKillEvent Lib "winmm.dll" (ByVal uID As Integer) As Integer
    Private Declare Function timeSetEvent Lib "winmm.dll" (ByVal interval_Ms As Integer, ByVal resolution_Ms As Integer, ByVal lpFunction As timeSetEventCallback, ByVal dwUser As Integer, ByVal uFlags As Integer) As Integer
    Private Const elapse_OneTime As Integer = 0
    Private Const elapse_Periodically As Integer = 1
    Private Const timer_UseCallbackFuntion = 0

    Private Delegate Sub timeSetEventCallback(ByVal uID As Integer, ByVal uMsg As Integer, ByVal dwUser As Integer, ByVal dw1 As Integer, ByVal dw2 As Integer)
    Private timer As New timeSetEventCallback(AddressOf MIDITickMSTimer_Tick)

    Dim MIDITimerID As Integer
    Dim TickNum As Integer
    Event Tick()

    Private _interval As Integer
    Property Interval() As Integer
        Get
            ' The value is stored divided by 1000 and read back multiplied by 1000, so 2000 stores
            ' 2 and reads back 2000. A setting of 500 gives 0.5, which the Integer conversion
            ' rounds to 0.
            Return _interval * 1000
        End Get
        Set(ByVal Value As Integer)
            _interval = Value / 1000
        End Set
    End Property

    ''' <summary>
    ''' Tick fires once every _interval callbacks. With 2 stored, it fires on every second 1 ms
    ''' callback.
    ''' </summary>
    Private Sub MIDITickMSTimer_Tick(ByVal uID As Integer, ByVal uMsg As Integer, ByVal dwUser As Integer, ByVal dw1 As Integer, ByVal dw2 As Integer)
        ' With _interval at 0 or less this test is always true, so Tick fires on every callback.
        If TickNum >= _interval - 1 Then
            RaiseEvent Tick()
            TickNum = 0
        Else
            TickNum = TickNum + 1
        End If
    End Sub

    Sub StartTimer()
        MIDITimerID = timeSetEvent(1, 0, timer, Nothing, elapse_Periodically Or timer_UseCallbackFuntion)
    End Sub
    Sub StopTimer()
        timeKillEvent(MIDITimerID)
        TickNum = 0
    End Sub

End Class
