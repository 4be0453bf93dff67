Imports Microsoft.Win32
Imports Microsoft.Win32.Registry

''' <summary>
''' Static helpers that read, write and delete string values and keys, with every path taken
''' relative to HKEY_CURRENT_USER. The settings classes use them to persist their fields. The read,
''' write and delete helpers rethrow any failure as a plain Exception that carries a localized
''' prefix and the original message. GetRegSubs and isExistPath let exceptions pass through.
''' </summary>
Public Class RegOper
    Public Shared Function GetRegSubs(pRegPath As String) As String()
        Dim rgkCU As RegistryKey = CurrentUser
        Dim parentkey As RegistryKey = rgkCU.OpenSubKey(pRegPath, True)
        ' A missing key gives an empty array rather than Nothing.
        If parentkey Is Nothing Then Return New String() {}
        Dim subs As String() = parentkey.GetSubKeyNames
        parentkey.Close()
        Return subs
    End Function
    Public Shared Function GetRegValue(pRegPath As String, key As String) As String
        Dim Value As String
        Try
            Dim rgkCU As RegistryKey = CurrentUser
            Dim parentkey As RegistryKey = rgkCU.OpenSubKey(pRegPath, True)
            If parentkey Is Nothing Then
                parentkey = rgkCU.CreateSubKey(pRegPath)
            End If
            ' Reading has side effects. A missing key is created and a missing value is written as
            ' "", so callers get "" for anything not yet stored and the next read finds it.
            Dim keyvalue As Object = parentkey.GetValue(key)
            If keyvalue Is Nothing Then
                parentkey.SetValue(key, "")
                Value = ""
            Else
                Value = keyvalue.ToString()
            End If
            parentkey.Close()
        Catch ex As Exception
            Throw New Exception("访问注册表失败" & System.Environment.NewLine & ex.Message)
        End Try
        Return Value
    End Function
    Public Shared Sub DeleteKey(pRegPath As String, Key As String)
        Try
            Dim rgkCU As RegistryKey = CurrentUser
            Dim parentkey As RegistryKey = rgkCU.OpenSubKey(pRegPath, True)
            If parentkey Is Nothing Then Exit Sub
            ' The False argument turns an absent value into a no-op instead of an error.
            parentkey.DeleteValue(Key, False)
            parentkey.Close()
            rgkCU.Close()
        Catch ex As Exception
            Throw New Exception("删除注册表失败" & System.Environment.NewLine & ex.Message)
        End Try
    End Sub
    Public Shared Sub DeletePath(pRegPath As String)
        Try
            Dim rgkCU As RegistryKey = CurrentUser
            ' Removes the key with all of its subkeys and values. DeleteSubKeyTree throws if the
            ' key is absent, and that surfaces as the wrapped exception.
            rgkCU.DeleteSubKeyTree(pRegPath)
            rgkCU.Close()
        Catch ex As Exception
            Throw New Exception("删除注册表失败" & System.Environment.NewLine & ex.Message)
        End Try
    End Sub
    Public Shared Sub SetRegValue(pRegPath As String, key As String, value As String)
        Try
            Dim rgkCU As RegistryKey = CurrentUser
            Dim parentkey As RegistryKey = rgkCU.OpenSubKey(pRegPath, True)
            If parentkey Is Nothing Then
                parentkey = rgkCU.CreateSubKey(pRegPath)
            End If
            ' A String value is stored as REG_SZ. Boolean arguments arrive already converted at
            ' the call site, for example True as "True".
            parentkey.SetValue(key, value)
            parentkey.Close()
            rgkCU.Close()
        Catch ex As Exception
            Throw New Exception("写入注册表失败" & System.Environment.NewLine & ex.Message)
        End Try
    End Sub
    Public Shared Function isExistPath(regPath As String) As Boolean
        Dim rgkCU As RegistryKey = CurrentUser
        ' The key is opened read-only, so existence can be checked without write access; the other
        ' helpers ask for writable handles.
        Dim key As RegistryKey = rgkCU.OpenSubKey(regPath)
        If key Is Nothing Then Return False
        key.Close()
        Return True
    End Function
End Class
