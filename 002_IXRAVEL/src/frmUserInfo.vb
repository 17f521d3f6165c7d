''' <summary>
''' Shows a member's profile and, when it belongs to the logged-in user, lets them edit it and send
''' the changes to the server. Load binds year, month and day tables to the combo boxes, then
''' WriteUserInfo fills the controls from the cached user entry. Changing the year or month rebuilds
''' the day list so it matches that month's length. The bolLoad flag stops that rebuild while Load
''' is still binding tables. Save packs the edited fields into one byte buffer for SendToServer.
''' </summary>
Public Class frmUserInfo
    Public intMemberID As Integer
    ''' <summary>
    ''' True only while Load builds and binds the tables, so the year/month handler skips rebuilding
    ''' days during binding.
    ''' </summary>
    Private bolLoad As Boolean

    Private Sub frmUserInfo_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        bolLoad = True
        
        Dim i As Integer

        Dim dtzYear As DataTable
        dtzYear = New DataTable("Year")
        dtzYear.Columns.Add(New DataColumn("text", GetType(String)))
        dtzYear.Columns.Add(New DataColumn("value", GetType(Integer)))

        i = 0
        ' Runs with i from 0 to 119, giving 120 rows from the current year back 119 years; text
        ' uses the "yyyy年" form and the value is the integer year.
        Do
            dtzYear.Rows.Add(Format(DateAdd(DateInterval.Year, 0 - i, Now), "yyyy年"), DateAdd(DateInterval.Year, 0 - i, Now).Year)

            i = i + 1
        Loop While i <= 119

        Me.cbxYear.DisplayMember = "text"
        Me.cbxYear.ValueMember = "value"
        Me.cbxYear.DataSource = dtzYear


        Dim dtzMonth As DataTable
        dtzMonth = New DataTable("Month")
        dtzMonth.Columns.Add(New DataColumn("text", GetType(String)))
        dtzMonth.Columns.Add(New DataColumn("value", GetType(Integer)))

        For i = 1 To 12
            dtzMonth.Rows.Add(CStr(i) & "月", i)
        Next i

        Me.cbxMonth.DisplayMember = "text"
        Me.cbxMonth.ValueMember = "value"
        Me.cbxMonth.DataSource = dtzMonth

        Dim dtzDay As DataTable
        dtzDay = New DataTable("Day")
        dtzDay.Columns.Add(New DataColumn("text", GetType(String)))
        dtzDay.Columns.Add(New DataColumn("value", GetType(Integer)))

        ' Right after binding, the first rows are selected: the current year and month 1, so the
        ' initial list has 31 days.
        For i = 1 To DateTime.DaysInMonth(Me.cbxYear.SelectedValue, Me.cbxMonth.SelectedValue)
            dtzDay.Rows.Add(CStr(i) & "日", i)
        Next i

        Me.cbxDay.DisplayMember = "text"
        Me.cbxDay.ValueMember = "value"
        Me.cbxDay.DataSource = dtzDay

        ' Cleared before WriteUserInfo so that setting the year and month text there rebuilds the
        ' day list.
        bolLoad = False

        WriteUserInfo()
    End Sub

    Private Sub WriteUserInfo()
        ' The array index for this member selects the cached entry that the With block reads.
        Dim intIndex As Integer = IXRAVELNet.GetUserArrayIDFromMemgerID(Me.intMemberID)
        With IXRAVELNet.MusicWorld.UserInfo(intIndex)
            ' Editing controls and Save are enabled only when the profile is the current user's
            ' own.
            If Me.intMemberID = IXRAVELNet.MusicWorld.CurrentUserInfo.MemberID Then
                Me.Text = "我的资料"

                Me.txtNickName.Enabled = True
                Me.txtSignature.Enabled = True
                Me.cbxSex.Enabled = True
                Me.cbxYear.Enabled = True
                Me.cbxMonth.Enabled = True
                Me.cbxDay.Enabled = True

                Me.btnSave.Enabled = True
            Else
                Me.Text = .NickName & "的资料"

                Me.btnSave.Enabled = False
            End If

            Me.picPortrait.Image = GetUserPortrait(Me.intMemberID)
            Me.txtNickName.Text = .NickName
            Me.txtMemberID.Text = .MemberID
            Me.lblLevel.Text = "等级：" & .Level
            Me.txtSignature.Text = .Signature
            Me.cbxSex.Text = IIf(.Sex, "男", "女")
            ' Combos are selected by display text, which must match the table formats; for
            ' example, a birth on 5 March gives "3月" and "5日". Year and month are set before day,
            ' because each month or year change replaces the day data source.
            Me.cbxYear.Text = Format(.Birth, "yyyy年")
            Me.cbxMonth.Text = Format(.Birth, "M月")
            Me.cbxDay.Text = Format(.Birth, "d日")
        End With
    End Sub

    Private Sub cbxYearAndMonth_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbxYear.SelectedIndexChanged, cbxMonth.SelectedIndexChanged
        If bolLoad = False Then
            Dim i As Integer

            Dim dtzTemp As DataTable
            dtzTemp = New DataTable("Temp")
            dtzTemp.Columns.Add(New DataColumn("text", GetType(String)))
            dtzTemp.Columns.Add(New DataColumn("value", GetType(Integer)))
            dtzTemp.Rows.Clear()

            ' For example, February of a leap year gives 29 rows.
            For i = 1 To DateTime.DaysInMonth(Me.cbxYear.SelectedValue, Me.cbxMonth.SelectedValue)
                dtzTemp.Rows.Add(CStr(i) & "日", i)
            Next i

            Me.cbxDay.DisplayMember = "text"
            Me.cbxDay.ValueMember = "value"
            Me.cbxDay.DataSource = dtzTemp
        End If
    End Sub

    Private Sub btnExit_Click(sender As System.Object, e As System.EventArgs) Handles btnExit.Click
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub btnSave_Click(sender As System.Object, e As System.EventArgs) Handles btnSave.Click
        ' Buffer starts with the member ID as BitConverter's 4 bytes.
        Dim buf() As Byte = BitConverter.GetBytes(Me.intMemberID)
        Dim sendBuf(buf.Length - 1) As Byte
        buf.CopyTo(sendBuf, 0)

        Dim intOffset As Integer

        intOffset = buf.Length

        buf = Encrypt(System.Text.Encoding.Unicode.GetBytes(Me.txtNickName.Text.Trim.ToCharArray), IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey)
        ' Assigning to Byte raises an overflow if the encrypted nickname exceeds 255 bytes.
        Dim bytNickNameLen As Byte = buf.Length
        ' Grows by one length byte, one sex byte and the nickname bytes.
        ReDim Preserve sendBuf(sendBuf.Length + 2 + bytNickNameLen - 1)
        sendBuf(intOffset) = bytNickNameLen
        intOffset += 1
        ' Sex byte is 0 for "男" and 1 otherwise.
        sendBuf(intOffset) = IIf(Me.cbxSex.SelectedItem = "男", 0, 1)
        intOffset += 1
        buf.CopyTo(sendBuf, intOffset)
        intOffset += buf.Length

        buf = Encrypt(System.Text.Encoding.Unicode.GetBytes(Me.txtSignature.Text.Trim.ToCharArray), IXRAVELNet.MusicWorld.CurrentUserInfo.SessionKey)
        ' Signature length is a 2-byte prefix, so it must not exceed 65535.
        Dim i16SignatureLen As UInt16 = buf.Length
        Dim bytTemp() As Byte = BitConverter.GetBytes(i16SignatureLen)
        ReDim Preserve sendBuf(sendBuf.Length + i16SignatureLen + bytTemp.Length - 1)
        bytTemp.CopyTo(sendBuf, intOffset)
        intOffset += bytTemp.Length
        buf.CopyTo(sendBuf, intOffset)
        intOffset += buf.Length

        ' Builds a date string such as "1990-3-5" from the selected values; the ticks of that
        ' midnight form the last 8 bytes.
        Dim lngBirth As Int64 = CDate(Me.cbxYear.SelectedValue & "-" & Me.cbxMonth.SelectedValue & "-" & Me.cbxDay.SelectedValue).Date.Ticks
        buf = BitConverter.GetBytes(lngBirth)
        ReDim Preserve sendBuf(sendBuf.Length + buf.Length - 1)
        buf.CopyTo(sendBuf, intOffset)
        intOffset += buf.Length

        ' Final layout: ID(4), nickname length(1), sex(1), nickname, signature length(2),
        ' signature, birth ticks(8).
        IXRAVELNet.SendToServer(ModuleID.MemberShip, clsNet.NetSubCode.EditUserInfo, sendBuf, False)
    End Sub
End Class
