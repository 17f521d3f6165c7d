<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWelecom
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
        Me.lblWelecome = New System.Windows.Forms.Label
        Me.lblWait = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblWelecome
        '
        Me.lblWelecome.AutoSize = True
        Me.lblWelecome.Font = New System.Drawing.Font("黑体", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblWelecome.Location = New System.Drawing.Point(72, 31)
        Me.lblWelecome.Name = "lblWelecome"
        Me.lblWelecome.Size = New System.Drawing.Size(149, 20)
        Me.lblWelecome.TabIndex = 0
        Me.lblWelecome.Text = "欢迎使用YOPOYA"
        '
        'lblWait
        '
        Me.lblWait.AutoSize = True
        Me.lblWait.Location = New System.Drawing.Point(84, 87)
        Me.lblWait.Name = "lblWait"
        Me.lblWait.Size = New System.Drawing.Size(143, 12)
        Me.lblWait.TabIndex = 0
        Me.lblWait.Text = "系统正在初始化请稍候..."
        '
        'frmWelecom
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 148)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblWait)
        Me.Controls.Add(Me.lblWelecome)
        Me.Cursor = System.Windows.Forms.Cursors.AppStarting
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "frmWelecom"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "欢迎使用YOPOYA"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblWelecome As System.Windows.Forms.Label
    Friend WithEvents lblWait As System.Windows.Forms.Label
End Class
