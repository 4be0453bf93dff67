''' <summary>
''' Holds the startup, taskbar, close-behaviour and skin preferences and mirrors them to the current
''' user's registry through RegOper. When the key is absent, GetRegInfo writes the constructor
''' defaults first, so later reads find stored values. SetRegInfo also adds or removes the program's
''' entry under the per-user Windows Run key, which keeps autostart in step with isAutoStart.
''' </summary>
Public Class SetInfo
    Private Const regPath As String = "Software\TorraNex\GalriDex\SetInfo"

    Public Property isAutoStart As Boolean '开机自动启动
    Public Property isOnTaskBar As Boolean '仅显示在任务栏
    Public Property isOutWhenClose As Boolean '关闭时，退出
    Public Property UseSkin As String '使用的皮肤
    Public Sub New()
        isAutoStart = True
        isOnTaskBar = True
        isOutWhenClose = False
        UseSkin = "Default"
    End Sub
    Public Shared Function GetRegInfo() As SetInfo
        If Not RegOper.isExistPath(regPath) Then
            Dim sett As New SetInfo
            sett.SetRegInfo()
            Return sett
        End If
        Dim strisAutoStart As String = RegOper.GetRegValue(regPath, "isAutoStart")
        Dim strisOnTaskBar As String = RegOper.GetRegValue(regPath, "isOnTaskBar")
        Dim strisOutWhenClose As String = RegOper.GetRegValue(regPath, "isOutWhenClose")
        Dim strUseSkin As String = RegOper.GetRegValue(regPath, "UseSkin")
        ' A blank skin name falls back to "Default", while a missing Boolean flag reads as "" and
        ' therefore as False.
        If String.IsNullOrWhiteSpace(strUseSkin) Then strUseSkin = "Default"
        Return New SetInfo With {.isAutoStart = strisAutoStart = "True",
                                 .isOnTaskBar = strisOnTaskBar = "True",
                                 .isOutWhenClose = strisOutWhenClose = "True",
                                 .UseSkin = strUseSkin}
    End Function
    Public Sub SetRegInfo()
        RegOper.SetRegValue(regPath, "isAutoStart", Me.isAutoStart)
        If Me.isAutoStart Then
            ' The Run entry puts the running executable's path in quotes so that spaces in it
            ' survive. It also appends an autostart argument for the launched process.
            RegOper.SetRegValue("Software\Microsoft\Windows\CurrentVersion\Run", "GalriDex", """" & System.Diagnostics.Process.GetCurrentProcess().MainModule.FileName & """ autostart") '--开机自动
        Else
            RegOper.DeleteKey("Software\Microsoft\Windows\CurrentVersion\Run", "GalriDex") '--删除开机自动
        End If
        RegOper.SetRegValue(regPath, "isOnTaskBar", Me.isOnTaskBar)
        RegOper.SetRegValue(regPath, "isOutWhenClose", Me.isOutWhenClose)
        RegOper.SetRegValue(regPath, "UseSkin", Me.UseSkin)
    End Sub
End Class
