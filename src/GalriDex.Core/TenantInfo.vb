''' <summary>
''' Plain data holder for a tenant's code, numeric ID, name and unit name, with no logic.
''' </summary>
Public Class TenantInfo
    Public Property TenantCode As String
    Public Property TenantID As Long
    Public Property TenantName As String
    Public Property UnitName As String
End Class
