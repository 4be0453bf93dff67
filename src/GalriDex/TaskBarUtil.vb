Imports System.Windows
Imports System.Windows.Controls
Imports Forms = System.Windows.Forms

''' <summary>
''' 任务栏托盘图标；程序只运行一个实例。
''' </summary>
Public Class TaskBarUtil
    ''' <summary>
    ''' Set when another instance already owns the mutex, so callers can tell this instance is
    ''' shutting down.
    ''' </summary>
    Public isExit As Boolean
    Private ReadOnly singleInstance As System.Threading.Mutex
    Private ReadOnly trayIcon As Forms.NotifyIcon

    Public Sub New()
        Dim createdNew As Boolean
        ' With initiallyOwned True, createdNew comes back False when another process already made
        ' this name; this instance then shuts down before any tray icon is made.
        singleInstance = New System.Threading.Mutex(True, "GalriDex.SingleInstance", createdNew)
        ' trayIcon stays Nothing on this path, which the Nothing check in RemoveTrayIcon covers.
        If Not createdNew Then
            isExit = True
            Application.Current.Shutdown()
            Exit Sub
        End If
        Dim iconStream = Application.GetResourceStream(New Uri("pack://application:,,,/Resources/images/logo_1.ico")).Stream
        trayIcon = New Forms.NotifyIcon With {.Text = "梦想云", .Icon = New Drawing.Icon(iconStream), .Visible = True}
        AddHandler trayIcon.MouseDoubleClick, Sub() showMain()
        AddHandler trayIcon.MouseClick, Sub(sender As Object, e As Forms.MouseEventArgs)
                                            Dim main As MainWindow = TryCast(Application.Current.MainWindow, MainWindow)
                                            ' Only right-clicks open the menu, and only once a
                                            ' MainWindow exists, because ContextMenu1 is looked up
                                            ' from that window's resources.
                                            If e.Button <> Forms.MouseButtons.Right OrElse main Is Nothing Then Exit Sub
                                            CType(main.FindResource("ContextMenu1"), ContextMenu).IsOpen = True
                                        End Sub
    End Sub

    Public Sub ShowBalloonTip(title As String, text As String, timeout As Integer)
        trayIcon.ShowBalloonTip(timeout, title, text, Forms.ToolTipIcon.Info)
    End Sub

    Public Sub RemoveTrayIcon()
        If trayIcon Is Nothing Then Exit Sub
        trayIcon.Visible = False
        trayIcon.Dispose()
    End Sub
End Class
