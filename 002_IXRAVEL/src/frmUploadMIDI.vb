''' <summary>
''' Lets the user pick a .mid file, shows its title and each track's title and note count, then
''' uploads it to the web server with a name, remarks and a fingering flag. The browse handler
''' parses the file through clsMIDIFileInfo, sets bolFingers and enables the upload button. The
''' upload handler then reads bolFingers and the text boxes, so browsing must come before uploading.
''' </summary>
Public Class frmUploadMIDI
    '标识是否有指法音轨
    Dim bolFingers As Boolean

    ''' <summary>
    ''' 浏览待上传的 MIDI 文件
    ''' </summary>
    ''' <param name="sender">引发事件的对象</param>
    ''' <param name="e">事件参数</param>
    Private Sub btnReview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReview.Click
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            Dim MIDI As New clsMIDIFileInfo

            MIDI.MIDIFile = OpenFileDialog1.FileName
            ' An empty path leaves the previous file's details and the upload button as they were.
            If MIDI.MIDIFile <> "" Then
                txtMIDIFileName.Text = MIDI.MIDIFile

                With txtMIDIFileInfo
                    .Text = ""

                    .Text &= "标题：" & MIDI.MidiInfo.Title & vbNewLine
                    .Text &= "音轨（" & MIDI.MidiInfo.NumberOfTracks & "个）：" & vbNewLine

                    ' Reset before scanning so a fingering track in an earlier file does not carry
                    ' over.
                    bolFingers = False
                    For t As Integer = 0 To MIDI.MidiInfo.NumberOfTracks - 1
                        .Text &= "  音轨" & t & vbNewLine
                        .Text &= "    标题：" & MIDI.MidiInfo.TrackInfo(t).Title & vbNewLine
                        .Text &= "    音符：" & MIDI.MidiInfo.TrackInfo(t).NoteNum & "个" & vbNewLine
                        ' Any single track whose title exactly equals this marker title is enough
                        ' to set the flag.
                        If MIDI.MidiInfo.TrackInfo(t).Title = "YOPOYA指法" Then bolFingers = True
                    Next

                    .Text &= "指法：" & IIf(bolFingers, "有", "没有")

                    btnUpload.Enabled = True
                End With

                ' The default name is the file name without folder or extension, so
                ' C:\songs\tune.mid gives "tune", which the user can edit.
                txtMIDIName.Text = IO.Path.GetFileNameWithoutExtension(txtMIDIFileName.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' 初始化对话框
    ''' </summary>
    ''' <param name="sender">引发事件的对象</param>
    ''' <param name="e">事件参数</param>
    Private Sub frmUploadMIDI_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The dialog opens in the application folder and shows only *.mid files.
        With OpenFileDialog1
            .FileName = ""
            .InitialDirectory = Application.StartupPath
            .Title = "打开MIDI文件"
            .Filter = "MIDI文件 (*.mid)|*.mid"
            .FilterIndex = 1
        End With
    End Sub

    ''' <summary>
    ''' 上传文件
    ''' </summary>
    ''' <param name="sender">引发事件的对象</param>
    ''' <param name="e">事件参数</param>
    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        ' A name of only spaces is rejected too, since it is trimmed first.
        If txtMIDIName.Text.Trim = "" Then
            MsgBox("您必须给MIDI指定名称。", MsgBoxStyle.Exclamation, "IXRAVEL")
            txtMIDIName.Focus()
            Exit Sub
        End If

        Try
            Me.Text = "上传 MIDI 文件到 IXRAVEL 服务器 - 正在上传..."
            ' The name and remarks are trimmed and escaped for the query string, and Fingers is
            ' sent as 1 or 0. The upload sends no credentials, shows no progress dialog and uses a
            ' 100000 ms timeout.
            My.Computer.Network.UploadFile(txtMIDIFileName.Text, "http://" & IXRAVELNet.WebServer & "/Uploads/UploadMIDI.aspx?Uploader=" & IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID & "&MIDIName=" & Uri.EscapeDataString(txtMIDIName.Text.Trim) & "&Remarks=" & Uri.EscapeDataString(txtRemarks.Text.Trim) & "&Fingers=" & IIf(bolFingers, 1, 0), "", "", False, 100000)
        Catch ex As Exception
            ' Any exception ends the upload here, so the success message below appears only when
            ' UploadFile returned normally.
            MsgBox("上传MIDI文件失败", MsgBoxStyle.Exclamation, "IXRAVEL")
            Me.Text = "上传 MIDI 文件到 IXRAVEL 服务器"
            Exit Sub
        End Try
        MsgBox("上传MIDI文件成功,感谢您对 IXRAVEL 的支持。", MsgBoxStyle.Information, "IXRAVEL")

        Me.Text = "上传 MIDI 文件到 IXRAVEL 服务器"
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
        Me.Dispose()
    End Sub
End Class
