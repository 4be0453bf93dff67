' Shows a login dialog that sends the user code and password to ExService.LoginAsync. On a JSON
' reply it copies the account details into the shared Core.modstd.accInfo, stores the password in
' marked form, saves it and closes with a true result. The window's data context is that same
' shared object, so the user code typed in the form is what BeginLogin receives. Service errors
' and non-JSON replies go through SetError, while local exceptions show a message box.
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Web.Script.Serialization
Imports GalriDex.ClientService
Imports BRINOFEN.WPF.Controls

Public Class frmLogin
    ''' <summary>
    ''' Set to True only after a successful login, together with DialogResult, so callers can read
    ''' the outcome after the window closes.
    ''' </summary>
    Public reValue As Boolean = False

    Public Sub New()
        InitializeComponent()
        Me.DataContext = Core.modstd.accInfo
        ' PasswordBox.Password cannot be data-bound in WPF, so the saved password is copied in by
        ' hand.
        tbPWD.Password = Core.modstd.accInfo.PWD
    End Sub

    ''' <summary>
    ''' 开始登陆
    ''' </summary>
    Private Sub btnLog_Click(sender As Object, e As RoutedEventArgs)
        ' The user code comes from the shared account info, which tbUserCode is bound to.
        BeginLogin(Core.modstd.accInfo.UserCode, tbPWD.Password)
    End Sub

    ''' <summary>
    ''' Returns as soon as the call starts; the outcome arrives later in the LoginCompleted handler,
    ''' and the loading overlay stays up until that handler hides it or closes the window.
    ''' </summary>
    Public Sub BeginLogin(ByVal UserCode As String, ByVal PWD As String)
        Try
            ' An empty or whitespace password never reaches the service.
            If String.IsNullOrWhiteSpace(PWD) Then
                SetError("请输入您的梦想云登录密码！")
                Exit Sub
            End If
            modstd.WriteLog("开始执行登录")
            MXLoading.ShowLoading(Layout, "正在登陆")
            Dim t As New ExService
            ' A new ExService is created on each call, so each client has only this one handler
            ' attached.
            AddHandler t.LoginCompleted, Sub(sender, e)
                                             If e.Error IsNot Nothing Then
                                                 modstd.WriteLog("执行登录失败" & e.Error.Message)
                                                 SetError(e.Error.Message)
                                                 Exit Sub
                                             End If
                                             modstd.WriteLog("获取登录成功" & e.Result)
                                             Try
                                                 ' A reply that is not a JSON object is taken as the
                                                 ' message to show, unchanged.
                                                 If Not e.Result.StartsWith("{") Then
                                                     SetError(e.Result)
                                                     Exit Sub
                                                 End If
                                                 modstd.WriteLog("正在执行登录信息序列化")
                                                 Dim AInfo As Core.AccountInfo = New JavaScriptSerializer().Deserialize(Of Core.AccountInfo)(e.Result)
                                                 modstd.WriteLog("登录信息序列化成功")
                                                 modstd.WriteLog("正在处理登录密码")
                                                 ' A password already wrapped in the "^*" and "#!"
                                                 ' markers, such as the saved one loaded in New, is
                                                 ' stored as is so it is not wrapped twice; a typed
                                                 ' "abc" becomes "^*" plus the encrypt output plus
                                                 ' "#!".
                                                 If PWD.StartsWith("^*") AndAlso PWD.EndsWith("#!") Then
                                                     Core.modstd.accInfo.PWD = PWD
                                                 Else
                                                     Core.modstd.accInfo.PWD = "^*" & Core.JMOper.encrypt(PWD, "YOUR-ENCRYPTION-KEY") & "#!"
                                                 End If
                                                 modstd.WriteLog("登录密码处理成功")
                                                 ' Only these four fields come from the reply;
                                                 ' UserCode and PWD keep their local values.
                                                 Core.modstd.accInfo.UserID = AInfo.UserID
                                                 Core.modstd.accInfo.photo = AInfo.photo
                                                 Core.modstd.accInfo.UserName = AInfo.UserName
                                                 Core.modstd.accInfo.LoginTime = AInfo.LoginTime
                                                 modstd.WriteLog("正在保存登录信息")
                                                 Core.modstd.accInfo.SetRegInfo()
                                                 modstd.WriteLog("登录信息保存成功")
                                                 reValue = True
                                                 Me.DialogResult = True
                                                 Me.Close()
                                             Catch ex As Exception
                                                 modstd.WriteLog("获取登录失败" & ex.Message)
                                                 MXLoading.HideLoading(Layout)
                                                 MessageBox.Show(ex.Message)
                                             End Try
                                         End Sub
            t.LoginAsync(UserCode, PWD)
        Catch ex As Exception
            modstd.WriteLog("执行登录失败" & ex.Message)
            MXLoading.HideLoading(Layout)
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Moving focus to tbPWD triggers its GotFocus handler, which selects the text so the next
    ''' typing replaces it.
    ''' </summary>
    Private Sub SetError(ByVal info As String)
        MXLoading.HideLoading(Layout)
        errorInfo.Text = info
        [error].Visibility = Windows.Visibility.Visible
        tbPWD.Focus()
    End Sub
    Private Sub HideError()
        [error].Visibility = Windows.Visibility.Collapsed
    End Sub
    Private Sub frmLogin_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    End Sub
    '取消保留密码后，自动登陆不选中
    Private Sub isRember_Click(sender As Object, e As RoutedEventArgs)
        ' This only clears auto-login; checking remember again does not restore it.
        If isAutoLogin.IsChecked = True AndAlso isRember.IsChecked = False Then
            isAutoLogin.IsChecked = False
        End If
    End Sub
    Private Sub tbPWD_GotFocus(sender As Object, e As RoutedEventArgs) Handles tbPWD.GotFocus
        tbPWD.SelectAll()
    End Sub

    ''' <summary>
    ''' Any key hides the error panel, and Enter starts the same login as the button.
    ''' </summary>
    Private Sub tbPWD_KeyDown(sender As Object, e As Input.KeyEventArgs)
        HideError()
        If e.Key = Input.Key.Enter Then
            BeginLogin(Core.modstd.accInfo.UserCode, tbPWD.Password)
        End If
    End Sub
     

    Private Sub tbPWD_GotKeyboardFocus(sender As Object, e As Input.KeyboardFocusChangedEventArgs)
        tbPWD.SelectAll()
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As RoutedEventArgs)
        HideError()
    End Sub
End Class
