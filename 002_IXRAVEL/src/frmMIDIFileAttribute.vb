''' <summary>
''' Shows a properties dialog for one MIDI file. Before the form loads, the caller must set
''' MIDIFileName and strType ("LocalMIDIFile" or "NetMIDIFile"). On load, the form fetches the
''' file's info record from the local XML store and fills the labels from it. If the file has a
''' server ID, the form also sends network requests. The review and rank buttons reuse the same
''' record's ID and file name to open their own modal dialogs.
''' </summary>
Public Class frmMIDIFileAttribute
    Public MIDIFileName As String
    Public strType As String
    ''' <summary>
    ''' Filled once in Load and read again by both button handlers, so those handlers rely on Load
    ''' having run first.
    ''' </summary>
    Private MIDIFileInfo As clsLocalMIDIFileXML.strucMIDIFileInfo
    Private LocalMIDIFileXML As New clsLocalMIDIFileXML

    Private Sub frmMIDIFileAttrbute_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MIDIFileInfo = LocalMIDIFileXML.GetMIDIFileInfoFromXML(strType, MIDIFileName)

        ' Any other strType leaves the caption at its designer default.
        Select Case strType
            Case "LocalMIDIFile"
                Me.Text = System.IO.Path.GetFileName(MIDIFileName) & " 属性"
            Case "NetMIDIFile"
                Me.Text = MIDIFileInfo.MIDITitle & " 属性"
        End Select
        Me.lblMIDITitle.Text = MIDIFileInfo.MIDITitle
        If Me.lblMIDITitle.Text = "" Then Me.lblMIDITitle.Text = System.IO.Path.GetFileNameWithoutExtension(MIDIFileName)
        ' Centres the title: for a 400-wide form and a 150-wide label, Left = (400 - 150) / 2 =
        ' 125; odd differences give a fractional result that is rounded on assignment to the
        ' integer Left.
        Me.lblMIDITitle.Left = (Me.Width - Me.lblMIDITitle.Width) / 2

        Me.lblID.Text = MIDIFileInfo.ID
        ' An ID of zero or below marks a file with no server record, so the server-backed review
        ' and rank views stay disabled.
        If MIDIFileInfo.ID > 0 Then
            btnViewReview.Enabled = True
            btnViewRank.Enabled = True
        Else
            btnViewReview.Enabled = False
            btnViewRank.Enabled = False
        End If
        Me.lblRating.Text = MIDIFileInfo.Rating
        ' A Level of -1 or lower means no level and shows as blank.
        If MIDIFileInfo.Level > -1 Then
            Me.lblLevel.Text = MIDIFileInfo.Level
        Else
            Me.lblLevel.Text = ""
        End If
        ' MIDILength is in milliseconds, added as seconds to midnight: 125000 becomes 125 s and
        ' shows "02:05". The "mm" part is minutes within the hour, so lengths of an hour or more
        ' wrap.
        Me.lblMIDILength.Text = Format(DateAdd(DateInterval.Second, MIDIFileInfo.MIDILength / 1000, CDate("0:0")), "mm:ss")
        Me.lblBarNum.Text = MIDIFileInfo.BarNum
        Me.lblNoteNum.Text = MIDIFileInfo.NoteNum
        ' Shows up to two decimals without padding: 3.456 shows "3.46", and 4 shows "4".
        Me.lblDifficulty.Text = Format(MIDIFileInfo.Difficulty, "0.##")
        If MIDIFileInfo.Fingers = True Then
            Me.lblFingers.Text = "√"
        Else
            Me.lblFingers.Text = ""
        End If
        Me.lblDownloadNum.Text = MIDIFileInfo.DownloadNum
        Me.lblReviewNum.Text = MIDIFileInfo.ReviewNum

        ' Only local files show a path; network files leave it blank.
        If strType = "LocalMIDIFile" Then '本地文件
            Me.lblPath.Text = MIDIFileInfo.MIDIFileName
        Else
            Me.lblPath.Text = ""
        End If
        Me.lblMIDIAlias.Text = MIDIFileInfo.MIDIAlias
        Me.lblAuthor.Text = MIDIFileInfo.Author
        Me.lblCategory.Text = MIDIFileInfo.Category
        Me.lblRemarks.Text = MIDIFileInfo.Remarks
        ' A MemberID of 0 means there is no uploader, so only the label prefix is shown.
        If MIDIFileInfo.Uploader.MemberID <> 0 Then
            Me.lblUploaderAndCreatTime.Text = "上传会员：" & MIDIFileInfo.Uploader.NickName & "(" & MIDIFileInfo.Uploader.MemberID & ")  " & _
                            "上传时间：" & Format(MIDIFileInfo.CreatTime, "yyyy-M-d H:m")
        Else
            Me.lblUploaderAndCreatTime.Text = "上传者："
        End If
        ' A hit rate of exactly 0 is treated as having no personal record, so all four of the
        ' user's own fields are blanked together.
        If MIDIFileInfo.YourHighestHitRate = 0 Then
            Me.lblYourRank.Text = ""
            Me.lblYourHighestHitRate.Text = ""
            Me.lblYourHighestScore.Text = ""
            Me.lblYourHighestScoreCreatTime.Text = ""
        Else
            Me.lblYourRank.Text = MIDIFileInfo.YourRank
            Me.lblYourHighestHitRate.Text = MIDIFileInfo.YourHighestHitRate
            Me.lblYourHighestScore.Text = MIDIFileInfo.YourHighestScore
            Me.lblYourHighestScoreCreatTime.Text = Format(MIDIFileInfo.YourHighestScoreCreatTime, "yyyy-M-d H:m")
        End If
        If MIDIFileInfo.MemberHighestHitRate = 0 Then
            Me.lblMemberRank.Text = ""
            Me.lblMemberHighestHitRate.Text = ""
            Me.lblMemberHighestScore.Text = ""
            Me.lblMemberHighestScoreCreatTime.Text = ""
        Else
            Me.lblMemberRank.Text = MIDIFileInfo.MemberRank
            Me.lblMemberHighestHitRate.Text = MIDIFileInfo.MemberHighestHitRate
            Me.lblMemberHighestScore.Text = MIDIFileInfo.MemberHighestScore
            Me.lblMemberHighestScoreCreatTime.Text = Format(MIDIFileInfo.MemberHighestScoreCreatTime, "yyyy-M-d H:m")
        End If
        ' As with the uploader, MemberID 0 means there is no record holder.
        If MIDIFileInfo.HighestScoreMember.MemberID <> 0 Then
            Me.lblHightestScoreMember.Text = "纪录保持者：" & MIDIFileInfo.HighestScoreMember.NickName & "(" & MIDIFileInfo.HighestScoreMember.MemberID & ")"
        Else
            Me.lblHightestScoreMember.Text = "纪录保持者："
        End If
        ' The replies come back later through IXRAVELNet. The best-score request also needs a
        ' logged-in member.
        If MIDIFileInfo.ID > 0 Then
            IXRAVELNet.RequestMIDIDetailsInfo(MIDIFileInfo.ID, MIDIFileInfo.EditTime) '请求本曲的详细信息，为了评论时的编辑时间对比
            IXRAVELNet.RequestMIDIDynamicInfo(MIDIFileInfo.ID)
            If IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID > 0 Then
                IXRAVELNet.RequestMIDIHighestScore(MIDIFileInfo.ID, IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID)
            End If
        End If
    End Sub

    Private Sub btnConfirm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfirm.Click
        ' Closes the form and then releases its resources. The form instance is not usable after
        ' this.
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub btnViewReview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewReview.Click
        Dim frmviewReviewInfo As New frmviewReviewInfo
        frmviewReviewInfo.MIDIID = MIDIFileInfo.ID
        frmviewReviewInfo.MIDIFileName = MIDIFileInfo.MIDIFileName
        ' ShowDialog blocks until the review form closes, and it is then disposed. Each click
        ' builds a fresh form.
        frmviewReviewInfo.ShowDialog()
        frmviewReviewInfo.Dispose()
    End Sub

    Private Sub btnViewRank_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewRank.Click
        Dim frmViewMIDIScoreRankInfo As New frmViewMIDIScoreRankInfo
        frmViewMIDIScoreRankInfo.MIDIID = MIDIFileInfo.ID
        frmViewMIDIScoreRankInfo.MIDIFileName = MIDIFileInfo.MIDIFileName
        ' Works the same way as the review button: a modal dialog, then disposed, with a new
        ' instance on every click.
        frmViewMIDIScoreRankInfo.ShowDialog()
        frmViewMIDIScoreRankInfo.Dispose()
    End Sub
End Class
