' Main window of the client: when loaded it shows the login and connection state, binds the tenant
' list, loads the app list and starts a one-minute print-connection poll. The app list lives in
' the shared field apps. It is first read on a background thread from the JSON cache at
' AppInfoPath and shown at once. It is then replaced by the web service result, which is written
' back to the cache. Login and logout switch the panels through ExShowStates, and closing either
' shuts the application down or hides the window, depending on setInfo.
Imports GalriDex.Core
Imports Microsoft.Win32
Imports GalriDex.ClientService
Imports System.Windows.Threading
Imports BRINOFEN.WPF
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports PrintTask
Imports GalriDex.Core.modstd

Class MainWindow
    Inherits BRINOFEN.WPF.Controls.ExWindow
    ''' <summary>
    ''' 最后选中项，只用于弹框
    ''' </summary>
    ''' <remarks></remarks>
    Dim currentShowIndex As Integer = -1

    ''' <summary>
    ''' Created by SetPrintConnTimer from InitFrm and never stopped here, so it keeps ticking while
    ''' the window is hidden.
    ''' </summary>
    Private printConn_Timer As DispatcherTimer
    ''' <summary>
    ''' GetLocalApps assigns this field a new list read from the cache, while Ex_GetAppsCompleted
    ''' clears and refills the same instance; ShowApps reads whatever it holds at that moment.
    ''' </summary>
    Private apps As New List(Of Client_App)
    Public Sub New()

        ' 此调用是设计器所必需的。
        InitializeComponent()

        ' 在 InitializeComponent() 调用之后添加任何初始化。

    End Sub
    ''' <summary>
    ''' The logining case only shows the overlay and leaves both panels as they are; the next
    ''' ExShowStates call removes the overlay. Connection states other than the four listed leave
    ''' all three connection indicators untouched.
    ''' </summary>
    Private Sub InitFrm()
        Select Case accInfo.LoginState
            Case AC_LoginState.logined '已登录
                ExShowStates(1)
            Case AC_LoginState.unLogin '未登录时隐藏
                ExShowStates(0)
            Case AC_LoginState.logining '登录中,隐藏，并显示正在登录中
                Controls.MXLoading.ShowLoading(lgInfo, "正在登录梦想云...")
        End Select
        Select Case accInfo.ConnState
            Case AC_ConnState.connected '显示已入网
                ShowConn()
            Case AC_ConnState.connecting '连接中
                ShowConnLoad()
            Case AC_ConnState.unconnect, AC_ConnState.NoConn '已离网
                ShowUnConn()
        End Select
        ShowTenants()
        InitContent()
        SetPrintConnTimer()
    End Sub
    ''' <summary>
    ''' Each tick returns early unless accInfo exists and isLogin is True. If PA is set and its
    ''' connection is Disconnected, the tick calls CutConn and then StartConn with the user id; in
    ''' any other state it calls ActiveServer instead.
    ''' </summary>
    Private Sub SetPrintConnTimer()

        printConn_Timer = New DispatcherTimer
        printConn_Timer.Interval = TimeSpan.FromMinutes(1)
        printConn_Timer.Start()

        AddHandler printConn_Timer.Tick, Sub()
                                             ' AndAlso short-circuits, so a Nothing accInfo counts
                                             ' as logged out without being dereferenced.
                                             Dim isUnLogin As Boolean = Not (accInfo IsNot Nothing AndAlso accInfo.isLogin)
                                             PrintAccept.ShowLog("触发轮询检测...  ， 登录状态:" + If(isUnLogin, "未登录", "已登录"))
                                             If isUnLogin Then Exit Sub
                                             If PA IsNot Nothing Then
                                                 PrintAccept.ShowLog("开始检测状态...")
                                                 ' Only the SignalR Disconnected state reconnects;
                                                 ' Connecting and Reconnecting fall to the Else
                                                 ' branch like Connected.
                                                 If PA.conn.State = Microsoft.AspNet.SignalR.Client.ConnectionState.Disconnected Then
                                                     PrintAccept.ShowLog("云打印连接轮询检测：云打印已断开，将启用自动连接")
                                                     PA.CutConn()
                                                     PA.StartConn(accInfo.UserID)
                                                 Else
                                                     PA.ActiveServer(accInfo.UserID)
                                                     PrintAccept.ShowLog("云打印连接轮询检测：云打印保持连接")
                                                 End If
                                             End If
                                         End Sub
    End Sub
#Region "Frm-Init"

