''' <summary>
''' Shows the result of a finished play, combining stored details of the current MIDI file (read
''' from local XML) with the hit counters held by MidiPlayer. The Load handler first fills every
''' label, then reads the hit rate and score back from those labels to decide whether the upload
''' checkbox is enabled, so the comparison must stay after the labels are filled. The confirm
''' handler also uses those label texts as the values to upload. It sends a save request followed by
''' a request for the highest score, then closes the form.
''' </summary>
Public Class frmShowScore
    Private MIDIFileInfo As clsLocalMIDIFileXML.strucMIDIFileInfo
    Private LocalMIDIFileXML As New clsLocalMIDIFileXML
    Private Sub frmShowScore_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MIDIFileInfo = LocalMIDIFileXML.GetMIDIFileInfoFromXML("LocalMIDIFile", IXRAVELMidiInfo.MIDIFile)
        Me.Text = "您的成绩 - " & System.IO.Path.GetFileName(MIDIFileInfo.MIDIFileName)

        With MidiPlayer
          Dim vPlayedNoteCount As Integer = .PlayedNoteCount

          ' Forces the divisor to at least 1 so the hit rate below cannot divide by zero when no
          ' notes were played.
          If vPlayedNoteCount = 0 Then vPlayedNoteCount = 1

          lblMIDITitle.Text = MIDIFileInfo.MIDITitle
          '如库中没有站内MIDI名称，则用文件名(不含后缀名)代替
          If lblMIDITitle.Text = "" Then
            lblMIDITitle.Text = System.IO.Path.GetFileNameWithoutExtension(MIDIFileInfo.MIDIFileName)
          End If
          ' Centers the title using its width after the text has been set.
          lblMIDITitle.Left = (Me.Width - lblMIDITitle.Width) / 2

          lblMIDIID.Text = MIDIFileInfo.ID
          If MIDIFileInfo.Level > -1 Then
            lblLevel.Text = MIDIFileInfo.Level
          Else
            lblLevel.Text = ""
          End If
          ' MIDILength is in milliseconds and is shown as minutes:seconds from midnight, so 185000
          ' becomes 185 seconds, shown as 03:05; an hour or more wraps, because only minutes are
          ' shown.
          lblMIDILength.Text = Format(DateAdd(DateInterval.Second, MIDIFileInfo.MIDILength / 1000, CDate("0:0")), "mm:ss")
          lblBarNum.Text = MIDIFileInfo.BarNum
          lblNoteNum.Text = MIDIFileInfo.NoteNum
          lblDifficulty.Text = Format(MIDIFileInfo.Difficulty, "0.00")

          ' CInt rounds to even, so 50 hits of 80 played gives 62.5, which becomes 62.
          lblYourHitRate.Text = CInt(.GetHitedNoteCount / vPlayedNoteCount * 100)
          lblYourScore.Text = .GetHitedNoteScore
          lblCurrentScoreCreatTime.Text = Format(Now, "yyyy-M-d H:m")
          ' A stored best hit rate of 0 counts as no local record; the blank labels are later read
          ' as 0.
          If MIDIFileInfo.YourHighestHitRate = 0 Then
            '本地无数据
            lblYourHighestHitRate.Text = ""
            lblYourHighestScore.Text = ""
            lblYourHighestScoreCreatTime.Text = ""

          Else
            '有最好命中率 - 本地取
            lblYourHighestHitRate.Text = MIDIFileInfo.YourHighestHitRate
            lblYourHighestScore.Text = MIDIFileInfo.YourHighestScore
            lblYourHighestScoreCreatTime.Text = Format(MIDIFileInfo.YourHighestScoreCreatTime, "yyyy-M-d H:m")
          End If

          If MIDIFileInfo.MemberHighestHitRate = 0 Then
            '本地无数据
            lblMemberHighestHitRate.Text = ""
            lblMemberHighestScore.Text = ""
            lblMemberHighestScoreCreatTime.Text = ""

          Else
            '有会员最好命中率 - 本地取
            lblMemberHighestHitRate.Text = MIDIFileInfo.MemberHighestHitRate
            lblMemberHighestScore.Text = MIDIFileInfo.MemberHighestScore
            lblMemberHighestScoreCreatTime.Text = Format(MIDIFileInfo.MemberHighestScoreCreatTime, "yyyy-M-d H:m")
          End If
          ' When MemberID is 0, the label is left as set in the designer.
          If MIDIFileInfo.HighestScoreMember.MemberID <> 0 Then
            lblHightestScoreMember.Text = "最好成绩保持者：" & MIDIFileInfo.HighestScoreMember.NickName & "(" & MIDIFileInfo.HighestScoreMember.MemberID & ")"
          End If


          lblCleanHit.Text = .GetCleanHitNoteCount
          lblHit.Text = .GetHitNoteCount
          lblGood.Text = .GetGoodNoteCount

          lblMiss.Text = .GetMissNoteCount
          lblFault.Text = .GetFaultNoteCount
          lblNotPlay.Text = .GetNotPlayCount
          lblExtraNote.Text = .GetExtraNoteCount

          lblBonus.Text = .GetKeyOffBonusCount + .GetVelocityCount

        End With

        '比较成绩，看是否可以上传
        Dim vYourHitRate As Integer
        Dim vYourHighestHitRate As Integer
        Dim vYourScore As Integer
        Dim vYourHighestScore As Integer

        ' A blank best value is read as 0, so any positive hit rate beats it.
        vYourHitRate = lblYourHitRate.Text
        vYourHighestHitRate = CInt(IIf(lblYourHighestHitRate.Text = "", 0, lblYourHighestHitRate.Text))
        vYourScore = lblYourScore.Text
        vYourHighestScore = CInt(IIf(lblYourHighestScore.Text = "", 0, lblYourHighestScore.Text))
        ' Only a hit rate from 1 to 100 qualifies. Hit rate decides first and score only breaks
        ' ties: 80 against a best of 75 enables upload even with a lower score, while 75 against
        ' 75 needs a score above the best.
        If vYourHitRate > 0 And vYourHitRate <= 100 And vYourScore >= 0 Then
            If vYourHitRate < vYourHighestHitRate Then
                cbxUploadHighestScore.Enabled = False
            ElseIf vYourHitRate > vYourHighestHitRate Then
                '大于最高命中率
                cbxUploadHighestScore.Enabled = True
            Else
                If vYourScore > vYourHighestScore Then
                    '大于最高分
                    cbxUploadHighestScore.Enabled = True
                Else
                    cbxUploadHighestScore.Enabled = False
                End If
            End If
        Else
            cbxUploadHighestScore.Enabled = False
        End If

        ' When MidiPlayer says this play is not recorded, upload stays disabled whatever the
        ' comparison found.
        If MidiPlayer.UploadScore = False Then
            '本次播放不记录 
            cbxUploadHighestScore.Enabled = False
        End If
 
    End Sub

    Private Sub btnConfirm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfirm.Click
        '上传成绩
        If cbxUploadHighestScore.Enabled = True And cbxUploadHighestScore.Checked = True Then
            ' A MemberID of 0 means no user is logged in.
            If IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID = 0 Then
                '没有登录，不能上传最好成绩
                MsgBox("您尚未登录，不能上传最好成绩。", vbOKOnly + vbExclamation, "上传最好成绩")
            Else
                ' Nothing is sent without a positive resource ID, and no message is shown in that
                ' case.
                If IXRAVELMidiInfo.MidiInfo.MIDIResourceID > 0 Then
                    IXRAVELNet.RequestSaveMIDIHighestScore(IXRAVELMidiInfo.MidiInfo.MIDIResourceID, IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID, lblYourHitRate.Text, lblYourScore.Text)
                    IXRAVELNet.RequestMIDIHighestScore(IXRAVELMidiInfo.MidiInfo.MIDIResourceID, IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID)

                End If

            End If
        End If
        ' The form closes whether or not anything was uploaded.
        Me.Close()

    End Sub
End Class
