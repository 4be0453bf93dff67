''' <summary>
''' Plain data holder for one application entry, with its identity, name and remark, image and
''' download URLs, version, ordering and grouping, banner and install flags, and publish and update
''' times. It carries no logic of its own.
''' </summary>
Public Class Client_App
    Public Property APPID As Guid
    Public Property AppCode As String
    Public Property APPName As String
    Public Property Remark As String
    Public Property PubTime As DateTime
    Public Property iOrder As Integer
    Public Property GroupName As String
    Public Property imgUrl As String
    Public Property Url As String
    Public Property Verion As String
    Public Property DownUrl As String
    Public Property needSetUp As Boolean '是否需要安装
    Public Property bigImgUrl As String
    Public Property isBanner As Boolean  '是否是Banner 
    Public Property UpdateTime As DateTime '更新日期
    Public Property State As Byte '状态
    Public Property isInstall As Boolean '是否已安装
End Class
