Imports System.Runtime.InteropServices

''' <summary>
''' winmm 的 MIDI 设备函数，modMain 启动时用它们查找 MIDI 键盘和输出设备。
''' </summary>
Public Module modMIDIDevice
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
    Public Structure MIDIOUTCAPS
        Public wMid As Short
        Public wPid As Short
        Public vDriverVersion As Integer
        <VBFixedString(32), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public szPname As String
        Public wTechnology As Short
        Public wVoices As Short
        Public wNotes As Short
        Public wChannelMask As Short
        Public dwSupport As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
    Public Structure MIDIINCAPS
        Public wMid As Short
        Public wPid As Short
        Public vDriverVersion As Integer
        <VBFixedString(32), MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public szPname As String
        Public dwSupport As Integer
    End Structure

    Public Delegate Sub MidiInProc(ByVal hMidiIn As IntPtr, ByVal wMsg As Integer, ByVal dwInstance As IntPtr, ByVal dwParam1 As IntPtr, ByVal dwParam2 As IntPtr)

    Public Declare Function midiInGetNumDevs Lib "winmm.dll" () As Integer
    Public Declare Function midiOutGetNumDevs Lib "winmm.dll" () As Integer
    Public Declare Function midiOutGetDevCaps Lib "winmm.dll" Alias "midiOutGetDevCapsA" (ByVal uDeviceID As Integer, ByRef lpCaps As MIDIOUTCAPS, ByVal uSize As Integer) As Integer
    Public Declare Function midiInGetDevCaps Lib "winmm.dll" Alias "midiInGetDevCapsA" (ByVal uDeviceID As Integer, ByRef lpCaps As MIDIINCAPS, ByVal uSize As Integer) As Integer
    Public Declare Function midiOutOpen Lib "winmm.dll" (ByRef lphMidiOut As IntPtr, ByVal uDeviceID As Integer, ByVal dwCallback As IntPtr, ByVal dwInstance As IntPtr, ByVal dwFlags As Integer) As Integer
    Public Declare Function midiOutShortMsg Lib "winmm.dll" (ByVal hMidiOut As IntPtr, ByVal dwMsg As Integer) As Integer
    Public Declare Function midiOutSetVolume Lib "winmm.dll" (ByVal hMidiOut As IntPtr, ByVal dwVolume As Integer) As Integer
    Public Declare Function midiOutReset Lib "winmm.dll" (ByVal hMidiOut As IntPtr) As Integer
    Public Declare Function midiOutClose Lib "winmm.dll" (ByVal hMidiOut As IntPtr) As Integer
    Public Declare Function midiInOpen Lib "winmm.dll" (ByRef lphMidiIn As IntPtr, ByVal uDeviceID As Integer, ByVal dwCallback As MidiInProc, ByVal dwInstance As IntPtr, ByVal dwFlags As Integer) As Integer
    Public Declare Function midiInStart Lib "winmm.dll" (ByVal hMidiIn As IntPtr) As Integer
    Public Declare Function midiInStop Lib "winmm.dll" (ByVal hMidiIn As IntPtr) As Integer
    Public Declare Function midiInReset Lib "winmm.dll" (ByVal hMidiIn As IntPtr) As Integer
    Public Declare Function midiInClose Lib "winmm.dll" (ByVal hMidiIn As IntPtr) As Integer
End Module

''' <summary>
''' MIDI 输入输出设备：按名称打开 MIDI 键盘和音源，发送音符与短消息，
''' 键盘的按下/抬起在输入回调线程上以 NoteOn/NoteOff 事件送出，未被 Cancel 的音符转发到音源。
''' </summary>
Public Class Instrument
    ''' <summary>
    ''' CALLBACK_FUNCTION tells midiInOpen that dwCallback is a function pointer. With it set, winmm
    ''' calls MidiInMessage directly for every input event.
    ''' </summary>
    Private Const CALLBACK_FUNCTION As Integer = &H30000
    ''' <summary>
    ''' MIM_DATA is the winmm code for one complete short input message. Open, close, error and
    ''' long-data notifications use other codes, and MidiInMessage ignores them.
    ''' </summary>
    Private Const MIM_DATA As Integer = &H3C3

    ''' <summary>
    ''' The parameters are ByRef, so a handler can change the channel, note or velocity before the
    ''' note is forwarded. A handler can also set Cancel to keep the note from reaching the output
    ''' device.
    ''' </summary>
    Public Event NoteOn(ByRef Channel As Byte, ByRef Note As Byte, ByRef Velocity As Byte, ByRef Cancel As Boolean)
    Public Event NoteOff(ByRef Channel As Byte, ByRef Note As Byte, ByRef Velocity As Byte, ByRef Cancel As Boolean)

    ''' <summary>
    ''' Open matches this name exactly against InDeviceNames. An empty or unmatched name means no
    ''' input device is opened.
    ''' </summary>
    Public InputDeviceName As String = ""
    ''' <summary>
    ''' Open matches this name against OutDeviceNames. If nothing matches, Open falls back to device
    ''' 0 when at least one output device exists.
    ''' </summary>
    Public OutputDeviceName As String = ""

    ''' <summary>
    ''' A handle is IntPtr.Zero while closed. Close and SendMessage test for that value.
    ''' </summary>
    Private hMidiIn As IntPtr = IntPtr.Zero
    Private hMidiOut As IntPtr = IntPtr.Zero
    ''' <summary>
    ''' The delegate is held in a field so it is not garbage-collected while winmm still holds its
    ''' function pointer. Passing AddressOf straight to midiInOpen would create a temporary
    ''' delegate.
    ''' </summary>
    Private MidiInCallback As MidiInProc = AddressOf MidiInMessage
    ''' <summary>
    ''' The level is kept while the device is closed, so Open can apply it again to each new output
    ''' handle.
    ''' </summary>
    Private m_Volume As Integer = 127

    ''' <summary>
    ''' Array position equals the winmm device ID, which Open relies on through Array.IndexOf. With
    ''' zero devices, names(-1) gives an empty array.
    ''' </summary>
    Public Shared Function InDeviceNames() As String()
        Dim names(midiInGetNumDevs() - 1) As String
        For i = 0 To names.Length - 1
            Dim caps As New MIDIINCAPS
            midiInGetDevCaps(i, caps, Marshal.SizeOf(caps))
            names(i) = caps.szPname
        Next
        Return names
    End Function

    Public Shared Function OutDeviceNames() As String()
        Dim names(midiOutGetNumDevs() - 1) As String
        For i = 0 To names.Length - 1
            Dim caps As New MIDIOUTCAPS
            midiOutGetDevCaps(i, caps, Marshal.SizeOf(caps))
            names(i) = caps.szPname
        Next
        Return names
    End Function

    ''' <summary>
    ''' Close runs first, so calling Open again does not leave old handles open. Where names are
    ''' duplicated, IndexOf picks the first device. Example: OutputDeviceName "" with two devices
    ''' gives IndexOf -1, so device 0 is opened. With no devices, nothing is opened and SendMessage
    ''' drops every message.
    ''' </summary>
    Public Sub Open()
        Close()
        Dim intOut As Integer = Array.IndexOf(OutDeviceNames(), OutputDeviceName)
        If intOut < 0 And midiOutGetNumDevs() > 0 Then intOut = 0
        If intOut >= 0 Then
            If midiOutOpen(hMidiOut, intOut, IntPtr.Zero, IntPtr.Zero, 0) <> 0 Then Throw New Exception("无法打开MIDI输出设备:" & OutputDeviceName)
            ' Assigning the property sends the stored m_Volume to the new handle.
            Volume = m_Volume
        End If
        Dim intIn As Integer = Array.IndexOf(InDeviceNames(), InputDeviceName)
        If intIn >= 0 Then
            If midiInOpen(hMidiIn, intIn, MidiInCallback, IntPtr.Zero, CALLBACK_FUNCTION) <> 0 Then Throw New Exception("无法打开MIDI输入设备:" & InputDeviceName)
            ' The input device delivers MIM_DATA callbacks only after midiInStart.
            midiInStart(hMidiIn)
        End If
    End Sub

    ''' <summary>
    ''' Input is stopped and reset before it is closed, and output is reset before it is closed.
    ''' Each handle is zeroed afterwards, so calling Close again does nothing.
    ''' </summary>
    Public Sub Close()
        If hMidiIn <> IntPtr.Zero Then
            midiInStop(hMidiIn)
            midiInReset(hMidiIn)
            midiInClose(hMidiIn)
            hMidiIn = IntPtr.Zero
        End If
        If hMidiOut <> IntPtr.Zero Then
            midiOutReset(hMidiOut)
            midiOutClose(hMidiOut)
            hMidiOut = IntPtr.Zero
        End If
    End Sub

    ''' <summary>0–127，按比例设到输出设备的左右声道音量。</summary>
    Public Property Volume() As Integer
        Get
            Return m_Volume
        End Get
        Set(ByVal value As Integer)
            ' Example: 64 is kept, then scaled as 64*65535\127 = 33025. A value of 127 maps to
            ' &HFFFF, the full level.
            m_Volume = Math.Max(0, Math.Min(127, value))
            Dim intLevel As Integer = m_Volume * &HFFFF \ 127
            ' The low word is the left channel and the high word the right, so both channels get
            ' the same level. When no output is open, only m_Volume changes.
            If hMidiOut <> IntPtr.Zero Then midiOutSetVolume(hMidiOut, intLevel Or (intLevel << 16))
        End Set
    End Property

    Public Sub PlayNote(ByVal Channel As Integer, ByVal Note As Integer, ByVal Velocity As Integer)
        ' Only the low four bits of Channel are used. Example: channel 17 becomes 1, giving status
        ' &H91.
        SendMessage(&H90 Or (Channel And &HF), Note, Velocity)
    End Sub

    Public Sub StopNote(ByVal Channel As Integer, ByVal Note As Integer, ByVal Velocity As Integer)
        ' Status &H80 is note-off. Velocity is the release velocity.
        SendMessage(&H80 Or (Channel And &HF), Note, Velocity)
    End Sub

    ''' <summary>发送 "SSD1D2" 形式的十六进制短消息，缺少的数据字节按 0 计。</summary>
    Public Sub SendShortMessage(ByVal strMessage As String)
        ' Example: "C0" pads to "C00000", so both data bytes are 0. "903C64" sends status &H90,
        ' note 60 and velocity 100. Characters beyond six are ignored, and non-hex text throws
        ' from CInt.
        strMessage = strMessage.PadRight(6, "0"c)
        SendMessage(CInt("&H" & strMessage.Substring(0, 2)), CInt("&H" & strMessage.Substring(2, 2)), CInt("&H" & strMessage.Substring(4, 2)))
    End Sub

    Private Sub SendMessage(ByVal Status As Integer, ByVal Data1 As Integer, ByVal Data2 As Integer)
        If hMidiOut = IntPtr.Zero Then Exit Sub
        Data1 = Math.Max(0, Math.Min(127, Data1))
        Data2 = Math.Max(0, Math.Min(127, Data2))
        ' The packed word puts status in the low byte, Data1 in the second byte and Data2 in the
        ' third. Example: &H90, 60, 100 gives &H643C90.
        midiOutShortMsg(hMidiOut, (Status And &HFF) Or (Data1 << 8) Or (Data2 << 16))
    End Sub

    Private Sub MidiInMessage(ByVal hIn As IntPtr, ByVal wMsg As Integer, ByVal dwInstance As IntPtr, ByVal dwParam1 As IntPtr, ByVal dwParam2 As IntPtr)
        If wMsg <> MIM_DATA Then Exit Sub
        ' For MIM_DATA, dwParam1 holds the packed short message, with the status in the low byte.
        Dim intMessage As Integer = dwParam1.ToInt32
        ' The channel is the low nibble of the status. The note sits in bits 8–14 and the velocity
        ' in bits 16–22.
        Dim Channel As Byte = CByte(intMessage And &HF)
        Dim Note As Byte = CByte((intMessage >> 8) And &H7F)
        Dim Velocity As Byte = CByte((intMessage >> 16) And &H7F)
        Dim Cancel As Boolean = False
        ' Note-on with velocity 0 is handled as note-off. Other message kinds are neither raised
        ' as events nor forwarded.
        Select Case intMessage And &HF0
            Case &H90
                If Velocity > 0 Then
                    RaiseEvent NoteOn(Channel, Note, Velocity, Cancel)
                    ' The forwarded note uses the values as left by the event handlers, not the
                    ' values that arrived from the device.
                    If Not Cancel Then PlayNote(Channel, Note, Velocity)
                Else
                    RaiseEvent NoteOff(Channel, Note, Velocity, Cancel)
                    If Not Cancel Then StopNote(Channel, Note, Velocity)
                End If
            Case &H80
                RaiseEvent NoteOff(Channel, Note, Velocity, Cancel)
                If Not Cancel Then StopNote(Channel, Note, Velocity)
        End Select
    End Sub
End Class
