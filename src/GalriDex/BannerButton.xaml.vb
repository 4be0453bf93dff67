' Acts as one clickable banner entry whose look is driven by the visual states Normal, MouseOver
' and Check. Init stores the data as DataContext and ties the image to a resource key, and each
' new ImgSource value is then copied into the img element. IsCheck switches between Check and
' Normal, and the hover handlers leave a checked button alone. A left-button press raises Click,
' which Banner relays with the button's order.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Partial Public Class BannerButton
    Inherits System.Windows.Controls.UserControl

    Event Click(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)

    Public Shared ImgSourceProperty As DependencyProperty = DependencyProperty.Register("ImgSource", GetType(ImageSource), GetType(BannerButton), New PropertyMetadata(AddressOf ImgSourceChanged))
    Public Property ImgSource() As ImageSource
        Get
            Return DirectCast(GetValue(ImgSourceProperty), ImageSource)
        End Get
        Set(ByVal value As ImageSource)
            SetValue(ImgSourceProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Runs on every ImgSource change, including changes from a resource reference, and keeps
    ''' img.Source in step with the property.
    ''' </summary>
    Private Shared Sub ImgSourceChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim btn As BannerButton = DirectCast(sender, BannerButton)
        btn.img.Source = CType(e.NewValue, ImageSource)
    End Sub

    Private _IsCheck As Boolean
    Public Property IsCheck() As Boolean
        Get
            Return _IsCheck
        End Get
        Set(ByVal value As Boolean)
            _IsCheck = value
            If value Then
                VisualStateManager.GoToState(Me, "Check", True)
            Else
                VisualStateManager.GoToState(Me, "Normal", True)
            End If
        End Set
    End Property
    Private _iOrder As Integer
    Public Property iOrder() As Integer
        Get
            Return _iOrder
        End Get
        Set(ByVal value As Integer)
            _iOrder = value
        End Set
    End Property
    Private _Data As BannerButtonData
    Public Property Data() As BannerButtonData
        Get
            Return _Data
        End Get
        Set(ByVal value As BannerButtonData)
            _Data = value
        End Set
    End Property

    Public Sub Init(ByVal pData As BannerButtonData)
        Data = pData
        DataContext = Data
        ' SetResourceReference keeps ImgSource linked to the resource named by imgKey rather than
        ' copying it once. If that resource is replaced, the image updates through
        ' ImgSourceChanged.
        SetResourceReference(ImgSourceProperty, pData.imgKey)
    End Sub
    Private Sub Layout_MouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        ' Returning early while checked keeps MouseOver or Normal from overwriting the Check
        ' state.
        If IsCheck Then
            Return
        End If

        VisualStateManager.GoToState(Me, "MouseOver", True)
    End Sub

    Private Sub Layout_MouseLeave(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        If IsCheck Then
            Return
        End If
        VisualStateManager.GoToState(Me, "Normal", True)
    End Sub

    Private Sub Layout_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' Click fires when the button is pressed, not when it is released.
        RaiseEvent Click(Me, e)
    End Sub


End Class
