<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUserInfo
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
        Me.panMyInfo = New System.Windows.Forms.Panel()
        Me.cbxDay = New System.Windows.Forms.ComboBox()
        Me.cbxMonth = New System.Windows.Forms.ComboBox()
        Me.cbxYear = New System.Windows.Forms.ComboBox()
        Me.lblBirth = New System.Windows.Forms.Label()
        Me.cbxSex = New System.Windows.Forms.ComboBox()
        Me.lblSex = New System.Windows.Forms.Label()
        Me.txtSignature = New System.Windows.Forms.TextBox()
        Me.lblSignature = New System.Windows.Forms.Label()
        Me.lblLevel = New System.Windows.Forms.Label()
        Me.txtMemberID = New System.Windows.Forms.TextBox()
        Me.lblMemberID = New System.Windows.Forms.Label()
        Me.txtNickName = New System.Windows.Forms.TextBox()
        Me.lblNickName = New System.Windows.Forms.Label()
        Me.picPortrait = New System.Windows.Forms.PictureBox()
        Me.panLeft = New System.Windows.Forms.Panel()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.panMyInfo.SuspendLayout()
        CType(Me.picPortrait, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panLeft.SuspendLayout()
        Me.SuspendLayout()
        '
        'panMyInfo
        '
        Me.panMyInfo.BackColor = System.Drawing.SystemColors.Window
        Me.panMyInfo.Controls.Add(Me.cbxDay)
        Me.panMyInfo.Controls.Add(Me.cbxMonth)
        Me.panMyInfo.Controls.Add(Me.cbxYear)
        Me.panMyInfo.Controls.Add(Me.lblBirth)
        Me.panMyInfo.Controls.Add(Me.cbxSex)
        Me.panMyInfo.Controls.Add(Me.lblSex)
        Me.panMyInfo.Controls.Add(Me.txtSignature)
        Me.panMyInfo.Controls.Add(Me.lblSignature)
        Me.panMyInfo.Controls.Add(Me.lblLevel)
        Me.panMyInfo.Controls.Add(Me.txtMemberID)
        Me.panMyInfo.Controls.Add(Me.lblMemberID)
        Me.panMyInfo.Controls.Add(Me.txtNickName)
        Me.panMyInfo.Controls.Add(Me.lblNickName)
        Me.panMyInfo.Location = New System.Drawing.Point(117, 3)
        Me.panMyInfo.Name = "panMyInfo"
        Me.panMyInfo.Size = New System.Drawing.Size(443, 329)
        Me.panMyInfo.TabIndex = 0
        '
        'cbxDay
        '
        Me.cbxDay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxDay.Enabled = False
        Me.cbxDay.FormattingEnabled = True
        Me.cbxDay.Items.AddRange(New Object() {"男", "女"})
        Me.cbxDay.Location = New System.Drawing.Point(335, 177)
        Me.cbxDay.Name = "cbxDay"
        Me.cbxDay.Size = New System.Drawing.Size(98, 20)
        Me.cbxDay.TabIndex = 12
        '
        'cbxMonth
        '
        Me.cbxMonth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxMonth.Enabled = False
        Me.cbxMonth.FormattingEnabled = True
        Me.cbxMonth.Items.AddRange(New Object() {"男", "女"})
        Me.cbxMonth.Location = New System.Drawing.Point(227, 177)
        Me.cbxMonth.Name = "cbxMonth"
        Me.cbxMonth.Size = New System.Drawing.Size(98, 20)
        Me.cbxMonth.TabIndex = 11
        '
        'cbxYear
        '
        Me.cbxYear.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxYear.Enabled = False
        Me.cbxYear.FormattingEnabled = True
        Me.cbxYear.Items.AddRange(New Object() {"男", "女"})
        Me.cbxYear.Location = New System.Drawing.Point(119, 177)
        Me.cbxYear.Name = "cbxYear"
        Me.cbxYear.Size = New System.Drawing.Size(98, 20)
        Me.cbxYear.TabIndex = 10
        '
        'lblBirth
        '
        Me.lblBirth.AutoSize = True
        Me.lblBirth.Location = New System.Drawing.Point(117, 162)
        Me.lblBirth.Name = "lblBirth"
        Me.lblBirth.Size = New System.Drawing.Size(41, 12)
        Me.lblBirth.TabIndex = 9
        Me.lblBirth.Text = "生日："
        '
        'cbxSex
        '
        Me.cbxSex.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxSex.Enabled = False
        Me.cbxSex.FormattingEnabled = True
        Me.cbxSex.Items.AddRange(New Object() {"男", "女"})
        Me.cbxSex.Location = New System.Drawing.Point(11, 177)
        Me.cbxSex.Name = "cbxSex"
        Me.cbxSex.Size = New System.Drawing.Size(98, 20)
        Me.cbxSex.TabIndex = 8
        '
        'lblSex
        '
        Me.lblSex.AutoSize = True
        Me.lblSex.Location = New System.Drawing.Point(9, 162)
        Me.lblSex.Name = "lblSex"
        Me.lblSex.Size = New System.Drawing.Size(41, 12)
        Me.lblSex.TabIndex = 7
        Me.lblSex.Text = "性别："
        '
        'txtSignature
        '
        Me.txtSignature.Enabled = False
        Me.txtSignature.Location = New System.Drawing.Point(11, 100)
        Me.txtSignature.MaxLength = 80
        Me.txtSignature.Multiline = True
        Me.txtSignature.Name = "txtSignature"
        Me.txtSignature.Size = New System.Drawing.Size(423, 49)
        Me.txtSignature.TabIndex = 6
        '
        'lblSignature
        '
        Me.lblSignature.AutoSize = True
        Me.lblSignature.Location = New System.Drawing.Point(9, 85)
        Me.lblSignature.Name = "lblSignature"
        Me.lblSignature.Size = New System.Drawing.Size(65, 12)
        Me.lblSignature.TabIndex = 5
        Me.lblSignature.Text = "个性签名："
        '
        'lblLevel
        '
        Me.lblLevel.AutoSize = True
        Me.lblLevel.Location = New System.Drawing.Point(9, 62)
        Me.lblLevel.Name = "lblLevel"
        Me.lblLevel.Size = New System.Drawing.Size(41, 12)
        Me.lblLevel.TabIndex = 4
        Me.lblLevel.Text = "等级："
        '
        'txtMemberID
        '
        Me.txtMemberID.Location = New System.Drawing.Point(226, 28)
        Me.txtMemberID.MaxLength = 20
        Me.txtMemberID.Name = "txtMemberID"
        Me.txtMemberID.ReadOnly = True
        Me.txtMemberID.Size = New System.Drawing.Size(209, 21)
        Me.txtMemberID.TabIndex = 3
        '
        'lblMemberID
        '
        Me.lblMemberID.AutoSize = True
        Me.lblMemberID.Location = New System.Drawing.Point(224, 13)
        Me.lblMemberID.Name = "lblMemberID"
        Me.lblMemberID.Size = New System.Drawing.Size(41, 12)
        Me.lblMemberID.TabIndex = 2
        Me.lblMemberID.Text = "账号："
        '
        'txtNickName
        '
        Me.txtNickName.Enabled = False
        Me.txtNickName.Location = New System.Drawing.Point(11, 28)
        Me.txtNickName.MaxLength = 20
        Me.txtNickName.Name = "txtNickName"
        Me.txtNickName.Size = New System.Drawing.Size(209, 21)
        Me.txtNickName.TabIndex = 1
        '
        'lblNickName
        '
        Me.lblNickName.AutoSize = True
        Me.lblNickName.Location = New System.Drawing.Point(9, 13)
        Me.lblNickName.Name = "lblNickName"
        Me.lblNickName.Size = New System.Drawing.Size(41, 12)
        Me.lblNickName.TabIndex = 0
        Me.lblNickName.Text = "昵称："
        '
        'picPortrait
        '
        Me.picPortrait.Location = New System.Drawing.Point(32, 31)
        Me.picPortrait.Name = "picPortrait"
        Me.picPortrait.Size = New System.Drawing.Size(40, 40)
        Me.picPortrait.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picPortrait.TabIndex = 1
        Me.picPortrait.TabStop = False
        '
        'panLeft
        '
        Me.panLeft.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.panLeft.Controls.Add(Me.picPortrait)
        Me.panLeft.Location = New System.Drawing.Point(0, 3)
        Me.panLeft.Name = "panLeft"
        Me.panLeft.Size = New System.Drawing.Size(118, 329)
        Me.panLeft.TabIndex = 2
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.SystemColors.Control
        Me.btnSave.Enabled = False
        Me.btnSave.Location = New System.Drawing.Point(390, 338)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 3
        Me.btnSave.Text = "保存"
        Me.btnSave.UseVisualStyleBackColor = False
        '
        'btnExit
        '
        Me.btnExit.BackColor = System.Drawing.SystemColors.Control
        Me.btnExit.Location = New System.Drawing.Point(471, 338)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(75, 23)
        Me.btnExit.TabIndex = 3
        Me.btnExit.Text = "取消"
        Me.btnExit.UseVisualStyleBackColor = False
        '
        'frmUserInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(179, Byte), Integer), CType(CType(212, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(563, 367)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.panLeft)
        Me.Controls.Add(Me.panMyInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUserInfo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmUserInfo"
        Me.panMyInfo.ResumeLayout(False)
        Me.panMyInfo.PerformLayout()
        CType(Me.picPortrait, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panLeft.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents panMyInfo As System.Windows.Forms.Panel
    Friend WithEvents picPortrait As System.Windows.Forms.PictureBox
    Friend WithEvents panLeft As System.Windows.Forms.Panel
    Friend WithEvents txtNickName As System.Windows.Forms.TextBox
    Friend WithEvents lblNickName As System.Windows.Forms.Label
    Friend WithEvents lblSignature As System.Windows.Forms.Label
    Friend WithEvents lblLevel As System.Windows.Forms.Label
    Friend WithEvents txtMemberID As System.Windows.Forms.TextBox
    Friend WithEvents lblMemberID As System.Windows.Forms.Label
    Friend WithEvents cbxSex As System.Windows.Forms.ComboBox
    Friend WithEvents lblSex As System.Windows.Forms.Label
    Friend WithEvents txtSignature As System.Windows.Forms.TextBox
    Friend WithEvents cbxDay As System.Windows.Forms.ComboBox
    Friend WithEvents cbxMonth As System.Windows.Forms.ComboBox
    Friend WithEvents cbxYear As System.Windows.Forms.ComboBox
    Friend WithEvents lblBirth As System.Windows.Forms.Label
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
End Class