#Region "window"
    Private Sub banner_MouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs)
        If e.LeftButton = Input.MouseButtonState.Pressed Then
            Me.DragMove()
        End If
    End Sub

    ''' <summary>
    ''' When isOnTaskBar is False, minimizing becomes a close, which runs MainWindow_Closing. The
    ''' state is first set back to Normal so a hidden window reappears unminimized when shown again.
    ''' </summary>
    Private Sub MainWindow_StateChanged(sender As Object, e As System.EventArgs) Handles Me.StateChanged
        If setInfo.isOnTaskBar = False Then
            If Me.WindowState = WindowState.Minimized Then
                Me.WindowState = Windows.WindowState.Normal
                Me.Close()
            End If
        End If
    End Sub
    ''' <summary>
    ''' If IsOutWhenClose is False, the close is cancelled and the window is only hidden, so the
    ''' instance, its timer and its handlers stay alive.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If setInfo.IsOutWhenClose = True Then
            System.Windows.Application.Current.Shutdown()
        Else
            Me.Hide()
            TBU.ShowBalloonTip("温馨提示", "您可以点击我打开梦想云", 1000)
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Loaded can fire again if the window is re-added to the visual tree, and each call to InitFrm
    ''' creates another poll timer.
    ''' </summary>
    Private Sub MainWindow_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Me.ShowInTaskbar = True
        InitFrm()
    End Sub

#End Region

#Region "备用 Click"
    Private Sub skinS_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim nSkin As New SkinSelect
        nSkin.Owner = Me
        nSkin.Show()

    End Sub

    Private Sub msnS_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ExService.ExecgotoUrl("/About/feedback")
    End Sub

    ''' <summary>
    ''' A left click opens the button's own context menu; a button without one does nothing.
    ''' </summary>
    Private Sub mmnS_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim btn As Button = sender
        If btn.ContextMenu Is Nothing = False Then
            btn.ContextMenu.IsOpen = True
        End If
    End Sub
    Private Sub mmnS_MouseRightButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)

    End Sub
#End Region

#Region "GetApps-ShowApps"
    ''' <summary>
    ''' The cache file is read on a separate thread so file I/O and deserialization stay off the UI
    ''' thread; ShowApps marshals back through the Dispatcher.
    ''' </summary>
    Private Sub InitContent()
        Dim thlocalApp As New System.Threading.Thread(Sub()
                                                    GetLocalApps()
                                                End Sub)
        thlocalApp.Start()
    End Sub
    ''' <summary>
    ''' Every path ends in GetNetApps with the same fixed date, whether or not the cache was
    ''' missing, empty or unreadable. Only a non-empty cached list is also shown before the network
    ''' call starts.
    ''' </summary>
    Private Sub GetLocalApps()

        If IO.File.Exists(AppInfoPath) Then
            Try
                Dim appStr As String = IO.File.ReadAllText(AppInfoPath)
                Dim jssz As New Web.Script.Serialization.JavaScriptSerializer
                ' Malformed JSON makes Deserialize throw, which the Catch turns into a plain
                ' network fetch.
                apps = jssz.Deserialize(Of List(Of Client_App))(appStr)
                If apps.Count > 0 Then
                    WriteLog("得到了原有APP,开始从网络上获取")
                    ShowApps()
                    GetNetApps(DateTime.Parse("1900-01-01"))
                Else
                    GetNetApps(DateTime.Parse("1900-01-01"))
                End If
            Catch ex As Exception
                GetNetApps(DateTime.Parse("1900-01-01"))
            End Try

        Else
            GetNetApps(DateTime.Parse("1900-01-01"))
        End If
    End Sub
    ''' <summary>
    ''' A new service object and handler are made on each call, and the result arrives in
    ''' Ex_GetAppsCompleted. Only exceptions raised while starting the call reach this Catch;
    ''' failures of the call itself come back in e.Error.
    ''' </summary>
    Private Sub GetNetApps(dt As DateTime)
        Try
            Dim svc As New ClientService.ExService
            WriteLog("从网络上获取最新APP")
            AddHandler svc.GetAppsCompleted, AddressOf Ex_GetAppsCompleted
            svc.GetAppsAsync(dt)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Invoke runs synchronously on the UI thread and rebuilds the panel from scratch. Only apps
    ''' with State = 2 are shown, ordered by iOrder. For example, iOrder values 3 and 1 with State 2
    ''' give cards in the order 1, 3, and a State 1 app is skipped. isInstall is refreshed on each
    ''' shown item inside apps itself.
    ''' </summary>
    Private Sub ShowApps()
        Me.Dispatcher.Invoke(Sub()
                                 wpApps.Children.Clear()
                                 For Each item In apps.Where(Function(a) a.State = 2).OrderBy(Function(a) a.iOrder)
                                     item.isInstall = AppOper.isInstall(item)
                                     Dim appItem As New AppShow
                                     appItem.Width = 250
                                     appItem.Height = 60
                                     appItem.Margin = New Thickness(2, 5, 2, 5)
                                     appItem.Init(item)
                                     wpApps.Children.Add(appItem)
                                 Next
                             End Sub)
    End Sub

    ''' <summary>
    ''' On error the inner exception's message is logged when there is one, and the current list
    ''' (usually the cache) is shown again.
    ''' </summary>
    Private Sub Ex_GetAppsCompleted(sender As Object, e As ClientService.Service.GetAppsCompletedEventArgs)
        If e.Error IsNot Nothing Then
            WriteLog("获取APP失败：" + If(e.Error.InnerException Is Nothing, e.Error.Message, e.Error.InnerException.Message))
            ShowApps()
        Else
            Dim reValue As String = e.Result
            WriteLog("获取 APP成功" + e.Result)
            ' Only the exact text "[]" counts as empty. A result of "[ ]" deserializes to an empty
            ' list, which clears apps and overwrites the cache with an empty array.
            If String.IsNullOrWhiteSpace(reValue) OrElse reValue = "[]" Then
                ShowApps()
            Else
                Try
                    Dim jssz As New Web.Script.Serialization.JavaScriptSerializer
                    ' Deserialize runs before apps.Clear, so bad JSON leaves the previous list
                    ' intact for the ShowApps in the Catch.
                    Dim APPLIST As List(Of Client_App) = jssz.Deserialize(Of List(Of Client_App))(e.Result)
                    apps.Clear()
                    For Each item In APPLIST
                        apps.Add(item)
                    Next
                    ' The list is displayed before the cache write, so a failed directory or file
                    ' write is logged as a display failure after the cards are already shown.
                    ShowApps()
                    If Directory.Exists(AppFilesPath) = False Then
                        Directory.CreateDirectory(AppFilesPath)
                    End If
                    IO.File.WriteAllText(AppInfoPath, jssz.Serialize(apps))

                Catch ex As Exception
                    WriteLog("展示APP失败" + ex.Message)
                    ShowApps()

                End Try
            End If

        End If

    End Sub

