<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmManageLocalMIDIPath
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
        Me.dgvLocalMIDIPath = New System.Windows.Forms.DataGridView()
        Me.btnAddLocalMIDIPath = New System.Windows.Forms.Button()
        Me.btnDeleteLocalMIDIPath = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        CType(Me.dgvLocalMIDIPath, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgvLocalMIDIPath
        '
        Me.dgvLocalMIDIPath.AllowUserToAddRows = False
        Me.dgvLocalMIDIPath.AllowUserToDeleteRows = False
        Me.dgvLocalMIDIPath.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvLocalMIDIPath.Location = New System.Drawing.Point(12, 12)
        Me.dgvLocalMIDIPath.Name = "dgvLocalMIDIPath"
        Me.dgvLocalMIDIPath.RowTemplate.Height = 23
        Me.dgvLocalMIDIPath.Size = New System.Drawing.Size(421, 165)
        Me.dgvLocalMIDIPath.TabIndex = 0
        '
        'btnAddLocalMIDIPath
        '
        Me.btnAddLocalMIDIPath.Location = New System.Drawing.Point(13, 193)
        Me.btnAddLocalMIDIPath.Name = "btnAddLocalMIDIPath"
        Me.btnAddLocalMIDIPath.Size = New System.Drawing.Size(123, 23)
        Me.btnAddLocalMIDIPath.TabIndex = 1
        Me.btnAddLocalMIDIPath.Text = "增加本地MIDI目录"
        Me.btnAddLocalMIDIPath.UseVisualStyleBackColor = True
        '
        'btnDeleteLocalMIDIPath
        '
        Me.btnDeleteLocalMIDIPath.Location = New System.Drawing.Point(146, 193)
        Me.btnDeleteLocalMIDIPath.Name = "btnDeleteLocalMIDIPath"
        Me.btnDeleteLocalMIDIPath.Size = New System.Drawing.Size(123, 23)
        Me.btnDeleteLocalMIDIPath.TabIndex = 2
        Me.btnDeleteLocalMIDIPath.Text = "排除本地MIDI目录"
        Me.btnDeleteLocalMIDIPath.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(358, 193)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(75, 23)
        Me.btnExit.TabIndex = 3
        Me.btnExit.Text = "返回"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'frmManageLocalMIDIPath
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(445, 228)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnDeleteLocalMIDIPath)
        Me.Controls.Add(Me.btnAddLocalMIDIPath)
        Me.Controls.Add(Me.dgvLocalMIDIPath)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmManageLocalMIDIPath"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "本地MIDI目录管理"
        CType(Me.dgvLocalMIDIPath, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgvLocalMIDIPath As System.Windows.Forms.DataGridView
    Friend WithEvents btnAddLocalMIDIPath As System.Windows.Forms.Button
    Friend WithEvents btnDeleteLocalMIDIPath As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
End Class
