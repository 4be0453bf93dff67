' Lays out BannerButtons in a horizontal row and merges each button's click into one Click event
' that carries the button and its order number. Callers add buttons through AddButton, then call
' SetCheck with an order number to mark one button as selected.
Option Explicit On
Option Strict On
Option Infer Off
Imports System.Windows
Imports System.Windows.Controls
Imports System.Runtime.InteropServices
Imports System.Windows.Automation
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Public Class Banner
    Inherits StackPanel
    Public Event Click(ByVal ban As Banner, ByVal btn As BannerButton, ByVal iOrder As Integer, ByVal e As System.Windows.Input.MouseButtonEventArgs)
    Public Sub New()
        Orientation = Orientation.Horizontal
    End Sub
    ''' <summary>
    ''' Every child is cast to BannerButton, so the panel may only hold buttons added by AddButton.
    ''' An index that matches no iOrder unchecks all of them, and duplicate iOrder values are all
    ''' checked.
    ''' </summary>
    Public Sub SetCheck(ByVal index As Integer)
        For Each btn As BannerButton In Me.Children
            If btn.iOrder = index Then
                btn.IsCheck = True
            Else
                btn.IsCheck = False
            End If
        Next
    End Sub
    Public Sub AddButton(ByVal iOrder As Integer, ByVal data As BannerButtonData)
        Dim btn As New BannerButton
        btn.Init(data)
        btn.Margin = New Thickness(5, 0, 5, 0)
        btn.iOrder = iOrder
        AddHandler btn.Click, AddressOf btn_Click
        Children.Add(btn)
    End Sub

    ''' <summary>
    ''' Adds this Banner and the button's iOrder to the raw mouse event, so handlers need not cast
    ''' or look up the sender.
    ''' </summary>
    Private Sub btn_Click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim btn As BannerButton = CType(sender, BannerButton)
        RaiseEvent Click(Me, btn, btn.iOrder, e)
    End Sub
End Class
