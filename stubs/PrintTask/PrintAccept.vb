' Stand-in for the cloud-print client component PrintTask, which no registry serves. It keeps a real
' SignalR hub connection to the print server for the logged-in user; the print server itself, which
' commands other machines, is not rebuilt: with no hub reachable the connection stays Disconnected.
Imports System.IO
Imports Microsoft.AspNet.SignalR.Client

Public Class PrintAccept
    Public Shared APPPath As String = AppDomain.CurrentDomain.BaseDirectory
    Private Shared ReadOnly logLock As New Object

    Public ReadOnly conn As HubConnection
    Private ReadOnly hub As IHubProxy

    Public Sub New(serviceUrl As String)
        conn = New HubConnection(serviceUrl)
        hub = conn.CreateHubProxy("PrintHub")
    End Sub

    ''' <summary>
    ''' 连接云打印：the user id travels as the UserID header. A failure is logged and leaves the
    ''' connection Disconnected.
    ''' </summary>
    Public Sub StartConn(userID As String)
        Try
            If conn.State <> ConnectionState.Disconnected Then Return
            conn.Headers("UserID") = userID
            LogFailure(conn.Start(), "云打印连接失败：")
        Catch ex As Exception
            ShowLog("云打印连接失败：" & ex.Message)
        End Try
    End Sub

    ''' <summary>告诉服务器该用户仍在线。</summary>
    Public Sub ActiveServer(userID As String)
        Try
            LogFailure(hub.Invoke("ActiveServer", userID), "云打印保持连接失败：")
        Catch ex As Exception
            ShowLog("云打印保持连接失败：" & ex.Message)
        End Try
    End Sub

    Private Shared Sub LogFailure(work As Task, what As String)
        work.ContinueWith(Sub(t)
                              If t.IsFaulted Then ShowLog(what & t.Exception.GetBaseException().Message)
                          End Sub)
    End Sub

    Public Sub CutConn()
        conn.Stop()
    End Sub

    Public Shared Sub ShowLog(text As String)
        Try
            SyncLock logLock
                File.AppendAllText(Path.Combine(APPPath, "PrintTask.log"), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & text & Environment.NewLine)
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub
End Class
