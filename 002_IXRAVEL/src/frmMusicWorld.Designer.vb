<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMusicWorld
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
        Me.components = New System.ComponentModel.Container
        Me.gbxRoomInfo = New System.Windows.Forms.GroupBox
        Me.dgvRoomInfo = New System.Windows.Forms.DataGridView
        Me.spltRoomInfo = New System.Windows.Forms.Splitter
        Me.tviewRoomInfo = New System.Windows.Forms.TreeView
        Me.timerRequestRoomInfo = New System.Windows.Forms.Timer(Me.components)
        Me.timerRefreshUserInfo = New System.Windows.Forms.Timer(Me.components)
        Me.timerRequestLoginRoom = New System.Windows.Forms.Timer(Me.components)
        Me.gbxInRoom = New System.Windows.Forms.GroupBox
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.tViewUserInfo = New System.Windows.Forms.TreeView
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer
        Me.PanelRtxtList = New System.Windows.Forms.Panel
        Me.rtxtList = New System.Windows.Forms.RichTextBox
        Me.panelFont = New System.Windows.Forms.Panel
        Me.lblColor = New System.Windows.Forms.Label
        Me.lblUnderline = New System.Windows.Forms.Label
        Me.lblItalic = New System.Windows.Forms.Label
        Me.lblBold = New System.Windows.Forms.Label
        Me.cbxFontSize = New System.Windows.Forms.ComboBox
        Me.cbxFontName = New System.Windows.Forms.ComboBox
        Me.btnSendKeyType = New System.Windows.Forms.Button
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.tslFont = New System.Windows.Forms.ToolStripLabel
        Me.tslExpression = New System.Windows.Forms.ToolStripLabel
        Me.rtxtSend = New System.Windows.Forms.RichTextBox
        Me.btnSendText = New System.Windows.Forms.Button
        Me.gbxRoomInfo.SuspendLayout()
        CType(Me.dgvRoomInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxInRoom.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.PanelRtxtList.SuspendLayout()
        Me.panelFont.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbxRoomInfo
        '
        Me.gbxRoomInfo.Controls.Add(Me.dgvRoomInfo)
        Me.gbxRoomInfo.Controls.Add(Me.spltRoomInfo)
        Me.gbxRoomInfo.Controls.Add(Me.tviewRoomInfo)
        Me.gbxRoomInfo.Location = New System.Drawing.Point(5, 3)
        Me.gbxRoomInfo.Name = "gbxRoomInfo"
        Me.gbxRoomInfo.Size = New System.Drawing.Size(657, 426)
        Me.gbxRoomInfo.TabIndex = 6
        Me.gbxRoomInfo.TabStop = False
        '
        'dgvRoomInfo
        '
        Me.dgvRoomInfo.AllowUserToAddRows = False
        Me.dgvRoomInfo.AllowUserToDeleteRows = False
        Me.dgvRoomInfo.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvRoomInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvRoomInfo.Location = New System.Drawing.Point(167, 17)
        Me.dgvRoomInfo.Name = "dgvRoomInfo"
        Me.dgvRoomInfo.ReadOnly = True
        Me.dgvRoomInfo.RowTemplate.Height = 23
        Me.dgvRoomInfo.Size = New System.Drawing.Size(487, 406)
        Me.dgvRoomInfo.TabIndex = 7
        '
        'spltRoomInfo
        '
        Me.spltRoomInfo.Location = New System.Drawing.Point(163, 17)
        Me.spltRoomInfo.Name = "spltRoomInfo"
        Me.spltRoomInfo.Size = New System.Drawing.Size(4, 406)
        Me.spltRoomInfo.TabIndex = 6
        Me.spltRoomInfo.TabStop = False
        '
        'tviewRoomInfo
        '
        Me.tviewRoomInfo.AllowDrop = True
        Me.tviewRoomInfo.Dock = System.Windows.Forms.DockStyle.Left
        Me.tviewRoomInfo.Location = New System.Drawing.Point(3, 17)
        Me.tviewRoomInfo.Name = "tviewRoomInfo"
        Me.tviewRoomInfo.Size = New System.Drawing.Size(160, 406)
        Me.tviewRoomInfo.TabIndex = 4
        '
        'timerRequestRoomInfo
        '
        Me.timerRequestRoomInfo.Interval = 500
        '
        'timerRefreshUserInfo
        '
        Me.timerRefreshUserInfo.Interval = 1000
        '
        'timerRequestLoginRoom
        '
        Me.timerRequestLoginRoom.Interval = 500
        '
        'gbxInRoom
        '
        Me.gbxInRoom.Controls.Add(Me.SplitContainer1)
        Me.gbxInRoom.Location = New System.Drawing.Point(5, 141)
        Me.gbxInRoom.Name = "gbxInRoom"
        Me.gbxInRoom.Size = New System.Drawing.Size(716, 640)
        Me.gbxInRoom.TabIndex = 9
        Me.gbxInRoom.TabStop = False
        Me.gbxInRoom.Visible = False
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 17)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.tViewUserInfo)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer1.Size = New System.Drawing.Size(710, 620)
        Me.SplitContainer1.SplitterDistance = 160
        Me.SplitContainer1.TabIndex = 14
        '
        'tViewUserInfo
        '
        Me.tViewUserInfo.AllowDrop = True
        Me.tViewUserInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tViewUserInfo.Location = New System.Drawing.Point(0, 0)
        Me.tViewUserInfo.Name = "tViewUserInfo"
        Me.tViewUserInfo.Size = New System.Drawing.Size(160, 620)
        Me.tViewUserInfo.TabIndex = 5
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.PanelRtxtList)
        Me.SplitContainer2.Panel1.Controls.Add(Me.panelFont)
        Me.SplitContainer2.Panel1MinSize = 200
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.btnSendKeyType)
        Me.SplitContainer2.Panel2.Controls.Add(Me.ToolStrip1)
        Me.SplitContainer2.Panel2.Controls.Add(Me.rtxtSend)
        Me.SplitContainer2.Panel2.Controls.Add(Me.btnSendText)
        Me.SplitContainer2.Size = New System.Drawing.Size(546, 620)
        Me.SplitContainer2.SplitterDistance = 373
        Me.SplitContainer2.TabIndex = 12
        '
        'PanelRtxtList
        '
        Me.PanelRtxtList.Controls.Add(Me.rtxtList)
        Me.PanelRtxtList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelRtxtList.Location = New System.Drawing.Point(0, 0)
        Me.PanelRtxtList.Name = "PanelRtxtList"
        Me.PanelRtxtList.Size = New System.Drawing.Size(546, 345)
        Me.PanelRtxtList.TabIndex = 13
        '
        'rtxtList
        '
        Me.rtxtList.BackColor = System.Drawing.SystemColors.Window
        Me.rtxtList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtxtList.Location = New System.Drawing.Point(0, 0)
        Me.rtxtList.Name = "rtxtList"
        Me.rtxtList.ReadOnly = True
        Me.rtxtList.Size = New System.Drawing.Size(546, 345)
        Me.rtxtList.TabIndex = 12
        Me.rtxtList.Text = ""
        '
        'panelFont
        '
        Me.panelFont.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.panelFont.Controls.Add(Me.lblColor)
        Me.panelFont.Controls.Add(Me.lblUnderline)
        Me.panelFont.Controls.Add(Me.lblItalic)
        Me.panelFont.Controls.Add(Me.lblBold)
        Me.panelFont.Controls.Add(Me.cbxFontSize)
        Me.panelFont.Controls.Add(Me.cbxFontName)
        Me.panelFont.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelFont.Location = New System.Drawing.Point(0, 345)
        Me.panelFont.Name = "panelFont"
        Me.panelFont.Size = New System.Drawing.Size(546, 28)
        Me.panelFont.TabIndex = 12
        '
        'lblColor
        '
        Me.lblColor.AutoSize = True
        Me.lblColor.Font = New System.Drawing.Font("宋体", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblColor.Location = New System.Drawing.Point(312, 6)
        Me.lblColor.Name = "lblColor"
        Me.lblColor.Size = New System.Drawing.Size(25, 16)
        Me.lblColor.TabIndex = 9
        Me.lblColor.Text = "色"
        '
        'lblUnderline
        '
        Me.lblUnderline.AutoSize = True
        Me.lblUnderline.Font = New System.Drawing.Font("宋体", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblUnderline.Location = New System.Drawing.Point(280, 6)
        Me.lblUnderline.Name = "lblUnderline"
        Me.lblUnderline.Size = New System.Drawing.Size(17, 16)
        Me.lblUnderline.TabIndex = 8
        Me.lblUnderline.Text = "U"
        '
        'lblItalic
        '
        Me.lblItalic.AutoSize = True
        Me.lblItalic.Font = New System.Drawing.Font("宋体", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblItalic.Location = New System.Drawing.Point(248, 6)
        Me.lblItalic.Name = "lblItalic"
        Me.lblItalic.Size = New System.Drawing.Size(17, 16)
        Me.lblItalic.TabIndex = 7
        Me.lblItalic.Text = "I"
        '
        'lblBold
        '
        Me.lblBold.AutoSize = True
        Me.lblBold.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.lblBold.Font = New System.Drawing.Font("宋体", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.lblBold.Location = New System.Drawing.Point(216, 6)
        Me.lblBold.Name = "lblBold"
        Me.lblBold.Size = New System.Drawing.Size(17, 16)
        Me.lblBold.TabIndex = 6
        Me.lblBold.Text = "B"
        '
        'cbxFontSize
        '
        Me.cbxFontSize.FormattingEnabled = True
        Me.cbxFontSize.Location = New System.Drawing.Point(133, 4)
        Me.cbxFontSize.Name = "cbxFontSize"
        Me.cbxFontSize.Size = New System.Drawing.Size(62, 20)
        Me.cbxFontSize.TabIndex = 1
        '
        'cbxFontName
        '
        Me.cbxFontName.FormattingEnabled = True
        Me.cbxFontName.Location = New System.Drawing.Point(2, 4)
        Me.cbxFontName.Name = "cbxFontName"
        Me.cbxFontName.Size = New System.Drawing.Size(121, 20)
        Me.cbxFontName.TabIndex = 0
        '
        'btnSendKeyType
        '
        Me.btnSendKeyType.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSendKeyType.Font = New System.Drawing.Font("宋体", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.btnSendKeyType.Location = New System.Drawing.Point(527, 216)
        Me.btnSendKeyType.Name = "btnSendKeyType"
        Me.btnSendKeyType.Padding = New System.Windows.Forms.Padding(1, 0, 0, 0)
        Me.btnSendKeyType.Size = New System.Drawing.Size(17, 23)
        Me.btnSendKeyType.TabIndex = 6
        Me.btnSendKeyType.Text = "▼"
        Me.btnSendKeyType.UseVisualStyleBackColor = True
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslFont, Me.tslExpression})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(546, 25)
        Me.ToolStrip1.TabIndex = 5
        Me.ToolStrip1.Text = "tsText"
        '
        'tslFont
        '
        Me.tslFont.AutoSize = False
        Me.tslFont.BackColor = System.Drawing.Color.Black
        Me.tslFont.Font = New System.Drawing.Font("宋体", 12.0!, System.Drawing.FontStyle.Bold)
        Me.tslFont.ForeColor = System.Drawing.SystemColors.Highlight
        Me.tslFont.Name = "tslFont"
        Me.tslFont.Size = New System.Drawing.Size(22, 22)
        Me.tslFont.Text = "A"
        Me.tslFont.ToolTipText = "设置字体颜色和格式"
        '
        'tslExpression
        '
        Me.tslExpression.AutoSize = False
        Me.tslExpression.Font = New System.Drawing.Font("宋体", 15.0!, System.Drawing.FontStyle.Bold)
        Me.tslExpression.ForeColor = System.Drawing.Color.Orange
        Me.tslExpression.Name = "tslExpression"
        Me.tslExpression.Size = New System.Drawing.Size(22, 22)
        Me.tslExpression.Text = "☺"
        Me.tslExpression.ToolTipText = "选择表情"
        '
        'rtxtSend
        '
        Me.rtxtSend.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.rtxtSend.Location = New System.Drawing.Point(3, 28)
        Me.rtxtSend.MaxLength = 1000
        Me.rtxtSend.Name = "rtxtSend"
        Me.rtxtSend.Size = New System.Drawing.Size(540, 182)
        Me.rtxtSend.TabIndex = 3
        Me.rtxtSend.Text = ""
        '
        'btnSendText
        '
        Me.btnSendText.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSendText.Location = New System.Drawing.Point(453, 216)
        Me.btnSendText.Name = "btnSendText"
        Me.btnSendText.Size = New System.Drawing.Size(75, 23)
        Me.btnSendText.TabIndex = 4
        Me.btnSendText.Text = "发送"
        '
        'frmMusicWorld
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1024, 768)
        Me.Controls.Add(Me.gbxInRoom)
        Me.Controls.Add(Me.gbxRoomInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmMusicWorld"
        Me.Text = "frmMusicWorld"
        Me.gbxRoomInfo.ResumeLayout(False)
        CType(Me.dgvRoomInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxInRoom.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.Panel2.PerformLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.PanelRtxtList.ResumeLayout(False)
        Me.panelFont.ResumeLayout(False)
        Me.panelFont.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbxRoomInfo As System.Windows.Forms.GroupBox
    Friend WithEvents spltRoomInfo As System.Windows.Forms.Splitter
    Friend WithEvents tviewRoomInfo As System.Windows.Forms.TreeView
    Friend WithEvents timerRequestRoomInfo As System.Windows.Forms.Timer
    Friend WithEvents timerRefreshUserInfo As System.Windows.Forms.Timer
    Friend WithEvents timerRequestLoginRoom As System.Windows.Forms.Timer
    Friend WithEvents gbxInRoom As System.Windows.Forms.GroupBox
    Friend WithEvents btnSendText As System.Windows.Forms.Button
    Friend WithEvents rtxtSend As System.Windows.Forms.RichTextBox
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents dgvRoomInfo As System.Windows.Forms.DataGridView
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnSendKeyType As System.Windows.Forms.Button
    Friend WithEvents panelFont As System.Windows.Forms.Panel
    Friend WithEvents cbxFontName As System.Windows.Forms.ComboBox
    Friend WithEvents cbxFontSize As System.Windows.Forms.ComboBox
    Friend WithEvents PanelRtxtList As System.Windows.Forms.Panel
    Friend WithEvents rtxtList As System.Windows.Forms.RichTextBox
    Friend WithEvents lblUnderline As System.Windows.Forms.Label
    Friend WithEvents lblItalic As System.Windows.Forms.Label
    Friend WithEvents lblBold As System.Windows.Forms.Label
    Friend WithEvents lblColor As System.Windows.Forms.Label
    Friend WithEvents tslFont As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tslExpression As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tViewUserInfo As System.Windows.Forms.TreeView
End Class
