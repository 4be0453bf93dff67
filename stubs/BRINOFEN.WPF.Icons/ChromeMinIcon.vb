' Stand-in for the maker's icon library BRINOFEN.WPF.Icons, which no registry serves: only the
' minimise glyph that the GalriDex program sets as a menu item icon.

''' <summary>A minimise glyph: a short bar at the foot of a 10 x 10 square.</summary>
Public Class ChromeMinIcon
    Inherits FrameworkElement

    Protected Overrides Function MeasureOverride(availableSize As Size) As Size
        Return New Size(10, 10)
    End Function

    Protected Overrides Sub OnRender(dc As DrawingContext)
        dc.DrawLine(New Pen(Brushes.Black, 1.5), New Point(1, ActualHeight - 2), New Point(ActualWidth - 1, ActualHeight - 2))
    End Sub
End Class
