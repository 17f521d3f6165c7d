Option Strict On
Option Explicit On

Imports System.IO

''' <summary>
''' Plays one MIDI file at a time through MCI command strings, always under the alias "music".
''' Status is Playing after PlayMidiFile and Stopped after StopMidi or once MCI reports "stopped".
''' </summary>
Public Class clsMIDIFileAPIPlayer
    ' The callback function is set to 0, so the player
    ' just plays the MIDI without calling any function.

    Private Declare Function mciSendString Lib "Winmm.dll" Alias "mciSendStringA" (ByVal lpstrCommand As String, _
                                         ByVal lpstrReturnString As String, ByVal uReturnLength As Integer, ByVal hwndCallback As Integer) As Integer
    Private Declare Function mciGetErrorString Lib "winmm.dll" Alias "mciGetErrorStringA" (ByVal dwError As Integer, ByVal lpstrBuffer As String, ByVal uLength As Integer) As Integer

    Public Enum enumMIDIPlayerStatus
        Stopped = 0
        Playing = 1
    End Enum

    Private m_Status As Integer

    Public ReadOnly Property Status() As Integer
        Get
            Dim sStatus As String = New String(CChar(" "), 128)

            ' The mode reply is written into the 128-character buffer. "stopped" is exactly
            ' seven characters, so comparing only the first seven ignores the padding after
            ' it. Any other mode leaves m_Status as it was.
            Call mciSendString("STATUS music MODE", sStatus, 128, 0)
            sStatus = sStatus.Substring(0, 7)
            If sStatus = "stopped" Then
                m_Status = enumMIDIPlayerStatus.Stopped
            End If
            Return m_Status
        End Get
    End Property

    Public Sub PlayMidiFile(ByVal MusicFile As String)
        Dim retvalue As Integer
        Dim rtnmsg As String
        Dim thecmd As String
        Dim retbuffer As String

        ' A missing file makes the call do nothing, and Status keeps its earlier value.
        If File.Exists(MusicFile) Then
            rtnmsg = New String(CChar(" "), 128)
            ' Close player
            thecmd = "stop music"
            retbuffer = ""
            Call mciSendString(thecmd, retbuffer, 0, 0)
            thecmd = "close music"
            retbuffer = ""
            Call mciSendString(thecmd, retbuffer, 0, 0)
            ' open the player
            thecmd = "open """ & MusicFile & """ alias music"
            retbuffer = ""
            retvalue = mciSendString(thecmd, retbuffer, 0, 0)
            ' Play file
            thecmd = "play music"
            retbuffer = ""
            retvalue = mciSendString(thecmd, retbuffer, 0, 0)
            If retvalue <> 0 Then
                retvalue = mciGetErrorString(retvalue, rtnmsg, 128)
                ' The error text ends at the first null character, and only the part before it
                ' is printed.
                Debug.Print(Left(rtnmsg, InStr(1, rtnmsg, Chr(0), CompareMethod.Text) - 1))
                ' Nothing plays, so the status stays as it was.
                Exit Sub
            End If
            m_Status = enumMIDIPlayerStatus.Playing
        End If
    End Sub

    Public Function StopMidi() As Boolean
        Dim thecmd As String
        Dim retbuffer As String

        ' Close player
        thecmd = "stop music"
        retbuffer = ""
        ' The result reflects only the stop command; close is sent whatever it returns.
        StopMidi = (mciSendString(thecmd, retbuffer, 0, 0) = 0)

        thecmd = "close music"
        retbuffer = ""
        Call mciSendString(thecmd, retbuffer, 0, 0)
        m_Status = enumMIDIPlayerStatus.Stopped
    End Function

    Private Function PauseMidi() As Boolean
        Dim thecmd As String
        Dim retbuffer As String

        ' Pause the player
        thecmd = "pause music"
        retbuffer = ""
        PauseMidi = (mciSendString(thecmd, retbuffer, 0, 0) = 0)
    End Function

    Private Function ContinueMidi() As Boolean
        Dim thecommand As String
        Dim retbuffer As String

        ' "continue" the player
        thecommand = "play music"
        retbuffer = ""
        ContinueMidi = (mciSendString(thecommand, retbuffer, 0, 0) = 0)
    End Function
End Class
