' Stand-in for LiveCharts.Wpf.PieChart (LiveCharts.Wpf 0.9): draws one slice per series, sized by the sum
' of the series' values (their amounts, as a pie has no negative slices); the titles are in the legend.
Imports System.Windows
Imports System.Windows.Media

Namespace Global.LiveCharts.Wpf

    Public Class PieChart
        Inherits LiveCharts.Wpf.Charts.Base.Chart

        ''' <summary>
        ''' Draws still slices only, with no animation and no tooltip on hover, both of which the
        ''' LiveCharts PieChart has. A series with several values gives a single slice of their
        ''' summed amounts.
        ''' </summary>
        Protected Overrides Sub DrawPlot(dc As DrawingContext, area As Rect, series As List(Of LiveCharts.Definitions.Series.ISeriesView))
            Dim sums = series.Select(Function(s) s.Values.GetDoubles().Where(Function(v) Not Double.IsNaN(v) AndAlso Not Double.IsInfinity(v)).Sum(Function(v) Math.Abs(v))).ToList()
            Dim total = sums.Sum()
            If total <= 0 Then Exit Sub

            Dim radius = Math.Min(area.Width, area.Height) / 2 - 2
            If radius <= 0 Then Exit Sub
            Dim center As New Point(area.Left + area.Width / 2, area.Top + area.Height / 2)
            Dim outline As New Pen(Brushes.White, 1)
            Dim angle As Double = -90 ' the first slice starts at the top, going clockwise

            For i = 0 To series.Count - 1
                If sums(i) <= 0 Then Continue For
                Dim sweep = sums(i) / total * 360
                Dim brush = SeriesBrush(series(i), i)
                If sweep >= 359.999 Then
                    dc.DrawEllipse(brush, outline, center, radius, radius)
                Else
                    Dim figure As New PathFigure With {.StartPoint = center, .IsClosed = True}
                    figure.Segments.Add(New LineSegment(PointAt(center, radius, angle), True))
                    figure.Segments.Add(New ArcSegment(PointAt(center, radius, angle + sweep), New Size(radius, radius), 0,
                                                       sweep > 180, SweepDirection.Clockwise, True))
                    Dim geometry As New PathGeometry
                    geometry.Figures.Add(figure)
                    dc.DrawGeometry(brush, outline, geometry)
                End If
                angle += sweep
            Next
        End Sub

        Private Shared Function PointAt(center As Point, radius As Double, degrees As Double) As Point
            Dim radians = degrees * Math.PI / 180
            Return New Point(center.X + radius * Math.Cos(radians), center.Y + radius * Math.Sin(radians))
        End Function

    End Class

End Namespace
