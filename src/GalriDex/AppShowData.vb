' Holds an image, a name and a remark for one displayed item as plain properties; it raises no
' change notifications, so a view bound to it will not pick up later edits.
Imports System.Windows.Media
Public Class AppShowData
    Private _img As ImageSource
    Public Property img() As ImageSource
        Get
            Return _img
        End Get
        Set(ByVal value As ImageSource)
            _img = value
        End Set
    End Property

    Private _AppName As String
    Public Property AppName() As String
        Get
            Return _AppName
        End Get
        Set(ByVal value As String)
            _AppName = value
        End Set
    End Property

    Private _Remark As String
    Public Property Remark() As String
        Get
            Return _Remark
        End Get
        Set(ByVal value As String)
            _Remark = value
        End Set
    End Property
End Class
