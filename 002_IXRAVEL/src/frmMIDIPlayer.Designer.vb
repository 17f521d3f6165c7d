Partial Class frmMIDIPlayer
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Note95 = New System.Windows.Forms.CheckBox()
        Me.Note93 = New System.Windows.Forms.CheckBox()
        Me.Note91 = New System.Windows.Forms.CheckBox()
        Me.Note89 = New System.Windows.Forms.CheckBox()
        Me.Note88 = New System.Windows.Forms.CheckBox()
        Me.Note86 = New System.Windows.Forms.CheckBox()
        Me.Note84 = New System.Windows.Forms.CheckBox()
        Me.Note83 = New System.Windows.Forms.CheckBox()
        Me.Note81 = New System.Windows.Forms.CheckBox()
        Me.Note79 = New System.Windows.Forms.CheckBox()
        Me.Note77 = New System.Windows.Forms.CheckBox()
        Me.Note76 = New System.Windows.Forms.CheckBox()
        Me.Note74 = New System.Windows.Forms.CheckBox()
        Me.Note72 = New System.Windows.Forms.CheckBox()
        Me.Note71 = New System.Windows.Forms.CheckBox()
        Me.Note69 = New System.Windows.Forms.CheckBox()
        Me.Note67 = New System.Windows.Forms.CheckBox()
        Me.Note65 = New System.Windows.Forms.CheckBox()
        Me.Note64 = New System.Windows.Forms.CheckBox()
        Me.Note62 = New System.Windows.Forms.CheckBox()
        Me.Note60 = New System.Windows.Forms.CheckBox()
        Me.Note59 = New System.Windows.Forms.CheckBox()
        Me.Note57 = New System.Windows.Forms.CheckBox()
        Me.Note55 = New System.Windows.Forms.CheckBox()
        Me.Note53 = New System.Windows.Forms.CheckBox()
        Me.lblScore = New System.Windows.Forms.Label()
        Me.lblPosition = New System.Windows.Forms.Label()
        Me.pbxMain = New System.Windows.Forms.PictureBox()
        Me.Note52 = New System.Windows.Forms.CheckBox()
        Me.Note50 = New System.Windows.Forms.CheckBox()
        Me.Note48 = New System.Windows.Forms.CheckBox()
        Me.Note47 = New System.Windows.Forms.CheckBox()
        Me.Note45 = New System.Windows.Forms.CheckBox()
        Me.Note43 = New System.Windows.Forms.CheckBox()
        Me.Note41 = New System.Windows.Forms.CheckBox()
        Me.Note40 = New System.Windows.Forms.CheckBox()
        Me.Note38 = New System.Windows.Forms.CheckBox()
        Me.Note36 = New System.Windows.Forms.CheckBox()
        Me.Note35 = New System.Windows.Forms.CheckBox()
        Me.Note33 = New System.Windows.Forms.CheckBox()
        Me.Note31 = New System.Windows.Forms.CheckBox()
        Me.Note29 = New System.Windows.Forms.CheckBox()
        Me.Note28 = New System.Windows.Forms.CheckBox()
        Me.Note26 = New System.Windows.Forms.CheckBox()
        Me.Note24 = New System.Windows.Forms.CheckBox()
        Me.Note23 = New System.Windows.Forms.CheckBox()
        Me.Note21 = New System.Windows.Forms.CheckBox()
        Me.Note82 = New System.Windows.Forms.CheckBox()
        Me.Note80 = New System.Windows.Forms.CheckBox()
        Me.Note78 = New System.Windows.Forms.CheckBox()
        Me.Note75 = New System.Windows.Forms.CheckBox()
        Me.Note73 = New System.Windows.Forms.CheckBox()
        Me.Note70 = New System.Windows.Forms.CheckBox()
        Me.Note68 = New System.Windows.Forms.CheckBox()
        Me.Note66 = New System.Windows.Forms.CheckBox()
        Me.Note63 = New System.Windows.Forms.CheckBox()
        Me.Note61 = New System.Windows.Forms.CheckBox()
        Me.Note58 = New System.Windows.Forms.CheckBox()
        Me.Note85 = New System.Windows.Forms.CheckBox()
        Me.Note106 = New System.Windows.Forms.CheckBox()
        Me.Note104 = New System.Windows.Forms.CheckBox()
        Me.Note102 = New System.Windows.Forms.CheckBox()
        Me.Note99 = New System.Windows.Forms.CheckBox()
        Me.Note97 = New System.Windows.Forms.CheckBox()
        Me.RightToolStripPanel = New System.Windows.Forms.ToolStripPanel()
        Me.Note94 = New System.Windows.Forms.CheckBox()
        Me.Note92 = New System.Windows.Forms.CheckBox()
        Me.Note90 = New System.Windows.Forms.CheckBox()
        Me.TopToolStripPanel = New System.Windows.Forms.ToolStripPanel()
        Me.Note87 = New System.Windows.Forms.CheckBox()
        Me.BottomToolStripPanel = New System.Windows.Forms.ToolStripPanel()
        Me.Note56 = New System.Windows.Forms.CheckBox()
        Me.Note54 = New System.Windows.Forms.CheckBox()
        Me.Note51 = New System.Windows.Forms.CheckBox()
        Me.Note49 = New System.Windows.Forms.CheckBox()
        Me.Note46 = New System.Windows.Forms.CheckBox()
        Me.Note44 = New System.Windows.Forms.CheckBox()
        Me.Note42 = New System.Windows.Forms.CheckBox()
        Me.Note39 = New System.Windows.Forms.CheckBox()
        Me.Note37 = New System.Windows.Forms.CheckBox()
        Me.Note34 = New System.Windows.Forms.CheckBox()
        Me.Note32 = New System.Windows.Forms.CheckBox()
        Me.Note30 = New System.Windows.Forms.CheckBox()
        Me.Note27 = New System.Windows.Forms.CheckBox()
        Me.Note25 = New System.Windows.Forms.CheckBox()
        Me.Note22 = New System.Windows.Forms.CheckBox()
        Me.Note108 = New System.Windows.Forms.CheckBox()
        Me.Note107 = New System.Windows.Forms.CheckBox()
        Me.Note105 = New System.Windows.Forms.CheckBox()
        Me.Note103 = New System.Windows.Forms.CheckBox()
        Me.Note101 = New System.Windows.Forms.CheckBox()
        Me.Note100 = New System.Windows.Forms.CheckBox()
        Me.Note98 = New System.Windows.Forms.CheckBox()
        Me.LeftToolStripPanel = New System.Windows.Forms.ToolStripPanel()
        Me.Note96 = New System.Windows.Forms.CheckBox()
        Me.panKey = New System.Windows.Forms.Panel()
        Me.trkbarPosition = New UTrackBar()
        CType(Me.pbxMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panKey.SuspendLayout()
        Me.SuspendLayout()
        '
        'Note95
        '
        Me.Note95.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note95.BackColor = System.Drawing.Color.White
        Me.Note95.CausesValidation = False
        Me.Note95.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note95.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note95.Location = New System.Drawing.Point(475, -1)
        Me.Note95.Name = "Note95"
        Me.Note95.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note95.Size = New System.Drawing.Size(12, 80)
        Me.Note95.TabIndex = 211
        Me.Note95.TabStop = False
        Me.Note95.Tag = "95"
        Me.Note95.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note95.UseVisualStyleBackColor = False
        '
        'Note93
        '
        Me.Note93.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note93.BackColor = System.Drawing.Color.White
        Me.Note93.CausesValidation = False
        Me.Note93.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note93.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note93.Location = New System.Drawing.Point(464, -1)
        Me.Note93.Name = "Note93"
        Me.Note93.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note93.Size = New System.Drawing.Size(12, 80)
        Me.Note93.TabIndex = 212
        Me.Note93.TabStop = False
        Me.Note93.Tag = "93"
        Me.Note93.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note93.UseVisualStyleBackColor = False
        '
        'Note91
        '
        Me.Note91.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note91.BackColor = System.Drawing.Color.White
        Me.Note91.CausesValidation = False
        Me.Note91.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note91.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note91.Location = New System.Drawing.Point(453, -1)
        Me.Note91.Name = "Note91"
        Me.Note91.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note91.Size = New System.Drawing.Size(12, 80)
        Me.Note91.TabIndex = 166
        Me.Note91.TabStop = False
        Me.Note91.Tag = "91"
        Me.Note91.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note91.UseVisualStyleBackColor = False
        '
        'Note89
        '
        Me.Note89.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note89.BackColor = System.Drawing.Color.White
        Me.Note89.CausesValidation = False
        Me.Note89.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note89.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note89.Location = New System.Drawing.Point(442, -1)
        Me.Note89.Name = "Note89"
        Me.Note89.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note89.Size = New System.Drawing.Size(12, 80)
        Me.Note89.TabIndex = 167
        Me.Note89.TabStop = False
        Me.Note89.Tag = "89"
        Me.Note89.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note89.UseVisualStyleBackColor = False
        '
        'Note88
        '
        Me.Note88.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note88.BackColor = System.Drawing.Color.White
        Me.Note88.CausesValidation = False
        Me.Note88.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note88.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note88.Location = New System.Drawing.Point(431, -1)
        Me.Note88.Name = "Note88"
        Me.Note88.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note88.Size = New System.Drawing.Size(12, 80)
        Me.Note88.TabIndex = 168
        Me.Note88.TabStop = False
        Me.Note88.Tag = "88"
        Me.Note88.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note88.UseVisualStyleBackColor = False
        '
        'Note86
        '
        Me.Note86.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note86.BackColor = System.Drawing.Color.White
        Me.Note86.CausesValidation = False
        Me.Note86.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note86.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note86.Location = New System.Drawing.Point(420, -1)
        Me.Note86.Name = "Note86"
        Me.Note86.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note86.Size = New System.Drawing.Size(12, 80)
        Me.Note86.TabIndex = 169
        Me.Note86.TabStop = False
        Me.Note86.Tag = "86"
        Me.Note86.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note86.UseVisualStyleBackColor = False
        '
        'Note84
        '
        Me.Note84.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note84.BackColor = System.Drawing.Color.White
        Me.Note84.CausesValidation = False
        Me.Note84.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note84.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note84.Location = New System.Drawing.Point(409, -1)
        Me.Note84.Name = "Note84"
        Me.Note84.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note84.Size = New System.Drawing.Size(12, 80)
        Me.Note84.TabIndex = 170
        Me.Note84.TabStop = False
        Me.Note84.Tag = "84"
        Me.Note84.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note84.UseVisualStyleBackColor = False
        '
        'Note83
        '
        Me.Note83.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note83.BackColor = System.Drawing.Color.White
        Me.Note83.CausesValidation = False
        Me.Note83.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note83.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note83.Location = New System.Drawing.Point(398, -1)
        Me.Note83.Name = "Note83"
        Me.Note83.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note83.Size = New System.Drawing.Size(12, 80)
        Me.Note83.TabIndex = 171
        Me.Note83.TabStop = False
        Me.Note83.Tag = "83"
        Me.Note83.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note83.UseVisualStyleBackColor = False
        '
        'Note81
        '
        Me.Note81.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note81.BackColor = System.Drawing.Color.White
        Me.Note81.CausesValidation = False
        Me.Note81.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note81.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note81.Location = New System.Drawing.Point(387, -1)
        Me.Note81.Name = "Note81"
        Me.Note81.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note81.Size = New System.Drawing.Size(12, 80)
        Me.Note81.TabIndex = 172
        Me.Note81.TabStop = False
        Me.Note81.Tag = "81"
        Me.Note81.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note81.UseVisualStyleBackColor = False
        '
        'Note79
        '
        Me.Note79.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note79.BackColor = System.Drawing.Color.White
        Me.Note79.CausesValidation = False
        Me.Note79.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note79.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note79.Location = New System.Drawing.Point(376, -1)
        Me.Note79.Name = "Note79"
        Me.Note79.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note79.Size = New System.Drawing.Size(12, 80)
        Me.Note79.TabIndex = 173
        Me.Note79.TabStop = False
        Me.Note79.Tag = "79"
        Me.Note79.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note79.UseVisualStyleBackColor = False
        '
        'Note77
        '
        Me.Note77.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note77.BackColor = System.Drawing.Color.White
        Me.Note77.CausesValidation = False
        Me.Note77.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note77.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note77.Location = New System.Drawing.Point(365, -1)
        Me.Note77.Name = "Note77"
        Me.Note77.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note77.Size = New System.Drawing.Size(12, 80)
        Me.Note77.TabIndex = 174
        Me.Note77.TabStop = False
        Me.Note77.Tag = "77"
        Me.Note77.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note77.UseVisualStyleBackColor = False
        '
        'Note76
        '
        Me.Note76.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note76.BackColor = System.Drawing.Color.White
        Me.Note76.CausesValidation = False
        Me.Note76.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note76.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note76.Location = New System.Drawing.Point(354, -1)
        Me.Note76.Name = "Note76"
        Me.Note76.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note76.Size = New System.Drawing.Size(12, 80)
        Me.Note76.TabIndex = 175
        Me.Note76.TabStop = False
        Me.Note76.Tag = "76"
        Me.Note76.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note76.UseVisualStyleBackColor = False
        '
        'Note74
        '
        Me.Note74.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note74.BackColor = System.Drawing.Color.White
        Me.Note74.CausesValidation = False
        Me.Note74.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note74.Font = New System.Drawing.Font("黑体", 36.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.Note74.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note74.Location = New System.Drawing.Point(343, -1)
        Me.Note74.Name = "Note74"
        Me.Note74.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note74.Size = New System.Drawing.Size(12, 80)
        Me.Note74.TabIndex = 176
        Me.Note74.TabStop = False
        Me.Note74.Tag = "74"
        Me.Note74.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note74.UseVisualStyleBackColor = False
        '
        'Note72
        '
        Me.Note72.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note72.BackColor = System.Drawing.Color.White
        Me.Note72.CausesValidation = False
        Me.Note72.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note72.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note72.Location = New System.Drawing.Point(332, -1)
        Me.Note72.Name = "Note72"
        Me.Note72.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note72.Size = New System.Drawing.Size(12, 80)
        Me.Note72.TabIndex = 177
        Me.Note72.TabStop = False
        Me.Note72.Tag = "72"
        Me.Note72.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note72.UseVisualStyleBackColor = False
        '
        'Note71
        '
        Me.Note71.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note71.BackColor = System.Drawing.Color.White
        Me.Note71.CausesValidation = False
        Me.Note71.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note71.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note71.Location = New System.Drawing.Point(321, -1)
        Me.Note71.Name = "Note71"
        Me.Note71.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note71.Size = New System.Drawing.Size(12, 80)
        Me.Note71.TabIndex = 178
        Me.Note71.TabStop = False
        Me.Note71.Tag = "71"
        Me.Note71.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note71.UseVisualStyleBackColor = False
        '
        'Note69
        '
        Me.Note69.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note69.BackColor = System.Drawing.Color.White
        Me.Note69.CausesValidation = False
        Me.Note69.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note69.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note69.Location = New System.Drawing.Point(310, -1)
        Me.Note69.Name = "Note69"
        Me.Note69.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note69.Size = New System.Drawing.Size(12, 80)
        Me.Note69.TabIndex = 179
        Me.Note69.TabStop = False
        Me.Note69.Tag = "69"
        Me.Note69.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note69.UseVisualStyleBackColor = False
        '
        'Note67
        '
        Me.Note67.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note67.BackColor = System.Drawing.Color.White
        Me.Note67.CausesValidation = False
        Me.Note67.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note67.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note67.Location = New System.Drawing.Point(299, -1)
        Me.Note67.Name = "Note67"
        Me.Note67.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note67.Size = New System.Drawing.Size(12, 80)
        Me.Note67.TabIndex = 180
        Me.Note67.TabStop = False
        Me.Note67.Tag = "67"
        Me.Note67.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note67.UseVisualStyleBackColor = False
        '
        'Note65
        '
        Me.Note65.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note65.BackColor = System.Drawing.Color.White
        Me.Note65.CausesValidation = False
        Me.Note65.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note65.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note65.Location = New System.Drawing.Point(288, -1)
        Me.Note65.Name = "Note65"
        Me.Note65.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note65.Size = New System.Drawing.Size(12, 80)
        Me.Note65.TabIndex = 181
        Me.Note65.TabStop = False
        Me.Note65.Tag = "65"
        Me.Note65.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note65.UseVisualStyleBackColor = False
        '
        'Note64
        '
        Me.Note64.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note64.BackColor = System.Drawing.Color.White
        Me.Note64.CausesValidation = False
        Me.Note64.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note64.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note64.Location = New System.Drawing.Point(277, -1)
        Me.Note64.Name = "Note64"
        Me.Note64.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note64.Size = New System.Drawing.Size(12, 80)
        Me.Note64.TabIndex = 182
        Me.Note64.TabStop = False
        Me.Note64.Tag = "64"
        Me.Note64.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note64.UseVisualStyleBackColor = False
        '
        'Note62
        '
        Me.Note62.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note62.BackColor = System.Drawing.Color.White
        Me.Note62.CausesValidation = False
        Me.Note62.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note62.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note62.Location = New System.Drawing.Point(266, -1)
        Me.Note62.Name = "Note62"
        Me.Note62.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note62.Size = New System.Drawing.Size(12, 80)
        Me.Note62.TabIndex = 183
        Me.Note62.TabStop = False
        Me.Note62.Tag = "62"
        Me.Note62.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note62.UseVisualStyleBackColor = False
        '
        'Note60
        '
        Me.Note60.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note60.BackColor = System.Drawing.Color.White
        Me.Note60.CausesValidation = False
        Me.Note60.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note60.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note60.Location = New System.Drawing.Point(255, -1)
        Me.Note60.Name = "Note60"
        Me.Note60.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note60.Size = New System.Drawing.Size(12, 80)
        Me.Note60.TabIndex = 165
        Me.Note60.TabStop = False
        Me.Note60.Tag = "60"
        Me.Note60.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note60.UseVisualStyleBackColor = False
        '
        'Note59
        '
        Me.Note59.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note59.BackColor = System.Drawing.Color.White
        Me.Note59.CausesValidation = False
        Me.Note59.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note59.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note59.Location = New System.Drawing.Point(244, -1)
        Me.Note59.Name = "Note59"
        Me.Note59.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note59.Size = New System.Drawing.Size(12, 80)
        Me.Note59.TabIndex = 164
        Me.Note59.TabStop = False
        Me.Note59.Tag = "59"
        Me.Note59.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note59.UseVisualStyleBackColor = False
        '
        'Note57
        '
        Me.Note57.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note57.BackColor = System.Drawing.Color.White
        Me.Note57.CausesValidation = False
        Me.Note57.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note57.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note57.Location = New System.Drawing.Point(233, -1)
        Me.Note57.Name = "Note57"
        Me.Note57.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note57.Size = New System.Drawing.Size(12, 80)
        Me.Note57.TabIndex = 163
        Me.Note57.TabStop = False
        Me.Note57.Tag = "57"
        Me.Note57.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note57.UseVisualStyleBackColor = False
        '
        'Note55
        '
        Me.Note55.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note55.BackColor = System.Drawing.Color.White
        Me.Note55.CausesValidation = False
        Me.Note55.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note55.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note55.Location = New System.Drawing.Point(222, -1)
        Me.Note55.Name = "Note55"
        Me.Note55.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note55.Size = New System.Drawing.Size(12, 80)
        Me.Note55.TabIndex = 145
        Me.Note55.TabStop = False
        Me.Note55.Tag = "55"
        Me.Note55.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note55.UseVisualStyleBackColor = False
        '
        'Note53
        '
        Me.Note53.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note53.BackColor = System.Drawing.Color.White
        Me.Note53.CausesValidation = False
        Me.Note53.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note53.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note53.Location = New System.Drawing.Point(211, -1)
        Me.Note53.Name = "Note53"
        Me.Note53.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note53.Size = New System.Drawing.Size(12, 80)
        Me.Note53.TabIndex = 146
        Me.Note53.TabStop = False
        Me.Note53.Tag = "53"
        Me.Note53.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note53.UseVisualStyleBackColor = False
        '
        'lblScore
        '
        Me.lblScore.AutoSize = True
        Me.lblScore.Location = New System.Drawing.Point(386, 13)
        Me.lblScore.Name = "lblScore"
        Me.lblScore.Size = New System.Drawing.Size(101, 12)
        Me.lblScore.TabIndex = 160
        Me.lblScore.Text = "命中率:0% 得分:0"
        '
        'lblPosition
        '
        Me.lblPosition.AutoSize = True
        Me.lblPosition.Location = New System.Drawing.Point(337, 13)
        Me.lblPosition.Name = "lblPosition"
        Me.lblPosition.Size = New System.Drawing.Size(35, 12)
        Me.lblPosition.TabIndex = 159
        Me.lblPosition.Text = "00:00"
        '
        'pbxMain
        '
        Me.pbxMain.BackColor = System.Drawing.Color.FromArgb(48, 48, 48)
        Me.pbxMain.Location = New System.Drawing.Point(7, 57)
        Me.pbxMain.Name = "pbxMain"
        Me.pbxMain.Size = New System.Drawing.Size(568, 379)
        Me.pbxMain.TabIndex = 157
        Me.pbxMain.TabStop = False
        '
        'Note52
        '
        Me.Note52.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note52.BackColor = System.Drawing.Color.White
        Me.Note52.CausesValidation = False
        Me.Note52.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note52.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note52.Location = New System.Drawing.Point(200, -1)
        Me.Note52.Name = "Note52"
        Me.Note52.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note52.Size = New System.Drawing.Size(12, 80)
        Me.Note52.TabIndex = 147
        Me.Note52.TabStop = False
        Me.Note52.Tag = "52"
        Me.Note52.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note52.UseVisualStyleBackColor = False
        '
        'Note50
        '
        Me.Note50.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note50.BackColor = System.Drawing.Color.White
        Me.Note50.CausesValidation = False
        Me.Note50.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note50.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note50.Location = New System.Drawing.Point(189, -1)
        Me.Note50.Name = "Note50"
        Me.Note50.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note50.Size = New System.Drawing.Size(12, 80)
        Me.Note50.TabIndex = 148
        Me.Note50.TabStop = False
        Me.Note50.Tag = "50"
        Me.Note50.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note50.UseVisualStyleBackColor = False
        '
        'Note48
        '
        Me.Note48.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note48.BackColor = System.Drawing.Color.White
        Me.Note48.CausesValidation = False
        Me.Note48.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note48.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note48.Location = New System.Drawing.Point(178, -1)
        Me.Note48.Name = "Note48"
        Me.Note48.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note48.Size = New System.Drawing.Size(12, 80)
        Me.Note48.TabIndex = 149
        Me.Note48.TabStop = False
        Me.Note48.Tag = "48"
        Me.Note48.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note48.UseVisualStyleBackColor = False
        '
        'Note47
        '
        Me.Note47.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note47.BackColor = System.Drawing.Color.White
        Me.Note47.CausesValidation = False
        Me.Note47.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note47.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note47.Location = New System.Drawing.Point(167, -1)
        Me.Note47.Name = "Note47"
        Me.Note47.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note47.Size = New System.Drawing.Size(12, 80)
        Me.Note47.TabIndex = 150
        Me.Note47.TabStop = False
        Me.Note47.Tag = "47"
        Me.Note47.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note47.UseVisualStyleBackColor = False
        '
        'Note45
        '
        Me.Note45.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note45.BackColor = System.Drawing.Color.White
        Me.Note45.CausesValidation = False
        Me.Note45.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note45.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note45.Location = New System.Drawing.Point(156, -1)
        Me.Note45.Name = "Note45"
        Me.Note45.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note45.Size = New System.Drawing.Size(12, 80)
        Me.Note45.TabIndex = 151
        Me.Note45.TabStop = False
        Me.Note45.Tag = "45"
        Me.Note45.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note45.UseVisualStyleBackColor = False
        '
        'Note43
        '
        Me.Note43.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note43.BackColor = System.Drawing.Color.White
        Me.Note43.CausesValidation = False
        Me.Note43.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note43.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note43.Location = New System.Drawing.Point(145, -1)
        Me.Note43.Name = "Note43"
        Me.Note43.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note43.Size = New System.Drawing.Size(12, 80)
        Me.Note43.TabIndex = 152
        Me.Note43.TabStop = False
        Me.Note43.Tag = "43"
        Me.Note43.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note43.UseVisualStyleBackColor = False
        '
        'Note41
        '
        Me.Note41.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note41.BackColor = System.Drawing.Color.White
        Me.Note41.CausesValidation = False
        Me.Note41.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note41.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note41.Location = New System.Drawing.Point(134, -1)
        Me.Note41.Name = "Note41"
        Me.Note41.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note41.Size = New System.Drawing.Size(12, 80)
        Me.Note41.TabIndex = 153
        Me.Note41.TabStop = False
        Me.Note41.Tag = "41"
        Me.Note41.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note41.UseVisualStyleBackColor = False
        '
        'Note40
        '
        Me.Note40.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note40.BackColor = System.Drawing.Color.White
        Me.Note40.CausesValidation = False
        Me.Note40.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note40.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note40.Location = New System.Drawing.Point(123, -1)
        Me.Note40.Name = "Note40"
        Me.Note40.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note40.Size = New System.Drawing.Size(12, 80)
        Me.Note40.TabIndex = 154
        Me.Note40.TabStop = False
        Me.Note40.Tag = "40"
        Me.Note40.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note40.UseVisualStyleBackColor = False
        '
        'Note38
        '
        Me.Note38.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note38.BackColor = System.Drawing.Color.White
        Me.Note38.CausesValidation = False
        Me.Note38.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note38.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note38.Location = New System.Drawing.Point(112, -1)
        Me.Note38.Name = "Note38"
        Me.Note38.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note38.Size = New System.Drawing.Size(12, 80)
        Me.Note38.TabIndex = 155
        Me.Note38.TabStop = False
        Me.Note38.Tag = "38"
        Me.Note38.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note38.UseVisualStyleBackColor = False
        '
        'Note36
        '
        Me.Note36.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note36.BackColor = System.Drawing.Color.White
        Me.Note36.CausesValidation = False
        Me.Note36.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note36.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note36.Location = New System.Drawing.Point(101, -1)
        Me.Note36.Name = "Note36"
        Me.Note36.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note36.Size = New System.Drawing.Size(12, 80)
        Me.Note36.TabIndex = 156
        Me.Note36.TabStop = False
        Me.Note36.Tag = "36"
        Me.Note36.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note36.UseVisualStyleBackColor = False
        '
        'Note35
        '
        Me.Note35.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note35.BackColor = System.Drawing.Color.White
        Me.Note35.CausesValidation = False
        Me.Note35.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note35.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note35.Location = New System.Drawing.Point(90, -1)
        Me.Note35.Name = "Note35"
        Me.Note35.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note35.Size = New System.Drawing.Size(12, 80)
        Me.Note35.TabIndex = 157
        Me.Note35.TabStop = False
        Me.Note35.Tag = "35"
        Me.Note35.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note35.UseVisualStyleBackColor = False
        '
        'Note33
        '
        Me.Note33.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note33.BackColor = System.Drawing.Color.White
        Me.Note33.CausesValidation = False
        Me.Note33.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note33.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note33.Location = New System.Drawing.Point(79, -1)
        Me.Note33.Name = "Note33"
        Me.Note33.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note33.Size = New System.Drawing.Size(12, 80)
        Me.Note33.TabIndex = 158
        Me.Note33.TabStop = False
        Me.Note33.Tag = "33"
        Me.Note33.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note33.UseVisualStyleBackColor = False
        '
        'Note31
        '
        Me.Note31.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note31.BackColor = System.Drawing.Color.White
        Me.Note31.CausesValidation = False
        Me.Note31.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note31.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note31.Location = New System.Drawing.Point(68, -1)
        Me.Note31.Name = "Note31"
        Me.Note31.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note31.Size = New System.Drawing.Size(12, 80)
        Me.Note31.TabIndex = 159
        Me.Note31.TabStop = False
        Me.Note31.Tag = "31"
        Me.Note31.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note31.UseVisualStyleBackColor = False
        '
        'Note29
        '
        Me.Note29.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note29.BackColor = System.Drawing.Color.White
        Me.Note29.CausesValidation = False
        Me.Note29.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note29.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note29.Location = New System.Drawing.Point(57, -1)
        Me.Note29.Name = "Note29"
        Me.Note29.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note29.Size = New System.Drawing.Size(12, 80)
        Me.Note29.TabIndex = 160
        Me.Note29.TabStop = False
        Me.Note29.Tag = "29"
        Me.Note29.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note29.UseVisualStyleBackColor = False
        '
        'Note28
        '
        Me.Note28.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note28.BackColor = System.Drawing.Color.White
        Me.Note28.CausesValidation = False
        Me.Note28.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note28.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note28.Location = New System.Drawing.Point(46, -1)
        Me.Note28.Name = "Note28"
        Me.Note28.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note28.Size = New System.Drawing.Size(12, 80)
        Me.Note28.TabIndex = 161
        Me.Note28.TabStop = False
        Me.Note28.Tag = "28"
        Me.Note28.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note28.UseVisualStyleBackColor = False
        '
        'Note26
        '
        Me.Note26.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note26.BackColor = System.Drawing.Color.White
        Me.Note26.CausesValidation = False
        Me.Note26.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note26.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note26.Location = New System.Drawing.Point(35, -1)
        Me.Note26.Name = "Note26"
        Me.Note26.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note26.Size = New System.Drawing.Size(12, 80)
        Me.Note26.TabIndex = 162
        Me.Note26.TabStop = False
        Me.Note26.Tag = "26"
        Me.Note26.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note26.UseVisualStyleBackColor = False
        '
        'Note24
        '
        Me.Note24.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note24.BackColor = System.Drawing.Color.White
        Me.Note24.CausesValidation = False
        Me.Note24.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note24.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note24.Location = New System.Drawing.Point(24, -1)
        Me.Note24.Name = "Note24"
        Me.Note24.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note24.Size = New System.Drawing.Size(12, 80)
        Me.Note24.TabIndex = 144
        Me.Note24.TabStop = False
        Me.Note24.Tag = "24"
        Me.Note24.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note24.UseVisualStyleBackColor = False
        '
        'Note23
        '
        Me.Note23.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note23.BackColor = System.Drawing.Color.White
        Me.Note23.CausesValidation = False
        Me.Note23.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note23.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note23.Location = New System.Drawing.Point(13, -1)
        Me.Note23.Name = "Note23"
        Me.Note23.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note23.Size = New System.Drawing.Size(12, 80)
        Me.Note23.TabIndex = 143
        Me.Note23.TabStop = False
        Me.Note23.Tag = "23"
        Me.Note23.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note23.UseVisualStyleBackColor = False
        '
        'Note21
        '
        Me.Note21.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note21.BackColor = System.Drawing.Color.White
        Me.Note21.CausesValidation = False
        Me.Note21.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note21.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note21.Location = New System.Drawing.Point(2, -1)
        Me.Note21.Name = "Note21"
        Me.Note21.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note21.Size = New System.Drawing.Size(12, 80)
        Me.Note21.TabIndex = 141
        Me.Note21.TabStop = False
        Me.Note21.Tag = "21"
        Me.Note21.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note21.UseVisualStyleBackColor = False
        '
        'Note82
        '
        Me.Note82.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note82.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note82.CausesValidation = False
        Me.Note82.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note82.ForeColor = System.Drawing.SystemColors.Control
        Me.Note82.Location = New System.Drawing.Point(394, -1)
        Me.Note82.Name = "Note82"
        Me.Note82.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note82.Size = New System.Drawing.Size(8, 50)
        Me.Note82.TabIndex = 208
        Me.Note82.TabStop = False
        Me.Note82.Tag = "82"
        Me.Note82.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note82.UseVisualStyleBackColor = False
        '
        'Note80
        '
        Me.Note80.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note80.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note80.CausesValidation = False
        Me.Note80.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note80.ForeColor = System.Drawing.SystemColors.Control
        Me.Note80.Location = New System.Drawing.Point(383, -1)
        Me.Note80.Name = "Note80"
        Me.Note80.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note80.Size = New System.Drawing.Size(8, 50)
        Me.Note80.TabIndex = 207
        Me.Note80.TabStop = False
        Me.Note80.Tag = "80"
        Me.Note80.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note80.UseVisualStyleBackColor = False
        '
        'Note78
        '
        Me.Note78.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note78.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note78.CausesValidation = False
        Me.Note78.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note78.ForeColor = System.Drawing.SystemColors.Control
        Me.Note78.Location = New System.Drawing.Point(372, -1)
        Me.Note78.Name = "Note78"
        Me.Note78.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note78.Size = New System.Drawing.Size(8, 50)
        Me.Note78.TabIndex = 206
        Me.Note78.TabStop = False
        Me.Note78.Tag = "78"
        Me.Note78.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note78.UseVisualStyleBackColor = False
        '
        'Note75
        '
        Me.Note75.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note75.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note75.CausesValidation = False
        Me.Note75.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note75.ForeColor = System.Drawing.SystemColors.Control
        Me.Note75.Location = New System.Drawing.Point(350, -1)
        Me.Note75.Name = "Note75"
        Me.Note75.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note75.Size = New System.Drawing.Size(8, 50)
        Me.Note75.TabIndex = 205
        Me.Note75.TabStop = False
        Me.Note75.Tag = "75"
        Me.Note75.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note75.UseVisualStyleBackColor = False
        '
        'Note73
        '
        Me.Note73.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note73.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note73.CausesValidation = False
        Me.Note73.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note73.ForeColor = System.Drawing.SystemColors.Control
        Me.Note73.Location = New System.Drawing.Point(339, -1)
        Me.Note73.Name = "Note73"
        Me.Note73.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note73.Size = New System.Drawing.Size(8, 50)
        Me.Note73.TabIndex = 204
        Me.Note73.TabStop = False
        Me.Note73.Tag = "73"
        Me.Note73.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note73.UseVisualStyleBackColor = False
        '
        'Note70
        '
        Me.Note70.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note70.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note70.CausesValidation = False
        Me.Note70.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note70.ForeColor = System.Drawing.SystemColors.Control
        Me.Note70.Location = New System.Drawing.Point(317, -1)
        Me.Note70.Name = "Note70"
        Me.Note70.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note70.Size = New System.Drawing.Size(8, 50)
        Me.Note70.TabIndex = 203
        Me.Note70.TabStop = False
        Me.Note70.Tag = "70"
        Me.Note70.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note70.UseVisualStyleBackColor = False
        '
        'Note68
        '
        Me.Note68.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note68.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note68.CausesValidation = False
        Me.Note68.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note68.ForeColor = System.Drawing.SystemColors.Control
        Me.Note68.Location = New System.Drawing.Point(306, -1)
        Me.Note68.Name = "Note68"
        Me.Note68.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note68.Size = New System.Drawing.Size(8, 50)
        Me.Note68.TabIndex = 202
        Me.Note68.TabStop = False
        Me.Note68.Tag = "68"
        Me.Note68.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note68.UseVisualStyleBackColor = False
        '
        'Note66
        '
        Me.Note66.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note66.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note66.CausesValidation = False
        Me.Note66.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note66.ForeColor = System.Drawing.SystemColors.Control
        Me.Note66.Location = New System.Drawing.Point(295, -1)
        Me.Note66.Name = "Note66"
        Me.Note66.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note66.Size = New System.Drawing.Size(8, 50)
        Me.Note66.TabIndex = 201
        Me.Note66.TabStop = False
        Me.Note66.Tag = "66"
        Me.Note66.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note66.UseVisualStyleBackColor = False
        '
        'Note63
        '
        Me.Note63.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note63.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note63.CausesValidation = False
        Me.Note63.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note63.ForeColor = System.Drawing.SystemColors.Control
        Me.Note63.Location = New System.Drawing.Point(273, -1)
        Me.Note63.Name = "Note63"
        Me.Note63.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note63.Size = New System.Drawing.Size(8, 50)
        Me.Note63.TabIndex = 200
        Me.Note63.TabStop = False
        Me.Note63.Tag = "63"
        Me.Note63.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note63.UseVisualStyleBackColor = False
        '
        'Note61
        '
        Me.Note61.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note61.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note61.CausesValidation = False
        Me.Note61.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note61.ForeColor = System.Drawing.SystemColors.Control
        Me.Note61.Location = New System.Drawing.Point(262, -1)
        Me.Note61.Name = "Note61"
        Me.Note61.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note61.Size = New System.Drawing.Size(8, 50)
        Me.Note61.TabIndex = 199
        Me.Note61.TabStop = False
        Me.Note61.Tag = "61"
        Me.Note61.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note61.UseVisualStyleBackColor = False
        '
        'Note58
        '
        Me.Note58.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note58.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note58.CausesValidation = False
        Me.Note58.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note58.ForeColor = System.Drawing.SystemColors.Control
        Me.Note58.Location = New System.Drawing.Point(240, -1)
        Me.Note58.Name = "Note58"
        Me.Note58.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note58.Size = New System.Drawing.Size(8, 50)
        Me.Note58.TabIndex = 198
        Me.Note58.TabStop = False
        Me.Note58.Tag = "58"
        Me.Note58.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note58.UseVisualStyleBackColor = False
        '
        'Note85
        '
        Me.Note85.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note85.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note85.CausesValidation = False
        Me.Note85.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note85.ForeColor = System.Drawing.SystemColors.Control
        Me.Note85.Location = New System.Drawing.Point(416, -1)
        Me.Note85.Name = "Note85"
        Me.Note85.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note85.Size = New System.Drawing.Size(8, 50)
        Me.Note85.TabIndex = 209
        Me.Note85.TabStop = False
        Me.Note85.Tag = "85"
        Me.Note85.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note85.UseVisualStyleBackColor = False
        '
        'Note106
        '
        Me.Note106.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note106.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note106.CausesValidation = False
        Me.Note106.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note106.Font = New System.Drawing.Font("宋体", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.Note106.ForeColor = System.Drawing.SystemColors.Control
        Me.Note106.Location = New System.Drawing.Point(548, -1)
        Me.Note106.Name = "Note106"
        Me.Note106.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note106.Size = New System.Drawing.Size(8, 50)
        Me.Note106.TabIndex = 228
        Me.Note106.TabStop = False
        Me.Note106.Tag = "106"
        Me.Note106.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note106.UseVisualStyleBackColor = False
        '
        'Note104
        '
        Me.Note104.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note104.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note104.CausesValidation = False
        Me.Note104.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note104.ForeColor = System.Drawing.SystemColors.Control
        Me.Note104.Location = New System.Drawing.Point(537, -1)
        Me.Note104.Name = "Note104"
        Me.Note104.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note104.Size = New System.Drawing.Size(8, 50)
        Me.Note104.TabIndex = 227
        Me.Note104.TabStop = False
        Me.Note104.Tag = "104"
        Me.Note104.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note104.UseVisualStyleBackColor = False
        '
        'Note102
        '
        Me.Note102.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note102.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note102.CausesValidation = False
        Me.Note102.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note102.ForeColor = System.Drawing.SystemColors.Control
        Me.Note102.Location = New System.Drawing.Point(526, -1)
        Me.Note102.Name = "Note102"
        Me.Note102.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note102.Size = New System.Drawing.Size(8, 50)
        Me.Note102.TabIndex = 226
        Me.Note102.TabStop = False
        Me.Note102.Tag = "102"
        Me.Note102.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note102.UseVisualStyleBackColor = False
        '
        'Note99
        '
        Me.Note99.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note99.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note99.CausesValidation = False
        Me.Note99.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note99.Font = New System.Drawing.Font("宋体", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.Note99.ForeColor = System.Drawing.SystemColors.Control
        Me.Note99.Location = New System.Drawing.Point(504, -1)
        Me.Note99.Name = "Note99"
        Me.Note99.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note99.Size = New System.Drawing.Size(8, 50)
        Me.Note99.TabIndex = 225
        Me.Note99.TabStop = False
        Me.Note99.Tag = "99"
        Me.Note99.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note99.UseVisualStyleBackColor = False
        '
        'Note97
        '
        Me.Note97.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note97.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note97.CausesValidation = False
        Me.Note97.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note97.ForeColor = System.Drawing.SystemColors.Control
        Me.Note97.Location = New System.Drawing.Point(493, -1)
        Me.Note97.Name = "Note97"
        Me.Note97.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note97.Size = New System.Drawing.Size(8, 50)
        Me.Note97.TabIndex = 224
        Me.Note97.TabStop = False
        Me.Note97.Tag = "97"
        Me.Note97.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note97.UseVisualStyleBackColor = False
        '
        'RightToolStripPanel
        '
        Me.RightToolStripPanel.Location = New System.Drawing.Point(-5, 7)
        Me.RightToolStripPanel.Name = "RightToolStripPanel"
        Me.RightToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.RightToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.RightToolStripPanel.Size = New System.Drawing.Size(0, 0)
        '
        'Note94
        '
        Me.Note94.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note94.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note94.CausesValidation = False
        Me.Note94.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note94.ForeColor = System.Drawing.SystemColors.Control
        Me.Note94.Location = New System.Drawing.Point(471, -1)
        Me.Note94.Name = "Note94"
        Me.Note94.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note94.Size = New System.Drawing.Size(8, 50)
        Me.Note94.TabIndex = 223
        Me.Note94.TabStop = False
        Me.Note94.Tag = "94"
        Me.Note94.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note94.UseVisualStyleBackColor = False
        '
        'Note92
        '
        Me.Note92.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note92.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note92.CausesValidation = False
        Me.Note92.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note92.ForeColor = System.Drawing.SystemColors.Control
        Me.Note92.Location = New System.Drawing.Point(460, -1)
        Me.Note92.Name = "Note92"
        Me.Note92.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note92.Size = New System.Drawing.Size(8, 50)
        Me.Note92.TabIndex = 222
        Me.Note92.TabStop = False
        Me.Note92.Tag = "92"
        Me.Note92.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note92.UseVisualStyleBackColor = False
        '
        'Note90
        '
        Me.Note90.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note90.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note90.CausesValidation = False
        Me.Note90.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note90.ForeColor = System.Drawing.SystemColors.Control
        Me.Note90.Location = New System.Drawing.Point(449, -1)
        Me.Note90.Name = "Note90"
        Me.Note90.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note90.Size = New System.Drawing.Size(8, 50)
        Me.Note90.TabIndex = 221
        Me.Note90.TabStop = False
        Me.Note90.Tag = "90"
        Me.Note90.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note90.UseVisualStyleBackColor = False
        '
        'TopToolStripPanel
        '
        Me.TopToolStripPanel.Location = New System.Drawing.Point(-5, 7)
        Me.TopToolStripPanel.Name = "TopToolStripPanel"
        Me.TopToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.TopToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.TopToolStripPanel.Size = New System.Drawing.Size(0, 0)
        '
        'Note87
        '
        Me.Note87.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note87.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note87.CausesValidation = False
        Me.Note87.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note87.ForeColor = System.Drawing.SystemColors.Control
        Me.Note87.Location = New System.Drawing.Point(427, -1)
        Me.Note87.Name = "Note87"
        Me.Note87.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note87.Size = New System.Drawing.Size(8, 50)
        Me.Note87.TabIndex = 210
        Me.Note87.TabStop = False
        Me.Note87.Tag = "87"
        Me.Note87.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note87.UseVisualStyleBackColor = False
        '
        'BottomToolStripPanel
        '
        Me.BottomToolStripPanel.Location = New System.Drawing.Point(-5, 7)
        Me.BottomToolStripPanel.Name = "BottomToolStripPanel"
        Me.BottomToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.BottomToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.BottomToolStripPanel.Size = New System.Drawing.Size(0, 0)
        '
        'Note56
        '
        Me.Note56.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note56.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note56.CausesValidation = False
        Me.Note56.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note56.ForeColor = System.Drawing.SystemColors.Control
        Me.Note56.Location = New System.Drawing.Point(229, -1)
        Me.Note56.Name = "Note56"
        Me.Note56.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note56.Size = New System.Drawing.Size(8, 50)
        Me.Note56.TabIndex = 197
        Me.Note56.TabStop = False
        Me.Note56.Tag = "56"
        Me.Note56.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note56.UseVisualStyleBackColor = False
        '
        'Note54
        '
        Me.Note54.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note54.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note54.CausesValidation = False
        Me.Note54.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note54.ForeColor = System.Drawing.SystemColors.Control
        Me.Note54.Location = New System.Drawing.Point(218, -1)
        Me.Note54.Name = "Note54"
        Me.Note54.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note54.Size = New System.Drawing.Size(8, 50)
        Me.Note54.TabIndex = 196
        Me.Note54.TabStop = False
        Me.Note54.Tag = "54"
        Me.Note54.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note54.UseVisualStyleBackColor = False
        '
        'Note51
        '
        Me.Note51.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note51.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note51.CausesValidation = False
        Me.Note51.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note51.ForeColor = System.Drawing.SystemColors.Control
        Me.Note51.Location = New System.Drawing.Point(196, -1)
        Me.Note51.Name = "Note51"
        Me.Note51.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note51.Size = New System.Drawing.Size(8, 50)
        Me.Note51.TabIndex = 195
        Me.Note51.TabStop = False
        Me.Note51.Tag = "51"
        Me.Note51.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note51.UseVisualStyleBackColor = False
        '
        'Note49
        '
        Me.Note49.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note49.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note49.CausesValidation = False
        Me.Note49.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note49.ForeColor = System.Drawing.SystemColors.Control
        Me.Note49.Location = New System.Drawing.Point(185, -1)
        Me.Note49.Name = "Note49"
        Me.Note49.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note49.Size = New System.Drawing.Size(8, 50)
        Me.Note49.TabIndex = 194
        Me.Note49.TabStop = False
        Me.Note49.Tag = "49"
        Me.Note49.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note49.UseVisualStyleBackColor = False
        '
        'Note46
        '
        Me.Note46.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note46.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note46.CausesValidation = False
        Me.Note46.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note46.ForeColor = System.Drawing.SystemColors.Control
        Me.Note46.Location = New System.Drawing.Point(163, -1)
        Me.Note46.Name = "Note46"
        Me.Note46.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note46.Size = New System.Drawing.Size(8, 50)
        Me.Note46.TabIndex = 193
        Me.Note46.TabStop = False
        Me.Note46.Tag = "46"
        Me.Note46.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note46.UseVisualStyleBackColor = False
        '
        'Note44
        '
        Me.Note44.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note44.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note44.CausesValidation = False
        Me.Note44.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note44.ForeColor = System.Drawing.SystemColors.Control
        Me.Note44.Location = New System.Drawing.Point(152, -1)
        Me.Note44.Name = "Note44"
        Me.Note44.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note44.Size = New System.Drawing.Size(8, 50)
        Me.Note44.TabIndex = 192
        Me.Note44.TabStop = False
        Me.Note44.Tag = "44"
        Me.Note44.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note44.UseVisualStyleBackColor = False
        '
        'Note42
        '
        Me.Note42.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note42.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note42.CausesValidation = False
        Me.Note42.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note42.ForeColor = System.Drawing.SystemColors.Control
        Me.Note42.Location = New System.Drawing.Point(141, -1)
        Me.Note42.Name = "Note42"
        Me.Note42.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note42.Size = New System.Drawing.Size(8, 50)
        Me.Note42.TabIndex = 191
        Me.Note42.TabStop = False
        Me.Note42.Tag = "42"
        Me.Note42.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note42.UseVisualStyleBackColor = False
        '
        'Note39
        '
        Me.Note39.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note39.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note39.CausesValidation = False
        Me.Note39.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note39.ForeColor = System.Drawing.SystemColors.Control
        Me.Note39.Location = New System.Drawing.Point(119, -1)
        Me.Note39.Name = "Note39"
        Me.Note39.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note39.Size = New System.Drawing.Size(8, 50)
        Me.Note39.TabIndex = 190
        Me.Note39.TabStop = False
        Me.Note39.Tag = "39"
        Me.Note39.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note39.UseVisualStyleBackColor = False
        '
        'Note37
        '
        Me.Note37.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note37.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note37.CausesValidation = False
        Me.Note37.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note37.ForeColor = System.Drawing.SystemColors.Control
        Me.Note37.Location = New System.Drawing.Point(108, -1)
        Me.Note37.Name = "Note37"
        Me.Note37.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note37.Size = New System.Drawing.Size(8, 50)
        Me.Note37.TabIndex = 189
        Me.Note37.TabStop = False
        Me.Note37.Tag = "37"
        Me.Note37.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note37.UseVisualStyleBackColor = False
        '
        'Note34
        '
        Me.Note34.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note34.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note34.CausesValidation = False
        Me.Note34.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note34.ForeColor = System.Drawing.SystemColors.Control
        Me.Note34.Location = New System.Drawing.Point(86, -1)
        Me.Note34.Name = "Note34"
        Me.Note34.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note34.Size = New System.Drawing.Size(8, 50)
        Me.Note34.TabIndex = 188
        Me.Note34.TabStop = False
        Me.Note34.Tag = "34"
        Me.Note34.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note34.UseVisualStyleBackColor = False
        '
        'Note32
        '
        Me.Note32.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note32.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note32.CausesValidation = False
        Me.Note32.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note32.ForeColor = System.Drawing.SystemColors.Control
        Me.Note32.Location = New System.Drawing.Point(75, -1)
        Me.Note32.Name = "Note32"
        Me.Note32.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note32.Size = New System.Drawing.Size(8, 50)
        Me.Note32.TabIndex = 187
        Me.Note32.TabStop = False
        Me.Note32.Tag = "32"
        Me.Note32.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note32.UseVisualStyleBackColor = False
        '
        'Note30
        '
        Me.Note30.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note30.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note30.CausesValidation = False
        Me.Note30.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note30.ForeColor = System.Drawing.SystemColors.Control
        Me.Note30.Location = New System.Drawing.Point(64, -1)
        Me.Note30.Name = "Note30"
        Me.Note30.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note30.Size = New System.Drawing.Size(8, 50)
        Me.Note30.TabIndex = 186
        Me.Note30.TabStop = False
        Me.Note30.Tag = "30"
        Me.Note30.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note30.UseVisualStyleBackColor = False
        '
        'Note27
        '
        Me.Note27.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note27.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note27.CausesValidation = False
        Me.Note27.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note27.ForeColor = System.Drawing.SystemColors.Control
        Me.Note27.Location = New System.Drawing.Point(42, -1)
        Me.Note27.Name = "Note27"
        Me.Note27.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note27.Size = New System.Drawing.Size(8, 50)
        Me.Note27.TabIndex = 185
        Me.Note27.TabStop = False
        Me.Note27.Tag = "27"
        Me.Note27.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note27.UseVisualStyleBackColor = False
        '
        'Note25
        '
        Me.Note25.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note25.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note25.CausesValidation = False
        Me.Note25.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note25.ForeColor = System.Drawing.SystemColors.Control
        Me.Note25.Location = New System.Drawing.Point(31, -1)
        Me.Note25.Name = "Note25"
        Me.Note25.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note25.Size = New System.Drawing.Size(8, 50)
        Me.Note25.TabIndex = 184
        Me.Note25.TabStop = False
        Me.Note25.Tag = "25"
        Me.Note25.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note25.UseVisualStyleBackColor = False
        '
        'Note22
        '
        Me.Note22.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note22.BackColor = System.Drawing.Color.FromArgb(40, 40, 40)
        Me.Note22.CausesValidation = False
        Me.Note22.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note22.ForeColor = System.Drawing.SystemColors.Control
        Me.Note22.Location = New System.Drawing.Point(9, -1)
        Me.Note22.Name = "Note22"
        Me.Note22.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note22.Size = New System.Drawing.Size(8, 50)
        Me.Note22.TabIndex = 142
        Me.Note22.TabStop = False
        Me.Note22.Tag = "22"
        Me.Note22.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note22.UseVisualStyleBackColor = False
        '
        'Note108
        '
        Me.Note108.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note108.BackColor = System.Drawing.Color.White
        Me.Note108.CausesValidation = False
        Me.Note108.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note108.Font = New System.Drawing.Font("宋体", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(134, Byte))
        Me.Note108.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note108.Location = New System.Drawing.Point(563, -1)
        Me.Note108.Name = "Note108"
        Me.Note108.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note108.Size = New System.Drawing.Size(12, 80)
        Me.Note108.TabIndex = 219
        Me.Note108.TabStop = False
        Me.Note108.Tag = "108"
        Me.Note108.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note108.UseVisualStyleBackColor = False
        '
        'Note107
        '
        Me.Note107.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note107.BackColor = System.Drawing.Color.White
        Me.Note107.CausesValidation = False
        Me.Note107.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note107.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note107.Location = New System.Drawing.Point(552, -1)
        Me.Note107.Name = "Note107"
        Me.Note107.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note107.Size = New System.Drawing.Size(12, 80)
        Me.Note107.TabIndex = 220
        Me.Note107.TabStop = False
        Me.Note107.Tag = "107"
        Me.Note107.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note107.UseVisualStyleBackColor = False
        '
        'Note105
        '
        Me.Note105.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note105.BackColor = System.Drawing.Color.White
        Me.Note105.CausesValidation = False
        Me.Note105.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note105.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note105.Location = New System.Drawing.Point(541, -1)
        Me.Note105.Name = "Note105"
        Me.Note105.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note105.Size = New System.Drawing.Size(12, 80)
        Me.Note105.TabIndex = 217
        Me.Note105.TabStop = False
        Me.Note105.Tag = "105"
        Me.Note105.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note105.UseVisualStyleBackColor = False
        '
        'Note103
        '
        Me.Note103.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note103.BackColor = System.Drawing.Color.White
        Me.Note103.CausesValidation = False
        Me.Note103.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note103.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note103.Location = New System.Drawing.Point(530, -1)
        Me.Note103.Name = "Note103"
        Me.Note103.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note103.Size = New System.Drawing.Size(12, 80)
        Me.Note103.TabIndex = 218
        Me.Note103.TabStop = False
        Me.Note103.Tag = "103"
        Me.Note103.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note103.UseVisualStyleBackColor = False
        '
        'Note101
        '
        Me.Note101.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note101.BackColor = System.Drawing.Color.White
        Me.Note101.CausesValidation = False
        Me.Note101.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note101.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note101.Location = New System.Drawing.Point(519, -1)
        Me.Note101.Name = "Note101"
        Me.Note101.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note101.Size = New System.Drawing.Size(12, 80)
        Me.Note101.TabIndex = 215
        Me.Note101.TabStop = False
        Me.Note101.Tag = "101"
        Me.Note101.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note101.UseVisualStyleBackColor = False
        '
        'Note100
        '
        Me.Note100.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note100.BackColor = System.Drawing.Color.White
        Me.Note100.CausesValidation = False
        Me.Note100.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note100.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note100.Location = New System.Drawing.Point(508, -1)
        Me.Note100.Name = "Note100"
        Me.Note100.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note100.Size = New System.Drawing.Size(12, 80)
        Me.Note100.TabIndex = 216
        Me.Note100.TabStop = False
        Me.Note100.Tag = "100"
        Me.Note100.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note100.UseVisualStyleBackColor = False
        '
        'Note98
        '
        Me.Note98.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note98.BackColor = System.Drawing.Color.White
        Me.Note98.CausesValidation = False
        Me.Note98.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note98.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note98.Location = New System.Drawing.Point(497, -1)
        Me.Note98.Name = "Note98"
        Me.Note98.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note98.Size = New System.Drawing.Size(12, 80)
        Me.Note98.TabIndex = 213
        Me.Note98.TabStop = False
        Me.Note98.Tag = "98"
        Me.Note98.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note98.UseVisualStyleBackColor = False
        '
        'LeftToolStripPanel
        '
        Me.LeftToolStripPanel.Location = New System.Drawing.Point(-5, 7)
        Me.LeftToolStripPanel.Name = "LeftToolStripPanel"
        Me.LeftToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.LeftToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.LeftToolStripPanel.Size = New System.Drawing.Size(0, 0)
        '
        'Note96
        '
        Me.Note96.Appearance = System.Windows.Forms.Appearance.Button
        Me.Note96.BackColor = System.Drawing.Color.White
        Me.Note96.CausesValidation = False
        Me.Note96.Cursor = System.Windows.Forms.Cursors.Default
        Me.Note96.ForeColor = System.Drawing.Color.FromArgb(255, 192, 128)
        Me.Note96.Location = New System.Drawing.Point(486, -1)
        Me.Note96.Name = "Note96"
        Me.Note96.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Note96.Size = New System.Drawing.Size(12, 80)
        Me.Note96.TabIndex = 214
        Me.Note96.TabStop = False
        Me.Note96.Tag = "96"
        Me.Note96.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Note96.UseVisualStyleBackColor = False
        '
        'panKey
        '
        Me.panKey.Controls.Add(Me.Note106)
        Me.panKey.Controls.Add(Me.Note104)
        Me.panKey.Controls.Add(Me.Note102)
        Me.panKey.Controls.Add(Me.Note99)
        Me.panKey.Controls.Add(Me.Note97)
        Me.panKey.Controls.Add(Me.Note94)
        Me.panKey.Controls.Add(Me.Note92)
        Me.panKey.Controls.Add(Me.Note90)
        Me.panKey.Controls.Add(Me.Note87)
        Me.panKey.Controls.Add(Me.Note85)
        Me.panKey.Controls.Add(Me.Note82)
        Me.panKey.Controls.Add(Me.Note80)
        Me.panKey.Controls.Add(Me.Note78)
        Me.panKey.Controls.Add(Me.Note75)
        Me.panKey.Controls.Add(Me.Note73)
        Me.panKey.Controls.Add(Me.Note70)
        Me.panKey.Controls.Add(Me.Note68)
        Me.panKey.Controls.Add(Me.Note66)
        Me.panKey.Controls.Add(Me.Note63)
        Me.panKey.Controls.Add(Me.Note61)
        Me.panKey.Controls.Add(Me.Note58)
        Me.panKey.Controls.Add(Me.Note56)
        Me.panKey.Controls.Add(Me.Note54)
        Me.panKey.Controls.Add(Me.Note51)
        Me.panKey.Controls.Add(Me.Note49)
        Me.panKey.Controls.Add(Me.Note46)
        Me.panKey.Controls.Add(Me.Note44)
        Me.panKey.Controls.Add(Me.Note42)
        Me.panKey.Controls.Add(Me.Note39)
        Me.panKey.Controls.Add(Me.Note37)
        Me.panKey.Controls.Add(Me.Note34)
        Me.panKey.Controls.Add(Me.Note32)
        Me.panKey.Controls.Add(Me.Note30)
        Me.panKey.Controls.Add(Me.Note27)
        Me.panKey.Controls.Add(Me.Note25)
        Me.panKey.Controls.Add(Me.Note22)
        Me.panKey.Controls.Add(Me.Note108)
        Me.panKey.Controls.Add(Me.Note107)
        Me.panKey.Controls.Add(Me.Note105)
        Me.panKey.Controls.Add(Me.Note103)
        Me.panKey.Controls.Add(Me.Note101)
        Me.panKey.Controls.Add(Me.Note100)
        Me.panKey.Controls.Add(Me.Note98)
        Me.panKey.Controls.Add(Me.Note96)
        Me.panKey.Controls.Add(Me.Note95)
        Me.panKey.Controls.Add(Me.Note93)
        Me.panKey.Controls.Add(Me.Note91)
        Me.panKey.Controls.Add(Me.Note89)
        Me.panKey.Controls.Add(Me.Note88)
        Me.panKey.Controls.Add(Me.Note86)
        Me.panKey.Controls.Add(Me.Note84)
        Me.panKey.Controls.Add(Me.Note83)
        Me.panKey.Controls.Add(Me.Note81)
        Me.panKey.Controls.Add(Me.Note79)
        Me.panKey.Controls.Add(Me.Note77)
        Me.panKey.Controls.Add(Me.Note76)
        Me.panKey.Controls.Add(Me.Note74)
        Me.panKey.Controls.Add(Me.Note72)
        Me.panKey.Controls.Add(Me.Note71)
        Me.panKey.Controls.Add(Me.Note69)
        Me.panKey.Controls.Add(Me.Note67)
        Me.panKey.Controls.Add(Me.Note65)
        Me.panKey.Controls.Add(Me.Note64)
        Me.panKey.Controls.Add(Me.Note62)
        Me.panKey.Controls.Add(Me.Note60)
        Me.panKey.Controls.Add(Me.Note59)
        Me.panKey.Controls.Add(Me.Note57)
        Me.panKey.Controls.Add(Me.Note55)
        Me.panKey.Controls.Add(Me.Note53)
        Me.panKey.Controls.Add(Me.Note52)
        Me.panKey.Controls.Add(Me.Note50)
        Me.panKey.Controls.Add(Me.Note48)
        Me.panKey.Controls.Add(Me.Note47)
        Me.panKey.Controls.Add(Me.Note45)
        Me.panKey.Controls.Add(Me.Note43)
        Me.panKey.Controls.Add(Me.Note41)
        Me.panKey.Controls.Add(Me.Note40)
        Me.panKey.Controls.Add(Me.Note38)
        Me.panKey.Controls.Add(Me.Note36)
        Me.panKey.Controls.Add(Me.Note35)
        Me.panKey.Controls.Add(Me.Note33)
        Me.panKey.Controls.Add(Me.Note31)
        Me.panKey.Controls.Add(Me.Note29)
        Me.panKey.Controls.Add(Me.Note28)
        Me.panKey.Controls.Add(Me.Note26)
        Me.panKey.Controls.Add(Me.Note24)
        Me.panKey.Controls.Add(Me.Note23)
        Me.panKey.Controls.Add(Me.Note21)
        Me.panKey.Location = New System.Drawing.Point(0, 448)
        Me.panKey.Name = "panKey"
        Me.panKey.Size = New System.Drawing.Size(696, 96)
        Me.panKey.TabIndex = 156
        '
        'trkbarPosition
        '
        Me.trkbarPosition.LargeChange = 0
        Me.trkbarPosition.Location = New System.Drawing.Point(7, 8)
        Me.trkbarPosition.Maximum = 10
        Me.trkbarPosition.Minimum = 0
        Me.trkbarPosition.Name = "trkbarPosition"
        Me.trkbarPosition.SegmentColor = System.Drawing.Color.LimeGreen
        Me.trkbarPosition.SegmentEnd = 0
        Me.trkbarPosition.SegmentStart = 0
        Me.trkbarPosition.Size = New System.Drawing.Size(327, 26)
        Me.trkbarPosition.SmallChange = 0
        Me.trkbarPosition.TabIndex = 170
        Me.trkbarPosition.Value = 0
        '
        'frmMIDIPlayer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(666, 515)
        Me.Controls.Add(Me.trkbarPosition)
        Me.Controls.Add(Me.lblScore)
        Me.Controls.Add(Me.lblPosition)
        Me.Controls.Add(Me.pbxMain)
        Me.Controls.Add(Me.RightToolStripPanel)
        Me.Controls.Add(Me.TopToolStripPanel)
        Me.Controls.Add(Me.BottomToolStripPanel)
        Me.Controls.Add(Me.LeftToolStripPanel)
        Me.Controls.Add(Me.panKey)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmMIDIPlayer"
        Me.Text = "frmMIDIPlayer"
        CType(Me.pbxMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panKey.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    'ノートチェックボックス
    Friend WithEvents lblScore As System.Windows.Forms.Label
    Friend WithEvents lblPosition As System.Windows.Forms.Label
    Friend WithEvents pbxMain As System.Windows.Forms.PictureBox
    Friend WithEvents Note47 As System.Windows.Forms.CheckBox
    Friend WithEvents Note45 As System.Windows.Forms.CheckBox
    Friend WithEvents Note43 As System.Windows.Forms.CheckBox
    Friend WithEvents Note41 As System.Windows.Forms.CheckBox
    Friend WithEvents Note40 As System.Windows.Forms.CheckBox
    Friend WithEvents Note38 As System.Windows.Forms.CheckBox
    Friend WithEvents Note36 As System.Windows.Forms.CheckBox
    Friend WithEvents Note35 As System.Windows.Forms.CheckBox
    Friend WithEvents Note33 As System.Windows.Forms.CheckBox
    Friend WithEvents Note31 As System.Windows.Forms.CheckBox
    Friend WithEvents Note29 As System.Windows.Forms.CheckBox
    Friend WithEvents Note28 As System.Windows.Forms.CheckBox
    Friend WithEvents Note26 As System.Windows.Forms.CheckBox
    Friend WithEvents Note24 As System.Windows.Forms.CheckBox
    Friend WithEvents Note23 As System.Windows.Forms.CheckBox
    Friend WithEvents Note82 As System.Windows.Forms.CheckBox
    Friend WithEvents Note80 As System.Windows.Forms.CheckBox
    Friend WithEvents Note78 As System.Windows.Forms.CheckBox
    Friend WithEvents Note75 As System.Windows.Forms.CheckBox
    Friend WithEvents Note73 As System.Windows.Forms.CheckBox
    Friend WithEvents Note70 As System.Windows.Forms.CheckBox
    Friend WithEvents Note68 As System.Windows.Forms.CheckBox
    Friend WithEvents Note66 As System.Windows.Forms.CheckBox
    Friend WithEvents Note63 As System.Windows.Forms.CheckBox
    Friend WithEvents Note61 As System.Windows.Forms.CheckBox
    Friend WithEvents Note58 As System.Windows.Forms.CheckBox
    Friend WithEvents Note85 As System.Windows.Forms.CheckBox
    Friend WithEvents Note106 As System.Windows.Forms.CheckBox
    Friend WithEvents RightToolStripPanel As System.Windows.Forms.ToolStripPanel
    Friend WithEvents TopToolStripPanel As System.Windows.Forms.ToolStripPanel
    Friend WithEvents BottomToolStripPanel As System.Windows.Forms.ToolStripPanel
    Friend WithEvents LeftToolStripPanel As System.Windows.Forms.ToolStripPanel
    Friend WithEvents panKey As System.Windows.Forms.Panel
    Friend WithEvents trkbarPosition As UTrackBar
End Class
