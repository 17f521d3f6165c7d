''' <summary>
''' 网络模块：网络状态码与模块号定义，clsNet与各窗体共用
''' </summary>
Public Module modNet

    ''' <summary>
    ''' 连接服务器状态
    ''' </summary>
    Public Enum ConnectServerStatusCode As Integer
        连接超时 = 0                    '服务器无应答
        连接服务器成功 = 1              '已收到服务器应答
    End Enum

    ''' <summary>
    ''' 登录服务器状态，登录成功=1
    ''' </summary>
    Public Enum LoginServerStatusCode As Integer
        未登录 = 0
        登录成功 = 1
        用户或口令错误 = 2
        账号未激活 = 3
        版本过低 = 4
        账号被封锁 = 5
        登录出错 = 6
        超时 = 7
    End Enum

    ''' <summary>
    ''' 数据包主码(模块号)，所有发往服务器的消息主码均为1
    ''' </summary>
    Public Enum ModuleID As Byte
        MemberShip = 1
    End Enum

    ''' <summary>
    ''' 向房间成员发送时是否需要经服务器代理转发
    ''' </summary>
    Public Enum NeedProxySend As Byte
        NotNeedProxySendToEveryone = 0                  '直接发送
        NotNeedProxySendIfUserCanNotTCPConnect = 1      '对方可直连则直接发送，否则经代理
        NeedProxySend = 2                               '经代理发送
    End Enum

End Module
