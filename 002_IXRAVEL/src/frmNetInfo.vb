''' <summary>
''' Shows a live view of the client's networking: labels for the local endpoint, the NAT type and
''' the proxy endpoints, plus two read-only grids. One grid lists the UDT connections held by
''' IXRAVELNet.UDPClient and the other lists the other users in IXRAVELNet.MusicWorld.UserInfo. Load
''' requests the local NAT type, builds the grid columns once through DrawDataGrid, fills the labels
''' a single time and starts FreshTimer. Each tick then runs WriteDataGrid, which builds a fresh
''' DataTable per grid from the shared IXRAVELNet state, binds it and restores the selected row by
''' index. The labels are never touched by the timer, and btExit disposes the form, whose Disposed
''' handler shuts the timer down.
''' </summary>
Public Class frmNetInfo
  ''' <summary>
  ''' Load sets the form as the SynchronizingObject, so Elapsed and WriteDataGrid, which reads and
  ''' selects grid rows, run on the UI thread.
  ''' </summary>
  Friend WithEvents FreshTimer As New System.Timers.Timer

  ''' <summary>
  ''' Stops and releases the timer when the form goes away, so it stops raising Elapsed ticks that
  ''' would rebuild grids on a disposed form; btExit_Click reaches this handler through Me.Dispose.
  ''' </summary>
  Private Sub frmNetInfo_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
    FreshTimer.Stop()
    FreshTimer.Dispose()
  End Sub

  ''' <summary>
  ''' The order of steps matters here: DrawDataGrid must create the named columns before the first
  ''' tick binds a table, and SynchronizingObject must be set before Start so that even the first
  ''' tick runs on the UI thread.
  ''' </summary>
  Private Sub frmNetInfo_Load(sender As Object, e As EventArgs) Handles Me.Load
    Dim tmpProxyID As Integer
    Dim tmpProxyEP As String

    ' Only the request is issued here; the label below shows whatever CurrentUserInfo.NATType
    ' holds when this line returns.
    IXRAVELNet.RequestLocalNATType()
    DrawDataGrid()
    ' One tick every 1000 ms, so the grids refresh roughly once per second.
    Me.FreshTimer.Interval = 1000
    Me.FreshTimer.SynchronizingObject = Me
    Me.FreshTimer.Start()
    With IXRAVELNet
      ' Only the first of the current user's endpoints is shown; when UserEP is Nothing,
      ' lblLocalEP keeps whatever text it already has.
      If Not IsNothing(.MusicWorld.CurrentUserInfo.UserEP) Then
        Me.lblLocalEP.Text = .MusicWorld.CurrentUserInfo.UserEP(0).ToString
      Else
        Me.lblLocalNatType.Text = ""
      End If
      ' The NAT type is shown both as its numeric value and as its enum name, e.g. a NATType whose
      ' underlying value is 2 reads as "2 " followed by that member's name.
      Me.lblLocalNatType.Text = CByte(.MusicWorld.CurrentUserInfo.NATType) & " " & .MusicWorld.CurrentUserInfo.NATType.ToString

      ' The system proxy endpoint is shown as it is, or blank when it is Nothing.
      If Not IsNothing(IXRAVELNet.MusicWorld.P2PProxySystemEp) Then
        Me.lblProxyServerEP.Text = IXRAVELNet.MusicWorld.P2PProxySystemEp.ToString
      Else
        Me.lblProxyServerEP.Text = ""
      End If

      ' tmpProxyEP holds the current proxy endpoint as text, or an empty string when there is
      ' none, so the label text below can be built from it in every branch.
      If Not IsNothing(IXRAVELNet.MusicWorld.P2PProxyEP) Then
        tmpProxyEP = IXRAVELNet.MusicWorld.P2PProxyEP.ToString
      Else
        tmpProxyEP = ""
      End If
      ' A non-negative result is an index into MusicWorld.UserInfo, meaning the current proxy is a
      ' known user; that user's nickname is then appended in parentheses after the endpoint text.
      tmpProxyID = IXRAVELNet.GetUserArrayIDFromIPEndPoint(IXRAVELNet.MusicWorld.P2PProxyEP)
      If tmpProxyID >= 0 Then
        Me.lblCurrentProxyEP.Text = tmpProxyEP & "(" & IXRAVELNet.MusicWorld.UserInfo(tmpProxyID).NickName & ")"
      Else
        ' No user matched: a proxy equal to P2PProxySystemEp gets the server tag "(服务器)", any
        ' other proxy shows its bare endpoint, and with no proxy at all lblCurrentProxyEP is left
        ' unchanged.
        If Not IsNothing(IXRAVELNet.MusicWorld.P2PProxyEP) Then
          If IXRAVELNet.MusicWorld.P2PProxyEP.Equals(IXRAVELNet.MusicWorld.P2PProxySystemEp) Then
            Me.lblCurrentProxyEP.Text = tmpProxyEP & "(服务器)"
          Else
            Me.lblCurrentProxyEP.Text = tmpProxyEP
          End If
        End If
      End If
    End With


  End Sub
  ''' <summary>
  ''' Creates the fixed columns of both grids, and is called once from Load. Each column's
  ''' DataPropertyName equals the name of a DataTable column built in WriteDataGrid, and binding
  ''' matches columns by that name. Renaming either side alone therefore breaks the mapping. Both
  ''' grids are read-only, select one whole row at a time, cannot be sorted from the header and size
  ''' every column to its contents.
  ''' </summary>
  Private Sub DrawDataGrid()
    With Me.dgUDTConnect
      ' Wrapping together with the AutoResizeRows call in WriteDataGrid lets long cell text grow
      ' the row height instead of being cut off.
      .DefaultCellStyle.WrapMode = DataGridViewTriState.True
      .BackgroundColor = Color.White
      .BorderStyle = BorderStyle.Fixed3D
      .RowHeadersVisible = False
      ' Full-row single selection is what WriteDataGrid relies on when it remembers
      ' SelectedRows(0) and restores it by row index.
      .SelectionMode = DataGridViewSelectionMode.FullRowSelect
      .MultiSelect = False
      .AllowUserToResizeColumns = False
      .AllowUserToResizeRows = False
      ' With no user-added new-row line, Rows.Count equals the number of bound table rows, which
      ' is the bound the selection restore checks against.
      .AllowUserToAddRows = False
      .ReadOnly = True

      ' The UDT grid has 15 columns, in the same order as the first table built in WriteDataGrid;
      ' ID shows the running count assigned there, not an index into arrayUDTConnect.
      .Columns.Add("ID", "ID")
      .Columns("ID").DataPropertyName = "ID"
      .Columns("ID").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("ID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      ' NotSortable keeps the row order equal to the table's insertion order, so a remembered row
      ' index points at the same position after each rebind; every column below repeats this
      ' setting.
      .Columns("ID").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("ID").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("ID").ToolTipText = "UDT链接编号"

      .Columns.Add("IPEndPoint", "对端")
      .Columns("IPEndPoint").DataPropertyName = "IPEndPoint"
      .Columns("IPEndPoint").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("IPEndPoint").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("IPEndPoint").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("IPEndPoint").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("IPEndPoint").ToolTipText = "客户P2P Nat穿越链接本客户端使用的IP节点"

      .Columns.Add("NickName", "昵称")
      .Columns("NickName").DataPropertyName = "NickName"
      .Columns("NickName").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("NickName").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("NickName").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("NickName").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("NickName").ToolTipText = "用户昵称"

      .Columns.Add("ConnectType", "类型")
      .Columns("ConnectType").DataPropertyName = "ConnectType"
      .Columns("ConnectType").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("ConnectType").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("ConnectType").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("ConnectType").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("ConnectType").ToolTipText = "链接类型：接收或发送"

      .Columns.Add("LinkState", "状态")
      .Columns("LinkState").DataPropertyName = "LinkState"
      .Columns("LinkState").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("LinkState").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("LinkState").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("LinkState").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("LinkState").ToolTipText = "UDT链接状态：初始态、同步态、完成态"

      ' WriteDataGrid fills this column with the raw NetSpeed divided by 10000, so the number
      ' shown is that scaled value.
      .Columns.Add("NetSpeed", "网速")
      .Columns("NetSpeed").DataPropertyName = "NetSpeed"
      .Columns("NetSpeed").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("NetSpeed").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("NetSpeed").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("NetSpeed").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("NetSpeed").ToolTipText = "数据包从发送到收到应答所用的时间ms"

      .Columns.Add("ReLinkTimes", "RL")
      .Columns("ReLinkTimes").DataPropertyName = "ReLinkTimes"
      .Columns("ReLinkTimes").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("ReLinkTimes").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("ReLinkTimes").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("ReLinkTimes").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("ReLinkTimes").ToolTipText = "目前重联次数，连续3次重联失败，认为UDT链接已不存在，删除UDT链接"

      .Columns.Add("AllReLinkTimes", "ARL")
      .Columns("AllReLinkTimes").DataPropertyName = "AllReLinkTimes"
      .Columns("AllReLinkTimes").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("AllReLinkTimes").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("AllReLinkTimes").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("AllReLinkTimes").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("AllReLinkTimes").ToolTipText = "总重联次数"

      .Columns.Add("AllReSendTimes", "ARS")
      .Columns("AllReSendTimes").DataPropertyName = "AllReSendTimes"
      .Columns("AllReSendTimes").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("AllReSendTimes").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("AllReSendTimes").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("AllReSendTimes").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("AllReSendTimes").ToolTipText = "总重发次数"

      ' SendBuffer, SendWindow and the two pack-ID columns hold the counts and IDs WriteDataGrid
      ' reads straight from each connection, with 0 standing in for a buffer or window that is
      ' Nothing.
      .Columns.Add("SendBuffer", "SB")
      .Columns("SendBuffer").DataPropertyName = "SendBuffer"
      .Columns("SendBuffer").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("SendBuffer").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("SendBuffer").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("SendBuffer").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("SendBuffer").ToolTipText = "发送缓冲区大小"

      .Columns.Add("SendWindowSize", "SWSize")
      .Columns("SendWindowSize").DataPropertyName = "SendWindowSize"
      .Columns("SendWindowSize").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("SendWindowSize").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("SendWindowSize").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("SendWindowSize").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("SendWindowSize").ToolTipText = "发送窗口最大值"

      .Columns.Add("SendWindow", "SW")
      .Columns("SendWindow").DataPropertyName = "SendWindow"
      .Columns("SendWindow").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("SendWindow").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("SendWindow").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("SendWindow").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("SendWindow").ToolTipText = "发送窗口大小"

      .Columns.Add("SendPackID", "SID")
      .Columns("SendPackID").DataPropertyName = "SendPackID"
      .Columns("SendPackID").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("SendPackID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("SendPackID").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("SendPackID").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("SendPackID").ToolTipText = "发送包序号"

      .Columns.Add("ReceivePackID", "RID")
      .Columns("ReceivePackID").DataPropertyName = "ReceivePackID"
      .Columns("ReceivePackID").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("ReceivePackID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("ReceivePackID").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("ReceivePackID").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("ReceivePackID").ToolTipText = "接收包序号"

      ' NATType stays empty for peers that are not known users, including the server.
      .Columns.Add("NATType", "NAT")
      .Columns("NATType").DataPropertyName = "NATType"
      .Columns("NATType").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("NATType").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("NATType").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("NATType").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("NATType").ToolTipText = "NAT类型"

    End With
    ' The user grid repeats the UDT grid's settings so that both grids behave alike; its 15
    ' columns match the second table built in WriteDataGrid.
    With Me.dgProxyConnect
      .DefaultCellStyle.WrapMode = DataGridViewTriState.True
      .BackgroundColor = Color.White
      .BorderStyle = BorderStyle.Fixed3D
      .RowHeadersVisible = False
      .SelectionMode = DataGridViewSelectionMode.FullRowSelect
      .MultiSelect = False
      .AllowUserToResizeColumns = False
      .AllowUserToResizeRows = False
      .AllowUserToAddRows = False
      .ReadOnly = True

      ' ID is again a running count of the rows shown, not an index into MusicWorld.UserInfo,
      ' because the current user's own entry is skipped.
      .Columns.Add("ID", "ID")
      .Columns("ID").DataPropertyName = "ID"
      .Columns("ID").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("ID").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("ID").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("ID").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("ID").ToolTipText = "同房间链接编号"

      .Columns.Add("IPEndPoint", "对端")
      .Columns("IPEndPoint").DataPropertyName = "IPEndPoint"
      .Columns("IPEndPoint").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("IPEndPoint").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("IPEndPoint").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("IPEndPoint").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("IPEndPoint").ToolTipText = "客户端链接服务器使用的IP节点"

      .Columns.Add("NickName", "昵称")
      .Columns("NickName").DataPropertyName = "NickName"
      .Columns("NickName").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("NickName").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("NickName").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("NickName").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("NickName").ToolTipText = "用户昵称"

      .Columns.Add("P2PIPEndPoint", "P2P节点")
      .Columns("P2PIPEndPoint").DataPropertyName = "P2PIPEndPoint"
      .Columns("P2PIPEndPoint").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("P2PIPEndPoint").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("P2PIPEndPoint").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("P2PIPEndPoint").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("P2PIPEndPoint").ToolTipText = "客户端实现P2P NAT穿越使用的IP节点"

      ' Both speed columns receive values already divided by 10000 and formatted as text by
      ' WriteDataGrid.
      .Columns.Add("P2PUDTNetSpeed", "UDT网速")
      .Columns("P2PUDTNetSpeed").DataPropertyName = "P2PUDTNetSpeed"
      .Columns("P2PUDTNetSpeed").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("P2PUDTNetSpeed").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("P2PUDTNetSpeed").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("P2PUDTNetSpeed").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("P2PUDTNetSpeed").ToolTipText = "UDT网速是客户端-客户端的网速，根据本机和对端nat的不同而不同"

      .Columns.Add("ProxyEP", "代理")
      .Columns("ProxyEP").DataPropertyName = "ProxyEP"
      .Columns("ProxyEP").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("ProxyEP").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("ProxyEP").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("ProxyEP").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("ProxyEP").ToolTipText = "客户端实现P2P代理链接所使用代理的IP节点"

      .Columns.Add("ProxyNickName", "代理昵称")
      .Columns("ProxyNickName").DataPropertyName = "ProxyNickName"
      .Columns("ProxyNickName").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("ProxyNickName").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("ProxyNickName").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("ProxyNickName").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("ProxyNickName").ToolTipText = "代理昵称"

      .Columns.Add("P2PProxyNetSpeed", "代理网速")
      .Columns("P2PProxyNetSpeed").DataPropertyName = "P2PProxyNetSpeed"
      .Columns("P2PProxyNetSpeed").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("P2PProxyNetSpeed").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("P2PProxyNetSpeed").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("P2PProxyNetSpeed").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("P2PProxyNetSpeed").ToolTipText = "代理网速是客户端-代理-客户端的网速"

      .Columns.Add("LostedMIDIPack", "Lmid")
      .Columns("LostedMIDIPack").DataPropertyName = "LostedMIDIPack"
      .Columns("LostedMIDIPack").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("LostedMIDIPack").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("LostedMIDIPack").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("LostedMIDIPack").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("LostedMIDIPack").ToolTipText = "MIDI丢包数"

      .Columns.Add("ReceivedMIDIPack", "Rmid")
      .Columns("ReceivedMIDIPack").DataPropertyName = "ReceivedMIDIPack"
      .Columns("ReceivedMIDIPack").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("ReceivedMIDIPack").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("ReceivedMIDIPack").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("ReceivedMIDIPack").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("ReceivedMIDIPack").ToolTipText = "MIDI收包数"

      ' The two loss-rate columns receive text already formatted as percentages, so they show the
      ' value exactly as WriteDataGrid built it.
      .Columns.Add("MIDILostRate", "LRmid")
      .Columns("MIDILostRate").DataPropertyName = "MIDILostRate"
      .Columns("MIDILostRate").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("MIDILostRate").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("MIDILostRate").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("MIDILostRate").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("MIDILostRate").ToolTipText = "MIDI丢包率"

      .Columns.Add("LostedVoicePack", "Lvoc")
      .Columns("LostedVoicePack").DataPropertyName = "LostedVoicePack"
      .Columns("LostedVoicePack").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("LostedVoicePack").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("LostedVoicePack").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("LostedVoicePack").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("LostedVoicePack").ToolTipText = "Voice丢包数"

      .Columns.Add("ReceivedVoicePack", "Rvoc")
      .Columns("ReceivedVoicePack").DataPropertyName = "ReceivedVoicePack"
      .Columns("ReceivedVoicePack").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("ReceivedVoicePack").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("ReceivedVoicePack").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("ReceivedVoicePack").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("ReceivedVoicePack").ToolTipText = "Voice收包数"

      .Columns.Add("VoiceLostRate", "LRvoc")
      .Columns("VoiceLostRate").DataPropertyName = "VoiceLostRate"
      .Columns("VoiceLostRate").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("VoiceLostRate").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("VoiceLostRate").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("VoiceLostRate").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("VoiceLostRate").ToolTipText = "Voice丢包率"

      .Columns.Add("NATType", "NAT")
      .Columns("NATType").DataPropertyName = "NATType"
      .Columns("NATType").HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("NATType").DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
      .Columns("NATType").SortMode = DataGridViewColumnSortMode.NotSortable
      .Columns("NATType").AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
      .Columns("NATType").ToolTipText = "NAT类型"

    End With
  End Sub
  ''' <summary>
  ''' Rebuilds both grids from the live IXRAVELNet state on each timer tick. For each grid it
  ''' remembers the selected row index, builds a new DataTable whose column names match the
  ''' DataPropertyName values from DrawDataGrid, and appends one row per entry. It then binds the
  ''' table through SetControlProperty and reselects the remembered index if that index still
  ''' exists. Each tick shows a snapshot of the values at that moment, which the next tick replaces
  ''' whole.
  ''' </summary>
  Private Sub WriteDataGrid()
    Dim I As Integer, J As Integer
    Dim arrID As Integer
    Dim dataRow As DataRow
    Dim objColumn As DataColumn
    Dim dtSourceCanSort As DataTable
    ' tmpSelectedRowsIndex starts at 0, so when no row is selected the first row ends up selected
    ' after the rebind, provided there is one.
    Dim tmpSelectedRowsIndex As Integer
    '显示UDT连接信息
    If Me.dgUDTConnect.SelectedRows.Count > 0 Then '记住当前行
      ' Only the index is kept, not the row's content, so if connections appear or vanish ahead of
      ' the selected one, the highlight lands on whatever row now sits at that index.
      tmpSelectedRowsIndex = Me.dgUDTConnect.SelectedRows(0).Index
    End If
    '显示UDT连接情况
    dtSourceCanSort = New DataTable()
    ' A DataColumn created with only a name has the String data type, so every number assigned
    ' below is stored as text.
    objColumn = New DataColumn("ID")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("IPEndPoint")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("NickName")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("ConnectType")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("LinkState")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("NetSpeed")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("ReLinkTimes")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("AllReLinkTimes")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("AllReSendTimes")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("SendBuffer")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("SendWindowSize")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("SendWindow")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("SendPackID")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("ReceivePackID")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("NATType")
    dtSourceCanSort.Columns.Add(objColumn)
    ' With no UDPClient the empty table is bound, which clears the grid; if UDPClient exists but
    ' arrayUDTConnect is Nothing, neither branch rebinds and the grid keeps its previous snapshot.
    If Not IsNothing(IXRAVELNet.UDPClient) Then
      If Not IsNothing(IXRAVELNet.UDPClient.arrayUDTConnect) Then
        ' J counts only the slots that get a row, so IDs run 1, 2, 3 even with empty slots between
        ' them; e.g. occupied slots 0 and 2 get IDs 1 and 2.
        For I = 0 To IXRAVELNet.UDPClient.arrayUDTConnect.Length - 1
          ' A slot without a target endpoint is treated as unused and produces no row.
          If Not IsNothing(IXRAVELNet.UDPClient.arrayUDTConnect(I).TargetIPEndPoint) Then
            ' The row is added before it is filled, and Rows(Count - 1) below is always this
            ' just-added row.
            dataRow = dtSourceCanSort.NewRow()
            dtSourceCanSort.Rows.Add(dataRow)
            J += 1
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("ID") = J
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("IPEndPoint") = IXRAVELNet.UDPClient.arrayUDTConnect(I).TargetIPEndPoint
            ' arrID is reused further down for NATType, so it must be set for every row even when
            ' no user matches.
            arrID = IXRAVELNet.GetUserArrayIDFromIPEndPoint(IXRAVELNet.UDPClient.arrayUDTConnect(I).TargetIPEndPoint)
            If arrID >= 0 Then
              dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("NickName") = IXRAVELNet.MusicWorld.UserInfo(arrID).NickName
              ' GetP2PUDTSpeed is called on every refresh for each peer that is a known user;
              ' nothing from this call is written into the row.
              IXRAVELNet.GetP2PUDTSpeed(IXRAVELNet.UDPClient.arrayUDTConnect(I).TargetIPEndPoint)
            Else
              ' A peer that is not a known user but equals IXRAVELNet.ServerIPEndPoint gets the
              ' server text "服务器"; any other unknown peer leaves NickName empty.
              If IXRAVELNet.UDPClient.arrayUDTConnect(I).TargetIPEndPoint.Equals(IXRAVELNet.ServerIPEndPoint) Then
                dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("NickName") = "服务器"
              End If
            End If
            ' Any ConnectType other than Sender is shown as "接收". IIf evaluates both arguments,
            ' which does no harm here because both are constants.
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("ConnectType") = IIf(IXRAVELNet.UDPClient.arrayUDTConnect(I).ConnectType = IXRAVEL_UDT.UDTClient.ConnectType.Sender, "发送", "接收")
            ' Only the three listed states get a label; any other LinkState leaves the cell empty.
            Select Case IXRAVELNet.UDPClient.arrayUDTConnect(I).LinkState
              Case IXRAVEL_UDT.UDTClient.LinkState.UDPM_INIT
                dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("LinkState") = "初始态"
              Case IXRAVEL_UDT.UDTClient.LinkState.UDPM_SYN
                dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("LinkState") = "同步态"
              Case IXRAVEL_UDT.UDTClient.LinkState.UDPM_FIN
                dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("LinkState") = "完成态"
            End Select
            ' The raw NetSpeed is divided by 10000 and shown with at most three decimals, e.g.
            ' 123456 becomes "12.346" and 50000 becomes "5".
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("NetSpeed") = Format(IXRAVELNet.UDPClient.arrayUDTConnect(I).NetSpeed / 10000.0, "0.###")
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("ReLinkTimes") = IXRAVELNet.UDPClient.arrayUDTConnect(I).ReLinkTimes
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("AllReLinkTimes") = IXRAVELNet.UDPClient.arrayUDTConnect(I).AllReLinkTimes
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("AllReSendTimes") = IXRAVELNet.UDPClient.arrayUDTConnect(I).AllReSendTimes
            ' A connection without a send buffer shows 0; otherwise the cell shows the item count
            ' of its Buffer.
            If IsNothing(IXRAVELNet.UDPClient.arrayUDTConnect(I).SendBuffer) Then
              dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("SendBuffer") = 0
            Else
              dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("SendBuffer") = IXRAVELNet.UDPClient.arrayUDTConnect(I).SendBuffer.Buffer.Count
            End If
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("SendWindowSize") = IXRAVELNet.UDPClient.arrayUDTConnect(I).SendWindowSize
            ' The send window follows the same rule: 0 when UDP_SWindow is Nothing, otherwise its
            ' Count.
            If IsNothing(IXRAVELNet.UDPClient.arrayUDTConnect(I).UDP_SWindow) Then
              dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("SendWindow") = 0
            Else
              dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("SendWindow") = IXRAVELNet.UDPClient.arrayUDTConnect(I).UDP_SWindow.Count
            End If
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("SendPackID") = IXRAVELNet.UDPClient.arrayUDTConnect(I).SendPackID
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("ReceivePackID") = IXRAVELNet.UDPClient.arrayUDTConnect(I).UDP_RWindow_StartPackID
            ' NATType comes from the matched user's record; unmatched peers, including the server,
            ' get an empty string.
            If arrID >= 0 Then
              dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("NATType") = IXRAVELNet.MusicWorld.UserInfo(arrID).NATType
            Else
              dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("NATType") = ""
            End If
          End If
        Next
        ' Binding replaces all the rows at once, and AutoResizeRows then fits the row heights to
        ' the wrapped text set up in DrawDataGrid.
        SetControlProperty(Me, Me.dgUDTConnect, "DataSource", dtSourceCanSort)
        CallControlMethod(Me, Me.dgUDTConnect, "AutoResizeRows", Nothing) '设置行高自适应   
        ' The new table may hold fewer rows than the old one, so the remembered index is
        ' reselected only while it is still in range; e.g. index 4 against 3 rows leaves the
        ' selection alone.
        If tmpSelectedRowsIndex < Me.dgUDTConnect.Rows.Count Then
          Me.dgUDTConnect.Rows(tmpSelectedRowsIndex).Selected = True
        End If
      End If
    Else
      SetControlProperty(Me, Me.dgUDTConnect, "DataSource", dtSourceCanSort)
    End If
    '显示P2P连接信息
    If Me.dgProxyConnect.SelectedRows.Count > 0 Then '记住当前行
      tmpSelectedRowsIndex = Me.dgProxyConnect.SelectedRows(0).Index
    End If
    ' J restarts at 0 so the user grid numbers its rows from 1 on its own.
    J = 0
    ' A new table is needed because the previous one is now bound to dgUDTConnect; filling it
    ' again would change that grid.
    dtSourceCanSort = New DataTable()
    objColumn = New DataColumn("ID")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("IPEndPoint")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("NickName")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("P2PIPEndPoint")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("P2PUDTNetSpeed")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("ProxyEP")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("ProxyNickName")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("P2PProxyNetSpeed")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("LostedMIDIPack")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("ReceivedMIDIPack")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("MIDILostRate")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("LostedVoicePack")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("ReceivedVoicePack")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("VoiceLostRate")
    dtSourceCanSort.Columns.Add(objColumn)
    objColumn = New DataColumn("NATType")
    dtSourceCanSort.Columns.Add(objColumn)
    ' With no UserInfo array the empty table is bound, which clears the user grid.
    If Not IsNothing(IXRAVELNet.MusicWorld.UserInfo) Then
      For I = 0 To IXRAVELNet.MusicWorld.UserInfo.Length - 1
        With IXRAVELNet.MusicWorld.UserInfo(I)
          ' The current user's own entry is skipped by comparing only the first endpoint of each
          ' user. Without the current user's endpoints no entry is the user's own.
          If IsNothing(IXRAVELNet.MusicWorld.CurrentUserInfo.UserEP) OrElse Not .UserEP(0).Equals(IXRAVELNet.MusicWorld.CurrentUserInfo.UserEP(0)) Then
            dataRow = dtSourceCanSort.NewRow()
            dtSourceCanSort.Rows.Add(dataRow)
            J += 1
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("ID") = J
            ' Only each user's first endpoint is shown, the same endpoint used above to skip the
            ' current user.
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("IPEndPoint") = .UserEP(0).ToString
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("NickName") = .NickName
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("P2PIPEndPoint") = .P2PUserEP
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("P2PUDTNetSpeed") = Format(.P2PUDTNetSpeed / 10000.0, "0.###")
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("ProxyEP") = .P2PProxyEP

            ' The proxy nickname follows the same rule as the Load labels: a known user's
            ' nickname, otherwise "服务器" when the proxy equals P2PProxySystemEp, otherwise empty.
            ' P2PProxyEP itself was written as it is just above.
            arrID = IXRAVELNet.GetUserArrayIDFromIPEndPoint(.P2PProxyEP)
            If arrID >= 0 Then
              dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("ProxyNickName") = IXRAVELNet.MusicWorld.UserInfo(arrID).NickName
            ElseIf Not IsNothing(.P2PProxyEP) Then
              If .P2PProxyEP.Equals(IXRAVELNet.MusicWorld.P2PProxySystemEp) Then
                dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("ProxyNickName") = "服务器"
              End If
            End If
            ' This uses the same divide-by-10000, three-decimal formatting as the UDT NetSpeed
            ' column.
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("P2PProxyNetSpeed") = Format(.P2PProxyNetSpeed / 10000.0, "0.###")
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("LostedMIDIPack") = .MIDILostPackNum
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("ReceivedMIDIPack") = .MIDIReceivePackNum
            ' The loss rate is lost / (lost + received), formatted as a percentage with up to two
            ' decimals; e.g. 5 lost and 95 received gives 0.05, shown as "5%", and 1 lost with 2
            ' received shows "33.33%".
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("MIDILostRate") = Format(.MIDILostPackNum / (.MIDILostPackNum + .MIDIReceivePackNum), "0.##%")
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("LostedVoicePack") = .VoiceLostPackNum
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("ReceivedVoicePack") = .VoiceReceivePackNum
            ' Voice loss uses the same formula; e.g. 0 lost and 40 received shows "0%".
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("VoiceLostRate") = Format(.VoiceLostPackNum / (.VoiceLostPackNum + .VoiceReceivePackNum), "0.##%")
            dtSourceCanSort.Rows(dtSourceCanSort.Rows.Count - 1)("NATType") = .NATType
          End If
        End With
      Next
      ' The same rebind and row-height fitting as for the UDT grid; every user except the current
      ' one gets a row, in UserInfo order.
      SetControlProperty(Me, Me.dgProxyConnect, "DataSource", dtSourceCanSort)
      CallControlMethod(Me, dgProxyConnect, "AutoResizeRows", Nothing) '设置行高自适应   
      ' This is the same range check as for the UDT grid before the remembered selection is
      ' restored.
      If tmpSelectedRowsIndex < Me.dgProxyConnect.Rows.Count Then
        Me.dgProxyConnect.Rows(tmpSelectedRowsIndex).Selected = True
      End If
    Else
      SetControlProperty(Me, Me.dgProxyConnect, "DataSource", dtSourceCanSort)
    End If
  End Sub

  ''' <summary>
  ''' The timer is stopped for the whole refresh and restarted afterwards, even when the refresh
  ''' throws, so a slow WriteDataGrid never overlaps the next tick. Refreshes then come about one
  ''' interval after the previous one ended, not on a fixed one-second cadence.
  ''' </summary>
  Private Sub FreshTimer_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles FreshTimer.Elapsed
    Me.FreshTimer.Stop()
    Try
      WriteDataGrid()
    Finally
      Me.FreshTimer.Start()
    End Try
  End Sub

  ''' <summary>
  ''' Disposing the form closes it and raises Disposed, whose handler stops and releases FreshTimer,
  ''' so no refresh outlives the window.
  ''' </summary>
  Private Sub btExit_Click(sender As Object, e As EventArgs) Handles btExit.Click
    Me.Dispose()
  End Sub
End Class
