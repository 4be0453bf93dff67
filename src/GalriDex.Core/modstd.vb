Imports HardwareMotherboardID.Security

Public Module modstd
    ''' <summary>
    ''' The one shared account object: NorreLixOper and the tests read and replace its fields, and
    ''' it stays Nothing until something assigns it.
    ''' </summary>
    Public accInfo As AccountInfo = Nothing
    Public setInfo As SetInfo = Nothing
    Public NorreLix_Url As String = "http://www.cloudportal.example/"

    Public Logining_NO As Int16 = 1
    ''' <summary>
    ''' 以默认浏览器打开网页
    ''' </summary>
    ''' <param name="url"></param>
    ''' <remarks></remarks>
    Public Sub OpenUrl(url As String)
        Try
            ' Process.Start with a URL opens it through the shell's default handler; any exception
            ' is swallowed, so the caller gets no sign of failure.
            System.Diagnostics.Process.Start(url)
        Catch ex As Exception

        End Try
    End Sub


    Public Function GetMacCode() As String
        Try
            Return FingerPrint.getShortValue_NoMac() '  获取机器码
        Catch ex As Exception
            ' A failing fingerprint call gives an empty code instead of an exception.
            Return ""
        End Try
    End Function
End Module
