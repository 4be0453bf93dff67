Imports System.IO
Imports System.Web.Script.Serialization
Imports System.Windows
Imports GalriDex.Core
Imports GalriDex.ClientService

''' <summary>
''' 程序的公共成员：路径、日志、托盘、登录与云打印的共享对象。
''' </summary>
Public Module modstd
    ''' <summary>
    ''' Trailing separators are trimmed so the paths below can be joined with a single backslash.
    ''' </summary>
    Public ReadOnly AppPath As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c)
    Public ReadOnly SkinThemesPath As String = AppPath & "\SkinThemes"
    Public ReadOnly AppFilesPath As String = AppPath & "\AppFiles"
    Public ReadOnly AppInfoPath As String = AppFilesPath & "\AppInfo.json"

    ''' <summary>
    ''' Process-wide shared objects; PA starts as Nothing and is created by NorreLixOper.InitConn.
    ''' </summary>
    Public TBU As TaskBarUtil
    Public MXCO As NorreLixOper
    Public PA As PrintTask.PrintAccept
    Public isAppLoad As Boolean

    ''' <summary>
    ''' Appends from the UI thread and from the login or service callback threads share one log
    ''' file, so they are serialised.
    ''' </summary>
    Private ReadOnly logLock As New Object

    ''' <summary>
    ''' The settings object stays the one in Core.modstd, which frmSet reads.
    ''' </summary>
    Public Property setInfo As SetInfo
        Get
            Return Core.modstd.setInfo
        End Get
        Set(value As SetInfo)
            Core.modstd.setInfo = value
        End Set
    End Property

    Public Sub WriteLog(text As String)
        ' Any exception while logging (locked file, no write permission) is swallowed, so a
        ' logging failure does not reach the caller.
        Try
            SyncLock logLock
                File.AppendAllText(Path.Combine(AppPath, "GalriDex.log"), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & text & Environment.NewLine)
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' 显示主窗口：首次调用时创建唯一的主窗口。
    ''' </summary>
    Public Sub showMain()
        Dim main As Window = Application.Current.MainWindow
        ' Nothing, or any window that is not a MainWindow, is replaced by a new MainWindow, which
        ' then becomes Application.MainWindow; later calls reuse it.
        If TypeOf main IsNot MainWindow Then
            main = New MainWindow
            Application.Current.MainWindow = main
        End If
        ' Setting WindowState restores a minimised window, which Show alone would leave minimised.
        main.Show()
        main.WindowState = WindowState.Normal
        main.Activate()
    End Sub

    ''' <summary>
    ''' 自动更新检查：服务的应用列表里本程序（GalriDex）的版本比当前新时，提示并打开下载地址。
    ''' </summary>
    Public Sub AutoUpdate(showMsg As Boolean)
        Try
            Dim svc As New ExService
            ' Every failure in here, including a service error rethrown from e.Error, is only
            ' logged, even when showMsg asked for feedback.
            AddHandler svc.GetAppsCompleted, Sub(sender As Object, e As Service.GetAppsCompletedEventArgs)
                                                 Try
                                                     If e.Error IsNot Nothing Then Throw e.Error
                                                     Dim apps = New JavaScriptSerializer().Deserialize(Of List(Of Client_App))(e.Result)
                                                     Dim client As Client_App = apps.FirstOrDefault(Function(a) a.AppCode = "GalriDex")
                                                     If client IsNot Nothing AndAlso New Version(client.Verion) > Reflection.Assembly.GetExecutingAssembly().GetName().Version Then
                                                         If MessageBox.Show("发现梦想云新版本 " & client.Verion & "，是否下载更新？", "梦想云", MessageBoxButton.OKCancel) = MessageBoxResult.OK Then
                                                             ' DownUrl is appended to the portal base URL
                                                             ' unchanged.
                                                             OpenUrl(NorreLix_Url & client.DownUrl)
                                                         End If
                                                     ElseIf showMsg Then
                                                         MessageBox.Show("梦想云已是最新版本")
                                                     End If
                                                 Catch ex As Exception
                                                     WriteLog("自动更新检查失败：" & ex.Message)
                                                 End Try
                                             End Sub
            ' The date is an updated-since cutoff, so an early one like this asks for the whole
            ' app list.
            svc.GetAppsAsync(DateTime.Parse("1900-01-01"))
        Catch ex As Exception
            WriteLog("自动更新检查失败：" & ex.Message)
        End Try
    End Sub
End Module
