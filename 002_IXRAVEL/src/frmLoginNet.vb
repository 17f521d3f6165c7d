''' <summary>
''' Login dialog: it focuses the user ID box when loaded, sets LoginServerStatus to -10 and then
''' passes the entered name and password to IXRAVELNet.LoginServer, then closes. Both links build a
''' page address from IXRAVELNet.WebServer, open it through explorer and close the dialog.
''' </summary>
Public Class frmLoginNet

    Private timeLogin As Date

    Private Sub frmLoginNet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Focus()
        txtUserID.Focus()

    End Sub

    Private Sub btnConfirm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConfirm.Click

        IXRAVELNet.MusicWorld.LoginServerStatus = -10

        ' Trim makes a name of only spaces count as empty; the password is passed on unchecked,
        ' even when blank.
        If Trim(txtUserID.Text) = "" Then
            MsgBox("用户名不能为空!", MsgBoxStyle.Exclamation, "用户登录")
            txtUserID.Focus()
            ' The dialog stays open so the name can be entered.
            Return
        Else
            '登录服务器
            IXRAVELNet.LoginServer(txtUserID.Text, txtPassword.Text)
        End If

        ' Reached only after LoginServer returns.
        Me.Close()

    End Sub

    Private Sub llblApplyUserID_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblApplyUserID.LinkClicked

        Shell("explorer " & "http://" & IXRAVELNet.WebServer & "/MemberInfo/MemberRegister.aspx", AppWinStyle.NormalFocus)
        Me.Close()

    End Sub

    Private Sub llblForgetPassword_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblForgetPassword.LinkClicked

        ' The forgotten-password link opens the member login page, not a separate recovery page.
        Shell("explorer " & "http://" & IXRAVELNet.WebServer & "/MemberInfo/MemberLogin.aspx", AppWinStyle.NormalFocus)
        Me.Close()

    End Sub

End Class
