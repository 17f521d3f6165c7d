' Lets the user pick a MIDI file, parses it into a SheetMusic.MidiFile and shows it as a
' SheetMusic control placed on this form. Control flows from Button1_Click to OpenMidiFile, then
' RedrawSheetMusic, which asks GetSheetMusicOptions for default settings built from the loaded
' file. The fields midifile, sheetMusicDisplay and zoom are shared by these steps, so a file must
' be loaded before a redraw. A second button makes a Direct3D device and turns a blank bitmap, as
' tall as the sheet music, into a texture.
Imports System.IO

Public Class frmSheetMusicTest
    ''' <summary>
    ''' Stays Nothing until a file parses, and is reset to Nothing when opening fails.
    ''' </summary>
    Dim midifile As SheetMusic.MidiFile 'Midi file to display
    ''' <summary>
    ''' Replaced on every redraw; the old control is disposed first.
    ''' </summary>
    Dim sheetMusicDisplay As SheetMusic.SheetMusic 'Sheet music to display
    Dim ToPage As Integer
    Dim currentpage As Integer
    ''' <summary>
    ''' Scale handed to SetZoom on each redraw, so a new control keeps the same zoom.
    ''' </summary>
    Dim zoom As Single = 1.0F

    ''' <summary>
    ''' Twelve colors rebuilt on each redraw; with more tracks than that, they would have to be
    ''' reused.
    ''' </summary>
    Dim colors() As Color ' Colors for each track
    Dim blackcolors() As Color ' Colors for each track

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim openDialog As New OpenFileDialog
        ' The first filter's pattern is *.mid*, so it matches any extension that starts with mid.
        openDialog.Filter = "Midi Files (*.mid)|*.mid*|All Files (*.*)|*.*"
        openDialog.FilterIndex = 1
        openDialog.RestoreDirectory = True
        openDialog.ShowHelp = True
        If (openDialog.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            OpenMidiFile(openDialog.FileName())
        End If
    End Sub


    Private Sub OpenMidiFile(ByVal filename As String)
        ' Open the given midi file, and redraw the sheet music.
        Try
            ' If parsing throws, the lines after this one are skipped and the title and display
            ' stay as they were.
            midifile = New SheetMusic.MidiFile(filename)
            Me.Text = Path.GetFileName(filename) + " - Midi Sheet Music"
            RedrawSheetMusic()
        Catch e As SheetMusic.MidiFileException
            filename = Path.GetFileName(filename)
            Dim msg As String = ""
            msg = msg + "MidiSheetMusic was unable to open the file " + filename
            msg += vbLf + "It does not appear to be a valid midi file." & vbLf
            MsgBox(msg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, "Error Opening File")
            ' Set only after the message box, so a failed open clears the file but keeps the old
            ' display on screen.
            midifile = Nothing
        Catch e As IO.IOException
            filename = Path.GetFileName(filename)
            Dim msg As String = ""
            msg = msg + "MidiSheetMusic was unable to open the file " + filename
            msg = msg + "because:" + vbLf + e.Message + vbLf
            MsgBox(msg, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, "Error Opening File")
            midifile = Nothing
        End Try
    End Sub

    Private Sub RedrawSheetMusic()
        If (sheetMusicDisplay IsNot Nothing) Then
            sheetMusicDisplay.Dispose()
        End If
        ' Must run before the new control is built, and needs midifile to be set, because the
        ' options read its tracks.
        Dim options As SheetMusic.SheetMusicOptions = GetSheetMusicOptions()
        ' VB array bounds are upper limits, so Color(11) holds twelve entries, indexed 0 to 11.
        Me.colors = New Color(11) {}
        Me.blackcolors = New Color(11) {}
        For i As Integer = 0 To 11
            Me.blackcolors(i) = Color.Black
        Next
        Me.colors(0) = Color.FromArgb(220, 0, 0) ' Red
        Me.colors(1) = Color.FromArgb(255, 120, 120) ' Light Red
        Me.colors(2) = Color.FromArgb(255, 150, 0) ' Orange
        Me.colors(3) = Color.FromArgb(200, 200, 0) ' Yellow
        Me.colors(4) = Color.FromArgb(240, 240, 0) ' Light Yellow
        Me.colors(5) = Color.FromArgb(0, 130, 0) ' Green
        Me.colors(6) = Color.FromArgb(0, 180, 0) ' Light Green
        Me.colors(7) = Color.FromArgb(0, 180, 180) ' Cyan
        Me.colors(8) = Color.FromArgb(0, 0, 160) ' Blue
        Me.colors(9) = Color.FromArgb(80, 80, 255) ' Light Blue
        Me.colors(10) = Color.FromArgb(120, 0, 200) ' Purple
        Me.colors(11) = Color.FromArgb(190, 90, 255) ' Light Purple

        ' Create the sheet music and place it on the form
        sheetMusicDisplay = New SheetMusic.SheetMusic(midifile, options)
        sheetMusicDisplay.SetZoom(Me.zoom)
        sheetMusicDisplay.Parent = Me
        ' The form grows to the control's width plus a 40-pixel margin and keeps its height.
        Me.Size = New System.Drawing.Size(sheetMusicDisplay.Width + 40, Me.Size.Height)
        Me.BackColor = Color.White
    End Sub

    Private Function GetSheetMusicOptions() As SheetMusic.SheetMusicOptions
        ' Set the default configuration options to display
        Dim options As SheetMusic.SheetMusicOptions = New SheetMusic.SheetMusicOptions

        ' One flag per track, for example five tracks give indexes 0 to 4, all set to True so
        ' every track is drawn.
        options.tracks = New Boolean(midifile.Tracks.Count - 1) {}
        For track As Integer = 0 To midifile.Tracks.Count - 1
            options.tracks(track) = True
        Next
        options.large_note_size = False
        options.two_staffs = True
        options.shifttime = 0
        options.shiftkey = 0
        ' Copies the file's timing so the display uses it unchanged, with no time or key shift.
        options.time = midifile.Time

        Return options
    End Function

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim presentPms As New Microsoft.DirectX.Direct3D.PresentParameters
        presentPms.Windowed = True
        presentPms.SwapEffect = Microsoft.DirectX.Direct3D.SwapEffect.Discard
        presentPms.EnableAutoDepthStencil = True
        presentPms.AutoDepthStencilFormat = Microsoft.DirectX.Direct3D.DepthFormat.D16
        ' Uses adapter 0 as a hardware device, with vertex work done in software, drawing into
        ' this form's window.
        Dim Dev As Microsoft.DirectX.Direct3D.Device = New Microsoft.DirectX.Direct3D.Device(0, Microsoft.DirectX.Direct3D.DeviceType.Hardware, Me.Handle, Microsoft.DirectX.Direct3D.CreateFlags.SoftwareVertexProcessing, presentPms)
        ' A blank bitmap 2049 pixels wide and one sheet-music height tall.
        Dim newbmp As New Bitmap(2049, SheetMusic.SheetMusic.SheetMusicHeight)
        Try
            _texttureStaffArrive = Microsoft.DirectX.Direct3D.Texture.FromBitmap(Dev, newbmp, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed)
        Catch ex As Exception
            ' If building the texture straight from the bitmap throws, it is loaded instead from a
            ' stream made from the same bitmap.
            _texttureStaffArrive = Microsoft.DirectX.Direct3D.TextureLoader.FromStream(Dev, FromBmpToStream(newbmp))
        End Try
    End Sub
End Class
