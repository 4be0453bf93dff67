' Extends the service client so each instance targets the address in modstd.serviceConfig, and
' turns a target path into a page opened with OpenUrl. ExecgotoUrl sends the logged-in user's
' code, password and path through gotoUrlAsync. Its completion handler opens NorreLix_Url followed
' by a reply that starts with /UseCookie; after an error or any other reply it opens NorreLix_Url
' alone.
Imports System.ServiceModel
Imports GalriDex.ClientService.Service
Imports System.ServiceModel.Channels
Imports GalriDex.Core

Public Class ExService
    Inherits ClientServiceClient


    Sub New()
        MyBase.New()

        ' Overrides the address the base constructor read from configuration; a url that is not
        ' absolute throws here.
        Endpoint.Address = New EndpointAddress(New Uri(modstd.serviceConfig.url, UriKind.Absolute))

    End Sub

    Public Shared Sub ExecgotoUrl(url As String)
        Try

            Dim swc As New ExService
            ' Logged out means no service call; a blank url then opens NorreLix_Url itself.
            If accInfo.isLogin = False Then
                OpenUrl(NorreLix_Url & url)
                Exit Sub
            End If
            ' Attached before the call starts. The sub returns before the reply arrives, so the
            ' handler ends swc itself: it aborts after an error and closes otherwise.
            AddHandler swc.gotoUrlCompleted, Sub(sender As Object, e As gotoUrlCompletedEventArgs)
                                                 If e.Error IsNot Nothing Then
                                                     OpenUrl(NorreLix_Url)
                                                     swc.Abort()
                                                     Exit Sub
                                                 End If
                                                 Dim s = e.Result
                                                 If s.StartsWith("/UseCookie") = False Then
                                                     OpenUrl(NorreLix_Url)
                                                     swc.Close()
                                                     Exit Sub
                                                 End If
                                                 OpenUrl(NorreLix_Url & s)
                                                 swc.Close()
                                             End Sub
            If String.IsNullOrWhiteSpace(url) Then url = NorreLix_Url
            swc.gotoUrlAsync(accInfo.UserCode, accInfo.PWD, url)
        Catch ex As Exception
            ' Only failures while setting up or starting the call reach this handler.
            OpenUrl(NorreLix_Url)
        End Try
    End Sub
End Class
