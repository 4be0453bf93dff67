''' <summary>
''' 解压安装包。
''' </summary>
Public Class ZipOper
    ''' <summary>
    ''' Extracts the whole zip into targetFolder, creating it.
    ''' </summary>
    Public Shared Sub UnZipFile(zipFile As String, targetFolder As String)
        System.IO.Compression.ZipFile.ExtractToDirectory(zipFile, targetFolder)
    End Sub
End Class
