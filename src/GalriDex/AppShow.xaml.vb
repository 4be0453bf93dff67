Imports System
Imports System.IO

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports BRINOFEN.WPF.Controls
Imports GalriDex.Core
Imports System.Net

Public Class AppShow

    Public Property App As Client_App

    ''' <summary>
    ''' Shows the bdMB overlay only for apps that are not installed, and binds the name, remark and
    ''' image, whose URL is NorreLix_Url plus imgUrl. The add and remove tasks call it again
    ''' afterwards to refresh the card.
    ''' </summary>
    Public Sub Init(pAPP As Client_App)
        App = pAPP
        If App.isInstall Then
            bdMB.Visibility = Windows.Visibility.Collapsed
        Else
            bdMB.Visibility = Windows.Visibility.Visible
        End If
        Me.DataContext = New AppShowData With {.AppName = App.APPName, .Remark = App.Remark, .img = New System.Windows.Media.Imaging.BitmapImage(New Uri(NorreLix_Url & App.imgUrl))}

    End Sub


    ''' <summary>
    ''' Picks one of three hover states: MouseOver3 for apps that need no setup, MouseOver2 for
    ''' installed apps, and MouseOver1 otherwise.
    ''' </summary>
    Private Sub UserControl_MouseEnter(sender As Object, e As MouseEventArgs)
        If Not App.needSetUp Then
            VisualStateManager.GoToState(Me, "MouseOver3", True)
            Return
        End If

        If App.isInstall Then
            VisualStateManager.GoToState(Me, "MouseOver2", True)
        Else
            VisualStateManager.GoToState(Me, "MouseOver1", True)
        End If

    End Sub

    Private Sub UserControl_MouseLeave(sender As Object, e As MouseEventArgs)
        VisualStateManager.GoToState(Me, "Normal", True)
    End Sub


    Private Sub btnAdd_Click(sender As Object, e As RoutedEventArgs)
        If MessageBox.Show("您确定要添加 " & App.APPName & " 吗?", "提示", MessageBoxButton.OKCancel) = Windows.MessageBoxResult.Cancel Then Exit Sub
        bdPro.Visibility = Windows.Visibility.Visible
        StartAddApp()
    End Sub

    ''' <summary>
    ''' The progress bar and text are reset before the task starts, so a repeated add does not show
    ''' the old progress.
    ''' </summary>
    Private Sub StartAddApp()
        bdPro_Width.Width = 0
        bdPro_Width_info.Text = 0
        Dim tTask As New Task(AddressOf AddApp)
        tTask.Start()

    End Sub


    ''' <summary>
    ''' Runs on a task thread, so every UI change goes through Dispatcher.Invoke. The steps are:
    ''' download, hide progress, unzip into a new GUID folder, delete the zip, install, delete the
    ''' folder, hide the loading view, then recheck and redraw.
    ''' </summary>
    Private Sub AddApp()
        Try
            Dim InstallFile As String = DownLoadFile()
            bdPro.Dispatcher.Invoke(Sub()
                                        bdPro.Visibility = Windows.Visibility.Collapsed
                                    End Sub)

            ' An empty path means the download failed, and DownLoadFile has already shown its
            ' message.
            If String.IsNullOrWhiteSpace(InstallFile) Or File.Exists(InstallFile) = False Then
                Exit Sub
            End If
            Layout.Dispatcher.Invoke(Sub()
                                        MXLoading.ShowLoading(Layout, "正在安装")
                                     End Sub)


            Dim unzipPath As String = modstd.AppPath & "/TempFiles/" & Guid.NewGuid.ToString
            ZipOper.UnZipFile(InstallFile, unzipPath)
            Try
                ' Deletion failures are ignored, so cleanup problems never stop the install.
                IO.File.Delete(InstallFile)
            Catch ex As Exception

            End Try

            AppOper.InstallApp(App, unzipPath)
            Try
                IO.Directory.Delete(unzipPath, True)
            Catch ex As Exception

            End Try

            Layout.Dispatcher.Invoke(Sub()
                                        MXLoading.HideLoading(Layout)

                                     End Sub)
            ' The install state is read again through AppOper.isInstall rather than assumed, so a
            ' silent install that did not register leaves the card uninstalled.
            App.isInstall = AppOper.isInstall(App)
            Me.Dispatcher.Invoke(Sub()
                                     Init(App)
                                 End Sub)



        Catch ex As Exception
            Layout.Dispatcher.Invoke(Sub()
                                        MXLoading.HideLoading(Layout)
                                     End Sub)
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub DownLoadFileTask()
        Dim tTask As New Task(AddressOf DownLoadFile)
        tTask.Start()
    End Sub


    ''' <summary>
    ''' Streams the response into TempFiles under a new GUID .zip name, creating the folder if
    ''' needed. Returns that path, or "" after a message box on any failure.
    ''' </summary>
    Private Function DownLoadFile() As String
        Dim tStream As Stream = Nothing, outStream As Stream = Nothing
        Try
            Dim tWebRequest As WebRequest = WebRequest.Create(Core.modstd.NorreLix_Url & App.DownUrl)

            Dim tWebResponse As WebResponse = tWebRequest.GetResponse()
            Dim FileLength As Long = tWebResponse.ContentLength
            If Not Directory.Exists(modstd.AppPath & "/TempFiles") Then Directory.CreateDirectory(modstd.AppPath & "/TempFiles")
            Dim FileName As String = modstd.AppPath & "/TempFiles/" & Guid.NewGuid.ToString() & ".zip"
            tStream = tWebResponse.GetResponseStream()
            outStream = New FileStream(FileName, FileMode.Create)
            ' In VB, content(1024) holds 1025 bytes.
            Dim content(1024) As Byte
            Dim size As Integer = tStream.Read(content, 0, content.Length)
            Dim progress As Double = 0
            While size > 0
                outStream.Write(content, 0, size)
                ' Progress sums each chunk's share of ContentLength. For example, a 2050-byte file
                ' read in two 1025-byte chunks gives 0.5, then 1.0. When the length is unknown (0
                ' or less), progress stays 0.
                If FileLength > 0 Then progress += size / FileLength
                ShowProgress(progress)
                size = tStream.Read(content, 0, content.Length)
            End While
            tStream.Close()
            outStream.Close()
            Return FileName
        Catch ex As Exception
            If outStream IsNot Nothing Then outStream.Close()
            If tStream IsNot Nothing Then tStream.Close()
            MessageBox.Show("下载安装包失败，请检查您的网络！")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The text shows a percentage with two decimals, for example 0.4567 shows as "45.67". The bar
    ''' width is progress times the control width, capped at the full width.
    ''' </summary>
    Private Sub ShowProgress(progress As Double)
        bdPro_Width_info.Dispatcher.Invoke(Sub()
                                               bdPro_Width_info.Text = Math.Round(progress * 100, 2).ToString("#,##0.00")
                                           End Sub)
        bdPro_Width.Dispatcher.Invoke(Sub()
                                          Dim tWidth As Double = Me.ActualWidth * progress
                                          If tWidth > Me.ActualWidth Then
                                              tWidth = Me.ActualWidth
                                          End If
                                          bdPro_Width.Width = tWidth
                                      End Sub)

    End Sub


    Private Sub btnRemove_Click(sender As Object, e As RoutedEventArgs)
        If MessageBox.Show("您确定要移除 " & App.APPName & " 吗?", "提示", MessageBoxButton.OKCancel) = MessageBoxResult.OK Then
            StartRemoveApp()
        End If

    End Sub


    Private Sub StartRemoveApp()
        Dim tTask As New Task(AddressOf RemoveApp)
        tTask.Start()
    End Sub

    Private Sub RemoveApp()
        Layout.Dispatcher.Invoke(Sub()
                                     MXLoading.ShowLoading(Layout, "正在移除")
                                 End Sub)
        ' The uninstall waits for msiexec, so the recheck that follows sees its result.
        AppOper.UnInstallApp(App)
        App.isInstall = AppOper.isInstall(App)
        Me.Dispatcher.Invoke(Sub()
                                 Init(App)
                             End Sub)
        Layout.Dispatcher.Invoke(Sub()
                                     MXLoading.HideLoading(Layout)
                                 End Sub)

    End Sub


    ''' <summary>
    ''' A click launches the app only when it is marked installed.
    ''' </summary>
    Private Sub UserControl_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        If App.isInstall Then
            AppOper.ExecApp(App)
        End If
    End Sub
End Class
