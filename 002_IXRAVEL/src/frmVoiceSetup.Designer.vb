<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVoiceSetup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmVoiceSetup))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbxCaptureDevices = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cbxPlayDevices = New System.Windows.Forms.ComboBox()
        Me.picMicrophone = New System.Windows.Forms.PictureBox()
        Me.tbrCaptureVolume = New System.Windows.Forms.TrackBar()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.tbrPlayVolume = New System.Windows.Forms.TrackBar()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnConfirm = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        CType(Me.picMicrophone, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbrCaptureVolume, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbrPlayVolume, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(26, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "声音输入"
        '
        'cbxCaptureDevices
        '
        Me.cbxCaptureDevices.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxCaptureDevices.FormattingEnabled = True
        Me.cbxCaptureDevices.Location = New System.Drawing.Point(28, 36)
        Me.cbxCaptureDevices.Name = "cbxCaptureDevices"
        Me.cbxCaptureDevices.Size = New System.Drawing.Size(312, 20)
        Me.cbxCaptureDevices.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(26, 68)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 12)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "声音输出"
        '
        'cbxPlayDevices
        '
        Me.cbxPlayDevices.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPlayDevices.FormattingEnabled = True
        Me.cbxPlayDevices.Location = New System.Drawing.Point(28, 84)
        Me.cbxPlayDevices.Name = "cbxPlayDevices"
        Me.cbxPlayDevices.Size = New System.Drawing.Size(312, 20)
        Me.cbxPlayDevices.TabIndex = 1
        '
        'picMicrophone
        '
        Me.picMicrophone.Image = CType(resources.GetObject("picMicrophone.Image"), System.Drawing.Image)
        Me.picMicrophone.Location = New System.Drawing.Point(28, 128)
        Me.picMicrophone.Name = "picMicrophone"
        Me.picMicrophone.Size = New System.Drawing.Size(32, 32)
        Me.picMicrophone.TabIndex = 2
        Me.picMicrophone.TabStop = False
        '
        'tbrCaptureVolume
        '
        Me.tbrCaptureVolume.LargeChange = 32
        Me.tbrCaptureVolume.Location = New System.Drawing.Point(67, 126)
        Me.tbrCaptureVolume.Maximum = 255
        Me.tbrCaptureVolume.Name = "tbrCaptureVolume"
        Me.tbrCaptureVolume.Size = New System.Drawing.Size(273, 45)
        Me.tbrCaptureVolume.SmallChange = 6
        Me.tbrCaptureVolume.TabIndex = 3
        Me.tbrCaptureVolume.TickFrequency = 32
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(28, 179)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'tbrPlayVolume
        '
        Me.tbrPlayVolume.LargeChange = 32
        Me.tbrPlayVolume.Location = New System.Drawing.Point(67, 176)
        Me.tbrPlayVolume.Maximum = 255
        Me.tbrPlayVolume.Name = "tbrPlayVolume"
        Me.tbrPlayVolume.Size = New System.Drawing.Size(273, 45)
        Me.tbrPlayVolume.SmallChange = 6
        Me.tbrPlayVolume.TabIndex = 3
        Me.tbrPlayVolume.TickFrequency = 32
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(26, 243)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(233, 12)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "提示：请对着麦克风说话，进行试听测试。"
        '
        'btnConfirm
        '
        Me.btnConfirm.Location = New System.Drawing.Point(175, 294)
        Me.btnConfirm.Name = "btnConfirm"
        Me.btnConfirm.Size = New System.Drawing.Size(75, 23)
        Me.btnConfirm.TabIndex = 4
        Me.btnConfirm.Text = "确定"
        Me.btnConfirm.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(265, 294)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "取消"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmVoiceSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(365, 329)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnConfirm)
        Me.Controls.Add(Me.tbrPlayVolume)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.tbrCaptureVolume)
        Me.Controls.Add(Me.picMicrophone)
        Me.Controls.Add(Me.cbxPlayDevices)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cbxCaptureDevices)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmVoiceSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "语音设置"
        CType(Me.picMicrophone, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbrCaptureVolume, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbrPlayVolume, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbxCaptureDevices As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cbxPlayDevices As System.Windows.Forms.ComboBox
    Friend WithEvents picMicrophone As System.Windows.Forms.PictureBox
    Friend WithEvents tbrCaptureVolume As System.Windows.Forms.TrackBar
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents tbrPlayVolume As System.Windows.Forms.TrackBar
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnConfirm As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
