' Describes one banner entry read from an XML element: a title, an image resource key, a tag and a
' custom-show flag. GetMe is the factory that maps the element's attributes onto these properties.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Xml.Linq
Public Class BannerButtonData
    Public Shared Function GetMe(ByVal xe As XElement) As BannerButtonData
        Dim re As New BannerButtonData
        ' Title, imgKey and tag must be present. If one is missing, Attribute returns Nothing and
        ' reading Value throws.
        re.Title = xe.Attribute("Title").Value
        re.imgKey = xe.Attribute("imgKey").Value
        re.tag = xe.Attribute("tag").Value
        ' Only the exact text "True" sets the flag. A value of "true", "1" or a missing attribute
        ' all give False.
        If Not xe.Attribute("isCustomShow") Is Nothing AndAlso xe.Attribute("isCustomShow").Value = "True" Then
            re.isCustomShow = True
        Else
            re.isCustomShow = False
        End If
        Return re
    End Function


    Private _Title As String
    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property
    Private _isCustomShow As Boolean
    Public Property isCustomShow() As Boolean
        Get
            Return _isCustomShow
        End Get
        Set(ByVal value As Boolean)
            _isCustomShow = value
        End Set
    End Property

    Private _tag As String
    Public Property tag() As String
        Get
            Return _tag
        End Get
        Set(ByVal value As String)
            _tag = value
        End Set
    End Property

    Private _imgKey As String
    Public Property imgKey() As String
        Get
            Return _imgKey
        End Get
        Set(ByVal value As String)
            _imgKey = value
        End Set
    End Property

End Class
