<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRoomAttribute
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
        Me.lblRoomName = New System.Windows.Forms.Label
        Me.txtRoomName = New System.Windows.Forms.TextBox
        Me.lblMaster = New System.Windows.Forms.Label
        Me.txtMaster = New System.Windows.Forms.TextBox
        Me.lblMasterValidTime = New System.Windows.Forms.Label
        Me.txtMasterValidTime = New System.Windows.Forms.TextBox
        Me.gbxMasterAgent = New System.Windows.Forms.GroupBox
        Me.btnDeleteCurrentMasterAgent = New System.Windows.Forms.Button
        Me.cbxMasterAgent = New System.Windows.Forms.ComboBox
        Me.lblMasterAgent = New System.Windows.Forms.Label
        Me.btnAddMasterAgent = New System.Windows.Forms.Button
        Me.txtNewMasterAgent = New System.Windows.Forms.TextBox
        Me.lblNewMasterAgent = New System.Windows.Forms.Label
        Me.lblMaxNum = New System.Windows.Forms.Label
        Me.lblMinLevel = New System.Windows.Forms.Label
        Me.nudMinLevel = New System.Windows.Forms.NumericUpDown
        Me.nudMaxLevel = New System.Windows.Forms.NumericUpDown
        Me.lblMaxLevel = New System.Windows.Forms.Label
        Me.chkLockRoom = New System.Windows.Forms.CheckBox
        Me.lblLockCode = New System.Windows.Forms.Label
        Me.txtLockCode = New System.Windows.Forms.TextBox
        Me.gbxLockRoom = New System.Windows.Forms.GroupBox
        Me.btnSubmitLockRoom = New System.Windows.Forms.Button
        Me.gbxRoomNumAndLevel = New System.Windows.Forms.GroupBox
        Me.nudMaxNum = New System.Windows.Forms.NumericUpDown
        Me.gbxRoomRemarks = New System.Windows.Forms.GroupBox
        Me.txtRoomRemarks = New System.Windows.Forms.TextBox
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnExit = New System.Windows.Forms.Button
        Me.gbxRoomMaster = New System.Windows.Forms.GroupBox
        Me.gbxWeb = New System.Windows.Forms.GroupBox
        Me.chkWebPlay = New System.Windows.Forms.CheckBox
        Me.gbxMasterAgent.SuspendLayout()
        CType(Me.nudMinLevel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMaxLevel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxLockRoom.SuspendLayout()
        Me.gbxRoomNumAndLevel.SuspendLayout()
        CType(Me.nudMaxNum, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxRoomRemarks.SuspendLayout()
        Me.gbxRoomMaster.SuspendLayout()
        Me.gbxWeb.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblRoomName
        '
        Me.lblRoomName.AutoSize = True
        Me.lblRoomName.Location = New System.Drawing.Point(14, 17)
        Me.lblRoomName.Name = "lblRoomName"
        Me.lblRoomName.Size = New System.Drawing.Size(53, 12)
        Me.lblRoomName.TabIndex = 0
        Me.lblRoomName.Text = "房间名称"
        '
        'txtRoomName
        '
        Me.txtRoomName.Enabled = False
        Me.txtRoomName.Location = New System.Drawing.Point(72, 13)
        Me.txtRoomName.MaxLength = 40
        Me.txtRoomName.Name = "txtRoomName"
        Me.txtRoomName.Size = New System.Drawing.Size(368, 21)
        Me.txtRoomName.TabIndex = 1
        '
        'lblMaster
        '
        Me.lblMaster.AutoSize = True
        Me.lblMaster.Location = New System.Drawing.Point(10, 25)
        Me.lblMaster.Name = "lblMaster"
        Me.lblMaster.Size = New System.Drawing.Size(53, 12)
        Me.lblMaster.TabIndex = 0
        Me.lblMaster.Text = "房间主人"
        '
        'txtMaster
        '
        Me.txtMaster.Enabled = False
        Me.txtMaster.Location = New System.Drawing.Point(64, 21)
        Me.txtMaster.MaxLength = 40
        Me.txtMaster.Name = "txtMaster"
        Me.txtMaster.Size = New System.Drawing.Size(344, 21)
        Me.txtMaster.TabIndex = 1
        '
        'lblMasterValidTime
        '
        Me.lblMasterValidTime.AutoSize = True
        Me.lblMasterValidTime.Location = New System.Drawing.Point(13, 55)
        Me.lblMasterValidTime.Name = "lblMasterValidTime"
        Me.lblMasterValidTime.Size = New System.Drawing.Size(41, 12)
        Me.lblMasterValidTime.TabIndex = 2
        Me.lblMasterValidTime.Text = "有效期"
        '
        'txtMasterValidTime
        '
        Me.txtMasterValidTime.Enabled = False
        Me.txtMasterValidTime.Location = New System.Drawing.Point(64, 48)
        Me.txtMasterValidTime.MaxLength = 40
        Me.txtMasterValidTime.Name = "txtMasterValidTime"
        Me.txtMasterValidTime.Size = New System.Drawing.Size(344, 21)
        Me.txtMasterValidTime.TabIndex = 3
        '
        'gbxMasterAgent
        '
        Me.gbxMasterAgent.Controls.Add(Me.btnDeleteCurrentMasterAgent)
        Me.gbxMasterAgent.Controls.Add(Me.cbxMasterAgent)
        Me.gbxMasterAgent.Controls.Add(Me.lblMasterAgent)
        Me.gbxMasterAgent.Controls.Add(Me.btnAddMasterAgent)
        Me.gbxMasterAgent.Controls.Add(Me.txtNewMasterAgent)
        Me.gbxMasterAgent.Controls.Add(Me.lblNewMasterAgent)
        Me.gbxMasterAgent.Location = New System.Drawing.Point(16, 125)
        Me.gbxMasterAgent.Name = "gbxMasterAgent"
        Me.gbxMasterAgent.Size = New System.Drawing.Size(436, 81)
        Me.gbxMasterAgent.TabIndex = 6
        Me.gbxMasterAgent.TabStop = False
        Me.gbxMasterAgent.Text = "房间代理主人"
        '
        'btnDeleteCurrentMasterAgent
        '
        Me.btnDeleteCurrentMasterAgent.Enabled = False
        Me.btnDeleteCurrentMasterAgent.Location = New System.Drawing.Point(301, 18)
        Me.btnDeleteCurrentMasterAgent.Name = "btnDeleteCurrentMasterAgent"
        Me.btnDeleteCurrentMasterAgent.Size = New System.Drawing.Size(125, 23)
        Me.btnDeleteCurrentMasterAgent.TabIndex = 11
        Me.btnDeleteCurrentMasterAgent.Text = "删除当前代理主人"
        Me.btnDeleteCurrentMasterAgent.UseVisualStyleBackColor = True
        '
        'cbxMasterAgent
        '
        Me.cbxMasterAgent.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxMasterAgent.Enabled = False
        Me.cbxMasterAgent.Location = New System.Drawing.Point(70, 19)
        Me.cbxMasterAgent.Name = "cbxMasterAgent"
        Me.cbxMasterAgent.Size = New System.Drawing.Size(225, 20)
        Me.cbxMasterAgent.TabIndex = 10
        '
        'lblMasterAgent
        '
        Me.lblMasterAgent.AutoSize = True
        Me.lblMasterAgent.Location = New System.Drawing.Point(13, 23)
        Me.lblMasterAgent.Name = "lblMasterAgent"
        Me.lblMasterAgent.Size = New System.Drawing.Size(53, 12)
        Me.lblMasterAgent.TabIndex = 9
        Me.lblMasterAgent.Text = "代理主人"
        '
        'btnAddMasterAgent
        '
        Me.btnAddMasterAgent.Enabled = False
        Me.btnAddMasterAgent.Location = New System.Drawing.Point(301, 49)
        Me.btnAddMasterAgent.Name = "btnAddMasterAgent"
        Me.btnAddMasterAgent.Size = New System.Drawing.Size(125, 23)
        Me.btnAddMasterAgent.TabIndex = 8
        Me.btnAddMasterAgent.Text = "新增代理主人"
        Me.btnAddMasterAgent.UseVisualStyleBackColor = True
        '
        'txtNewMasterAgent
        '
        Me.txtNewMasterAgent.Enabled = False
        Me.txtNewMasterAgent.Location = New System.Drawing.Point(130, 50)
        Me.txtNewMasterAgent.MaxLength = 10
        Me.txtNewMasterAgent.Name = "txtNewMasterAgent"
        Me.txtNewMasterAgent.Size = New System.Drawing.Size(165, 21)
        Me.txtNewMasterAgent.TabIndex = 6
        '
        'lblNewMasterAgent
        '
        Me.lblNewMasterAgent.AutoSize = True
        Me.lblNewMasterAgent.Location = New System.Drawing.Point(13, 54)
        Me.lblNewMasterAgent.Name = "lblNewMasterAgent"
        Me.lblNewMasterAgent.Size = New System.Drawing.Size(113, 12)
        Me.lblNewMasterAgent.TabIndex = 5
        Me.lblNewMasterAgent.Text = "新的代理主人会员ID"
        '
        'lblMaxNum
        '
        Me.lblMaxNum.AutoSize = True
        Me.lblMaxNum.Location = New System.Drawing.Point(13, 24)
        Me.lblMaxNum.Name = "lblMaxNum"
        Me.lblMaxNum.Size = New System.Drawing.Size(53, 12)
        Me.lblMaxNum.TabIndex = 8
        Me.lblMaxNum.Text = "最大人数"
        '
        'lblMinLevel
        '
        Me.lblMinLevel.AutoSize = True
        Me.lblMinLevel.Location = New System.Drawing.Point(147, 24)
        Me.lblMinLevel.Name = "lblMinLevel"
        Me.lblMinLevel.Size = New System.Drawing.Size(53, 12)
        Me.lblMinLevel.TabIndex = 10
        Me.lblMinLevel.Text = "最小级别"
        '
        'nudMinLevel
        '
        Me.nudMinLevel.Enabled = False
        Me.nudMinLevel.Location = New System.Drawing.Point(206, 20)
        Me.nudMinLevel.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudMinLevel.Name = "nudMinLevel"
        Me.nudMinLevel.Size = New System.Drawing.Size(56, 21)
        Me.nudMinLevel.TabIndex = 11
        '
        'nudMaxLevel
        '
        Me.nudMaxLevel.Enabled = False
        Me.nudMaxLevel.Location = New System.Drawing.Point(358, 20)
        Me.nudMaxLevel.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudMaxLevel.Name = "nudMaxLevel"
        Me.nudMaxLevel.Size = New System.Drawing.Size(56, 21)
        Me.nudMaxLevel.TabIndex = 13
        '
        'lblMaxLevel
        '
        Me.lblMaxLevel.AutoSize = True
        Me.lblMaxLevel.Location = New System.Drawing.Point(299, 24)
        Me.lblMaxLevel.Name = "lblMaxLevel"
        Me.lblMaxLevel.Size = New System.Drawing.Size(53, 12)
        Me.lblMaxLevel.TabIndex = 12
        Me.lblMaxLevel.Text = "最大级别"
        '
        'chkLockRoom
        '
        Me.chkLockRoom.AutoSize = True
        Me.chkLockRoom.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkLockRoom.Enabled = False
        Me.chkLockRoom.Location = New System.Drawing.Point(13, 23)
        Me.chkLockRoom.Name = "chkLockRoom"
        Me.chkLockRoom.Size = New System.Drawing.Size(72, 16)
        Me.chkLockRoom.TabIndex = 15
        Me.chkLockRoom.Text = "锁定房间"
        Me.chkLockRoom.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.chkLockRoom.UseVisualStyleBackColor = True
        '
        'lblLockCode
        '
        Me.lblLockCode.AutoSize = True
        Me.lblLockCode.Location = New System.Drawing.Point(105, 25)
        Me.lblLockCode.Name = "lblLockCode"
        Me.lblLockCode.Size = New System.Drawing.Size(53, 12)
        Me.lblLockCode.TabIndex = 16
        Me.lblLockCode.Text = "锁房密码"
        '
        'txtLockCode
        '
        Me.txtLockCode.Enabled = False
        Me.txtLockCode.Location = New System.Drawing.Point(167, 21)
        Me.txtLockCode.MaxLength = 20
        Me.txtLockCode.Name = "txtLockCode"
        Me.txtLockCode.Size = New System.Drawing.Size(165, 21)
        Me.txtLockCode.TabIndex = 17
        '
        'gbxLockRoom
        '
        Me.gbxLockRoom.Controls.Add(Me.btnSubmitLockRoom)
        Me.gbxLockRoom.Controls.Add(Me.chkLockRoom)
        Me.gbxLockRoom.Controls.Add(Me.txtLockCode)
        Me.gbxLockRoom.Controls.Add(Me.lblLockCode)
        Me.gbxLockRoom.Location = New System.Drawing.Point(16, 277)
        Me.gbxLockRoom.Name = "gbxLockRoom"
        Me.gbxLockRoom.Size = New System.Drawing.Size(436, 55)
        Me.gbxLockRoom.TabIndex = 18
        Me.gbxLockRoom.TabStop = False
        Me.gbxLockRoom.Text = "锁定房间"
        '
        'btnSubmitLockRoom
        '
        Me.btnSubmitLockRoom.Enabled = False
        Me.btnSubmitLockRoom.Location = New System.Drawing.Point(349, 20)
        Me.btnSubmitLockRoom.Name = "btnSubmitLockRoom"
        Me.btnSubmitLockRoom.Size = New System.Drawing.Size(75, 23)
        Me.btnSubmitLockRoom.TabIndex = 18
        Me.btnSubmitLockRoom.Text = "提交"
        Me.btnSubmitLockRoom.UseVisualStyleBackColor = True
        '
        'gbxRoomNumAndLevel
        '
        Me.gbxRoomNumAndLevel.Controls.Add(Me.nudMaxNum)
        Me.gbxRoomNumAndLevel.Controls.Add(Me.lblMaxLevel)
        Me.gbxRoomNumAndLevel.Controls.Add(Me.lblMaxNum)
        Me.gbxRoomNumAndLevel.Controls.Add(Me.nudMaxLevel)
        Me.gbxRoomNumAndLevel.Controls.Add(Me.lblMinLevel)
        Me.gbxRoomNumAndLevel.Controls.Add(Me.nudMinLevel)
        Me.gbxRoomNumAndLevel.Location = New System.Drawing.Point(16, 214)
        Me.gbxRoomNumAndLevel.Name = "gbxRoomNumAndLevel"
        Me.gbxRoomNumAndLevel.Size = New System.Drawing.Size(436, 55)
        Me.gbxRoomNumAndLevel.TabIndex = 19
        Me.gbxRoomNumAndLevel.TabStop = False
        Me.gbxRoomNumAndLevel.Text = "房间最大人数与级别"
        '
        'nudMaxNum
        '
        Me.nudMaxNum.Enabled = False
        Me.nudMaxNum.Location = New System.Drawing.Point(70, 20)
        Me.nudMaxNum.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudMaxNum.Name = "nudMaxNum"
        Me.nudMaxNum.Size = New System.Drawing.Size(56, 21)
        Me.nudMaxNum.TabIndex = 14
        '
        'gbxRoomRemarks
        '
        Me.gbxRoomRemarks.Controls.Add(Me.txtRoomRemarks)
        Me.gbxRoomRemarks.Location = New System.Drawing.Point(16, 338)
        Me.gbxRoomRemarks.Name = "gbxRoomRemarks"
        Me.gbxRoomRemarks.Size = New System.Drawing.Size(436, 161)
        Me.gbxRoomRemarks.TabIndex = 20
        Me.gbxRoomRemarks.TabStop = False
        Me.gbxRoomRemarks.Text = "房间备注"
        '
        'txtRoomRemarks
        '
        Me.txtRoomRemarks.Enabled = False
        Me.txtRoomRemarks.Location = New System.Drawing.Point(13, 18)
        Me.txtRoomRemarks.MaxLength = 200
        Me.txtRoomRemarks.Multiline = True
        Me.txtRoomRemarks.Name = "txtRoomRemarks"
        Me.txtRoomRemarks.Size = New System.Drawing.Size(411, 130)
        Me.txtRoomRemarks.TabIndex = 2
        '
        'btnSave
        '
        Me.btnSave.Enabled = False
        Me.btnSave.Location = New System.Drawing.Point(287, 513)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 21
        Me.btnSave.Text = "保存"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(377, 513)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(75, 23)
        Me.btnExit.TabIndex = 22
        Me.btnExit.Text = "退出"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'gbxRoomMaster
        '
        Me.gbxRoomMaster.Controls.Add(Me.txtMaster)
        Me.gbxRoomMaster.Controls.Add(Me.lblMaster)
        Me.gbxRoomMaster.Controls.Add(Me.txtMasterValidTime)
        Me.gbxRoomMaster.Controls.Add(Me.lblMasterValidTime)
        Me.gbxRoomMaster.Location = New System.Drawing.Point(16, 40)
        Me.gbxRoomMaster.Name = "gbxRoomMaster"
        Me.gbxRoomMaster.Size = New System.Drawing.Size(436, 79)
        Me.gbxRoomMaster.TabIndex = 23
        Me.gbxRoomMaster.TabStop = False
        Me.gbxRoomMaster.Text = "房间主人"
        '
        'gbxWeb
        '
        Me.gbxWeb.Controls.Add(Me.chkWebPlay)
        Me.gbxWeb.Location = New System.Drawing.Point(16, 338)
        Me.gbxWeb.Name = "gbxWeb"
        Me.gbxWeb.Size = New System.Drawing.Size(436, 48)
        Me.gbxWeb.TabIndex = 24
        Me.gbxWeb.TabStop = False
        Me.gbxWeb.Text = "互联网"
        Me.gbxWeb.Visible = False
        '
        'chkWebPlay
        '
        Me.chkWebPlay.AutoSize = True
        Me.chkWebPlay.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkWebPlay.Enabled = False
        Me.chkWebPlay.Location = New System.Drawing.Point(15, 20)
        Me.chkWebPlay.Name = "chkWebPlay"
        Me.chkWebPlay.Size = New System.Drawing.Size(108, 16)
        Me.chkWebPlay.TabIndex = 16
        Me.chkWebPlay.Text = "允许互联网广播"
        Me.chkWebPlay.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.chkWebPlay.UseVisualStyleBackColor = True
        '
        'frmRoomAttribute
        '
        Me.AcceptButton = Me.btnExit
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(469, 546)
        Me.Controls.Add(Me.gbxRoomRemarks)
        Me.Controls.Add(Me.gbxWeb)
        Me.Controls.Add(Me.gbxRoomMaster)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.gbxRoomNumAndLevel)
        Me.Controls.Add(Me.gbxLockRoom)
        Me.Controls.Add(Me.gbxMasterAgent)
        Me.Controls.Add(Me.txtRoomName)
        Me.Controls.Add(Me.lblRoomName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRoomAttribute"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmRoomAttribute"
        Me.gbxMasterAgent.ResumeLayout(False)
        Me.gbxMasterAgent.PerformLayout()
        CType(Me.nudMinLevel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMaxLevel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxLockRoom.ResumeLayout(False)
        Me.gbxLockRoom.PerformLayout()
        Me.gbxRoomNumAndLevel.ResumeLayout(False)
        Me.gbxRoomNumAndLevel.PerformLayout()
        CType(Me.nudMaxNum, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxRoomRemarks.ResumeLayout(False)
        Me.gbxRoomRemarks.PerformLayout()
        Me.gbxRoomMaster.ResumeLayout(False)
        Me.gbxRoomMaster.PerformLayout()
        Me.gbxWeb.ResumeLayout(False)
        Me.gbxWeb.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblRoomName As System.Windows.Forms.Label
    Friend WithEvents txtRoomName As System.Windows.Forms.TextBox
    Friend WithEvents lblMaster As System.Windows.Forms.Label
    Friend WithEvents txtMaster As System.Windows.Forms.TextBox
    Friend WithEvents lblMasterValidTime As System.Windows.Forms.Label
    Friend WithEvents txtMasterValidTime As System.Windows.Forms.TextBox
    Friend WithEvents gbxMasterAgent As System.Windows.Forms.GroupBox
    Friend WithEvents txtNewMasterAgent As System.Windows.Forms.TextBox
    Friend WithEvents lblNewMasterAgent As System.Windows.Forms.Label
    Friend WithEvents btnAddMasterAgent As System.Windows.Forms.Button
    Friend WithEvents lblMaxNum As System.Windows.Forms.Label
    Friend WithEvents lblMinLevel As System.Windows.Forms.Label
    Friend WithEvents nudMinLevel As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudMaxLevel As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblMaxLevel As System.Windows.Forms.Label
    Friend WithEvents chkLockRoom As System.Windows.Forms.CheckBox
    Friend WithEvents lblLockCode As System.Windows.Forms.Label
    Friend WithEvents txtLockCode As System.Windows.Forms.TextBox
    Friend WithEvents gbxLockRoom As System.Windows.Forms.GroupBox
    Friend WithEvents btnSubmitLockRoom As System.Windows.Forms.Button
    Friend WithEvents gbxRoomNumAndLevel As System.Windows.Forms.GroupBox
    Friend WithEvents gbxRoomRemarks As System.Windows.Forms.GroupBox
    Friend WithEvents txtRoomRemarks As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents nudMaxNum As System.Windows.Forms.NumericUpDown
    Friend WithEvents btnDeleteCurrentMasterAgent As System.Windows.Forms.Button
    Friend WithEvents cbxMasterAgent As System.Windows.Forms.ComboBox
    Friend WithEvents lblMasterAgent As System.Windows.Forms.Label
    Friend WithEvents gbxRoomMaster As System.Windows.Forms.GroupBox
    Friend WithEvents gbxWeb As System.Windows.Forms.GroupBox
    Friend WithEvents chkWebPlay As System.Windows.Forms.CheckBox
End Class
