' Lays out the player form for its current width: a position trackbar and labels across the top,
' the picture box below them, and a keyboard panel at the bottom whose key sizes all scale from
' one white-key width. Keys Note21 to Note108 are placed left to right, each from a key already
' placed, so Note21 must be positioned first. The Direct3D texture is then recreated, and any
' failure is shown to the user rather than raised.
Imports Microsoft.DirectX.Direct3D

Partial Public Class frmMIDIPlayer
    Inherits System.Windows.Forms.Form

    Public WithEvents Note21 As System.Windows.Forms.CheckBox

    Private Sub ResizeForm()
        Dim BlackNoteHeight As Integer
        Dim BlackNoteWidth As Integer
        Dim WhiteNoteHeight As Integer
        Dim WhiteNoteWidth As Integer

        ' Ceiling of Width/52, so 52 white keys that overlap by one pixel fill the width; for
        ' example, Width 800 gives 16, white height 107, black width 11 and black height 69.
        WhiteNoteWidth = (Width + 51) \ 52
        WhiteNoteHeight = WhiteNoteWidth * 80 / 12
        BlackNoteWidth = WhiteNoteWidth * 8 / 12
        ' Keeps 2×white−1−black even, so the black-key centring offset in the loop is a whole
        ' pixel.
        If (WhiteNoteWidth * 2 - 1 - BlackNoteWidth) Mod 2 > 0 Then
            BlackNoteWidth -= 1
        End If
        BlackNoteHeight = BlackNoteWidth * 50 / 8

        'resize trackbar
        trkbarPosition.Left = 2
        trkbarPosition.Top = 2
        trkbarPosition.Width = Width - lblPosition.Width - 200
        'resize lblScore and lblPosition
        lblPosition.Top = 8
        lblPosition.Left = trkbarPosition.Left + trkbarPosition.Width + 8
        lblScore.Top = lblPosition.Top
        lblScore.Left = lblPosition.Left + lblPosition.Width + 50
        'resize pbxMain
        pbxMain.Left = 2
        pbxMain.Top = trkbarPosition.Top + trkbarPosition.Height + 2
        pbxMain.Width = Width
        pbxMain.Height = Height - pbxMain.Top - WhiteNoteHeight
        'resize panKey
        panKey.Left = pbxMain.Left
        panKey.Top = pbxMain.Top + pbxMain.Height + 2
        panKey.Width = pbxMain.Width
        panKey.Height = WhiteNoteHeight
        'resize note A0
        Note21.Left = (Width - (WhiteNoteWidth * 52 - 51)) \ 2
        Note21.Top = -1
        Note21.Width = WhiteNoteWidth
        Note21.Height = WhiteNoteHeight
        'resize others
        Dim i As Integer
        For i = 22 To 108
            CType(panKey.Controls("Note" & i), CheckBox).Checked = False
            panKey.Controls("Note" & i).Top = -1
            If StrWhite.IndexOf(i & ",") >= 0 Then
                If StrWhite.IndexOf(i - 1 & ",") >= 0 Then
                    panKey.Controls("Note" & i).Left = panKey.Controls("Note" & i - 1).Left + WhiteNoteWidth - 1
                Else
                    ' A white key that follows a black key is placed from the white key two notes
                    ' below.
                    panKey.Controls("Note" & i).Left = panKey.Controls("Note" & i - 2).Left + WhiteNoteWidth - 1
                End If
                panKey.Controls("Note" & i).Width = WhiteNoteWidth
                panKey.Controls("Note" & i).Height = WhiteNoteHeight
            Else
                ' Centres the black key over the join between its neighbouring white keys.
                panKey.Controls("Note" & i).Left = panKey.Controls("Note" & i - 1).Left + (WhiteNoteWidth * 2 - 1 - BlackNoteWidth) / 2
                panKey.Controls("Note" & i).Width = BlackNoteWidth
                panKey.Controls("Note" & i).Height = BlackNoteHeight
            End If
        Next
        ' The texture depends on the new size; errors are reported here, not rethrown.
        Try
            'Recreate Texture
            CreatTexture()
        Catch TxtEx As System.IO.FileNotFoundException
            frmMessage.lblMessage.Text = TxtEx.Message & vbCrLf & "您可能需要重新安装DirectX最新版。"
            frmMessage.ShowDialog()
        Catch NotAvlEx As NotAvailableException
            MsgBox("您的显卡可能不支持 Direct3D 加速功能！", MsgBoxStyle.Critical, "IXRAVEL 创建 DirectX 出错")
        Catch DirEx As Exception
            MsgBox(DirEx.Message, MsgBoxStyle.Critical, "IXRAVEL 创建 DirectX 出错")
        End Try
    End Sub


End Class
