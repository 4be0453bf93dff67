''' <summary>
''' 登陆的状态
''' </summary>
Public Enum AC_LoginState
    NoLogin
    logining
    logined
    unLogin
End Enum

''' <summary>
''' 连接状态
''' </summary>
Public Enum AC_ConnState
    NoConn
    connecting
    connected
    unconnect
End Enum
