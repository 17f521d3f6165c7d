''' <summary>
''' Displays the reviews page for one MIDI file in a browser control, and a one-shot timer reloads
''' it once. MIDIID and MIDIFileName must be set before Load, and the current-user info must hold
''' the member ID and session key.
''' </summary>
Public Class frmviewReviewInfo
  Public MIDIID As Integer
  Public MIDIFileName As String

  Private WithEvents timerRefresh As New Windows.Forms.Timer

  Private Sub frmReviewInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Me.Text = "关于 " + System.IO.Path.GetFileName(MIDIFileName) + " 的评论"
    Me.wbReviewInfo.Navigate("http://" + IXRAVELNet.WebServer + "/ClientPage/ViewMIDIReview.aspx?ID=" + Me.MIDIID.ToString + "&MemberID=" + IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID.ToString + "&Key=" + EncryptString(BitConverter.ToString(IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey), "KEY_HERE") + "")
    Me.timerRefresh.Interval = 100
    Me.timerRefresh.Start()
  End Sub

  Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
    ' Dispose follows Close because a form shown with ShowDialog is only hidden by Close.
    Me.Close()
    Me.Dispose()
  End Sub

  Private Sub timerRefresh_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerRefresh.Tick
    Me.wbReviewInfo.Refresh()
    Me.timerRefresh.Stop()
  End Sub
End Class