#End Region

#Region "showState"
    ''' <summary>
    ''' Exactly one of the three indicators is left visible. Each change goes through its own
    ''' Dispatcher.Invoke, so these methods can be called from any thread.
    ''' </summary>
    Public Sub ShowConnLoad()
        Me.connLoad.Dispatcher.Invoke(Sub()
                                          connLoad.Visibility = Windows.Visibility.Visible
                                      End Sub)
        Me.connTag.Dispatcher.Invoke(Sub()
                                         connTag.Visibility = Windows.Visibility.Collapsed
                                     End Sub)
        Me.unconnTag.Dispatcher.Invoke(Sub()
                                           unconnTag.Visibility = Windows.Visibility.Collapsed
                                       End Sub)


    End Sub

    Public Sub ShowConn()
        Me.connLoad.Dispatcher.Invoke(Sub()
                                          connLoad.Visibility = Windows.Visibility.Collapsed
                                      End Sub)
        Me.connTag.Dispatcher.Invoke(Sub()
                                         connTag.Visibility = Windows.Visibility.Visible
                                     End Sub)
        Me.unconnTag.Dispatcher.Invoke(Sub()
                                           unconnTag.Visibility = Windows.Visibility.Collapsed
                                       End Sub)

    End Sub
    Public Sub ShowUnConn()
        Me.connLoad.Dispatcher.Invoke(Sub()
                                          connLoad.Visibility = Windows.Visibility.Collapsed
                                      End Sub)
        Me.connTag.Dispatcher.Invoke(Sub()
                                         connTag.Visibility = Windows.Visibility.Collapsed
                                     End Sub)
        Me.unconnTag.Dispatcher.Invoke(Sub()
                                           unconnTag.Visibility = Windows.Visibility.Visible
                                       End Sub)

    End Sub


    ''' <summary>
    ''' Clicking the disconnected tag does nothing unless logged in; otherwise it calls StartConn
    ''' with the user id.
    ''' </summary>
    Private Sub unconnTag_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If accInfo.isLogin = False Then Exit Sub
        PA.StartConn(accInfo.UserID)
    End Sub
#End Region

#End Region

