''' <summary>
''' 关于 IXRAVEL：产品名、版本、版权和说明取自程序集的属性。
''' </summary>
Public Class frmAboutBox

    ''' <summary>
    ''' Every label is filled once on load from the assembly attributes, so the text changes there,
    ''' not in this form.
    ''' </summary>
    Private Sub frmAboutBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With My.Application.Info
            Me.Text = "关于 " & .Title
            lblProductName.Text = .ProductName
            lblVersion.Text = "版本 " & .Version.ToString
            lblCopyright.Text = .Copyright
            lblDescription.Text = .Description
        End With
    End Sub
End Class
