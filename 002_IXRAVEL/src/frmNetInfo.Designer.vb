<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNetInfo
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

    '注意:  以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。  
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.dgUDTConnect = New System.Windows.Forms.DataGridView()
        Me.btExit = New System.Windows.Forms.Button()
        Me.dgProxyConnect = New System.Windows.Forms.DataGridView()
        Me.lblLocalNatType = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblLocalEP = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblProxyServerEP = New System.Windows.Forms.Label()
        Me.lable = New System.Windows.Forms.Label()
        Me.lblCurrentProxyEP = New System.Windows.Forms.Label()
        CType(Me.dgUDTConnect, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgProxyConnect, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgUDTConnect
        '
        Me.dgUDTConnect.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgUDTConnect.Location = New System.Drawing.Point(12, 61)
        Me.dgUDTConnect.Name = "dgUDTConnect"
        Me.dgUDTConnect.RowTemplate.Height = 23
        Me.dgUDTConnect.Size = New System.Drawing.Size(940, 200)
        Me.dgUDTConnect.TabIndex = 4
        '
        'btExit
        '
        Me.btExit.Location = New System.Drawing.Point(871, 484)
        Me.btExit.Name = "btExit"
        Me.btExit.Size = New System.Drawing.Size(75, 23)
        Me.btExit.TabIndex = 5
        Me.btExit.Text = "退出"
        Me.btExit.UseVisualStyleBackColor = True
        '
        'dgProxyConnect
        '
        Me.dgProxyConnect.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgProxyConnect.Location = New System.Drawing.Point(12, 273)
        Me.dgProxyConnect.Name = "dgProxyConnect"
        Me.dgProxyConnect.RowTemplate.Height = 23
        Me.dgProxyConnect.Size = New System.Drawing.Size(940, 200)
        Me.dgProxyConnect.TabIndex = 4
        '
        'lblLocalNatType
        '
        Me.lblLocalNatType.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblLocalNatType.Location = New System.Drawing.Point(572, 10)
        Me.lblLocalNatType.Name = "lblLocalNatType"
        Me.lblLocalNatType.Padding = New System.Windows.Forms.Padding(3)
        Me.lblLocalNatType.Size = New System.Drawing.Size(375, 20)
        Me.lblLocalNatType.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Location = New System.Drawing.Point(12, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New System.Windows.Forms.Padding(3)
        Me.Label1.Size = New System.Drawing.Size(97, 20)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "本机IP："
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblLocalEP
        '
        Me.lblLocalEP.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblLocalEP.Location = New System.Drawing.Point(108, 10)
        Me.lblLocalEP.Name = "lblLocalEP"
        Me.lblLocalEP.Padding = New System.Windows.Forms.Padding(3)
        Me.lblLocalEP.Size = New System.Drawing.Size(375, 20)
        Me.lblLocalEP.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Location = New System.Drawing.Point(482, 10)
        Me.Label2.Name = "Label2"
        Me.Label2.Padding = New System.Windows.Forms.Padding(3)
        Me.Label2.Size = New System.Drawing.Size(91, 20)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "本机NAT类型："
        '
        'Label3
        '
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Location = New System.Drawing.Point(12, 29)
        Me.Label3.Name = "Label3"
        Me.Label3.Padding = New System.Windows.Forms.Padding(3)
        Me.Label3.Size = New System.Drawing.Size(97, 20)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "代理服务器IP："
        '
        'lblProxyServerEP
        '
        Me.lblProxyServerEP.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblProxyServerEP.Location = New System.Drawing.Point(108, 29)
        Me.lblProxyServerEP.Name = "lblProxyServerEP"
        Me.lblProxyServerEP.Padding = New System.Windows.Forms.Padding(3)
        Me.lblProxyServerEP.Size = New System.Drawing.Size(375, 20)
        Me.lblProxyServerEP.TabIndex = 6
        '
        'lable
        '
        Me.lable.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lable.Location = New System.Drawing.Point(482, 29)
        Me.lable.Name = "lable"
        Me.lable.Padding = New System.Windows.Forms.Padding(3)
        Me.lable.Size = New System.Drawing.Size(91, 20)
        Me.lable.TabIndex = 6
        Me.lable.Text = "当前代理IP："
        Me.lable.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCurrentProxyEP
        '
        Me.lblCurrentProxyEP.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblCurrentProxyEP.Location = New System.Drawing.Point(572, 29)
        Me.lblCurrentProxyEP.Name = "lblCurrentProxyEP"
        Me.lblCurrentProxyEP.Padding = New System.Windows.Forms.Padding(3)
        Me.lblCurrentProxyEP.Size = New System.Drawing.Size(375, 20)
        Me.lblCurrentProxyEP.TabIndex = 6
        '
        'frmNetInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(964, 516)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblCurrentProxyEP)
        Me.Controls.Add(Me.lblProxyServerEP)
        Me.Controls.Add(Me.lblLocalEP)
        Me.Controls.Add(Me.lable)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblLocalNatType)
        Me.Controls.Add(Me.btExit)
        Me.Controls.Add(Me.dgProxyConnect)
        Me.Controls.Add(Me.dgUDTConnect)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNetInfo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "网络情况"
        CType(Me.dgUDTConnect, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgProxyConnect, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgUDTConnect As System.Windows.Forms.DataGridView
    Friend WithEvents btExit As System.Windows.Forms.Button
    Friend WithEvents dgProxyConnect As System.Windows.Forms.DataGridView
    Friend WithEvents lblLocalNatType As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblLocalEP As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblProxyServerEP As System.Windows.Forms.Label
    Friend WithEvents lable As System.Windows.Forms.Label
    Friend WithEvents lblCurrentProxyEP As System.Windows.Forms.Label
End Class