#Region "tenants"
    Private Sub mmns_Web_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ExService.ExecgotoUrl("")
    End Sub

    Private Sub mmns_ZX_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ExService.ExecgotoUrl("/myinfo/seek")
    End Sub

    Private Sub mmns_FK_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ExService.ExecgotoUrl("/About/feedback")
    End Sub

    Private Sub mmns_About_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim aboutFrm As New frmAbout
        aboutFrm.Owner = Me
        aboutFrm.ShowDialog()
    End Sub
    Private Sub imaLogo_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ExService.ExecgotoUrl("")
    End Sub
    ''' <summary>
    ''' The tenant id comes from the button's Tag, and a missing Tag does nothing. The address is
    ''' opened only when the dialog returns True and its reValue is True. A Tag of 42 gives
    ''' "/MyPackage/ToPA?stid=42", with the id appended unencoded.
    ''' </summary>
    Private Sub btnLoginT_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        If sender Is Nothing Then Exit Sub
        Dim btn As Controls.LinkButton = sender
        If btn.Tag Is Nothing Then Exit Sub
        Dim t_stid As String = btn.Tag.ToString()
        Dim frmLogin As New frmTenantLogin
        frmLogin.Owner = Me
        If frmLogin.ShowDialog = True Then
            If frmLogin.reValue = True Then
                ExService.ExecgotoUrl("/MyPackage/ToPA?stid=" + t_stid)
            End If
        End If
    End Sub
    ''' <summary>
    ''' A Nothing MXCO, a Nothing tenant list or an empty one all clear the ListBox; otherwise the
    ''' list instance itself is bound, not a copy.
    ''' </summary>
    Public Sub ShowTenants()
        If MXCO Is Nothing = False AndAlso MXCO.tenants Is Nothing = False AndAlso MXCO.tenants.Count > 0 Then

            lbTenants.ItemsSource = MXCO.tenants
        Else
            lbTenants.ItemsSource = Nothing
        End If
    End Sub
    Private Sub mmns_Set_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim setFrm As New frmSet
        setFrm.Owner = Me
        setFrm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Login succeeds only when both the dialog result and the form's reValue are True; cancelling
    ''' leaves the current state unchanged.
    ''' </summary>
    Private Sub login_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim LoginFrm As New frmLogin
        LoginFrm.Owner = Me
        If LoginFrm.ShowDialog = True Then
            If LoginFrm.reValue = True Then
                SetLoginSuceess()
            End If
        End If
    End Sub

    Private Sub btnOut_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        LogOut()
    End Sub
    ''' <summary>
    ''' ExShowStates(1) runs first, so isLogin is already True before tenants are requested and
    ''' InitConn runs, and the next poll tick does its checks.
    ''' </summary>
    Private Sub SetLoginSuceess()
        ExShowStates(1)
        MXCO.ExecGetTenants()
        MXCO.InitConn()
    End Sub
    ''' <summary>
    ''' The steps run in order inside a single Try. If any step throws, for example because MXCO or
    ''' its tenant list is Nothing, the message is shown and the later steps, including PA.CutConn,
    ''' are skipped.
    ''' </summary>
    Private Sub SetLogOut()

        Try
            ExShowStates(0)
            accInfo.LoginState = AC_LoginState.unLogin
            MXCO.tenants.Clear()
            ShowTenants()
            If PA IsNot Nothing Then
                PA.CutConn()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    Private Sub LogOut()
        SetLogOut()
    End Sub
    ''' <summary>
    ''' 0 shows the login prompt and 1 shows the user panel. Any other value only hides the loading
    ''' overlay. This method is what sets accInfo.isLogin. The photo address is NorreLix_Url followed
    ''' by accInfo.photo.
    ''' </summary>
    Public Sub ExShowStates(state As Integer)
        ' The overlay is hidden first for every value, so a loading overlay left by InitFrm or
        ' showLoginLoad is always removed.
        Controls.MXLoading.HideLoading(lgInfo)
        If state = 0 Then '未登录
            accInfo.isLogin = False
            NoLog.Visibility = Windows.Visibility.Visible '默认显示
            Info.Visibility = Windows.Visibility.Hidden
        ElseIf state = 1 Then '已登录
            accInfo.isLogin = True
            NoLog.Visibility = Windows.Visibility.Hidden '默认隐藏
            Info.Visibility = Windows.Visibility.Visible
            tbUserName.Text = accInfo.UserName
            ' New Uri throws if the combined string is not an absolute URI. In that case the
            ' panels and user name are already switched and the exception goes to the caller.
            imgPhoto.Source = New Media.Imaging.BitmapImage(New Uri(NorreLix_Url + accInfo.photo))
        End If
    End Sub
    ''' <summary>
    ''' Shows the same overlay text as the logining branch of InitFrm; the next ExShowStates call
    ''' removes it.
    ''' </summary>
    Public Sub showLoginLoad()
        Controls.MXLoading.ShowLoading(lgInfo, "正在登录梦想云...")
    End Sub

    Private Sub grPhoto_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ExService.ExecgotoUrl("/MyInfo/avatar")
    End Sub

#End Region

End Class
