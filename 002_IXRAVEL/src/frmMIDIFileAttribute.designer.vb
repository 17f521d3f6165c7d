<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMIDIFileAttribute
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblMIDITitle = New System.Windows.Forms.Label
        Me.btnConfirm = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.lblYourHighestHitRate = New System.Windows.Forms.Label
        Me.lblMemberHighestHitRate = New System.Windows.Forms.Label
        Me.lblYourHighestScore = New System.Windows.Forms.Label
        Me.lblMemberHighestScore = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.lblMIDILength = New System.Windows.Forms.Label
        Me.lblBarNum = New System.Windows.Forms.Label
        Me.lblNoteNum = New System.Windows.Forms.Label
        Me.lblHightestScoreMember = New System.Windows.Forms.Label
        Me.lblMemberHighestScoreCreatTime = New System.Windows.Forms.Label
        Me.lblYourHighestScoreCreatTime = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.lblDifficulty = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.lblFingers = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.lblDownloadNum = New System.Windows.Forms.Label
        Me.lblUploaderAndCreatTime = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.lblMIDIAlias = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.lblAuthor = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.lblCategory = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.lblRemarks = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.lblPath = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.lblReviewNum = New System.Windows.Forms.Label
        Me.btnViewReview = New System.Windows.Forms.Button
        Me.lblYourRank = New System.Windows.Forms.Label
        Me.lblMemberRank = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.lblID = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.lblLevel = New System.Windows.Forms.Label
        Me.btnViewRank = New System.Windows.Forms.Button
        Me.Label22 = New System.Windows.Forms.Label
        Me.lblRating = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblMIDITitle
        '
        Me.lblMIDITitle.AutoSize = True
        Me.lblMIDITitle.Font = New System.Drawing.Font("黑体", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblMIDITitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblMIDITitle.Location = New System.Drawing.Point(202, 14)
        Me.lblMIDITitle.Name = "lblMIDITitle"
        Me.lblMIDITitle.Size = New System.Drawing.Size(89, 20)
        Me.lblMIDITitle.TabIndex = 11
        Me.lblMIDITitle.Text = "MIDI名称"
        '
        'btnConfirm
        '
        Me.btnConfirm.Location = New System.Drawing.Point(472, 493)
        Me.btnConfirm.Name = "btnConfirm"
        Me.btnConfirm.Size = New System.Drawing.Size(75, 23)
        Me.btnConfirm.TabIndex = 12
        Me.btnConfirm.Text = "关闭"
        Me.btnConfirm.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Location = New System.Drawing.Point(19, 389)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(115, 26)
        Me.Label1.TabIndex = 10
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Location = New System.Drawing.Point(19, 414)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(115, 26)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "您的最好成绩"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Location = New System.Drawing.Point(19, 439)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(115, 26)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "会员最好成绩"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Location = New System.Drawing.Point(221, 389)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(93, 26)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "命中率%"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label5
        '
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Location = New System.Drawing.Point(313, 389)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(97, 26)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "得分"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblYourHighestHitRate
        '
        Me.lblYourHighestHitRate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblYourHighestHitRate.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblYourHighestHitRate.Location = New System.Drawing.Point(221, 414)
        Me.lblYourHighestHitRate.Name = "lblYourHighestHitRate"
        Me.lblYourHighestHitRate.Size = New System.Drawing.Size(93, 26)
        Me.lblYourHighestHitRate.TabIndex = 10
        Me.lblYourHighestHitRate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMemberHighestHitRate
        '
        Me.lblMemberHighestHitRate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMemberHighestHitRate.ForeColor = System.Drawing.Color.Red
        Me.lblMemberHighestHitRate.Location = New System.Drawing.Point(221, 439)
        Me.lblMemberHighestHitRate.Name = "lblMemberHighestHitRate"
        Me.lblMemberHighestHitRate.Size = New System.Drawing.Size(93, 26)
        Me.lblMemberHighestHitRate.TabIndex = 10
        Me.lblMemberHighestHitRate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblYourHighestScore
        '
        Me.lblYourHighestScore.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblYourHighestScore.Location = New System.Drawing.Point(313, 414)
        Me.lblYourHighestScore.Name = "lblYourHighestScore"
        Me.lblYourHighestScore.Size = New System.Drawing.Size(97, 26)
        Me.lblYourHighestScore.TabIndex = 10
        Me.lblYourHighestScore.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMemberHighestScore
        '
        Me.lblMemberHighestScore.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMemberHighestScore.ForeColor = System.Drawing.Color.Red
        Me.lblMemberHighestScore.Location = New System.Drawing.Point(313, 439)
        Me.lblMemberHighestScore.Name = "lblMemberHighestScore"
        Me.lblMemberHighestScore.Size = New System.Drawing.Size(97, 26)
        Me.lblMemberHighestScore.TabIndex = 10
        Me.lblMemberHighestScore.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Location = New System.Drawing.Point(160, 46)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(65, 26)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "长度"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label7.Location = New System.Drawing.Point(224, 46)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(55, 26)
        Me.Label7.TabIndex = 10
        Me.Label7.Text = "小节数"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label8
        '
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label8.Location = New System.Drawing.Point(278, 46)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(55, 26)
        Me.Label8.TabIndex = 10
        Me.Label8.Text = "音符数"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMIDILength
        '
        Me.lblMIDILength.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMIDILength.Location = New System.Drawing.Point(160, 71)
        Me.lblMIDILength.Name = "lblMIDILength"
        Me.lblMIDILength.Size = New System.Drawing.Size(65, 26)
        Me.lblMIDILength.TabIndex = 10
        Me.lblMIDILength.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblBarNum
        '
        Me.lblBarNum.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblBarNum.Location = New System.Drawing.Point(224, 71)
        Me.lblBarNum.Name = "lblBarNum"
        Me.lblBarNum.Size = New System.Drawing.Size(55, 26)
        Me.lblBarNum.TabIndex = 10
        Me.lblBarNum.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNoteNum
        '
        Me.lblNoteNum.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblNoteNum.Location = New System.Drawing.Point(278, 71)
        Me.lblNoteNum.Name = "lblNoteNum"
        Me.lblNoteNum.Size = New System.Drawing.Size(55, 26)
        Me.lblNoteNum.TabIndex = 10
        Me.lblNoteNum.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblHightestScoreMember
        '
        Me.lblHightestScoreMember.AutoSize = True
        Me.lblHightestScoreMember.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblHightestScoreMember.Location = New System.Drawing.Point(19, 471)
        Me.lblHightestScoreMember.Name = "lblHightestScoreMember"
        Me.lblHightestScoreMember.Size = New System.Drawing.Size(77, 12)
        Me.lblHightestScoreMember.TabIndex = 10
        Me.lblHightestScoreMember.Text = "纪录保持者："
        '
        'lblMemberHighestScoreCreatTime
        '
        Me.lblMemberHighestScoreCreatTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMemberHighestScoreCreatTime.Location = New System.Drawing.Point(409, 439)
        Me.lblMemberHighestScoreCreatTime.Name = "lblMemberHighestScoreCreatTime"
        Me.lblMemberHighestScoreCreatTime.Size = New System.Drawing.Size(136, 26)
        Me.lblMemberHighestScoreCreatTime.TabIndex = 20
        Me.lblMemberHighestScoreCreatTime.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblYourHighestScoreCreatTime
        '
        Me.lblYourHighestScoreCreatTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblYourHighestScoreCreatTime.Location = New System.Drawing.Point(409, 414)
        Me.lblYourHighestScoreCreatTime.Name = "lblYourHighestScoreCreatTime"
        Me.lblYourHighestScoreCreatTime.Size = New System.Drawing.Size(136, 26)
        Me.lblYourHighestScoreCreatTime.TabIndex = 22
        Me.lblYourHighestScoreCreatTime.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label18
        '
        Me.Label18.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label18.Location = New System.Drawing.Point(409, 389)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(136, 26)
        Me.Label18.TabIndex = 19
        Me.Label18.Text = "纪录创造时间"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label9
        '
        Me.Label9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label9.Location = New System.Drawing.Point(332, 46)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(55, 26)
        Me.Label9.TabIndex = 10
        Me.Label9.Text = "难度"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDifficulty
        '
        Me.lblDifficulty.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDifficulty.Location = New System.Drawing.Point(332, 71)
        Me.lblDifficulty.Name = "lblDifficulty"
        Me.lblDifficulty.Size = New System.Drawing.Size(55, 26)
        Me.lblDifficulty.TabIndex = 10
        Me.lblDifficulty.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label10
        '
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label10.Location = New System.Drawing.Point(386, 46)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(41, 26)
        Me.Label10.TabIndex = 10
        Me.Label10.Text = "指法"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFingers
        '
        Me.lblFingers.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFingers.Location = New System.Drawing.Point(386, 71)
        Me.lblFingers.Name = "lblFingers"
        Me.lblFingers.Size = New System.Drawing.Size(41, 26)
        Me.lblFingers.TabIndex = 10
        Me.lblFingers.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label12
        '
        Me.Label12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label12.Location = New System.Drawing.Point(426, 46)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(60, 26)
        Me.Label12.TabIndex = 10
        Me.Label12.Text = "下载"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDownloadNum
        '
        Me.lblDownloadNum.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDownloadNum.Location = New System.Drawing.Point(426, 71)
        Me.lblDownloadNum.Name = "lblDownloadNum"
        Me.lblDownloadNum.Size = New System.Drawing.Size(60, 26)
        Me.lblDownloadNum.TabIndex = 10
        Me.lblDownloadNum.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblUploaderAndCreatTime
        '
        Me.lblUploaderAndCreatTime.AutoSize = True
        Me.lblUploaderAndCreatTime.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblUploaderAndCreatTime.Location = New System.Drawing.Point(19, 358)
        Me.lblUploaderAndCreatTime.Name = "lblUploaderAndCreatTime"
        Me.lblUploaderAndCreatTime.Size = New System.Drawing.Size(53, 12)
        Me.lblUploaderAndCreatTime.TabIndex = 10
        Me.lblUploaderAndCreatTime.Text = "上传者："
        '
        'Label11
        '
        Me.Label11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label11.Location = New System.Drawing.Point(19, 134)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(60, 26)
        Me.Label11.TabIndex = 10
        Me.Label11.Text = "别名"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMIDIAlias
        '
        Me.lblMIDIAlias.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMIDIAlias.Location = New System.Drawing.Point(78, 134)
        Me.lblMIDIAlias.Name = "lblMIDIAlias"
        Me.lblMIDIAlias.Padding = New System.Windows.Forms.Padding(3)
        Me.lblMIDIAlias.Size = New System.Drawing.Size(467, 26)
        Me.lblMIDIAlias.TabIndex = 10
        Me.lblMIDIAlias.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label14
        '
        Me.Label14.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label14.Location = New System.Drawing.Point(19, 159)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(60, 26)
        Me.Label14.TabIndex = 10
        Me.Label14.Text = "作者"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblAuthor
        '
        Me.lblAuthor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblAuthor.Location = New System.Drawing.Point(78, 159)
        Me.lblAuthor.Name = "lblAuthor"
        Me.lblAuthor.Padding = New System.Windows.Forms.Padding(3)
        Me.lblAuthor.Size = New System.Drawing.Size(467, 26)
        Me.lblAuthor.TabIndex = 10
        Me.lblAuthor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label16
        '
        Me.Label16.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label16.Location = New System.Drawing.Point(19, 184)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(60, 26)
        Me.Label16.TabIndex = 10
        Me.Label16.Text = "分类"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCategory
        '
        Me.lblCategory.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCategory.Location = New System.Drawing.Point(78, 184)
        Me.lblCategory.Name = "lblCategory"
        Me.lblCategory.Padding = New System.Windows.Forms.Padding(3)
        Me.lblCategory.Size = New System.Drawing.Size(467, 26)
        Me.lblCategory.TabIndex = 10
        Me.lblCategory.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label19
        '
        Me.Label19.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label19.Location = New System.Drawing.Point(19, 209)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(60, 143)
        Me.Label19.TabIndex = 10
        Me.Label19.Text = "备注"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblRemarks
        '
        Me.lblRemarks.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblRemarks.Location = New System.Drawing.Point(78, 209)
        Me.lblRemarks.Name = "lblRemarks"
        Me.lblRemarks.Padding = New System.Windows.Forms.Padding(3)
        Me.lblRemarks.Size = New System.Drawing.Size(467, 143)
        Me.lblRemarks.TabIndex = 10
        '
        'Label13
        '
        Me.Label13.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label13.Location = New System.Drawing.Point(19, 109)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(60, 26)
        Me.Label13.TabIndex = 10
        Me.Label13.Text = "文件"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblPath
        '
        Me.lblPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblPath.Location = New System.Drawing.Point(78, 109)
        Me.lblPath.Name = "lblPath"
        Me.lblPath.Padding = New System.Windows.Forms.Padding(3)
        Me.lblPath.Size = New System.Drawing.Size(467, 26)
        Me.lblPath.TabIndex = 10
        Me.lblPath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label15
        '
        Me.Label15.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label15.Location = New System.Drawing.Point(485, 46)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(60, 26)
        Me.Label15.TabIndex = 10
        Me.Label15.Text = "评论"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblReviewNum
        '
        Me.lblReviewNum.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblReviewNum.Location = New System.Drawing.Point(485, 71)
        Me.lblReviewNum.Name = "lblReviewNum"
        Me.lblReviewNum.Size = New System.Drawing.Size(60, 26)
        Me.lblReviewNum.TabIndex = 10
        Me.lblReviewNum.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnViewReview
        '
        Me.btnViewReview.Location = New System.Drawing.Point(382, 493)
        Me.btnViewReview.Name = "btnViewReview"
        Me.btnViewReview.Size = New System.Drawing.Size(80, 23)
        Me.btnViewReview.TabIndex = 12
        Me.btnViewReview.Text = "评论与评分"
        Me.btnViewReview.UseVisualStyleBackColor = True
        '
        'lblYourRank
        '
        Me.lblYourRank.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblYourRank.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblYourRank.Location = New System.Drawing.Point(133, 414)
        Me.lblYourRank.Name = "lblYourRank"
        Me.lblYourRank.Size = New System.Drawing.Size(89, 26)
        Me.lblYourRank.TabIndex = 10
        Me.lblYourRank.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMemberRank
        '
        Me.lblMemberRank.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMemberRank.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblMemberRank.ForeColor = System.Drawing.Color.Red
        Me.lblMemberRank.Location = New System.Drawing.Point(133, 439)
        Me.lblMemberRank.Name = "lblMemberRank"
        Me.lblMemberRank.Size = New System.Drawing.Size(89, 26)
        Me.lblMemberRank.TabIndex = 10
        Me.lblMemberRank.Text = "1"
        Me.lblMemberRank.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label21
        '
        Me.Label21.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label21.Location = New System.Drawing.Point(133, 389)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(89, 26)
        Me.Label21.TabIndex = 10
        Me.Label21.Text = "排名"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label17
        '
        Me.Label17.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label17.Location = New System.Drawing.Point(19, 46)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(60, 26)
        Me.Label17.TabIndex = 10
        Me.Label17.Text = "编号"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblID
        '
        Me.lblID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblID.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblID.Location = New System.Drawing.Point(19, 71)
        Me.lblID.Name = "lblID"
        Me.lblID.Size = New System.Drawing.Size(60, 26)
        Me.lblID.TabIndex = 10
        Me.lblID.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label20
        '
        Me.Label20.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label20.Location = New System.Drawing.Point(78, 46)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(42, 26)
        Me.Label20.TabIndex = 10
        Me.Label20.Text = "级别"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLevel
        '
        Me.lblLevel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblLevel.Location = New System.Drawing.Point(78, 71)
        Me.lblLevel.Name = "lblLevel"
        Me.lblLevel.Size = New System.Drawing.Size(42, 26)
        Me.lblLevel.TabIndex = 10
        Me.lblLevel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnViewRank
        '
        Me.btnViewRank.Location = New System.Drawing.Point(297, 493)
        Me.btnViewRank.Name = "btnViewRank"
        Me.btnViewRank.Size = New System.Drawing.Size(75, 23)
        Me.btnViewRank.TabIndex = 12
        Me.btnViewRank.Text = "浏览排名"
        Me.btnViewRank.UseVisualStyleBackColor = True
        '
        'Label22
        '
        Me.Label22.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label22.Location = New System.Drawing.Point(119, 46)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(42, 26)
        Me.Label22.TabIndex = 10
        Me.Label22.Text = "评分"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblRating
        '
        Me.lblRating.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblRating.Location = New System.Drawing.Point(119, 71)
        Me.lblRating.Name = "lblRating"
        Me.lblRating.Size = New System.Drawing.Size(42, 26)
        Me.lblRating.TabIndex = 10
        Me.lblRating.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmMIDIFileAttribute
        '
        Me.AcceptButton = Me.btnConfirm
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(564, 536)
        Me.Controls.Add(Me.lblMemberHighestScoreCreatTime)
        Me.Controls.Add(Me.lblYourHighestScoreCreatTime)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.Label21)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnViewRank)
        Me.Controls.Add(Me.btnViewReview)
        Me.Controls.Add(Me.btnConfirm)
        Me.Controls.Add(Me.lblMIDITitle)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblMemberRank)
        Me.Controls.Add(Me.lblYourRank)
        Me.Controls.Add(Me.lblMemberHighestScore)
        Me.Controls.Add(Me.lblYourHighestScore)
        Me.Controls.Add(Me.lblMemberHighestHitRate)
        Me.Controls.Add(Me.lblYourHighestHitRate)
        Me.Controls.Add(Me.lblReviewNum)
        Me.Controls.Add(Me.lblDownloadNum)
        Me.Controls.Add(Me.lblFingers)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.lblDifficulty)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.lblNoteNum)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.lblRemarks)
        Me.Controls.Add(Me.lblCategory)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.lblAuthor)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.lblPath)
        Me.Controls.Add(Me.lblMIDIAlias)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.lblBarNum)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.lblRating)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.lblLevel)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.lblID)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.lblMIDILength)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblUploaderAndCreatTime)
        Me.Controls.Add(Me.lblHightestScoreMember)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMIDIFileAttribute"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmMIDIFileAttrbute"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblMIDITitle As System.Windows.Forms.Label
    Friend WithEvents btnConfirm As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblYourHighestHitRate As System.Windows.Forms.Label
    Friend WithEvents lblMemberHighestHitRate As System.Windows.Forms.Label
    Friend WithEvents lblYourHighestScore As System.Windows.Forms.Label
    Friend WithEvents lblMemberHighestScore As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblMIDILength As System.Windows.Forms.Label
    Friend WithEvents lblBarNum As System.Windows.Forms.Label
    Friend WithEvents lblNoteNum As System.Windows.Forms.Label
    Friend WithEvents lblHightestScoreMember As System.Windows.Forms.Label
    Friend WithEvents lblMemberHighestScoreCreatTime As System.Windows.Forms.Label
    Friend WithEvents lblYourHighestScoreCreatTime As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lblDifficulty As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblFingers As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblDownloadNum As System.Windows.Forms.Label
    Friend WithEvents lblUploaderAndCreatTime As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents lblMIDIAlias As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents lblAuthor As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents lblCategory As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents lblRemarks As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents lblPath As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lblReviewNum As System.Windows.Forms.Label
    Friend WithEvents btnViewReview As System.Windows.Forms.Button
    Friend WithEvents lblYourRank As System.Windows.Forms.Label
    Friend WithEvents lblMemberRank As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents lblID As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents lblLevel As System.Windows.Forms.Label
    Friend WithEvents btnViewRank As System.Windows.Forms.Button
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents lblRating As System.Windows.Forms.Label
End Class
