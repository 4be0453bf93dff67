' Stand-in for the maker's WPF control library BRINOFEN.WPF.Controls, which no registry serves:
' only the members that the GalriDex program uses, each doing its small job.
Imports System.Windows.Markup
Imports System.Windows.Media.Animation

''' <summary>The program's window base (root of MainWindow and of the dialogs).</summary>
Public Class ExWindow
    Inherits Window
End Class

''' <summary>A button showing LinkText as its text when it has no other Content.</summary>
Public Class LinkButton
    Inherits Button

    Public Shared ReadOnly LinkTextProperty As DependencyProperty = DependencyProperty.Register("LinkText", GetType(String), GetType(LinkButton), New PropertyMetadata(Nothing, AddressOf OnLinkTextChanged))
    Public Shared ReadOnly LinkForegroundProperty As DependencyProperty = DependencyProperty.Register("LinkForeground", GetType(Brush), GetType(LinkButton))

    Public Property LinkText As String
        Get
            Return CStr(GetValue(LinkTextProperty))
        End Get
        Set(value As String)
            SetValue(LinkTextProperty, value)
        End Set
    End Property

    Public Property LinkForeground As Brush
        Get
            Return CType(GetValue(LinkForegroundProperty), Brush)
        End Get
        Set(value As Brush)
            SetValue(LinkForegroundProperty, value)
        End Set
    End Property

    Private Shared Sub OnLinkTextChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim btn As LinkButton = CType(d, LinkButton)
        If btn.Content Is Nothing OrElse Equals(btn.Content, e.OldValue) Then btn.Content = e.NewValue
    End Sub
End Class

''' <summary>Attached looks of a control; CornerRadius set on a Border rounds it.</summary>
Public Class ExControl
    Public Shared ReadOnly CornerRadiusProperty As DependencyProperty = DependencyProperty.RegisterAttached("CornerRadius", GetType(CornerRadius), GetType(ExControl), New PropertyMetadata(New CornerRadius(), AddressOf OnCornerRadiusChanged))
    Public Shared ReadOnly BorderBrushProperty As DependencyProperty = DependencyProperty.RegisterAttached("BorderBrush", GetType(Brush), GetType(ExControl))
    Public Shared ReadOnly IsRadiusAdvProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsRadiusAdv", GetType(Boolean), GetType(ExControl))

    Public Shared Function GetCornerRadius(d As DependencyObject) As CornerRadius
        Return CType(d.GetValue(CornerRadiusProperty), CornerRadius)
    End Function
    Public Shared Sub SetCornerRadius(d As DependencyObject, value As CornerRadius)
        d.SetValue(CornerRadiusProperty, value)
    End Sub
    Public Shared Function GetBorderBrush(d As DependencyObject) As Brush
        Return CType(d.GetValue(BorderBrushProperty), Brush)
    End Function
    Public Shared Sub SetBorderBrush(d As DependencyObject, value As Brush)
        d.SetValue(BorderBrushProperty, value)
    End Sub
    Public Shared Function GetIsRadiusAdv(d As DependencyObject) As Boolean
        Return CBool(d.GetValue(IsRadiusAdvProperty))
    End Function
    Public Shared Sub SetIsRadiusAdv(d As DependencyObject, value As Boolean)
        d.SetValue(IsRadiusAdvProperty, value)
    End Sub

    Private Shared Sub OnCornerRadiusChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        If TypeOf d Is Border Then CType(d, Border).CornerRadius = CType(e.NewValue, CornerRadius)
    End Sub
End Class

''' <summary>An icon for menu items, set by a style: each MenuItem gets its own copy of the glyph.</summary>
Public Class MenuItemEx
    Public Shared ReadOnly IconProperty As DependencyProperty = DependencyProperty.RegisterAttached("Icon", GetType(Object), GetType(MenuItemEx), New PropertyMetadata(Nothing, AddressOf OnIconChanged))

    Public Shared Function GetIcon(d As DependencyObject) As Object
        Return d.GetValue(IconProperty)
    End Function
    Public Shared Sub SetIcon(d As DependencyObject, value As Object)
        d.SetValue(IconProperty, value)
    End Sub

    Private Shared Sub OnIconChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        If TypeOf d Is MenuItem AndAlso e.NewValue IsNot Nothing Then
            CType(d, MenuItem).Icon = If(TypeOf e.NewValue Is Visual, Activator.CreateInstance(e.NewValue.GetType()), e.NewValue)
        End If
    End Sub
