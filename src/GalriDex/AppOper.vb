Imports System.IO
Imports GalriDex.Core
Imports System.Diagnostics

Public Class AppOper
    ''' <summary>
    ''' NorreLix_WebC always counts as installed. A code starting with "GalriDex" counts only when
    ''' its Software\TorraNex key exists, InstallTag equals the AppCode, and TargetDir names an
    ''' existing file. Every other code is false.
    ''' </summary>
    Public Shared Function isInstall(app As Client_App) As Boolean
        Dim InstallTag, TargetDir As String
        Select Case app.AppCode
            Case "NorreLix_WebC"
                Return True
        End Select
        If app.AppCode.StartsWith("GalriDex") Then

            If RegOper.isExistPath("Software\TorraNex\" & app.AppCode) Then
                InstallTag = RegOper.GetRegValue("Software\TorraNex\" & app.AppCode, "InstallTag")
                TargetDir = RegOper.GetRegValue("Software\TorraNex\" & app.AppCode, "TargetDir")
                If InstallTag = app.AppCode AndAlso Not String.IsNullOrWhiteSpace(TargetDir) AndAlso File.Exists(TargetDir) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        End If

        Return False
    End Function

    Public Shared Sub InstallApp(app As Client_App, installFile As String)


        If app.AppCode.StartsWith("GalriDex") Then
            ' Runs a silent msiexec install of setup.msi from the unpacked folder into
            ' ClientApps\AppCode under the app path. Slashes are flipped only in the folder
            ' argument; for example, "C:/a/TempFiles/x" becomes "C:\a\TempFiles\x\setup.msi".
            Dim prs As Process = Process.Start(Environment.SystemDirectory & "\msiexec.exe", String.Format("/i ""{0}"" /qn installdir=""{1}""", installFile.Replace("/", "\") & "\setup.msi", modstd.AppPath & "\ClientApps\" & app.AppCode))

            ' Waiting for msiexec lets the caller's following isInstall check see the finished
            ' install.
            prs.WaitForExit()
        End If
    End Sub

    Public Shared Sub UnInstallApp(app As Client_App)
        If app.AppCode.StartsWith("GalriDex") Then
            ' Silently uninstalls by product code, written as the upper-cased APPID inside braces.
            Dim prs As Process = Process.Start(Environment.SystemDirectory & "\msiexec.exe", "/x {" & app.APPID.ToString.ToUpper & "} /qn")
            prs.WaitForExit()
        End If

    End Sub


    Public Shared Sub ExecApp(app As Client_App)

        Try
            Select Case app.AppCode
                Case "NorreLix_WebC"
                    ' The web app is opened as a page through ExService instead of starting a
                    ' process.
                    ClientService.ExService.ExecgotoUrl("/MyPackage/Index")
                    Exit Sub
            End Select
            If app.AppCode.StartsWith("GalriDex") Then

                If RegOper.isExistPath("Software\TorraNex\" & app.AppCode) Then
                    Dim Target As String = RegOper.GetRegValue("Software\TorraNex\" & app.AppCode, "TargetDir")
                    ' Starts the same TargetDir value that isInstall requires to be an existing
                    ' file.
                    Process.Start(Target)
                Else
                    System.Windows.MessageBox.Show(app.APPName & "运行出错，找不到安装信息")
                End If

            Else
                System.Windows.MessageBox.Show("尚不支持 " & app.APPName & "的运行")
            End If
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
