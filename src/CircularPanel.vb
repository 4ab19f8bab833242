Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Lays its children out evenly on a circle, centred on each point, so that they overlap.
''' </summary>
Public Class CircularPanel
    Inherits Panel

    ''' <summary>
    ''' Ignores availableSize; the radius is 0.6 of the tallest child's height, so a largest child
    ''' of 40 by 60 gives radius 36 and a desired size of 112 by 132.
    ''' </summary>
    Protected Overrides Function MeasureOverride(availableSize As Size) As Size
        Dim largest As New Size(0, 0)
        For Each child As UIElement In InternalChildren
            ' Infinite space lets each child report its natural size, which ArrangeOverride reuses
            ' through DesiredSize.
            child.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
            largest.Width = Math.Max(largest.Width, child.DesiredSize.Width)
            largest.Height = Math.Max(largest.Height, child.DesiredSize.Height)
        Next
        Dim radius As Double = largest.Height * 0.6
        Return New Size(2 * radius + largest.Width, 2 * radius + largest.Height)
    End Function

    Protected Overrides Function ArrangeOverride(finalSize As Size) As Size
        Dim count As Integer = InternalChildren.Count
        For i As Integer = 0 To count - 1
            Dim child As UIElement = InternalChildren(i)
            ' The radius depends on each child's own size, so children of different sizes sit on
            ' different circles.
            Dim radius As Double = (Math.Min(finalSize.Width - child.DesiredSize.Width, finalSize.Height - child.DesiredSize.Height)) / 2
            ' Child 0 sits at the top and the rest follow clockwise; with no children the loop
            ' never runs, so count is never zero here.
            Dim angle As Double = 2 * Math.PI * i / count
            Dim x As Double = finalSize.Width / 2 + radius * Math.Sin(angle) - child.DesiredSize.Width / 2
            Dim y As Double = finalSize.Height / 2 - radius * Math.Cos(angle) - child.DesiredSize.Height / 2
            child.Arrange(New Rect(New Point(x, y), child.DesiredSize))
        Next
        Return finalSize
    End Function
End Class
