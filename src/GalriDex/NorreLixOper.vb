Imports System.Web.Script.Serialization
Imports System.Windows
Imports GalriDex.Core
Imports GalriDex.ClientService
Imports Microsoft.AspNet.SignalR.Client

''' <summary>
''' 梦想云的登录、租户与云打印连接。
''' </summary>
Public Class NorreLixOper
    ''' <summary>
    ''' Replaced by a new list on each successful tenants reply, not filled in, so holders of the
    ''' old list keep stale data.
    ''' </summary>
    Public tenants As New List(Of TenantInfo)

    ''' <summary>
    ''' 启动时自动登录（在单独的线程上运行）。Without a main window (start with autostart) the
    ''' results stay in accInfo, tenants and the connection, which MainWindow.InitFrm reads later.
    ''' </summary>
    Public Sub CheckLogin()
        ' Auto-login needs the flag plus a stored user code and password; otherwise nothing
        ' changes, LoginState included.
        If Not (accInfo.isAutoLogin AndAlso Not String.IsNullOrEmpty(accInfo.UserCode) AndAlso Not String.IsNullOrEmpty(accInfo.PWD)) Then Exit Sub
        accInfo.LoginState = AC_LoginState.logining
        ' OnMain posts to the dispatcher and drops the step when there is no main window, so on
        ' autostart nothing is shown.
        OnMain(Sub(frm) frm.showLoginLoad())
        Try
            Dim reValue As String = New ExService().Login(accInfo.UserCode, accInfo.PWD)
            ' The service answers either account JSON or a plain message; anything not starting
            ' with "{" is raised as that message, so the Catch logs it and marks the login
            ' unLogin.
            If Not reValue.StartsWith("{") Then Throw New Exception(reValue)
            Dim AInfo As AccountInfo = New JavaScriptSerializer().Deserialize(Of AccountInfo)(reValue)
            accInfo.UserID = AInfo.UserID
            accInfo.photo = AInfo.photo
            accInfo.UserName = AInfo.UserName
            accInfo.LoginTime = AInfo.LoginTime
            accInfo.LoginState = AC_LoginState.logined
            ' The nested OnMain queues ExShowStates again, so it runs after ExecGetTenants and
            ' InitConn have returned.
            Application.Current.Dispatcher.BeginInvoke(Sub()
                                                           OnMain(Sub(frm) frm.ExShowStates(1))
                                                           ExecGetTenants()
                                                           InitConn()
                                                       End Sub)
        Catch ex As Exception
            WriteLog("自动登录失败：" & ex.Message)
            accInfo.LoginState = AC_LoginState.unLogin
            OnMain(Sub(frm) frm.ExShowStates(0))
        End Try
    End Sub

    ''' <summary>
    ''' 获取当前用户的租户，并显示在主窗口。
    ''' </summary>
    Public Sub ExecGetTenants()
        Dim svc As New ExService
        ' The handler runs when the async call completes; on an error or a non-array reply the old
        ' tenants list is kept, and ShowTenants is still called.
        AddHandler svc.GetTenantsCompleted, Sub(sender As Object, e As Service.GetTenantsCompletedEventArgs)
                                                If e.Error IsNot Nothing Then
                                                    WriteLog("获取租户失败：" & e.Error.Message)
                                                ElseIf e.Result.StartsWith("[") Then
                                                    ' A JSON array is a tenant list; any other text is
                                                    ' the service's error message.
                                                    tenants = New JavaScriptSerializer().Deserialize(Of List(Of TenantInfo))(e.Result)
                                                Else
                                                    WriteLog("获取租户失败：" & e.Result)
                                                End If
                                                OnMain(Sub(frm) frm.ShowTenants())
                                            End Sub
        ' The stored user code and password are sent on every call.
        svc.GetTenantsAsync(accInfo.UserCode, accInfo.PWD)
    End Sub

    ''' <summary>
    ''' 连接云打印：PA is made once; its state goes to accInfo.ConnState and the main window.
    ''' </summary>
    Public Sub InitConn()
        ' PA is kept in the modstd module and built only once, so the StateChanged handler is
        ' attached once however often InitConn runs.
        If PA Is Nothing Then
            PA = New PrintTask.PrintAccept(NorreLix_Url)
            AddHandler PA.conn.StateChanged, AddressOf ConnStateChanged
        End If
        PA.StartConn(accInfo.UserID)
    End Sub

    Private Sub ConnStateChanged(change As StateChange)
        ' Only Connected and Disconnected map to their own states; every other SignalR state, such
        ' as Connecting or Reconnecting, shows as connecting.
        Select Case change.NewState
            Case ConnectionState.Connected
                accInfo.ConnState = AC_ConnState.connected
                OnMain(Sub(frm) frm.ShowConn())
            Case ConnectionState.Disconnected
                accInfo.ConnState = AC_ConnState.unconnect
                OnMain(Sub(frm) frm.ShowUnConn())
            Case Else
                accInfo.ConnState = AC_ConnState.connecting
                OnMain(Sub(frm) frm.ShowConnLoad())
        End Select
    End Sub

    ''' <summary>
    ''' Runs the step on the UI thread with the main window, when there is one.
    ''' </summary>
    Private Sub OnMain(show As Action(Of MainWindow))
        Dim app As Application = Application.Current
        ' With no WPF Application object, for example when this class runs under tests, the step
        ' is dropped.
        If app Is Nothing Then Exit Sub
        app.Dispatcher.BeginInvoke(Sub()
                                       ' MainWindow is read when the queued step runs, not when it
                                       ' is posted, so a window created in between still gets the
                                       ' update; a main window of any other type is skipped.
                                       Dim frm As MainWindow = TryCast(app.MainWindow, MainWindow)
                                       If frm IsNot Nothing Then show(frm)
                                   End Sub)
    End Sub
End Class
