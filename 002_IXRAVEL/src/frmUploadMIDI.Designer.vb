<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUploadMIDI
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
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtMIDIFileName = New System.Windows.Forms.TextBox
        Me.btnReview = New System.Windows.Forms.Button
        Me.lblMIDIFileInfo = New System.Windows.Forms.Label
        Me.btnUpload = New System.Windows.Forms.Button
        Me.txtMIDIFileInfo = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtRemarks = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.txtMIDIName = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(101, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "要上传的MIDI文件"
        '
        'txtMIDIFileName
        '
        Me.txtMIDIFileName.BackColor = System.Drawing.SystemColors.Window
        Me.txtMIDIFileName.Location = New System.Drawing.Point(13, 38)
        Me.txtMIDIFileName.Name = "txtMIDIFileName"
        Me.txtMIDIFileName.ReadOnly = True
        Me.txtMIDIFileName.Size = New System.Drawing.Size(281, 21)
        Me.txtMIDIFileName.TabIndex = 1
        '
        'btnReview
        '
        Me.btnReview.Location = New System.Drawing.Point(295, 36)
        Me.btnReview.Name = "btnReview"
        Me.btnReview.Size = New System.Drawing.Size(75, 23)
        Me.btnReview.TabIndex = 2
        Me.btnReview.Text = "浏  览"
        Me.btnReview.UseVisualStyleBackColor = True
        '
        'lblMIDIFileInfo
        '
        Me.lblMIDIFileInfo.AutoSize = True
        Me.lblMIDIFileInfo.Location = New System.Drawing.Point(13, 69)
        Me.lblMIDIFileInfo.Name = "lblMIDIFileInfo"
        Me.lblMIDIFileInfo.Size = New System.Drawing.Size(77, 12)
        Me.lblMIDIFileInfo.TabIndex = 3
        Me.lblMIDIFileInfo.Text = "MIDI文件信息"
        '
        'btnUpload
        '
        Me.btnUpload.Enabled = False
        Me.btnUpload.Location = New System.Drawing.Point(221, 179)
        Me.btnUpload.Name = "btnUpload"
        Me.btnUpload.Size = New System.Drawing.Size(75, 23)
        Me.btnUpload.TabIndex = 4
        Me.btnUpload.Text = "上  传"
        Me.btnUpload.UseVisualStyleBackColor = True
        '
        'txtMIDIFileInfo
        '
        Me.txtMIDIFileInfo.Location = New System.Drawing.Point(13, 86)
        Me.txtMIDIFileInfo.Multiline = True
        Me.txtMIDIFileInfo.Name = "txtMIDIFileInfo"
        Me.txtMIDIFileInfo.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtMIDIFileInfo.Size = New System.Drawing.Size(364, 91)
        Me.txtMIDIFileInfo.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 63)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(221, 12)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "MIDI备注（别名；作者；分类；其他等）"
        '
        'txtRemarks
        '
        Me.txtRemarks.Location = New System.Drawing.Point(13, 82)
        Me.txtRemarks.MaxLength = 250
        Me.txtRemarks.Multiline = True
        Me.txtRemarks.Name = "txtRemarks"
        Me.txtRemarks.Size = New System.Drawing.Size(364, 91)
        Me.txtRemarks.TabIndex = 7
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtMIDIFileInfo)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.txtMIDIFileName)
        Me.GroupBox1.Controls.Add(Me.lblMIDIFileInfo)
        Me.GroupBox1.Controls.Add(Me.btnReview)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 9)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(390, 194)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "上传文件"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnCancel)
        Me.GroupBox2.Controls.Add(Me.txtMIDIName)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.txtRemarks)
        Me.GroupBox2.Controls.Add(Me.btnUpload)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 209)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(390, 215)
        Me.GroupBox2.TabIndex = 9
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "上传信息"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(302, 179)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 10
        Me.btnCancel.Text = "取  消"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'txtMIDIName
        '
        Me.txtMIDIName.BackColor = System.Drawing.SystemColors.Window
        Me.txtMIDIName.Location = New System.Drawing.Point(15, 35)
        Me.txtMIDIName.MaxLength = 50
        Me.txtMIDIName.Name = "txtMIDIName"
        Me.txtMIDIName.Size = New System.Drawing.Size(362, 21)
        Me.txtMIDIName.TabIndex = 9
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 17)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 12)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "MIDI名称"
        '
        'frmUploadMIDI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(414, 436)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUploadMIDI"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "上传 MIDI 文件到 IXRAVEL 服务器"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtMIDIFileName As System.Windows.Forms.TextBox
    Friend WithEvents btnReview As System.Windows.Forms.Button
    Friend WithEvents lblMIDIFileInfo As System.Windows.Forms.Label
    Friend WithEvents btnUpload As System.Windows.Forms.Button
    Friend WithEvents txtMIDIFileInfo As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtRemarks As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtMIDIName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
