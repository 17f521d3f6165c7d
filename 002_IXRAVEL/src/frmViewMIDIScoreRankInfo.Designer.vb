<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmViewMIDIScoreRankInfo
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
    Me.btnExit = New System.Windows.Forms.Button
    Me.wbReviewInfo = New System.Windows.Forms.WebBrowser
    Me.SuspendLayout()
    '
    'btnExit
    '
    Me.btnExit.Location = New System.Drawing.Point(467, 492)
    Me.btnExit.Name = "btnExit"
    Me.btnExit.Size = New System.Drawing.Size(75, 23)
    Me.btnExit.TabIndex = 3
    Me.btnExit.Text = "确定"
    Me.btnExit.UseVisualStyleBackColor = True
    '
    'wbReviewInfo
    '
    Me.wbReviewInfo.Dock = System.Windows.Forms.DockStyle.Top
    Me.wbReviewInfo.IsWebBrowserContextMenuEnabled = False
    Me.wbReviewInfo.Location = New System.Drawing.Point(0, 0)
    Me.wbReviewInfo.MinimumSize = New System.Drawing.Size(20, 20)
    Me.wbReviewInfo.Name = "wbReviewInfo"
    Me.wbReviewInfo.Size = New System.Drawing.Size(552, 475)
    Me.wbReviewInfo.TabIndex = 2
    '
    'frmViewMIDIScoreRankInfo
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(552, 521)
    Me.Controls.Add(Me.btnExit)
    Me.Controls.Add(Me.wbReviewInfo)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmViewMIDIScoreRankInfo"
    Me.ShowIcon = False
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "关于 的排名"
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents btnExit As System.Windows.Forms.Button
  Friend WithEvents wbReviewInfo As System.Windows.Forms.WebBrowser
End Class
