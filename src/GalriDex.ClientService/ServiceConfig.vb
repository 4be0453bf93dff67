Imports GalriDex.Core

Public Class ServiceConfig
    Public Property url As String
End Class
Public Module modstd
    ''' <summary>
    ''' Built once from NorreLix_Url; every new ExService uses it as its address.
    ''' </summary>
    Public serviceConfig As New ServiceConfig With {
     .url = NorreLix_Url & "/Service/GalriDexService.svc"
    }
End Module
