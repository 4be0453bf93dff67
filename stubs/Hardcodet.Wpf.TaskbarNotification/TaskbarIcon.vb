' Stand-in for Hardcodet.Wpf.TaskbarNotification (package Hardcodet.NotifyIcon.Wpf, not served
' here). A plain element holding the values MainWindow.xaml gives it; the program's tray icon
' itself is put up by its own TaskBarUtil, so only one icon shows.

Public Class TaskbarIcon
    Inherits FrameworkElement

    Public Property ToolTipText As String
    Public Property Icon As ImageSource
End Class
