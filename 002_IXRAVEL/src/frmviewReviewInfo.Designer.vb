<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmviewReviewInfo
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
    Me.wbReviewInfo = New System.Windows.Forms.WebBrowser
    Me.btnExit = New System.Windows.Forms.Button
    Me.SuspendLayout()
    '
    'wbReviewInfo
    '
    Me.wbReviewInfo.Dock = System.Windows.Forms.DockStyle.Top
    Me.wbReviewInfo.IsWebBrowserContextMenuEnabled = False
    Me.wbReviewInfo.Location = New System.Drawing.Point(0, 0)
    Me.wbReviewInfo.MinimumSize = New System.Drawing.Size(20, 20)
    Me.wbReviewInfo.Name = "wbReviewInfo"
    Me.wbReviewInfo.Size = New System.Drawing.Size(552, 475)
    Me.wbReviewInfo.TabIndex = 0
    '
    'btnExit
    '
    Me.btnExit.Location = New System.Drawing.Point(467, 486)
    Me.btnExit.Name = "btnExit"
    Me.btnExit.Size = New System.Drawing.Size(75, 23)
    Me.btnExit.TabIndex = 1
    Me.btnExit.Text = "确定"
    Me.btnExit.UseVisualStyleBackColor = True
    '
    'frmviewReviewInfo
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(552, 521)
    Me.Controls.Add(Me.btnExit)
    Me.Controls.Add(Me.wbReviewInfo)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmviewReviewInfo"
    Me.ShowIcon = False
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "关于 的评论"
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents wbReviewInfo As System.Windows.Forms.WebBrowser
  Friend WithEvents btnExit As System.Windows.Forms.Button
End Class
