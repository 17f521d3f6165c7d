<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLoginNetResultDelete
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
        Me.btnConfirm = New System.Windows.Forms.Button()
        Me.rtxtLoginNetResult = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'btnConfirm
        '
        Me.btnConfirm.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnConfirm.Location = New System.Drawing.Point(189, 132)
        Me.btnConfirm.Name = "btnConfirm"
        Me.btnConfirm.Size = New System.Drawing.Size(75, 23)
        Me.btnConfirm.TabIndex = 0
        Me.btnConfirm.Text = "确定"
        Me.btnConfirm.UseVisualStyleBackColor = True
        '
        'rtxtLoginNetResult
        '
        Me.rtxtLoginNetResult.BackColor = System.Drawing.SystemColors.Control
        Me.rtxtLoginNetResult.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtxtLoginNetResult.Location = New System.Drawing.Point(25, 39)
        Me.rtxtLoginNetResult.Name = "rtxtLoginNetResult"
        Me.rtxtLoginNetResult.ReadOnly = True
        Me.rtxtLoginNetResult.Size = New System.Drawing.Size(239, 68)
        Me.rtxtLoginNetResult.TabIndex = 2
        Me.rtxtLoginNetResult.Text = "登录结果"
        '
        'frmLoginNetResult
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnConfirm
        Me.ClientSize = New System.Drawing.Size(292, 167)
        Me.Controls.Add(Me.rtxtLoginNetResult)
        Me.Controls.Add(Me.btnConfirm)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLoginNetResult"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "进入YOPOYA音乐世界"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnConfirm As System.Windows.Forms.Button
    Friend WithEvents rtxtLoginNetResult As System.Windows.Forms.RichTextBox
End Class
