''' <summary>
''' Notice window: its link label starts iexplore.exe on a fixed download address, and its confirm
''' button disposes the window, which also closes it.
''' </summary>
Public Class frmMessage

    Private Sub llblDownload_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblDownload.LinkClicked
        System.Diagnostics.Process.Start("iexplore.exe", "http://download.microsoft.com/download/1/7/1/1718CCC4-6315-4D8E-9543-8E28A4E18C4C/dxwebsetup.exe")
    End Sub

    Private Sub btnConfirm_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnConfirm.Click
        Me.Dispose()
    End Sub
End Class
