<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDownloadMIDI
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
        Me.dgvMIDIInfo = New System.Windows.Forms.DataGridView()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cbxMIDILevel = New System.Windows.Forms.CheckBox()
        Me.nudPage = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.nudMIDILevel = New System.Windows.Forms.NumericUpDown()
        Me.txtMIDIName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.gbxMIDIInfo = New System.Windows.Forms.GroupBox()
        Me.TimerReceiveMIDIInfo = New System.Windows.Forms.Timer(Me.components)
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnDownload = New System.Windows.Forms.Button()
        CType(Me.dgvMIDIInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.nudPage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMIDILevel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxMIDIInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgvMIDIInfo
        '
        Me.dgvMIDIInfo.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvMIDIInfo.Location = New System.Drawing.Point(6, 20)
        Me.dgvMIDIInfo.Name = "dgvMIDIInfo"
        Me.dgvMIDIInfo.RowTemplate.Height = 23
        Me.dgvMIDIInfo.Size = New System.Drawing.Size(489, 242)
        Me.dgvMIDIInfo.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbxMIDILevel)
        Me.GroupBox1.Controls.Add(Me.nudPage)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.btnSearch)
        Me.GroupBox1.Controls.Add(Me.nudMIDILevel)
        Me.GroupBox1.Controls.Add(Me.txtMIDIName)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(10, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(501, 87)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "搜索条件"
        '
        'cbxMIDILevel
        '
        Me.cbxMIDILevel.AutoSize = True
        Me.cbxMIDILevel.Location = New System.Drawing.Point(140, 55)
        Me.cbxMIDILevel.Name = "cbxMIDILevel"
        Me.cbxMIDILevel.Size = New System.Drawing.Size(96, 16)
        Me.cbxMIDILevel.TabIndex = 6
        Me.cbxMIDILevel.Text = "指定MIDI级别"
        Me.cbxMIDILevel.UseVisualStyleBackColor = True
        '
        'nudPage
        '
        Me.nudPage.Location = New System.Drawing.Point(322, 53)
        Me.nudPage.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudPage.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudPage.Name = "nudPage"
        Me.nudPage.Size = New System.Drawing.Size(44, 21)
        Me.nudPage.TabIndex = 5
        Me.nudPage.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(287, 57)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(29, 12)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "页码"
        '
        'btnSearch
        '
        Me.btnSearch.Location = New System.Drawing.Point(410, 52)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(75, 23)
        Me.btnSearch.TabIndex = 3
        Me.btnSearch.Text = "搜  索"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'nudMIDILevel
        '
        Me.nudMIDILevel.Enabled = False
        Me.nudMIDILevel.Location = New System.Drawing.Point(77, 53)
        Me.nudMIDILevel.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudMIDILevel.Name = "nudMIDILevel"
        Me.nudMIDILevel.Size = New System.Drawing.Size(44, 21)
        Me.nudMIDILevel.TabIndex = 2
        '
        'txtMIDIName
        '
        Me.txtMIDIName.Location = New System.Drawing.Point(77, 21)
        Me.txtMIDIName.MaxLength = 20
        Me.txtMIDIName.Name = "txtMIDIName"
        Me.txtMIDIName.Size = New System.Drawing.Size(289, 21)
        Me.txtMIDIName.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(18, 57)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 12)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "MIDI级别"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "搜索关键字"
        '
        'gbxMIDIInfo
        '
        Me.gbxMIDIInfo.Controls.Add(Me.dgvMIDIInfo)
        Me.gbxMIDIInfo.Location = New System.Drawing.Point(10, 106)
        Me.gbxMIDIInfo.Name = "gbxMIDIInfo"
        Me.gbxMIDIInfo.Size = New System.Drawing.Size(501, 276)
        Me.gbxMIDIInfo.TabIndex = 2
        Me.gbxMIDIInfo.TabStop = False
        Me.gbxMIDIInfo.Text = "搜索结果"
        '
        'TimerReceiveMIDIInfo
        '
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(430, 393)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "关  闭"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnDownload
        '
        Me.btnDownload.Location = New System.Drawing.Point(342, 394)
        Me.btnDownload.Name = "btnDownload"
        Me.btnDownload.Size = New System.Drawing.Size(75, 23)
        Me.btnDownload.TabIndex = 5
        Me.btnDownload.Text = "下  载"
        Me.btnDownload.UseVisualStyleBackColor = True
        '
        'frmDownloadMIDI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(521, 436)
        Me.Controls.Add(Me.btnDownload)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.gbxMIDIInfo)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDownloadMIDI"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "从YOPOYA服务器下载MIDI文件"
        CType(Me.dgvMIDIInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.nudPage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMIDILevel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxMIDIInfo.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgvMIDIInfo As System.Windows.Forms.DataGridView
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtMIDIName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents nudMIDILevel As System.Windows.Forms.NumericUpDown
    Friend WithEvents gbxMIDIInfo As System.Windows.Forms.GroupBox
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents nudPage As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TimerReceiveMIDIInfo As System.Windows.Forms.Timer
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents cbxMIDILevel As System.Windows.Forms.CheckBox
    Friend WithEvents btnDownload As System.Windows.Forms.Button
End Class
