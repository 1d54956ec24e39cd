' Stand-in for LiveCharts.Wpf.CartesianChart (LiveCharts.Wpf 0.9): draws each series' values as bars,
' grouped by position, with the labels and titles of the first X and Y axis.
Imports System.Collections.Specialized
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Media

Namespace Global.LiveCharts.Wpf

    Public Class CartesianChart
        Inherits LiveCharts.Wpf.Charts.Base.Chart

        Private Const YSteps As Integer = 5

        ''' <summary>The X axes; the first one gives the title and the labels of the positions.</summary>
        Public ReadOnly Property AxisX As New AxesCollection

        ''' <summary>The Y axes; the first one gives the title and the formatter of the values.</summary>
        Public ReadOnly Property AxisY As New AxesCollection

        Public Sub New()
            AddHandler AxisX.CollectionChanged, AddressOf AxesChanged
            AddHandler AxisY.CollectionChanged, AddressOf AxesChanged
        End Sub

        ''' <summary>The axes are logical children of the chart: they take its DataContext, so their bindings (Labels) resolve.</summary>
        Private Sub AxesChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            If e.OldItems IsNot Nothing Then
                For Each a As Axis In e.OldItems
                    RemoveLogicalChild(a)
                Next
            End If
            If e.NewItems IsNot Nothing Then
                For Each a As Axis In e.NewItems
                    AddLogicalChild(a)
                Next
            End If
            InvalidateVisual()
        End Sub

        Protected Overrides ReadOnly Property LogicalChildren As IEnumerator
            Get
                Return AxisX.Concat(AxisY).GetEnumerator()
            End Get
        End Property

        Protected Overrides Sub DrawPlot(dc As DrawingContext, area As Rect, series As List(Of LiveCharts.Definitions.Series.ISeriesView))
            Dim xAxis = If(AxisX IsNot Nothing, AxisX.FirstOrDefault(), Nothing)
            Dim yAxis = If(AxisY IsNot Nothing, AxisY.FirstOrDefault(), Nothing)
            Dim formatter As Func(Of Double, String) = If(yAxis IsNot Nothing AndAlso yAxis.LabelFormatter IsNot Nothing,
                                                         yAxis.LabelFormatter, Function(v As Double) v.ToString("G", CultureInfo.CurrentCulture))
            Dim axisPen As New Pen(Brushes.Gray, 1)
            Dim gridPen As New Pen(Brushes.LightGray, 0.5)

            ' Value range: always includes zero, so bars start at the zero line.
            Dim values = series.Select(Function(s) s.Values.GetDoubles()).ToList()
            Dim positions = If(values.Count = 0, 0, values.Max(Function(v) v.Count))
            Dim all = values.SelectMany(Function(v) v).Where(Function(v) Not Double.IsNaN(v) AndAlso Not Double.IsInfinity(v)).ToList()
            Dim minValue = Math.Min(0, If(all.Count = 0, 0, all.Min()))
            Dim maxValue = Math.Max(0, If(all.Count = 0, 0, all.Max()))
            If maxValue = minValue Then maxValue = minValue + 1

            ' Texts around the plot: Y title (turned), Y labels, X labels, X title.
            Dim yTitle = If(yAxis IsNot Nothing AndAlso Not String.IsNullOrEmpty(yAxis.Title), MakeText(yAxis.Title, area.Height), Nothing)
            Dim xTitle = If(xAxis IsNot Nothing AndAlso Not String.IsNullOrEmpty(xAxis.Title), MakeText(xAxis.Title, area.Width), Nothing)
            Dim yLabels As New List(Of FormattedText)
            For i = 0 To YSteps
                yLabels.Add(MakeText(formatter(minValue + (maxValue - minValue) * i / YSteps)))
            Next
            Dim lineHeight = yLabels(0).Height
            Dim leftMargin = If(yTitle IsNot Nothing, yTitle.Height + 4, 0) + yLabels.Max(Function(t) t.WidthIncludingTrailingWhitespace) + 4
            Dim bottomMargin = If(positions > 0, lineHeight + 4, 0) + If(xTitle IsNot Nothing, xTitle.Height + 2, 0)
            Dim plot As New Rect(area.Left + leftMargin, area.Top + lineHeight / 2,
                                 Math.Max(0, area.Width - leftMargin - 4), Math.Max(0, area.Height - bottomMargin - lineHeight / 2))
            If plot.Width <= 0 OrElse plot.Height <= 0 Then Exit Sub

            Dim toY = Function(v As Double) plot.Bottom - (v - minValue) / (maxValue - minValue) * plot.Height

            ' Y grid lines and labels.
            For i = 0 To YSteps
                Dim y = toY(minValue + (maxValue - minValue) * i / YSteps)
                dc.DrawLine(gridPen, New Point(plot.Left, y), New Point(plot.Right, y))
                dc.DrawText(yLabels(i), New Point(plot.Left - 4 - yLabels(i).WidthIncludingTrailingWhitespace, y - lineHeight / 2))
            Next
            If yTitle IsNot Nothing Then
                yTitle.TextAlignment = TextAlignment.Center
                ' Turned a quarter left around the middle of the left edge: it reads bottom to top beside the labels.
                dc.PushTransform(New RotateTransform(-90, area.Left, plot.Top + plot.Height / 2))
                dc.DrawText(yTitle, New Point(area.Left - yTitle.MaxTextWidth / 2, plot.Top + plot.Height / 2))
                dc.Pop()
            End If

            ' Bars: one group per position, one bar per series inside it.
            If positions > 0 Then
                Dim groupWidth = plot.Width / positions
                Dim barWidth = groupWidth * 0.8 / series.Count
                Dim zeroY = toY(0)
                For p = 0 To positions - 1
                    Dim groupLeft = plot.Left + p * groupWidth + groupWidth * 0.1
                    For s = 0 To series.Count - 1
                        If p >= values(s).Count Then Continue For
                        Dim v = values(s)(p)
                        If Double.IsNaN(v) OrElse Double.IsInfinity(v) Then Continue For
                        Dim y = toY(v)
                        dc.DrawRectangle(SeriesBrush(series(s), s), Nothing,
                                         New Rect(groupLeft + s * barWidth, Math.Min(y, zeroY), barWidth, Math.Abs(zeroY - y)))
                    Next
                    Dim labelText = If(xAxis IsNot Nothing AndAlso xAxis.Labels IsNot Nothing AndAlso p < xAxis.Labels.Count,
                                       xAxis.Labels(p), (p + 1).ToString(CultureInfo.CurrentCulture))
                    Dim label = MakeText(labelText, groupWidth)
                    label.TextAlignment = TextAlignment.Center
                    dc.DrawText(label, New Point(plot.Left + p * groupWidth, plot.Bottom + 2))
                Next
            End If

            ' Axis lines: left edge and the zero line.
            dc.DrawLine(axisPen, New Point(plot.Left, plot.Top), New Point(plot.Left, plot.Bottom))
            dc.DrawLine(axisPen, New Point(plot.Left, toY(0)), New Point(plot.Right, toY(0)))

            If xTitle IsNot Nothing Then
                xTitle.TextAlignment = TextAlignment.Center
                dc.DrawText(xTitle, New Point(plot.Left + (plot.Width - xTitle.MaxTextWidth) / 2, area.Bottom - xTitle.Height))
            End If
        End Sub

    End Class

End Namespace
