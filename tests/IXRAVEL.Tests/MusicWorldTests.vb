Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Forms
Imports IXRAVEL

''' <summary>
''' 问题10：音乐世界。J24 房间目录与进入/退出房间，J25 房间属性(1,9)-(1,12)，J26 成员角色与操作(1,15)-(1,18)、资料(1,13)；
''' 经 clsNet 与 frmMusicWorld、frmRoomAttribute、frmUserInfo 自己组的包，对替身服务器。
''' </summary>
Public Class MusicWorldTests
    Implements IClassFixture(Of NetworkServer)
    Private ReadOnly Srv As StandInServer

    Public Sub New(ByVal server As NetworkServer)
        Srv = server
    End Sub

    ''' <summary>
    ''' Clears the received flag before sending, so the wait succeeds only on a reply to this
    ''' request and not on an earlier one. The key is "class;zone;room" with 0 for levels not yet
    ''' chosen; for example, "1;1;0" lists the rooms of zone 1 in class 1. If no reply comes within
    ''' WaitFor's default 15 seconds, the test fails with the key as its message.
    ''' </summary>
    Private Shared Function RoomInfo(ByVal net As clsNet, ByVal key As String) As clsNet.strucRoomInfo()
        net.MusicWorld.RoomInfoReceiveStatus = False
        net.RequestRoomInfo(key)
        Assert.True(StandInServer.WaitFor(Function() net.MusicWorld.RoomInfoReceiveStatus), key)
        Return net.MusicWorld.RoomInfo
    End Function

    ''' <summary>
    ''' Success needs both the login flag and CurrentUserInfo.RoomID equal to roomID, so a reply for
    ''' some other room does not count. The lock code defaults to empty for unlocked rooms.
    ''' </summary>
    Private Shared Sub EnterRoom(ByVal net As clsNet, ByVal roomID As Integer, Optional ByVal lockCode As String = "")
        net.MusicWorld.RequestLoginRoomID = roomID
        ' Room IDs are sent as unsigned 16-bit values; 102 fits, but anything above 65535 would
        ' overflow the conversion.
        net.RequestLoginRoom(CUShort(roomID), lockCode)
        Assert.True(StandInServer.WaitFor(Function() net.MusicWorld.LoginRoomReceiveStatus AndAlso net.MusicWorld.CurrentUserInfo.RoomID = roomID), "进入房间 " & roomID)
    End Sub

    <Fact>
    Public Sub RoomTreeFillsLevelByLevelAndEchoesTheKey()
        Dim frank As clsNet = Srv.Client("frank")
        ' Key "0;0;0" asks for the top level, which here is the list of classes in server order.
        Assert.Equal({"钢琴练习", "交流区"}, RoomInfo(frank, "0;0;0").Select(Function(r) r.RoomName))
        Dim zones = RoomInfo(frank, "1;0;0")
        Assert.Equal({1, 2}, zones.Select(Function(r) CInt(r.ZoneID)))
        ' The client stores the parsed key of the latest reply in these three fields, and the
        ' back-to-back check below depends on that.
        Assert.Equal({1, 0, 0}, {frank.MusicWorld.RequestClassID, frank.MusicWorld.RequestZoneID, frank.MusicWorld.RequestRoomID}.Select(Function(v) CInt(v)))
        Dim rooms = RoomInfo(frank, "1;1;0")
        Assert.Equal({101, 102}, rooms.Select(Function(r) CInt(r.RoomID)))
        Assert.Equal("爱丽丝", rooms(0).MasterNickName)
        Assert.Equal(10002, CInt(rooms(0).MasterAgent.Single.MemberID))
        Assert.False(rooms(0).LockRoom)
        Assert.True(rooms(1).LockRoom)
        Assert.Equal("", rooms(1).LockCode)                                  '锁房密码只给主人与代理主人
        ' 两个请求接连发出：收到的列表总与回显的键对应
        frank.MusicWorld.RoomInfoReceiveStatus = False
        ' Both requests go out without waiting in between, so replies can arrive in either order.
        frank.RequestRoomInfo("1;1;0")
        frank.RequestRoomInfo("1;2;0")
        ' Requiring RequestZoneID = 2 makes the wait end only once the zone-2 reply has been
        ' applied, so the list checked next must belong to that zone.
        Assert.True(StandInServer.WaitFor(Function() frank.MusicWorld.RoomInfoReceiveStatus AndAlso frank.MusicWorld.RequestZoneID = 2))
        Assert.Equal({201}, frank.MusicWorld.RoomInfo.Select(Function(r) CInt(r.RoomID)))
        ' Fetched through a separate client so the first client's list and key stay untouched;
        ' index 1 is room 102.
        Assert.Equal("1234", RoomInfo(Srv.Client("bob"), "1;1;0")(1).LockCode)
    End Sub

    <Fact>
    Public Sub LockedRoomRefusesAWrongCodeAndLeavingClearsTheRoom()
        Dim erin As clsNet = Srv.Client("erin")
        RoomInfo(erin, "1;1;0")
        erin.MusicWorld.RequestLoginRoomID = 102
        erin.RequestLoginRoom(102, "0000")
        ' A negative check with a 1-second limit: RoomID must stay 0 for the whole second after
        ' the wrong code is sent.
        Assert.False(StandInServer.WaitFor(Function() erin.MusicWorld.CurrentUserInfo.RoomID <> 0, 1000))
        EnterRoom(erin, 102, "1234")
        ' Only this member is listed, so the room was empty before this test entered it.
        Assert.Equal({10005}, erin.MusicWorld.UserInfo.Select(Function(u) CInt(u.MemberID)))
        Assert.False(erin.MusicWorld.CurrentUserInfo.IsRoomMaster)
        ' The assertions follow immediately, without WaitFor, so leaving clears RoomID and
        ' UserInfo before NetLogoutRoom returns.
        erin.NetLogoutRoom()
        Assert.Equal(0, erin.MusicWorld.CurrentUserInfo.RoomID)
        Assert.Null(erin.MusicWorld.UserInfo)
    End Sub

    <Fact>
    Public Sub MemberListShowsRolesAndTheMenuActsOnlyForManagers()
        Dim alice As clsNet = Srv.Client("alice")
        Dim bob As clsNet = Srv.Client("bob")
        ' 被请出的成员在自己的线程上登录进房，此后不再处理消息，"您已被请出房间"的提示便不会挡住测试
        Dim frankIn As Boolean
        ' The Catch lets the thread reach the sleep even on failure; frankIn then stays False and
        ' the wait below fails after 15 seconds.
        Dim th As New Threading.Thread(Sub()
                                           Try
                                               Dim frank As clsNet = Srv.Client("frank")
                                               RoomInfo(frank, "1;1;0")
                                               EnterRoom(frank, 101)
                                               frankIn = True
                                           Catch
                                           End Try
                                           Threading.Thread.Sleep(Threading.Timeout.Infinite)
                                       End Sub)
        ' Background, so the permanently sleeping thread does not keep the test process alive.
        th.IsBackground = True
        th.Start()
        Assert.True(StandInServer.WaitFor(Function() frankIn, 15000))
        For Each n In {alice, bob}
            RoomInfo(n, "1;1;0")
            EnterRoom(n, 101)
        Next
        ' Three members: the background client plus these two. The 10-second limit covers list
        ' updates that arrive asynchronously.
        Assert.True(StandInServer.WaitFor(Function() alice.MusicWorld.UserInfo.Length = 3 AndAlso bob.MusicWorld.UserInfo.Length = 3, 10000))

        Dim form As frmMusicWorld = modMain._frmMusicWorld                '进房后程序的计时器刷新的就是它
        ' The menu is a private field, read by reflection so its items can be inspected after the
        ' Opening handler has rebuilt them.
        Dim cms = CType(GetType(frmMusicWorld).GetField("cmsUserInfo", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), ContextMenuStrip)
        ' Refreshes the tree so the member's node exists, selects the node keyed by member ID,
        ' then runs the Opening handler. That handler sets the items for the current client's role
        ' toward that member, and callers then look the items up by name.
        Dim menuOn = Function(memberID As Integer) As ToolStripItemCollection
                         StandInServer.CallPrivate(form, "RefreshUserInfo")
                         form.tViewUserInfo.SelectedNode = form.tViewUserInfo.Nodes("UsersInRoom").Nodes(CStr(memberID))
                         StandInServer.CallPrivate(form, "cmsUserInfo_Opening", cms, New CancelEventArgs)
                         Return cms.Items
                     End Function
        ' Clicks a named menu item by invoking the private handler named by method, then waits for
        ' done; method also serves as the assertion message.
        Dim act = Sub(memberID As Integer, item As String, method As String, done As Func(Of Boolean))
                      StandInServer.CallPrivate(form, method, menuOn(memberID)(item), EventArgs.Empty)
                      Assert.True(StandInServer.WaitFor(done), method)
                  End Sub
        ' Form handlers send through modMain.IXRAVELNet, so while this runs the menu acts as the
        ' owner client.
        StandInServer.AsProgramClient(alice,
            Sub()
                If form.tViewUserInfo.ImageList Is Nothing Then StandInServer.CallPrivate(form, "frmMusicWorld_Load", form, EventArgs.Empty) '显示它要有主窗口的菜单，只做 Load
                Dim items = menuOn(10002)
                Dim node = form.tViewUserInfo.Nodes("UsersInRoom").Nodes("10002")
                Assert.Equal("RoomMasterAgent", node.StateImageKey)
                Assert.Equal("RoomMaster", form.tViewUserInfo.Nodes("UsersInRoom").Nodes("10001").StateImageKey)
                ' The portrait must already have been downloaded under the executable's folder at
                ' MemberInfo/<id>/Portrait.
                Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "MemberInfo", "10002", "Portrait", "10002.png")))
                Assert.NotEqual(0, CType(form.tViewUserInfo.ImageList.Images(node.ImageKey), Drawing.Bitmap).GetPixel(8, 8).A)    '头像，不是空白的默认图
                ' 房间主人而非管理员：只能任命管理员
                Assert.Null(items("AppointMIDI"))
                Assert.NotNull(items("AppointRoomManager"))
                ' The owner makes itself manager, and after that the MIDI and mic items appear for
                ' other members.
                act(10001, "AppointRoomManager", "AppointRoomManager", Function() Seen(alice, 10001).IsRoomManager)
                Assert.False(menuOn(10001)("KickOutRoom").Enabled)                 '不能请出自己
                act(10002, "AppointMIDI", "AppointRoomMIDI", Function() Seen(alice, 10002).IsRoomMIDI)
                Assert.True(CType(menuOn(10002)("AppointMIDI"), ToolStripMenuItem).Checked)
                act(10002, "AppointMic", "AppointRoomMic", Function() Seen(alice, 10002).IsRoomMic)
                ' Turning on the owner's own mic makes both clients count two mics.
                act(10001, "AppointMic", "AppointRoomMic", Function() alice.MicCount = 2 And bob.MicCount = 2)
                ' Choosing the mic item again for 10002 takes the mic away; the second client
                ' loses it and the count drops to 1.
                act(10002, "AppointMic", "AppointRoomMic", Function() Not bob.MusicWorld.CurrentUserInfo.IsRoomMic And alice.MicCount = 1)
                act(10006, "KickOutRoom", "KickOutRoom", Function() alice.MusicWorld.UserInfo.Length = 2 And bob.MusicWorld.UserInfo.Length = 2)   '其后也读鲍勃的列表
                ' Member 10002 is both deputy owner and MIDI holder here, and its node shows the
                ' MIDI image.
                Assert.Equal("RoomMIDI", form.tViewUserInfo.Nodes("UsersInRoom").Nodes("10002").StateImageKey)
            End Sub)
        ' 代理主人不是管理员：菜单没有键盘、麦克与请出
        StandInServer.AsProgramClient(bob, Sub() Assert.Null(menuOn(10001)("AppointMIDI")))
    End Sub

    <Fact>
    Public Sub OwnerSavesRoomAttributesLocksAndNamesDeputies()
        Dim erin As clsNet = Srv.Client("erin")
        ' Re-fetches zone 1;2, which holds exactly one room, on every call, so the assertions read
        ' the server's current state and not a cached copy.
        Dim room = Function() RoomInfo(erin, "1;2;0").Single
        room()
        Dim f As New frmRoomAttribute With {.intRoomID = 201}
        StandInServer.AsProgramClient(erin,
            Sub()
                f.Show()
                f.txtRoomName.Text = "肖邦小厅"
                f.nudMinLevel.Value = 3
                f.nudMaxLevel.Value = 9
                f.chkWebPlay.Checked = False
                f.txtRoomRemarks.Text = "欢迎"
                ' Button handlers are invoked by reflection with a Nothing sender.
                StandInServer.CallPrivate(f, "btnSave_Click", Nothing, EventArgs.Empty)
                Assert.True(StandInServer.WaitFor(Function() room().RoomName = "肖邦小厅"))
                With room()
                    Assert.Equal({3, 9}, {CInt(.MinLevel), CInt(.MaxLevel)})
                    Assert.False(.WebPlay)
                    Assert.Equal("欢迎", .RoomRemarks)
                End With
                f.chkLockRoom.Checked = True
                ' The code is entered with surrounding spaces, and the check expects "abc", so the
                ' spaces are trimmed before the code is stored.
                f.txtLockCode.Text = " abc "
                StandInServer.CallPrivate(f, "btnSubmitLockRoom_Click", Nothing, EventArgs.Empty)
                Assert.True(StandInServer.WaitFor(Function() room().LockRoom AndAlso room().LockCode = "abc"))
                f.chkLockRoom.Checked = False
                StandInServer.CallPrivate(f, "btnSubmitLockRoom_Click", Nothing, EventArgs.Empty)
                Assert.True(StandInServer.WaitFor(Function() Not room().LockRoom))
                f.txtNewMasterAgent.Text = "10006"
                StandInServer.CallPrivate(f, "btnAddMasterAgent_Click", Nothing, EventArgs.Empty)
                Assert.True(StandInServer.WaitFor(Function() room().MasterAgent.Length = 1 AndAlso room().MasterAgent(0).MemberID = 10006))
                ' The DropDown handler is raised so the combo box holds the deputy list; index 0
                ' is then the 10006 entry just added.
                StandInServer.CallPrivate(f, "cbxMasterAgent_DropDown", Nothing, EventArgs.Empty)
                f.cbxMasterAgent.SelectedIndex = 0
                StandInServer.CallPrivate(f, "btnDeleteCurrentMasterAgent_Click", Nothing, EventArgs.Empty)
                Assert.True(StandInServer.WaitFor(Function() room().MasterAgent.Length = 0))
                f.Close()
            End Sub)
        ' 别人(非主人、非代理主人)保存不改变房间
        Dim frank As clsNet = Srv.Client("frank")
        RoomInfo(frank, "1;2;0")
        Dim g As New frmRoomAttribute With {.intRoomID = 201}
        StandInServer.AsProgramClient(frank,
            Sub()
                g.Show()
                g.txtRoomName.Text = "别人的名字"
                StandInServer.CallPrivate(g, "btnSave_Click", Nothing, EventArgs.Empty)
                g.Close()
            End Sub)
        ' Within one second the name must stay as set above, so the save by a client that is
        ' neither owner nor deputy leaves the room unchanged.
        Assert.False(StandInServer.WaitFor(Function() room().RoomName <> "肖邦小厅", 1000))
    End Sub

    ''' <summary>J26：成员列表刷新时还没收到成员列表，标题按 0 人；所在房间不在刚浏览的目录列表里，列表为空，都不出错</summary>
    <Fact>
    Public Sub MemberListRefreshWithoutTheListOrTheRoom()
        Dim erin As clsNet = Srv.Client("erin")
        Dim form As frmMusicWorld = modMain._frmMusicWorld
        RoomInfo(erin, "2;1;0")
        ' Set directly to look like being in room 301 before any member list has arrived, so
        ' UserInfo is still absent.
        erin.MusicWorld.CurrentUserInfo.RoomID = 301                      '进房的应答还没带来成员列表
        Try
            StandInServer.AsProgramClient(erin,
                Sub()
                    If form.tViewUserInfo.ImageList Is Nothing Then StandInServer.CallPrivate(form, "frmMusicWorld_Load", form, EventArgs.Empty)
                    StandInServer.CallPrivate(form, "RefreshUserInfo")
                    ' The title comes from the room entry in the list just fetched, with 0 as the
                    ' member count because there is no UserInfo yet.
                    Assert.Equal("大厅(0/100)", form.tViewUserInfo.Nodes("UsersInRoom").Text)
                    RoomInfo(erin, "1;1;0")                                     '又浏览到别的区
                    StandInServer.CallPrivate(form, "RefreshUserInfo")
                    ' Room 301 is not in the zone 1;1 list, so the refresh leaves the tree with no
                    ' nodes at all.
                    Assert.Equal(0, form.tViewUserInfo.Nodes.Count)
                End Sub)
        Finally
            ' Puts the client back outside any room, even if an assertion failed.
            erin.MusicWorld.CurrentUserInfo.RoomID = 0
        End Try
    End Sub

    ''' <summary>J25：保存房间属性的 (1,10) 包以房间介绍结束，其后没有多余的字节(在本机另起一个 UDT 端点收下这个包)</summary>
    <Fact>
    Public Sub RoomAttributesPacketEndsWithTheRemarks()
        Dim erin As clsNet = Srv.Client("erin")
        RoomInfo(erin, "1;2;0")
        ' A free UDP port for a second UDT endpoint that stands in for the server and captures the
        ' packet.
        Dim port As Integer = StandInServer.FreePort()
        Dim peer As New IXRAVEL_UDT.UDTClient(port)
        Dim server As Net.IPEndPoint = erin.ServerIPEndPoint
        Dim f As New frmRoomAttribute With {.intRoomID = 201}
        Dim msg As Byte() = Nothing
        Try
            ' Pointing the server endpoint at the peer sends the save packet there; the Finally
            ' block restores the real endpoint.
            erin.ServerIPEndPoint = New Net.IPEndPoint(Net.IPAddress.Loopback, port)
            StandInServer.AsProgramClient(erin,
                Sub()
                    f.Show()
                    f.txtRoomRemarks.Text = "欢迎光临"
                    StandInServer.CallPrivate(f, "btnSave_Click", Nothing, EventArgs.Empty)
                End Sub)
            ' Returns Nothing if no packet arrives within 15 seconds.
            msg = StandInServer.ReceiveOne(peer)
            Assert.NotNull(msg)
        Finally
            erin.ServerIPEndPoint = server
            f.Close()
            peer.Close()
        End Try
        Assert.Equal({1, 10}, msg.Take(2).Select(Function(b) CInt(b)))
        ' Worked example: with a name length byte of 12, the remarks start at 2 + 2 + 1 + 12 + 3 =
        ' 20.
        Dim remarksAt As Integer = 2 + 2 + 1 + msg(4) + 3                 '房间号、名称(长度与密文)、级别两个、网络播放
        ' The remarks are a UInt16 length, as read by BitConverter, followed by that many bytes.
        ' The packet must end exactly there, so any extra byte makes the lengths differ.
        Assert.Equal(remarksAt + 2 + BitConverter.ToUInt16(msg, remarksAt), msg.Length)
    End Sub

    <Fact>
    Public Sub OwnProfileIsSavedAndOthersAreOnlyViewed()
        Dim alice As clsNet = Srv.Client("alice")
        Dim bob As clsNet = Srv.Client("bob")
        For Each n In {alice, bob}
            RoomInfo(n, "2;1;0")
            EnterRoom(n, 301)
        Next
        ' Room 301 holds only these two clients.
        Assert.True(StandInServer.WaitFor(Function() alice.MusicWorld.UserInfo.Length = 2))
        StandInServer.AsProgramClient(bob,
            Sub()
                ' Opens another member's profile, where saving is disabled.
                Dim other As New frmUserInfo With {.intMemberID = 10001}
                other.Show()
                Assert.Equal("爱丽丝的资料", other.Text)
                Assert.False(other.btnSave.Enabled)
                other.Close()
                ' Opens the client's own ID, 10002, which enables saving.
                Dim mine As New frmUserInfo With {.intMemberID = 10002}
                mine.Show()
                Assert.True(mine.btnSave.Enabled)
                mine.txtNickName.Text = "鲍勃2"
                mine.txtSignature.Text = "新签名"
                mine.cbxSex.Text = "女"
                StandInServer.CallPrivate(mine, "btnSave_Click", Nothing, EventArgs.Empty)
                mine.Close()
            End Sub)
        ' Looks member 10002 up in the other client's list on every call, converting the member ID
        ' to an array index.
        Dim seen = Function() alice.MusicWorld.UserInfo(alice.GetUserArrayIDFromMemgerID(10002))
        Assert.True(StandInServer.WaitFor(Function() seen().NickName = "鲍勃2"))
        Assert.Equal("新签名", seen().Signature)
        ' The sex chosen above reaches the other client as the Boolean False.
        Assert.False(seen().Sex)
        ' The birth date was not edited and must come through the save unchanged.
        Assert.Equal(New Date(1990, 11, 20), seen().Birth)
    End Sub
End Class
