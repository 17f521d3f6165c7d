''' <summary>
''' Displays the current member's ranking page in a browser control, and a one-shot timer reloads it
''' once. Load reads the member ID and session key from the shared current-user info, which must
''' already be set.
''' </summary>
Public Class frmViewMemberRank

  Private WithEvents timerRefresh As New Windows.Forms.Timer

  Private Sub frmViewMemberRank_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' BitConverter turns the key bytes into dash-separated hex before encryption.
    Me.wbReviewInfo.Url = New System.Uri("http://" + IXRAVELNet.WebServer + "/ClientPage/ViewMemberRank.aspx?MemberID=" + IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID.ToString + "&Key=" + EncryptString(BitConverter.ToString(IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey), "KEY_HERE") + "")
    Me.timerRefresh.Interval = 100
    Me.timerRefresh.Start()
  End Sub

  Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
    Me.Close()
    Me.Dispose()
  End Sub

  Private Sub timerRefresh_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerRefresh.Tick
    Me.wbReviewInfo.Refresh()
    Me.timerRefresh.Stop()
  End Sub
End Class
