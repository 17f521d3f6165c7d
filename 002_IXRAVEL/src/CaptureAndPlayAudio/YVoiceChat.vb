Imports Microsoft.DirectX.DirectSound
Imports System.IO
Imports System.Threading

Namespace CaptureAndPlayAudio


Friend NotInheritable Class [Const]
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Mono 16-bit PCM at 22050 Hz. BlockAlign = 1 * 16 / 8 = 2 bytes, and AverageBytesPerSecond =
    ''' 2 * 22050 = 44100. A new instance is built on each read, so a caller that changes its copy
    ''' affects no one else.
    ''' </summary>
    Friend Shared ReadOnly Property WaveFormat() As WaveFormat
        Get
            Dim w As New WaveFormat()
            w.Channels = 1
            w.FormatTag = WaveFormatTag.Pcm
            w.SamplesPerSecond = 22050
            w.BitsPerSample = 16
            w.BlockAlign = CShort(w.Channels * (w.BitsPerSample / 8))
            w.AverageBytesPerSecond = w.BlockAlign * w.SamplesPerSecond
            Return w
        End Get
    End Property

End Class


''' <summary>
''' Records into a looping buffer split into two halves and hands out one half per NewVoice event.
''' </summary>
Public Class CaptureAudioDevice
    Implements IDisposable
    Private bolStopCapture As Boolean
    Private notifyEvent As AutoResetEvent
    Private captureNotify As Notify
    Private bufferSize As Integer

    Private _capture As Capture
    Private _captureBuffer As CaptureBuffer
    Private captureDescription As CaptureBufferDescription
    Private arrayCapture() As Byte

    ''' <summary>
    ''' 录音缓冲分为两半，每半为一帧 intFrameSize 字节。
    ''' </summary>
    Sub New(ByVal CaptureDeviceGuid As Guid, ByVal intFrameSize As Integer)
        If CaptureDeviceGuid = System.Guid.Empty Then
            _capture = New Capture
        Else
            _capture = New Capture(CaptureDeviceGuid)
        End If
        bufferSize = intFrameSize * 2
        captureDescription = New CaptureBufferDescription
        captureDescription.Format = [Const].WaveFormat
        captureDescription.BufferBytes = bufferSize
    End Sub

    ''' <summary>
    ''' This is the stream's internal array, reused for every chunk. Copy it in the NewVoice handler
    ''' before the next half overwrites it.
    ''' </summary>
    Public ReadOnly Property GetCaptureData()
        Get
            Return arrayCapture
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _captureBuffer Is Nothing Then
            If _captureBuffer.Capturing Then _captureBuffer.Stop()
            _captureBuffer.Dispose()
        End If
        _capture.Dispose()
    End Sub

    ''' <summary>
    ''' Raised on the capture thread, not the UI thread; Windows Forms handlers must marshal to the
    ''' control's thread.
    ''' </summary>
    Public Event NewVoice()

    Public Sub Start()
        ' The buffer is made here, not on the capture thread, so a Stop or Dispose right after Start finds it.
        _captureBuffer = New CaptureBuffer(captureDescription, _capture)
        CreateNotifyPositions()
        Dim th As New Thread(AddressOf Capture)
        ' After Stop or Dispose no notification comes, so the thread stays in WaitOne; it must not keep the process alive.
        th.IsBackground = True
        th.Start()
    End Sub

    'this function runs in its own thread.
    'This is the heart of the recording mechanism. 
    Private Sub Capture()
        Try
            ' One chunk is half the buffer. For example, bufferSize 8820 gives 4410 bytes, which
            ' is 0.1 s at 44100 bytes per second.
            Dim fullsize As Integer = CInt(bufferSize / 2)

            _captureBuffer.Start(True)

            Dim bufferCaptureSwitch As Boolean = True
            Dim offset As Integer = 0
            Dim memStream As IO.MemoryStream = New IO.MemoryStream(fullsize)

            bolStopCapture = False
            While Not bolStopCapture
                ' Both notifications share this auto-reset event. If a handler runs longer than
                ' one half-buffer, two signals count as one and the read offset falls out of step
                ' with the halves.
                notifyEvent.WaitOne()

                ' Rewinding keeps the stream at fullsize bytes instead of letting it grow with
                ' each read.
                memStream.Seek(0, SeekOrigin.Begin)
                _captureBuffer.Read(offset, memStream, fullsize, 0)

                ' The first wake-up follows the half-way notification, so offset 0 is read first.
                ' The flip then points the next read at the second half, and the reads alternate
                ' from there.
                bufferCaptureSwitch = Not bufferCaptureSwitch
                offset = If(bufferCaptureSwitch, 0, fullsize)

                arrayCapture = memStream.GetBuffer
                RaiseEvent NewVoice()
            End While
        Catch ex As Exception
            Debug.Print(ex.Message, "VoiceChat-Send ()", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not IsNothing(_captureBuffer) Then
                If Not _captureBuffer.Disposed Then
                    _captureBuffer.Stop()
                End If
            End If
        End Try
    End Sub

    Private Sub CreateNotifyPositions()
        Try

            ' Create the notification events, which will be set 
            ' when it is time to read from the capture buffer.
            notifyEvent = New AutoResetEvent(False)

            captureNotify = New Notify(_captureBuffer)

            ' Describe notifications. Half full buffer.
            Dim bufferPositionNotifyHalf As New BufferPositionNotify()

            ' The notification offset (in bytes) at which you will be notified.
            bufferPositionNotifyHalf.Offset = CInt(bufferSize / 2 - 1)
            ' The raw handle stays valid only while notifyEvent is alive, and the field keeps it
            ' referenced.
            bufferPositionNotifyHalf.EventNotifyHandle = notifyEvent.SafeWaitHandle.DangerousGetHandle()

            ' Describe notifications. Full buffer.
            Dim bufferPositionNotifyFull As New BufferPositionNotify
            bufferPositionNotifyFull.Offset = bufferSize - 1
            bufferPositionNotifyFull.EventNotifyHandle = notifyEvent.SafeWaitHandle.DangerousGetHandle()

            captureNotify.SetNotificationPositions(New BufferPositionNotify() {bufferPositionNotifyHalf, bufferPositionNotifyFull})
        Catch ex As Exception
            ' Without notifications the capture thread would wait for ever, so Start fails instead.
            Throw
        End Try
    End Sub

    Public Sub [Stop]()
        bolStopCapture = True
        _captureBuffer.Stop()
    End Sub


End Class

Public Class PlayAudioDevice
    Implements IDisposable

    Private bolPlaybackStop As Boolean


    'Playback variables
    Private playbackBufferDescription As BufferDescription
    Private _playbackBuffer As SecondaryBuffer
    Private _device As Device

    Private _currentPosition As Integer

    Sub New(ByVal PlayDeviceGuid As Guid, ByVal owner As IntPtr, ByVal intFrameSize As Integer)
        playbackBufferDescription = New BufferDescription
        With playbackBufferDescription
            .Format = [Const].WaveFormat
            ' Room for 80 frames. A 4410-byte frame gives 352800 bytes, which is 8 s at 44100
            ' bytes per second.
            .BufferBytes = intFrameSize * 80
            ' GlobalFocus keeps sound playing while another application has focus. ControlVolume
            ' is needed for Volume to be set.
            .GlobalFocus = True
            .ControlVolume = True
        End With

        'Playback setup
        If PlayDeviceGuid = System.Guid.Empty Then
            _device = New Device
        Else
            _device = New Device(PlayDeviceGuid)
        End If

        ' The cooperative level must be set before the buffer is created, and owner must be a
        ' window handle.
        _device.SetCooperativeLevel(owner, CooperativeLevel.Priority)

        _playbackBuffer = New SecondaryBuffer(playbackBufferDescription, _device)

        _currentPosition = 0

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _playbackBuffer.Status.Playing Then
            _playbackBuffer.Stop()
        End If
        _playbackBuffer.Dispose()
        _device.Dispose()
    End Sub

    ''' <summary>
    ''' DirectSound volume is in hundredths of a decibel: 0 is full level and negative values
    ''' attenuate.
    ''' </summary>
    Public Property Volume()
        Get
            Return _playbackBuffer.Volume
        End Get
        Set(ByVal value)
            _playbackBuffer.Volume = value
        End Set
    End Property

    Public Sub [Stop]()
        bolPlaybackStop = True
        _playbackBuffer.Stop()
    End Sub


    Public Sub Write(ByVal data() As Byte)
        If Not IsNothing(data) Then
            ' Each chunk gets its own buffer and plays once from the start without looping. The
            ' previous chunk's buffer is released first, so Stop, Volume and Dispose act on the only one.
            _playbackBuffer.Dispose()
            _playbackBuffer = New SecondaryBuffer(playbackBufferDescription, _device)
            _playbackBuffer.Write(0, data, 0)
            _playbackBuffer.Play(0, 0)

        End If
    End Sub

End Class

End Namespace