End Class

''' <summary>A Grid that draws lines in LineColor between its rows.</summary>
Public Class LinedGrid
    Inherits Grid

    Public Shared ReadOnly LineColorProperty As DependencyProperty = DependencyProperty.Register("LineColor", GetType(Color), GetType(LinedGrid), New FrameworkPropertyMetadata(Colors.Transparent, FrameworkPropertyMetadataOptions.AffectsRender))

    Public Property LineColor As Color
        Get
            Return CType(GetValue(LineColorProperty), Color)
        End Get
        Set(value As Color)
            SetValue(LineColorProperty, value)
        End Set
    End Property

    Protected Overrides Sub OnRender(dc As DrawingContext)
        MyBase.OnRender(dc)
        Dim pen As New Pen(New SolidColorBrush(LineColor), 1)
        For Each row As RowDefinition In RowDefinitions.Skip(1)
            dc.DrawLine(pen, New Point(0, row.Offset), New Point(ActualWidth, row.Offset))
        Next
    End Sub
End Class

''' <summary>{ExResource key}: a dynamic reference to the resource, following skin changes.</summary>
Public Class ExResource
    Inherits MarkupExtension

    Public Property ResourceKey As Object

    Public Sub New(key As Object)
        ResourceKey = key
    End Sub

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return New DynamicResourceExtension(ResourceKey).ProvideValue(serviceProvider)
    End Function
End Class

''' <summary>A busy indicator: a turning arc.</summary>
Public Class ExProcess
    Inherits FrameworkElement

    Public Sub New()
        Dim turn As New RotateTransform()
        RenderTransform = turn
        RenderTransformOrigin = New Point(0.5, 0.5)
        turn.BeginAnimation(RotateTransform.AngleProperty, New DoubleAnimation(0, 360, TimeSpan.FromSeconds(1)) With {.RepeatBehavior = RepeatBehavior.Forever})
    End Sub

    Protected Overrides Sub OnRender(dc As DrawingContext)
        Dim r As Double = Math.Min(ActualWidth, ActualHeight) / 2 - 1
        If r <= 0 Then Return
        Dim figure As New PathFigure With {.StartPoint = New Point(ActualWidth / 2, ActualHeight / 2 - r)}
        figure.Segments.Add(New ArcSegment(New Point(ActualWidth / 2 + r, ActualHeight / 2), New Size(r, r), 0, False, SweepDirection.Clockwise, True))
        dc.DrawGeometry(Nothing, New Pen(Brushes.SteelBlue, 2), New PathGeometry({figure}))
    End Sub
End Class

''' <summary>A covering overlay with a text over a whole Grid, at most one per Grid.</summary>
Public Class MXLoading
    Private Shared ReadOnly OverlayProperty As DependencyProperty = DependencyProperty.RegisterAttached("Overlay", GetType(Border), GetType(MXLoading))

    Public Shared Sub ShowLoading(panel As Grid, text As String)
        If panel.GetValue(OverlayProperty) IsNot Nothing Then Return
        Dim overlay As New Border With {.Background = New SolidColorBrush(Color.FromArgb(&H80, 0, 0, 0)),
            .Child = New TextBlock With {.Text = text, .Foreground = Brushes.White, .HorizontalAlignment = HorizontalAlignment.Center, .VerticalAlignment = VerticalAlignment.Center}}
        Grid.SetRowSpan(overlay, Math.Max(1, panel.RowDefinitions.Count))
        Grid.SetColumnSpan(overlay, Math.Max(1, panel.ColumnDefinitions.Count))
        System.Windows.Controls.Panel.SetZIndex(overlay, Integer.MaxValue)
        panel.Children.Add(overlay)
        panel.SetValue(OverlayProperty, overlay)
    End Sub

    Public Shared Sub HideLoading(panel As Grid)
        Dim overlay As Border = CType(panel.GetValue(OverlayProperty), Border)
        If overlay Is Nothing Then Return
        panel.Children.Remove(overlay)
        panel.ClearValue(OverlayProperty)
    End Sub
End Class
