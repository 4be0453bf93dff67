Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Windows
Imports GalriDex.Core
Imports GalriDex.Core.modstd
Imports GalriDex.ClientService
Imports PrintTask
Imports System.Windows.Threading

Partial Public Class Application
    Inherits System.Windows.Application

    ' Startup、Exit、DispatcherUnhandledException 和所窗口共享资源事件
    ' 可以在此文件中进行处理。
    Protected Overrides Sub OnStartup(e As StartupEventArgs)
        ' Startup runs in a fixed order: the service URL and both exception hooks come first, so
        ' later steps can use them. Any exception in the sequence is logged and shown in a message
        ' box instead of ending startup, and the isAppLoad assignment at the end is then skipped.
        Try
            NorreLix_Url = Configuration.ConfigurationManager.AppSettings("NorreLix_Url")
            AddHandler Me.DispatcherUnhandledException, AddressOf Current_DispatcherUnhandledException
            AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf CurrentDomain_UnhandledException

            WriteLog("开始初始化梦想云")
            MyBase.OnStartup(e)
            WriteLog("开始设置任务栏")
            TBU = New TaskBarUtil()
            ' When the taskbar helper reports isExit, startup returns here, so the update,
            ' certificate, registry, skin and login steps are all skipped.
            If TBU.isExit Then Exit Sub
            WriteLog("开始执行自动更新检查")

            AutoUpdate(False)

            WriteLog("开始执行证书检查(No)")
            X509Import()
            WriteLog("从注册表获取登录信息")
            ' The registry settings must be loaded before ApplySkin, which reads setInfo.UseSkin.
            accInfo = AccountInfo.GetRegInfo
            WriteLog("从注册表获取配置信息")
            setInfo = SetInfo.GetRegInfo
            WriteLog("成功获取注册表信息")
            WriteLog("开始配置皮肤")
            ApplySkin()
            ' With exactly one argument equal to "autostart", the main window is not drawn here,
            ' but the login below still starts.
            If e.Args.Length = 1 AndAlso e.Args(0) = "autostart" Then

            Else
                WriteLog("开始绘制主窗口")
                showMain()
            End If


            MXCO = New NorreLixOper()
            WriteLog("开始执行登录")


            ' CheckLogin runs on its own thread, so startup finishes without waiting for the
            ' login.
            Dim thbLogin As New System.Threading.Thread(AddressOf MXCO.CheckLogin)
            thbLogin.Start()


            WriteLog("初始化完成，进入系统")
            PrintTask.PrintAccept.APPPath = System.AppDomain.CurrentDomain.BaseDirectory
            isAppLoad = True
        Catch ex As Exception
            WriteLog("初始化发生错误：" & ex.Message)
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub X509Import()
        Try


            ' Opening the LocalMachine personal store for writing needs rights to change it.
            ' Failures anywhere here fall into the catch and are only logged.
            Dim store As New X509Store(StoreName.My, StoreLocation.LocalMachine)
            store.Open(OpenFlags.ReadWrite)
            Dim NorreLix_Service As X509Certificate2Collection = store.Certificates.Find(X509FindType.FindBySubjectName, "GalriDexService", False)
            ' The certificate is reinstalled when no match is found or when the first match has
            ' expired. Only the first match's NotAfter is checked.
            If NorreLix_Service.Count = 0 OrElse NorreLix_Service(0).NotAfter < DateTime.Now Then
                Dim sslFile As String = modstd.AppPath & "\X509\GalriDexService.pfx"
                If Not File.Exists(sslFile) Then
                    WriteLog("证书路径不存在")
                    System.Windows.Forms.MessageBox.Show("系统检测到您尚未安装梦想云客户端服务证书，且该证书在您的安装目录中已不存在，请联系软件供应商！")
                Else
                    ' MachineKeySet with PersistKeySet keeps the private key in the machine key
                    ' store after this object is gone, so the stored certificate keeps its key.
                    Dim cert As New X509Certificate2(sslFile, "<certificate-password>", X509KeyStorageFlags.MachineKeySet Or X509KeyStorageFlags.PersistKeySet)
                    WriteLog("开始安装证书")
                    ' Remove then Add replaces any stored copy of this same certificate with the
                    ' freshly loaded one.
                    store.Remove(cert)
                    store.Add(cert)
                End If
            End If
            ' This is logged even when the pfx file was missing, because that branch only warns.
            WriteLog("证书安装成功")
            store.Close()
        Catch ex As Exception
            WriteLog("证书安装失败:" & ex.Message)
        End Try
    End Sub

    Protected Overrides Sub OnExit(e As System.Windows.ExitEventArgs)
        Try
            ' Errors from removing the tray icon or from PA.CutConn are swallowed, so
            ' MyBase.OnExit still runs.
            TBU.RemoveTrayIcon()
            If Not PA Is Nothing Then
                PA.CutConn()
            End If
        Catch ex As Exception

        End Try
        MyBase.OnExit(e)
    End Sub

    Public Sub Current_DispatcherUnhandledException(sender As Object, e As DispatcherUnhandledExceptionEventArgs)
        System.Windows.Forms.MessageBox.Show(e.Exception.Message)
        ' Setting Handled keeps the dispatcher exception from ending the application; the user
        ' only sees its message.
        e.Handled = True
    End Sub
    Public Sub CurrentDomain_UnhandledException(sender As Object, e As UnhandledExceptionEventArgs)
        ' A domain-level exception cannot be marked handled, so this only shows a generic notice.
        System.Windows.Forms.MessageBox.Show("发生未经处理异常，请联系软件供应商")
    End Sub
    ''' <summary>
    ''' Returns "" on success or an error text. A missing non-Default skin is switched to "Default",
    ''' saved, and applied by one recursive call. A missing Default skin returns at once, which ends
    ''' the recursion. Example: UseSkin "Blue" with no Blue\Style.xaml saves "Default", loads
    ''' Default\Style.xaml, and still returns the not-found message.
    ''' </summary>
    Public Function ApplySkin() As String
        Try
            Dim stylePath As String = modstd.SkinThemesPath & "\" & setInfo.UseSkin & "\Style.xaml"
            If Not File.Exists(stylePath) Then
                If setInfo.UseSkin = "Default" Then Return "找不到您所选择的皮肤"
                setInfo.UseSkin = "Default"
                setInfo.SetRegInfo()
                ApplySkin()
                Return "找不到您所选择的皮肤"
            End If
            Dim xaml As String = File.ReadAllText(stylePath)
            Dim rd As ResourceDictionary = CType(System.Windows.Markup.XamlReader.Parse(xaml), ResourceDictionary)
            Dim mergeddictions = Resources.MergedDictionaries
            ' Clearing the merged dictionaries first keeps only the new skin merged, so switching
            ' skins replaces resources instead of stacking them.
            If mergeddictions.Count > 0 Then
                mergeddictions.Clear()
            End If
            mergeddictions.Add(rd)
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Shadows the base Info and builds a new AssemblyInfo from the executing assembly on each
    ''' read.
    ''' </summary>
    Friend Shadows ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Get
            Return New Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property
End Class
