<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmShowScore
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
        Me.lblHit = New System.Windows.Forms.Label()
        Me.lblGood = New System.Windows.Forms.Label()
        Me.lblMiss = New System.Windows.Forms.Label()
        Me.lblFault = New System.Windows.Forms.Label()
        Me.lblCleanHit = New System.Windows.Forms.Label()
        Me.lblBonus = New System.Windows.Forms.Label()
        Me.btnConfirm = New System.Windows.Forms.Button()
        Me.lblNotPlay = New System.Windows.Forms.Label()
        Me.lblExtraNote = New System.Windows.Forms.Label()
        Me.lblMIDITitle = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblMemberHighestScore = New System.Windows.Forms.Label()
        Me.lblYourHighestScore = New System.Windows.Forms.Label()
        Me.lblMemberHighestHitRate = New System.Windows.Forms.Label()
        Me.lblYourHighestHitRate = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblHightestScoreMember = New System.Windows.Forms.Label()
        Me.lblYourHitRate = New System.Windows.Forms.Label()
        Me.lblYourScore = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.cbxUploadHighestScore = New System.Windows.Forms.CheckBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.lblCurrentScoreCreatTime = New System.Windows.Forms.Label()
        Me.lblYourHighestScoreCreatTime = New System.Windows.Forms.Label()
        Me.lblMemberHighestScoreCreatTime = New System.Windows.Forms.Label()
        Me.lblDifficulty = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.lblNoteNum = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.lblBarNum = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.lblMIDILength = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.lblMIDIID = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.lblLevel = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblHit
        '
        Me.lblHit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblHit.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblHit.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblHit.Location = New System.Drawing.Point(84, 281)
        Me.lblHit.Name = "lblHit"
        Me.lblHit.Size = New System.Drawing.Size(52, 26)
        Me.lblHit.TabIndex = 1
        Me.lblHit.Text = "0"
        Me.lblHit.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblGood
        '
        Me.lblGood.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGood.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblGood.ForeColor = System.Drawing.Color.Orange
        Me.lblGood.Location = New System.Drawing.Point(135, 281)
        Me.lblGood.Name = "lblGood"
        Me.lblGood.Size = New System.Drawing.Size(50, 26)
        Me.lblGood.TabIndex = 2
        Me.lblGood.Text = "0"
        Me.lblGood.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMiss
        '
        Me.lblMiss.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMiss.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblMiss.Location = New System.Drawing.Point(184, 281)
        Me.lblMiss.Name = "lblMiss"
        Me.lblMiss.Size = New System.Drawing.Size(60, 26)
        Me.lblMiss.TabIndex = 3
        Me.lblMiss.Text = "0"
        Me.lblMiss.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFault
        '
        Me.lblFault.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFault.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblFault.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFault.Location = New System.Drawing.Point(243, 281)
        Me.lblFault.Name = "lblFault"
        Me.lblFault.Size = New System.Drawing.Size(60, 26)
        Me.lblFault.TabIndex = 4
        Me.lblFault.Text = "0"
        Me.lblFault.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCleanHit
        '
        Me.lblCleanHit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCleanHit.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblCleanHit.ForeColor = System.Drawing.Color.Red
        Me.lblCleanHit.Location = New System.Drawing.Point(17, 281)
        Me.lblCleanHit.Name = "lblCleanHit"
        Me.lblCleanHit.Size = New System.Drawing.Size(70, 26)
        Me.lblCleanHit.TabIndex = 5
        Me.lblCleanHit.Text = "0"
        Me.lblCleanHit.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblBonus
        '
        Me.lblBonus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblBonus.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblBonus.Location = New System.Drawing.Point(206, 348)
        Me.lblBonus.Name = "lblBonus"
        Me.lblBonus.Size = New System.Drawing.Size(50, 26)
        Me.lblBonus.TabIndex = 6
        Me.lblBonus.Text = "0"
        Me.lblBonus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnConfirm
        '
        Me.btnConfirm.Location = New System.Drawing.Point(297, 351)
        Me.btnConfirm.Name = "btnConfirm"
        Me.btnConfirm.Size = New System.Drawing.Size(75, 23)
        Me.btnConfirm.TabIndex = 8
        Me.btnConfirm.Text = "确定"
        Me.btnConfirm.UseVisualStyleBackColor = True
        '
        'lblNotPlay
        '
        Me.lblNotPlay.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblNotPlay.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblNotPlay.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNotPlay.Location = New System.Drawing.Point(302, 281)
        Me.lblNotPlay.Name = "lblNotPlay"
        Me.lblNotPlay.Size = New System.Drawing.Size(70, 26)
        Me.lblNotPlay.TabIndex = 4
        Me.lblNotPlay.Text = "0"
        Me.lblNotPlay.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblExtraNote
        '
        Me.lblExtraNote.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblExtraNote.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblExtraNote.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblExtraNote.Location = New System.Drawing.Point(133, 348)
        Me.lblExtraNote.Name = "lblExtraNote"
        Me.lblExtraNote.Size = New System.Drawing.Size(74, 26)
        Me.lblExtraNote.TabIndex = 4
        Me.lblExtraNote.Text = "0"
        Me.lblExtraNote.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMIDITitle
        '
        Me.lblMIDITitle.AutoSize = True
        Me.lblMIDITitle.Font = New System.Drawing.Font("黑体", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblMIDITitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblMIDITitle.Location = New System.Drawing.Point(150, 16)
        Me.lblMIDITitle.Name = "lblMIDITitle"
        Me.lblMIDITitle.Size = New System.Drawing.Size(89, 20)
        Me.lblMIDITitle.TabIndex = 9
        Me.lblMIDITitle.Text = "MIDI名称"
        '
        'Label5
        '
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Location = New System.Drawing.Point(192, 115)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(70, 26)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "得分"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Location = New System.Drawing.Point(17, 190)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(97, 26)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "会员最好成绩"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Location = New System.Drawing.Point(17, 140)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(97, 26)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "您的本次成绩"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMemberHighestScore
        '
        Me.lblMemberHighestScore.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMemberHighestScore.ForeColor = System.Drawing.Color.Red
        Me.lblMemberHighestScore.Location = New System.Drawing.Point(192, 190)
        Me.lblMemberHighestScore.Name = "lblMemberHighestScore"
        Me.lblMemberHighestScore.Size = New System.Drawing.Size(70, 26)
        Me.lblMemberHighestScore.TabIndex = 20
        Me.lblMemberHighestScore.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblYourHighestScore
        '
        Me.lblYourHighestScore.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblYourHighestScore.Location = New System.Drawing.Point(192, 165)
        Me.lblYourHighestScore.Name = "lblYourHighestScore"
        Me.lblYourHighestScore.Size = New System.Drawing.Size(70, 26)
        Me.lblYourHighestScore.TabIndex = 19
        Me.lblYourHighestScore.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMemberHighestHitRate
        '
        Me.lblMemberHighestHitRate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMemberHighestHitRate.ForeColor = System.Drawing.Color.Red
        Me.lblMemberHighestHitRate.Location = New System.Drawing.Point(113, 190)
        Me.lblMemberHighestHitRate.Name = "lblMemberHighestHitRate"
        Me.lblMemberHighestHitRate.Size = New System.Drawing.Size(80, 26)
        Me.lblMemberHighestHitRate.TabIndex = 12
        Me.lblMemberHighestHitRate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblYourHighestHitRate
        '
        Me.lblYourHighestHitRate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblYourHighestHitRate.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblYourHighestHitRate.Location = New System.Drawing.Point(113, 165)
        Me.lblYourHighestHitRate.Name = "lblYourHighestHitRate"
        Me.lblYourHighestHitRate.Size = New System.Drawing.Size(80, 26)
        Me.lblYourHighestHitRate.TabIndex = 11
        Me.lblYourHighestHitRate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label4.Location = New System.Drawing.Point(113, 115)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(80, 26)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "命中率%"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Location = New System.Drawing.Point(17, 115)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(97, 26)
        Me.Label6.TabIndex = 15
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblHightestScoreMember
        '
        Me.lblHightestScoreMember.AutoSize = True
        Me.lblHightestScoreMember.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblHightestScoreMember.Location = New System.Drawing.Point(18, 221)
        Me.lblHightestScoreMember.Name = "lblHightestScoreMember"
        Me.lblHightestScoreMember.Size = New System.Drawing.Size(101, 12)
        Me.lblHightestScoreMember.TabIndex = 14
        Me.lblHightestScoreMember.Text = "最好成绩创造者："
        '
        'lblYourHitRate
        '
        Me.lblYourHitRate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblYourHitRate.Font = New System.Drawing.Font("宋体", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblYourHitRate.ForeColor = System.Drawing.Color.Red
        Me.lblYourHitRate.Location = New System.Drawing.Point(113, 140)
        Me.lblYourHitRate.Name = "lblYourHitRate"
        Me.lblYourHitRate.Size = New System.Drawing.Size(80, 26)
        Me.lblYourHitRate.TabIndex = 11
        Me.lblYourHitRate.Text = "100"
        Me.lblYourHitRate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblYourScore
        '
        Me.lblYourScore.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblYourScore.Font = New System.Drawing.Font("宋体", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblYourScore.ForeColor = System.Drawing.Color.Red
        Me.lblYourScore.Location = New System.Drawing.Point(192, 140)
        Me.lblYourScore.Name = "lblYourScore"
        Me.lblYourScore.Size = New System.Drawing.Size(70, 26)
        Me.lblYourScore.TabIndex = 19
        Me.lblYourScore.Text = "1000"
        Me.lblYourScore.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label9
        '
        Me.Label9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label9.Location = New System.Drawing.Point(17, 165)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(97, 26)
        Me.Label9.TabIndex = 18
        Me.Label9.Text = "您的最好成绩"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Location = New System.Drawing.Point(17, 248)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(70, 34)
        Me.Label1.TabIndex = 18
        Me.Label1.Text = "精确命中" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(CleanHit)"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label7.Location = New System.Drawing.Point(86, 248)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(50, 34)
        Me.Label7.TabIndex = 18
        Me.Label7.Text = "命中" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Hit)"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label8
        '
        Me.Label8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label8.Location = New System.Drawing.Point(135, 248)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(50, 34)
        Me.Label8.TabIndex = 18
        Me.Label8.Text = "好" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Good)"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label10
        '
        Me.Label10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label10.Location = New System.Drawing.Point(184, 248)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(60, 34)
        Me.Label10.TabIndex = 18
        Me.Label10.Text = "错过最佳" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Miss)"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label11
        '
        Me.Label11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label11.Location = New System.Drawing.Point(243, 248)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(60, 34)
        Me.Label11.TabIndex = 18
        Me.Label11.Text = "严重错过" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Fault)"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label15
        '
        Me.Label15.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label15.Location = New System.Drawing.Point(302, 248)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(70, 34)
        Me.Label15.TabIndex = 18
        Me.Label15.Text = "未演奏音符" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(NotPlay)"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label16
        '
        Me.Label16.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label16.Location = New System.Drawing.Point(133, 315)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(74, 34)
        Me.Label16.TabIndex = 18
        Me.Label16.Text = "多余音符" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(ExtraNote)"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label17
        '
        Me.Label17.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label17.Location = New System.Drawing.Point(206, 315)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(50, 34)
        Me.Label17.TabIndex = 18
        Me.Label17.Text = "奖励" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Bonus)"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cbxUploadHighestScore
        '
        Me.cbxUploadHighestScore.AutoSize = True
        Me.cbxUploadHighestScore.Checked = True
        Me.cbxUploadHighestScore.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxUploadHighestScore.Enabled = False
        Me.cbxUploadHighestScore.Location = New System.Drawing.Point(303, 325)
        Me.cbxUploadHighestScore.Name = "cbxUploadHighestScore"
        Me.cbxUploadHighestScore.Size = New System.Drawing.Size(72, 16)
        Me.cbxUploadHighestScore.TabIndex = 28
        Me.cbxUploadHighestScore.Text = "上传成绩"
        Me.cbxUploadHighestScore.UseVisualStyleBackColor = True
        '
        'Label18
        '
        Me.Label18.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label18.Location = New System.Drawing.Point(261, 115)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(111, 26)
        Me.Label18.TabIndex = 15
        Me.Label18.Text = "记录创建时间"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCurrentScoreCreatTime
        '
        Me.lblCurrentScoreCreatTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCurrentScoreCreatTime.Location = New System.Drawing.Point(261, 140)
        Me.lblCurrentScoreCreatTime.Name = "lblCurrentScoreCreatTime"
        Me.lblCurrentScoreCreatTime.Size = New System.Drawing.Size(111, 26)
        Me.lblCurrentScoreCreatTime.TabIndex = 18
        Me.lblCurrentScoreCreatTime.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblYourHighestScoreCreatTime
        '
        Me.lblYourHighestScoreCreatTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblYourHighestScoreCreatTime.Location = New System.Drawing.Point(261, 165)
        Me.lblYourHighestScoreCreatTime.Name = "lblYourHighestScoreCreatTime"
        Me.lblYourHighestScoreCreatTime.Size = New System.Drawing.Size(111, 26)
        Me.lblYourHighestScoreCreatTime.TabIndex = 18
        Me.lblYourHighestScoreCreatTime.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMemberHighestScoreCreatTime
        '
        Me.lblMemberHighestScoreCreatTime.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMemberHighestScoreCreatTime.Location = New System.Drawing.Point(261, 190)
        Me.lblMemberHighestScoreCreatTime.Name = "lblMemberHighestScoreCreatTime"
        Me.lblMemberHighestScoreCreatTime.Size = New System.Drawing.Size(111, 26)
        Me.lblMemberHighestScoreCreatTime.TabIndex = 18
        Me.lblMemberHighestScoreCreatTime.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblDifficulty
        '
        Me.lblDifficulty.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDifficulty.Location = New System.Drawing.Point(312, 76)
        Me.lblDifficulty.Name = "lblDifficulty"
        Me.lblDifficulty.Size = New System.Drawing.Size(60, 26)
        Me.lblDifficulty.TabIndex = 34
        Me.lblDifficulty.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label12
        '
        Me.Label12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label12.Location = New System.Drawing.Point(312, 51)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(60, 26)
        Me.Label12.TabIndex = 33
        Me.Label12.Text = "难度"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNoteNum
        '
        Me.lblNoteNum.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblNoteNum.Location = New System.Drawing.Point(253, 76)
        Me.lblNoteNum.Name = "lblNoteNum"
        Me.lblNoteNum.Size = New System.Drawing.Size(60, 26)
        Me.lblNoteNum.TabIndex = 36
        Me.lblNoteNum.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label13
        '
        Me.Label13.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label13.Location = New System.Drawing.Point(253, 51)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(60, 26)
        Me.Label13.TabIndex = 35
        Me.Label13.Text = "音符数"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblBarNum
        '
        Me.lblBarNum.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblBarNum.Location = New System.Drawing.Point(194, 76)
        Me.lblBarNum.Name = "lblBarNum"
        Me.lblBarNum.Size = New System.Drawing.Size(60, 26)
        Me.lblBarNum.TabIndex = 30
        Me.lblBarNum.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label14
        '
        Me.Label14.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label14.Location = New System.Drawing.Point(194, 51)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(60, 26)
        Me.Label14.TabIndex = 29
        Me.Label14.Text = "小节数"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMIDILength
        '
        Me.lblMIDILength.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMIDILength.Location = New System.Drawing.Point(135, 76)
        Me.lblMIDILength.Name = "lblMIDILength"
        Me.lblMIDILength.Size = New System.Drawing.Size(60, 26)
        Me.lblMIDILength.TabIndex = 32
        Me.lblMIDILength.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label19
        '
        Me.Label19.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label19.Location = New System.Drawing.Point(135, 51)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(60, 26)
        Me.Label19.TabIndex = 31
        Me.Label19.Text = "长度"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label20
        '
        Me.Label20.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label20.Location = New System.Drawing.Point(17, 51)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(60, 26)
        Me.Label20.TabIndex = 31
        Me.Label20.Text = "编号"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblMIDIID
        '
        Me.lblMIDIID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMIDIID.Location = New System.Drawing.Point(17, 76)
        Me.lblMIDIID.Name = "lblMIDIID"
        Me.lblMIDIID.Size = New System.Drawing.Size(60, 26)
        Me.lblMIDIID.TabIndex = 32
        Me.lblMIDIID.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label22
        '
        Me.Label22.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label22.Location = New System.Drawing.Point(76, 51)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(60, 26)
        Me.Label22.TabIndex = 31
        Me.Label22.Text = "级别"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLevel
        '
        Me.lblLevel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblLevel.Location = New System.Drawing.Point(76, 76)
        Me.lblLevel.Name = "lblLevel"
        Me.lblLevel.Size = New System.Drawing.Size(60, 26)
        Me.lblLevel.TabIndex = 32
        Me.lblLevel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmShowScore
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(388, 390)
        Me.Controls.Add(Me.lblDifficulty)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.lblNoteNum)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.lblBarNum)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.lblLevel)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.lblMIDIID)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.lblMIDILength)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.cbxUploadHighestScore)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblMemberHighestScoreCreatTime)
        Me.Controls.Add(Me.lblYourHighestScoreCreatTime)
        Me.Controls.Add(Me.lblCurrentScoreCreatTime)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblMemberHighestScore)
        Me.Controls.Add(Me.lblYourScore)
        Me.Controls.Add(Me.lblYourHighestScore)
        Me.Controls.Add(Me.lblYourHitRate)
        Me.Controls.Add(Me.lblMemberHighestHitRate)
        Me.Controls.Add(Me.lblYourHighestHitRate)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lblHightestScoreMember)
        Me.Controls.Add(Me.lblMIDITitle)
        Me.Controls.Add(Me.btnConfirm)
        Me.Controls.Add(Me.lblBonus)
        Me.Controls.Add(Me.lblCleanHit)
        Me.Controls.Add(Me.lblExtraNote)
        Me.Controls.Add(Me.lblNotPlay)
        Me.Controls.Add(Me.lblFault)
        Me.Controls.Add(Me.lblMiss)
        Me.Controls.Add(Me.lblGood)
        Me.Controls.Add(Me.lblHit)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmShowScore"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "您的成绩"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblHit As System.Windows.Forms.Label
    Friend WithEvents lblGood As System.Windows.Forms.Label
    Friend WithEvents lblMiss As System.Windows.Forms.Label
    Friend WithEvents lblFault As System.Windows.Forms.Label
    Friend WithEvents lblCleanHit As System.Windows.Forms.Label
    Friend WithEvents lblBonus As System.Windows.Forms.Label
    Friend WithEvents btnConfirm As System.Windows.Forms.Button
    Friend WithEvents lblNotPlay As System.Windows.Forms.Label
    Friend WithEvents lblExtraNote As System.Windows.Forms.Label
    Friend WithEvents lblMIDITitle As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblMemberHighestScore As System.Windows.Forms.Label
    Friend WithEvents lblYourHighestScore As System.Windows.Forms.Label
    Friend WithEvents lblMemberHighestHitRate As System.Windows.Forms.Label
    Friend WithEvents lblYourHighestHitRate As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblHightestScoreMember As System.Windows.Forms.Label
    Friend WithEvents lblYourHitRate As System.Windows.Forms.Label
    Friend WithEvents lblYourScore As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents cbxUploadHighestScore As System.Windows.Forms.CheckBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents lblCurrentScoreCreatTime As System.Windows.Forms.Label
    Friend WithEvents lblYourHighestScoreCreatTime As System.Windows.Forms.Label
    Friend WithEvents lblMemberHighestScoreCreatTime As System.Windows.Forms.Label
    Friend WithEvents lblDifficulty As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblNoteNum As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents lblBarNum As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents lblMIDILength As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents lblMIDIID As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents lblLevel As System.Windows.Forms.Label
End Class
