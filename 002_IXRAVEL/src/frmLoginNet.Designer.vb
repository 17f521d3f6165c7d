<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLoginNet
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLoginNet))
        Me.timerLogin = New System.Windows.Forms.Timer(Me.components)
        Me.timerTestServer = New System.Windows.Forms.Timer(Me.components)
        Me.llblForgetPassword = New System.Windows.Forms.LinkLabel()
        Me.txtUserID = New System.Windows.Forms.TextBox()
        Me.lblUserID = New System.Windows.Forms.Label()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.panimg = New System.Windows.Forms.Panel()
        Me.btnConfirm = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.llblApplyUserID = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout()
        '
        'timerLogin
        '
        Me.timerLogin.Interval = 1000
        '
        'llblForgetPassword
        '
        Me.llblForgetPassword.AutoSize = True
        Me.llblForgetPassword.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.llblForgetPassword.Location = New System.Drawing.Point(238, 141)
        Me.llblForgetPassword.Name = "llblForgetPassword"
        Me.llblForgetPassword.Size = New System.Drawing.Size(65, 12)
        Me.llblForgetPassword.TabIndex = 33
        Me.llblForgetPassword.TabStop = True
        Me.llblForgetPassword.Text = "忘了密码？"
        '
        'txtUserID
        '
        Me.txtUserID.Location = New System.Drawing.Point(54, 92)
        Me.txtUserID.MaxLength = 50
        Me.txtUserID.Name = "txtUserID"
        Me.txtUserID.Size = New System.Drawing.Size(168, 21)
        Me.txtUserID.TabIndex = 25
        '
        'lblUserID
        '
        Me.lblUserID.AutoSize = True
        Me.lblUserID.Location = New System.Drawing.Point(52, 74)
        Me.lblUserID.Name = "lblUserID"
        Me.lblUserID.Size = New System.Drawing.Size(131, 12)
        Me.lblUserID.TabIndex = 26
        Me.lblUserID.Text = "账号/昵称/Emial/手机:"
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(52, 119)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(77, 12)
        Me.lblPassword.TabIndex = 27
        Me.lblPassword.Text = "IXRAVEL 密码:"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(54, 137)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(168, 21)
        Me.txtPassword.TabIndex = 28
        '
        'panimg
        '
        Me.panimg.BackgroundImage = CType(resources.GetObject("panimg.BackgroundImage"), System.Drawing.Image)
        Me.panimg.Location = New System.Drawing.Point(0, 0)
        Me.panimg.Name = "panimg"
        Me.panimg.Size = New System.Drawing.Size(352, 62)
        Me.panimg.TabIndex = 31
        '
        'btnConfirm
        '
        Me.btnConfirm.Location = New System.Drawing.Point(138, 176)
        Me.btnConfirm.Name = "btnConfirm"
        Me.btnConfirm.Size = New System.Drawing.Size(72, 23)
        Me.btnConfirm.TabIndex = 29
        Me.btnConfirm.Text = "登录(&O)"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(219, 176)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 30
        Me.btnCancel.Text = "取消(&C)"
        '
        'llblApplyUserID
        '
        Me.llblApplyUserID.AutoSize = True
        Me.llblApplyUserID.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.llblApplyUserID.Location = New System.Drawing.Point(238, 96)
        Me.llblApplyUserID.Name = "llblApplyUserID"
        Me.llblApplyUserID.Size = New System.Drawing.Size(53, 12)
        Me.llblApplyUserID.TabIndex = 35
        Me.llblApplyUserID.TabStop = True
        Me.llblApplyUserID.Text = "申请账号"
        '
        'frmLoginNet
        '
        Me.AcceptButton = Me.btnConfirm
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(350, 209)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.llblApplyUserID)
        Me.Controls.Add(Me.llblForgetPassword)
        Me.Controls.Add(Me.txtUserID)
        Me.Controls.Add(Me.lblUserID)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.panimg)
        Me.Controls.Add(Me.btnConfirm)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLoginNet"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "YOPOYA用户登录"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents timerLogin As System.Windows.Forms.Timer
    Friend WithEvents timerTestServer As System.Windows.Forms.Timer
    Friend WithEvents llblForgetPassword As System.Windows.Forms.LinkLabel
    Friend WithEvents txtUserID As System.Windows.Forms.TextBox
    Friend WithEvents lblUserID As System.Windows.Forms.Label
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents panimg As System.Windows.Forms.Panel
    Friend WithEvents btnConfirm As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents llblApplyUserID As System.Windows.Forms.LinkLabel
End Class
