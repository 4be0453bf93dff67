Imports System.Text
Imports System.Security.Cryptography

''' <summary>
''' Holds one user's login details and flags, and persists part of them under the current user's
''' registry through RegOper. GetRegInfo rebuilds an instance from stored strings and SetRegInfo
''' writes one back. The password goes through ProtectPwd on write and UnprotectPwd on read.
''' Booleans are stored as "True" or "False" and read back by comparing to "True", so a missing
''' value reads as False. Only UserCode, PWD, isAutoLogin and isRember are persisted here.
''' </summary>
Public Class AccountInfo
    Private Const regPath As String = "Software\TorraNex\GalriDex\AccountInfo"

    Public Property UserID As String
    Public Property UserCode As String
    Public Property UserName As String
    Public Property photo As String
    Public Property PWD As String
    Public Property LoginTime As String
    Public Property isAutoLogin As Boolean '是否自动登陆
    Public Property isRember As Boolean '是否记住密码
    Public Property isLogin As Boolean '是否已登陆
    Public Property LoginState As AC_LoginState '登陆的状态
    Public Property ConnState As AC_ConnState '连接状态
    ''' <summary>
    ''' A new instance remembers the password and auto-logs in, is not logged in and has no
    ''' connection; GetRegInfo returns exactly these defaults when nothing is stored.
    ''' </summary>
    Public Sub New()
        isRember = True
        isAutoLogin = True
        LoginState = AC_LoginState.NoLogin
        ConnState = AC_ConnState.NoConn
    End Sub

    Public Shared Function GetRegInfo() As AccountInfo
        If Not RegOper.isExistPath(regPath) Then Return New AccountInfo
        Dim strAccount As String = RegOper.GetRegValue(regPath, "UserCode")
        ' GetRegValue yields "" for a value not yet stored, and UnprotectPwd passes that through
        ' unchanged.
        Dim strPWD As String = UnprotectPwd(RegOper.GetRegValue(regPath, "PWD"))
        Dim strisAutoLogin As String = RegOper.GetRegValue(regPath, "isAutoLogin")
        Dim strisRember As String = RegOper.GetRegValue(regPath, "isRember")
        Return New AccountInfo With {.UserCode = strAccount,
                                     .PWD = strPWD,
                                     .isAutoLogin = strisAutoLogin = "True",
                                     .isRember = strisRember = "True"}
    End Function

    Public Sub SetRegInfo()
        If Me.isRember Then
            RegOper.SetRegValue(regPath, "UserCode", Me.UserCode)
            RegOper.SetRegValue(regPath, "PWD", ProtectPwd(Me.PWD))
        Else
            ' Only the password is removed, so a UserCode saved earlier stays; DeleteKey ignores
            ' an absent value.
            RegOper.DeleteKey(regPath, "PWD")
        End If
        ' Both flags are written whatever isRember is; each Boolean becomes "True" or "False"
        ' through implicit conversion to the String parameter.
        RegOper.SetRegValue(regPath, "isAutoLogin", Me.isAutoLogin)
        RegOper.SetRegValue(regPath, "isRember", Me.isRember)
    End Sub

    Private Shared Function ProtectPwd(value As String) As String
        ' Null or empty input is returned as is; otherwise the UTF-8 bytes are protected by DPAPI
        ' for the current Windows user and then Base64-encoded to fit a string registry value.
        If String.IsNullOrEmpty(value) Then Return value
        Dim data As Byte() = ProtectedData.Protect(Encoding.UTF8.GetBytes(value), Nothing, DataProtectionScope.CurrentUser)
        Return Convert.ToBase64String(data)
    End Function

    Private Shared Function UnprotectPwd(value As String) As String
        If String.IsNullOrEmpty(value) Then Return value
        ' Text that is not Base64 (FormatException), or that this user cannot decrypt
        ' (CryptographicException), is returned as stored, so reading never fails on such a value.
        Try
            Dim data As Byte() = ProtectedData.Unprotect(Convert.FromBase64String(value), Nothing, DataProtectionScope.CurrentUser)
            Return Encoding.UTF8.GetString(data)
        Catch ex As FormatException
            Return value
        Catch ex As CryptographicException
            Return value
        End Try
    End Function
End Class
