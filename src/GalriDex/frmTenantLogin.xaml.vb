' Shows a password-only login dialog that sends the shared account's user code and the typed
' password to ExService and closes with a true result when the reply is a JSON object. Unlike a
' full login, it neither parses the reply nor changes or saves the shared account info. Errors
' appear in the inline panel through SetError, and exceptions while starting the call show a
' message box.
Imports System.Windows
Imports GalriDex.ClientService
Imports BRINOFEN.WPF.Controls

Public Class frmTenantLogin
    Public reValue As Boolean = False
    ''' <summary>
    ''' 开始登陆
    ''' </summary>
    Private Sub btnLog_Click(sender As Object, e As RoutedEventArgs)
        BeginLogin(Core.modstd.accInfo.UserCode, tbPWD.Password)
    End Sub

    ''' <summary>
    ''' Returns once the call is started; the loading overlay stays up until the LoginCompleted
    ''' handler reports an error or closes the window.
    ''' </summary>
    Public Sub BeginLogin(ByVal UserCode As String, ByVal PWD As String)
        Try
            If String.IsNullOrWhiteSpace(PWD) Then
                SetError("请输入您的梦想云登录密码！")
                Exit Sub
            End If
            MXLoading.ShowLoading(Layout, "正在登陆")
            Dim t As New ExService
            AddHandler t.LoginCompleted, Sub(sender, e)
                                             If e.Error IsNot Nothing Then
                                                 SetError(e.Error.Message)
                                                 Exit Sub
                                             End If
                                             ' A non-JSON reply is shown as the error text; any
                                             ' JSON object counts as success without reading its
                                             ' content.
                                             If Not e.Result.StartsWith("{") Then
                                                 SetError(e.Result)
                                                 Exit Sub
                                             End If

                                             ' reValue mirrors DialogResult for callers that read
                                             ' it after closing.
                                             reValue = True
                                             Me.DialogResult = True
                                             Me.Close()
                                         End Sub
            t.LoginAsync(UserCode, PWD)
        Catch ex As Exception
            MXLoading.HideLoading(Layout)
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    Private Sub SetError(ByVal info As String)
        MXLoading.HideLoading(Layout)
        errorInfo.Text = info
        [error].Visibility = Windows.Visibility.Visible
        tbPWD.Focus()
    End Sub
    Private Sub HideError()
        [error].Visibility = Windows.Visibility.Collapsed
    End Sub
    Private Sub frmTenantLogin_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Focusing on load lets the user type the password at once, and the GotFocus handler
        ' selects any existing text.
        tbPWD.Focus()
    End Sub

    Private Sub tbPWD_GotFocus(sender As Object, e As RoutedEventArgs) Handles tbPWD.GotFocus
        tbPWD.SelectAll()
    End Sub

    ''' <summary>
    ''' Any key clears the error panel, and Enter submits.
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
