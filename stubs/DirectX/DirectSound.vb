' Stand-in for Microsoft.DirectX.DirectSound (a sound device that can't be had here), written from the
' callers in 002_IXRAVEL/src (CaptureAndPlayAudio/YVoiceChat.vb, frmVoiceSetup.vb).
' Capture reads 16-bit PCM from the raw file named by IXRAVEL_CAPTURE_FILE at the real-time rate of
' the WaveFormat (silence without the file and after its end). Playback appends the bytes written
' to a buffer to the file named by IXRAVEL_PLAYBACK_FILE when the buffer is played (nothing without it).

Namespace Microsoft.DirectX.DirectSound

    Public Enum WaveFormatTag
        Pcm = 1
    End Enum

    Public Structure WaveFormat
        Public FormatTag As WaveFormatTag
        Public Channels As Short
        Public SamplesPerSecond As Integer
        Public AverageBytesPerSecond As Integer
        Public BlockAlign As Short
        Public BitsPerSample As Short

        ' Bytes per second for timing; worked out from the other fields when not set.
        Friend Function Rate() As Integer
            If AverageBytesPerSecond > 0 Then Return AverageBytesPerSecond
            Return Math.Max(1, SamplesPerSecond * Math.Max(1, CInt(BlockAlign)))
        End Function
    End Structure

    Public Enum LockFlag
        None = 0
    End Enum

    Public Enum BufferPlayFlags
        [Default] = 0
    End Enum

    Public Enum CooperativeLevel
        Priority = 2
    End Enum

    Public Class DeviceInformation
        Private ReadOnly _guid As Guid
        Private ReadOnly _description As String

        Friend Sub New(ByVal guid As Guid, ByVal description As String)
            _guid = guid
            _description = description
        End Sub

        Public ReadOnly Property DriverGuid As Guid
            Get
                Return _guid
            End Get
        End Property

        Public ReadOnly Property Description As String
            Get
                Return _description
            End Get
        End Property
    End Class

    ''' <summary>Entry 0 is the primary driver (Guid.Empty), entry 1 the one stand-in device.</summary>
    Public Class CaptureDevicesCollection
        Private ReadOnly _items As DeviceInformation() = {
            New DeviceInformation(Guid.Empty, "Primary Sound Capture Driver"),
            New DeviceInformation(New Guid("6f1c3a52-2d0e-4b7a-9c55-1e8b0d4f7a31"), "Stand-in capture (IXRAVEL_CAPTURE_FILE)")}

        Default Public ReadOnly Property Item(ByVal index As Integer) As DeviceInformation
            Get
                Return _items(index)
            End Get
        End Property
    End Class

    ''' <summary>Entry 0 is the primary driver (Guid.Empty), entry 1 the one stand-in device.</summary>
    Public Class DevicesCollection
        Private ReadOnly _items As DeviceInformation() = {
            New DeviceInformation(Guid.Empty, "Primary Sound Driver"),
            New DeviceInformation(New Guid("b83e47d9-5a61-4c2f-8e07-93d2c6a15b64"), "Stand-in playback (IXRAVEL_PLAYBACK_FILE)")}

        Default Public ReadOnly Property Item(ByVal index As Integer) As DeviceInformation
            Get
                Return _items(index)
            End Get
        End Property
    End Class

    Public Class Capture
        Implements IDisposable

        Public Sub New()
        End Sub

        Public Sub New(ByVal driverGuid As Guid)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class CaptureBufferDescription
        Public Property Format As WaveFormat
        Public Property BufferBytes As Integer
    End Class

    Public Structure BufferPositionNotify
        ''' <summary>Byte offset in the buffer; the event is set once capture has written that byte.</summary>
        Public Offset As Integer
        ''' <summary>Raw handle of a Win32-style auto- or manual-reset event.</summary>
        Public EventNotifyHandle As IntPtr
    End Structure

    ''' <summary>
    ''' A looping ring of BufferBytes. While capturing, a background thread writes the source bytes
    ''' into it at the format's byte rate and sets the notification events as it passes their offsets.
    ''' </summary>
    Public Class CaptureBuffer
        Implements IDisposable

        Private ReadOnly _sync As New Object
        Private ReadOnly _data() As Byte
        Private ReadOnly _rate As Integer
        Private ReadOnly _align As Integer
        Private _offsets() As Integer = {}
        Private _events() As Threading.EventWaitHandle = {}
        Private _writePosition As Integer
        Private _looping As Boolean
        Private _capturing As Boolean
        Private _disposed As Boolean
        Private _run As Integer

        Public Sub New(ByVal description As CaptureBufferDescription, ByVal parent As Capture)
            If description.BufferBytes <= 0 Then Throw New ArgumentException("BufferBytes must be positive.")
            _data = New Byte(description.BufferBytes - 1) {}
            _rate = description.Format.Rate()
            _align = Math.Max(1, CInt(description.Format.BlockAlign))
        End Sub

        Public ReadOnly Property Capturing As Boolean
            Get
                SyncLock _sync
                    Return _capturing
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property Disposed As Boolean
            Get
                SyncLock _sync
                    Return _disposed
                End SyncLock
            End Get
        End Property

        Friend Sub SetNotifications(ByVal positions() As BufferPositionNotify)
            Dim offsets(positions.Length - 1) As Integer
            Dim events(positions.Length - 1) As Threading.EventWaitHandle
            For i As Integer = 0 To positions.Length - 1
                offsets(i) = positions(i).Offset
                ' A wrapper around the caller's raw handle (not owned, so never closed here).
                events(i) = New Threading.EventWaitHandle(False, Threading.EventResetMode.AutoReset)
                events(i).SafeWaitHandle.Dispose()
                events(i).SafeWaitHandle = New Microsoft.Win32.SafeHandles.SafeWaitHandle(positions(i).EventNotifyHandle, False)
            Next
            SyncLock _sync
                _offsets = offsets
                _events = events
            End SyncLock
        End Sub

        Public Sub Start(ByVal looping As Boolean)
            Dim run As Integer
            SyncLock _sync
                If _disposed Then Throw New ObjectDisposedException("CaptureBuffer")
                If _capturing Then Return
                _capturing = True
                _looping = looping
                _run += 1
                run = _run
            End SyncLock
            Dim th As New Threading.Thread(Sub() Produce(run))
            th.IsBackground = True
            th.Start()
        End Sub

        Public Sub [Stop]()
            SyncLock _sync
                _capturing = False
            End SyncLock
        End Sub

        ''' <summary>Writes numberBytes captured bytes from bufferStartingLocation (wrapping round the ring) to the stream.</summary>
        Public Sub Read(ByVal bufferStartingLocation As Integer, ByVal destination As IO.Stream, ByVal numberBytes As Integer, ByVal flags As LockFlag)
            Dim chunk(numberBytes - 1) As Byte
            SyncLock _sync
                If _disposed Then Throw New ObjectDisposedException("CaptureBuffer")
                For i As Integer = 0 To numberBytes - 1
                    chunk(i) = _data((bufferStartingLocation + i) Mod _data.Length)
                Next
            End SyncLock
            destination.Write(chunk, 0, numberBytes)
        End Sub

        ' The capture thread: one per Start, ends when Stop, Dispose or a later Start supersedes it.
        Private Sub Produce(ByVal run As Integer)
            Dim source As IO.Stream = Nothing
            Dim path As String = Environment.GetEnvironmentVariable("IXRAVEL_CAPTURE_FILE")
            Try
                If Not String.IsNullOrEmpty(path) Then source = New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            Catch ex As Exception
                source = Nothing
            End Try
            Dim clock As Stopwatch = Stopwatch.StartNew()
            Dim produced As Long = 0
            Try
                Do
                    Threading.Thread.Sleep(5)
                    Dim due As Long = CLng(Math.Floor(clock.Elapsed.TotalSeconds * _rate / _align)) * _align
                    ' At most half the ring per step, so two notifications never come at once as they would not
                    ' from a sound card, even when this thread was held up (it catches up over the next steps).
                    Dim n As Integer = CInt(Math.Min(due - produced, Math.Max(_align, _data.Length \ 2 \ _align * _align)))
                    If n <= 0 Then Continue Do
                    Dim chunk(n - 1) As Byte
                    Dim got As Integer = 0
                    While source IsNot Nothing AndAlso got < n
                        Dim r As Integer = source.Read(chunk, got, n - got)
                        If r <= 0 Then source.Dispose() : source = Nothing Else got += r
                    End While
                    Dim signals As New List(Of Threading.EventWaitHandle)
                    SyncLock _sync
                        If Not _capturing OrElse _disposed OrElse run <> _run Then Exit Do
                        For i As Integer = 0 To n - 1
                            _data(_writePosition) = chunk(i)
                            For k As Integer = 0 To _offsets.Length - 1
                                If _offsets(k) = _writePosition Then signals.Add(_events(k))
                            Next
                            _writePosition += 1
                            If _writePosition = _data.Length Then
                                _writePosition = 0
                                If Not _looping Then _capturing = False : Exit For
                            End If
                        Next
                    End SyncLock
                    For Each ev As Threading.EventWaitHandle In signals
                        Try
                            ev.Set()
                        Catch ex As Exception
                        End Try
                    Next
                    produced += n
                Loop
            Finally
                If source IsNot Nothing Then source.Dispose()
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            SyncLock _sync
                _capturing = False
                _disposed = True
            End SyncLock
        End Sub
    End Class

    Public Class Notify
        Private ReadOnly _buffer As CaptureBuffer

        Public Sub New(ByVal buffer As CaptureBuffer)
            _buffer = buffer
        End Sub

        Public Sub SetNotificationPositions(ByVal positionArray() As BufferPositionNotify)
            _buffer.SetNotifications(positionArray)
        End Sub
    End Class

    Public Class Device
        Implements IDisposable

        Public Sub New()
        End Sub

        Public Sub New(ByVal guidDev As Guid)
        End Sub

        Public Sub SetCooperativeLevel(ByVal owner As IntPtr, ByVal level As CooperativeLevel)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class BufferDescription
        Public Property Format As WaveFormat
        Public Property BufferBytes As Integer
        Public Property GlobalFocus As Boolean
        Public Property ControlVolume As Boolean
    End Class

    Public Class BufferStatus
        Private ReadOnly _playing As Boolean

        Friend Sub New(ByVal playing As Boolean)
            _playing = playing
        End Sub

        Public ReadOnly Property Playing As Boolean
            Get
                Return _playing
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Play appends the bytes written so far (offset 0 up to the end of the furthest write) to
    ''' IXRAVEL_PLAYBACK_FILE, then reports Playing for as long as the whole buffer takes at the
    ''' format's byte rate, or until Stop. Volume is kept but not applied to the bytes.
    ''' </summary>
    Public Class SecondaryBuffer
        Implements IDisposable

        Private Shared ReadOnly FileLock As New Object
        Private ReadOnly _sync As New Object
        Private ReadOnly _data() As Byte
        Private ReadOnly _rate As Integer
        Private _written As Integer
        Private _clock As Stopwatch
        Private _volume As Integer

        Public Sub New(ByVal description As BufferDescription, ByVal parent As Device)
            If description.BufferBytes <= 0 Then Throw New ArgumentException("BufferBytes must be positive.")
            _data = New Byte(description.BufferBytes - 1) {}
            _rate = description.Format.Rate()
        End Sub

        Public Sub Write(ByVal bufferStartingLocation As Integer, ByVal data() As Byte, ByVal flags As LockFlag)
            SyncLock _sync
                For i As Integer = 0 To data.Length - 1
                    _data((bufferStartingLocation + i) Mod _data.Length) = data(i)
                Next
                _written = Math.Min(_data.Length, Math.Max(_written, bufferStartingLocation + data.Length))
            End SyncLock
        End Sub

        Public Sub Play(ByVal priority As Integer, ByVal flags As BufferPlayFlags)
            Dim played() As Byte
            SyncLock _sync
                played = New Byte(_written - 1) {}
                Array.Copy(_data, played, _written)
                _clock = Stopwatch.StartNew()
            End SyncLock
            Dim path As String = Environment.GetEnvironmentVariable("IXRAVEL_PLAYBACK_FILE")
            If String.IsNullOrEmpty(path) OrElse played.Length = 0 Then Return
            SyncLock FileLock
                Using f As New IO.FileStream(path, IO.FileMode.Append, IO.FileAccess.Write, IO.FileShare.ReadWrite)
                    f.Write(played, 0, played.Length)
                End Using
            End SyncLock
        End Sub

        Public Sub [Stop]()
            SyncLock _sync
                _clock = Nothing
            End SyncLock
        End Sub

        Public ReadOnly Property Status As BufferStatus
            Get
                SyncLock _sync
                    Return New BufferStatus(_clock IsNot Nothing AndAlso _clock.Elapsed.TotalSeconds < _data.Length / _rate)
                End SyncLock
            End Get
        End Property

        ''' <summary>Hundredths of a decibel (0 = full level); stored only.</summary>
        Public Property Volume As Integer
            Get
                Return _volume
            End Get
            Set(ByVal value As Integer)
                _volume = value
            End Set
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
        End Sub
    End Class

End Namespace
