<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLocalMIDIResource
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
        Me.dgvMIDIInfo = New System.Windows.Forms.DataGridView
        Me.btnManageMIDIPath = New System.Windows.Forms.Button
        Me.lblMIDIFileNum = New System.Windows.Forms.Label
        Me.btnExit = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cbxMIDILevel = New System.Windows.Forms.CheckBox
        Me.btnSearch = New System.Windows.Forms.Button
        Me.nudMIDILevel = New System.Windows.Forms.NumericUpDown
        Me.txtMIDIName = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnOpen = New System.Windows.Forms.Button
        CType(Me.dgvMIDIInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.nudMIDILevel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgvMIDIInfo
        '
        Me.dgvMIDIInfo.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvMIDIInfo.Location = New System.Drawing.Point(12, 66)
        Me.dgvMIDIInfo.Name = "dgvMIDIInfo"
        Me.dgvMIDIInfo.RowTemplate.Height = 23
        Me.dgvMIDIInfo.Size = New System.Drawing.Size(738, 375)
        Me.dgvMIDIInfo.TabIndex = 1
        '
        'btnManageMIDIPath
        '
        Me.btnManageMIDIPath.Location = New System.Drawing.Point(398, 456)
        Me.btnManageMIDIPath.Name = "btnManageMIDIPath"
        Me.btnManageMIDIPath.Size = New System.Drawing.Size(127, 23)
        Me.btnManageMIDIPath.TabIndex = 2
        Me.btnManageMIDIPath.Text = "管理本地MIDI目录"
        Me.btnManageMIDIPath.UseVisualStyleBackColor = True
        '
        'lblMIDIFileNum
        '
        Me.lblMIDIFileNum.AutoSize = True
        Me.lblMIDIFileNum.Location = New System.Drawing.Point(12, 446)
        Me.lblMIDIFileNum.Name = "lblMIDIFileNum"
        Me.lblMIDIFileNum.Size = New System.Drawing.Size(71, 12)
        Me.lblMIDIFileNum.TabIndex = 3
        Me.lblMIDIFileNum.Text = "MIDI文件数:"
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(653, 456)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(75, 23)
        Me.btnExit.TabIndex = 4
        Me.btnExit.Text = "关  闭"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbxMIDILevel)
        Me.GroupBox1.Controls.Add(Me.btnSearch)
        Me.GroupBox1.Controls.Add(Me.nudMIDILevel)
        Me.GroupBox1.Controls.Add(Me.txtMIDIName)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(738, 51)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "搜索条件"
        '
        'cbxMIDILevel
        '
        Me.cbxMIDILevel.AutoSize = True
        Me.cbxMIDILevel.Checked = True
        Me.cbxMIDILevel.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxMIDILevel.Location = New System.Drawing.Point(521, 23)
        Me.cbxMIDILevel.Name = "cbxMIDILevel"
        Me.cbxMIDILevel.Size = New System.Drawing.Size(96, 16)
        Me.cbxMIDILevel.TabIndex = 6
        Me.cbxMIDILevel.Text = "指定MIDI级别"
        Me.cbxMIDILevel.UseVisualStyleBackColor = True
        '
        'btnSearch
        '
        Me.btnSearch.Location = New System.Drawing.Point(646, 19)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(75, 23)
        Me.btnSearch.TabIndex = 3
        Me.btnSearch.Text = "搜  索"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'nudMIDILevel
        '
        Me.nudMIDILevel.Location = New System.Drawing.Point(468, 21)
        Me.nudMIDILevel.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudMIDILevel.Name = "nudMIDILevel"
        Me.nudMIDILevel.Size = New System.Drawing.Size(44, 21)
        Me.nudMIDILevel.TabIndex = 2
        '
        'txtMIDIName
        '
        Me.txtMIDIName.Location = New System.Drawing.Point(85, 21)
        Me.txtMIDIName.MaxLength = 20
        Me.txtMIDIName.Name = "txtMIDIName"
        Me.txtMIDIName.Size = New System.Drawing.Size(289, 21)
        Me.txtMIDIName.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(399, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 12)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "MIDI级别"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "搜索关键字"
        '
        'btnOpen
        '
        Me.btnOpen.Location = New System.Drawing.Point(567, 456)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(75, 23)
        Me.btnOpen.TabIndex = 6
        Me.btnOpen.Text = "打  开"
        Me.btnOpen.UseVisualStyleBackColor = True
        '
        'frmLocalMIDIResource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(763, 494)
        Me.Controls.Add(Me.btnOpen)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.lblMIDIFileNum)
        Me.Controls.Add(Me.btnManageMIDIPath)
        Me.Controls.Add(Me.dgvMIDIInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLocalMIDIResource"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "本地MIDI资源"
        CType(Me.dgvMIDIInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.nudMIDILevel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgvMIDIInfo As System.Windows.Forms.DataGridView
    Friend WithEvents btnManageMIDIPath As System.Windows.Forms.Button
    Friend WithEvents lblMIDIFileNum As System.Windows.Forms.Label
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cbxMIDILevel As System.Windows.Forms.CheckBox
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents nudMIDILevel As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtMIDIName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnOpen As System.Windows.Forms.Button
End Class
