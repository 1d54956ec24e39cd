' Stand-in for LiveCharts.Wpf.Charts.Base.Chart (LiveCharts.Wpf 0.9): what CartesianChart and PieChart share.
' Not the real renderer: the chart draws its series plainly in OnRender (no animation, no hover), which is
' enough to show it in a window or to print it.
Imports System.Collections.Specialized
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Media

Namespace Global.LiveCharts.Wpf.Charts.Base

    Public MustInherit Class Chart
        Inherits FrameworkElement

        ''' <summary>
        ''' Labels and legend text always use this fixed size and black ink, drawn in the system
        ''' message font. In LiveCharts the chart is a UserControl, so its FontSize and Foreground
        ''' can be set. This FrameworkElement has no such properties.
        ''' </summary>
        Protected Const FontSize As Double = 11
        Private Const SwatchSize As Double = 10

        ''' <summary>Colours for series that have no Fill of their own, in order.</summary>
        Private Shared ReadOnly Palette As Brush() = {
            MakeBrush(&H21, &H96, &HF3), MakeBrush(&HF4, &H43, &H36), MakeBrush(&HFF, &HC1, &H7),
            MakeBrush(&H60, &H7D, &H8B), MakeBrush(&H4C, &HAF, &H50), MakeBrush(&H9C, &H27, &HB0),
            MakeBrush(&HFF, &H98, &H0), MakeBrush(&H79, &H55, &H48), MakeBrush(&H0, &HBC, &HD4),
            MakeBrush(&HE9, &H1E, &H63)}

        Public Shared ReadOnly SeriesProperty As DependencyProperty =
            DependencyProperty.Register("Series", GetType(LiveCharts.SeriesCollection), GetType(Chart),
                                        New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.AffectsRender, AddressOf OnSeriesChanged))

        Public Shared ReadOnly LegendLocationProperty As DependencyProperty =
            DependencyProperty.Register("LegendLocation", GetType(LiveCharts.LegendLocation), GetType(Chart),
                                        New FrameworkPropertyMetadata(LiveCharts.LegendLocation.None, FrameworkPropertyMetadataOptions.AffectsRender))

        ''' <summary>The series drawn by the chart.</summary>
        Public Property Series As LiveCharts.SeriesCollection
            Get
                Return CType(GetValue(SeriesProperty), LiveCharts.SeriesCollection)
            End Get
            Set(value As LiveCharts.SeriesCollection)
                SetValue(SeriesProperty, value)
            End Set
        End Property

        ''' <summary>Where the legend (one entry per series) is drawn; None draws none.</summary>
        Public Property LegendLocation As LiveCharts.LegendLocation
            Get
                Return CType(GetValue(LegendLocationProperty), LiveCharts.LegendLocation)
            End Get
            Set(value As LiveCharts.LegendLocation)
                SetValue(LegendLocationProperty, value)
            End Set
        End Property

        ''' <summary>Kept for the callers; this chart never animates.</summary>
        Public Property DisableAnimations As Boolean

        ''' <summary>Kept for the callers; this chart has no hover effects.</summary>
        Public Property Hoverable As Boolean = True

        ''' <summary>Draws the chart again from its current series.</summary>
        Public Sub Update(Optional restartView As Boolean = False, Optional force As Boolean = False)
            ' This stub ignores restartView and force and only schedules a repaint of the current
            ' series. The library's Update does more than redraw.
            InvalidateVisual()
        End Sub

        Private Shared Sub OnSeriesChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim chart = CType(d, Chart)
            Dim oldSeries = TryCast(e.OldValue, LiveCharts.SeriesCollection)
            Dim newSeries = TryCast(e.NewValue, LiveCharts.SeriesCollection)
            If oldSeries IsNot Nothing Then RemoveHandler oldSeries.CollectionChanged, AddressOf chart.SeriesCollectionChanged
            If newSeries IsNot Nothing Then AddHandler newSeries.CollectionChanged, AddressOf chart.SeriesCollectionChanged
        End Sub

        Private Sub SeriesCollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            InvalidateVisual()
        End Sub

        ''' <summary>The series that can be drawn (those with values), in order.</summary>
        Protected Function DrawableSeries() As List(Of LiveCharts.Definitions.Series.ISeriesView)
            Dim result As New List(Of LiveCharts.Definitions.Series.ISeriesView)
            If Series Is Nothing Then Return result
            For Each s In Series
                If s IsNot Nothing AndAlso s.Values IsNot Nothing Then result.Add(s)
            Next
            Return result
        End Function

        ''' <summary>The series' own Fill, else the palette colour of its position.</summary>
        Protected Shared Function SeriesBrush(s As LiveCharts.Definitions.Series.ISeriesView, index As Integer) As Brush
            Dim wpfSeries = TryCast(s, LiveCharts.Wpf.Series)
            If wpfSeries IsNot Nothing AndAlso wpfSeries.Fill IsNot Nothing Then Return wpfSeries.Fill
            Return Palette(index Mod Palette.Length)
        End Function

        Protected Function MakeText(text As String, Optional maxWidth As Double = 0) As FormattedText
            Dim ft As New FormattedText(If(text, ""), CultureInfo.CurrentCulture, FlowDirection.LeftToRight,
                                        New Typeface(SystemFonts.MessageFontFamily, FontStyles.Normal, FontWeights.Normal, FontStretches.Normal),
                                        FontSize, Brushes.Black, VisualTreeHelper.GetDpi(Me).PixelsPerDip)
            If maxWidth > 0 Then
                ft.MaxTextWidth = maxWidth
                ft.MaxLineCount = 1
                ft.Trimming = TextTrimming.CharacterEllipsis
            End If
            Return ft
        End Function

        Protected Overrides Sub OnRender(dc As DrawingContext)
            MyBase.OnRender(dc)
            Dim area As New Rect(0, 0, ActualWidth, ActualHeight)
            If area.Width <= 0 OrElse area.Height <= 0 Then Exit Sub
            ' Transparent background, so the whole area belongs to the element.
            dc.DrawRectangle(Brushes.Transparent, Nothing, area)
            Dim series = DrawableSeries()
            area = DrawLegend(dc, area, series)
            If area.Width > 0 AndAlso area.Height > 0 Then DrawPlot(dc, area, series)
        End Sub

        ''' <summary>Draws the series (without the legend) into the area.</summary>
        Protected MustOverride Sub DrawPlot(dc As DrawingContext, area As Rect, series As List(Of LiveCharts.Definitions.Series.ISeriesView))

        ''' <summary>Draws one entry (swatch and title) per series at LegendLocation; returns the area left for the plot.</summary>
        Private Function DrawLegend(dc As DrawingContext, area As Rect, series As List(Of LiveCharts.Definitions.Series.ISeriesView)) As Rect
            If LegendLocation = LiveCharts.LegendLocation.None OrElse series.Count = 0 Then Return area
            Const gap As Double = 4
            Const spacing As Double = 12
            Dim texts = series.Select(Function(s) MakeText(s.Title)).ToList()
            Dim lineHeight = Math.Max(SwatchSize, texts.Max(Function(t) t.Height))

            If LegendLocation = LiveCharts.LegendLocation.Top OrElse LegendLocation = LiveCharts.LegendLocation.Bottom Then
                ' Lay the entries out in rows that fit the width, then draw them centred.
                Dim rows As New List(Of List(Of Integer)) From {New List(Of Integer)}
                Dim rowWidths As New List(Of Double) From {0}
                For i = 0 To texts.Count - 1
                    Dim w = SwatchSize + gap + texts(i).WidthIncludingTrailingWhitespace
                    Dim last = rows.Count - 1
                    If rows(last).Count > 0 AndAlso rowWidths(last) + spacing + w > area.Width Then
                        rows.Add(New List(Of Integer))
                        rowWidths.Add(0)
                        last += 1
                    End If
                    rowWidths(last) += If(rows(last).Count > 0, spacing, 0) + w
                    rows(last).Add(i)
                Next
                Dim legendHeight = rows.Count * lineHeight + gap
                Dim y = If(LegendLocation = LiveCharts.LegendLocation.Top, area.Top, area.Bottom - legendHeight + gap)
                For r = 0 To rows.Count - 1
                    Dim x = area.Left + Math.Max(0, (area.Width - rowWidths(r)) / 2)
                    For Each i In rows(r)
                        DrawEntry(dc, x, y + r * lineHeight, lineHeight, SeriesBrush(series(i), i), texts(i))
                        x += SwatchSize + gap + texts(i).WidthIncludingTrailingWhitespace + spacing
                    Next
                Next
                If LegendLocation = LiveCharts.LegendLocation.Top Then
                    Return New Rect(area.Left, area.Top + legendHeight, area.Width, Math.Max(0, area.Height - legendHeight))
                End If
                Return New Rect(area.Left, area.Top, area.Width, Math.Max(0, area.Height - legendHeight))
            End If

            ' Left or Right: one entry per line, the column centred vertically.
            Dim legendWidth = Math.Min(area.Width / 2, SwatchSize + gap + texts.Max(Function(t) t.WidthIncludingTrailingWhitespace)) + gap
            Dim top = area.Top + Math.Max(0, (area.Height - texts.Count * lineHeight) / 2)
            Dim left = If(LegendLocation = LiveCharts.LegendLocation.Left, area.Left, area.Right - legendWidth + gap)
            For i = 0 To texts.Count - 1
                texts(i).MaxTextWidth = Math.Max(1, legendWidth - gap - SwatchSize - gap)
                texts(i).MaxLineCount = 1
                texts(i).Trimming = TextTrimming.CharacterEllipsis
                DrawEntry(dc, left, top + i * lineHeight, lineHeight, SeriesBrush(series(i), i), texts(i))
            Next
            If LegendLocation = LiveCharts.LegendLocation.Left Then
                Return New Rect(area.Left + legendWidth, area.Top, Math.Max(0, area.Width - legendWidth), area.Height)
            End If
            Return New Rect(area.Left, area.Top, Math.Max(0, area.Width - legendWidth), area.Height)
        End Function

        Private Shared Sub DrawEntry(dc As DrawingContext, x As Double, y As Double, lineHeight As Double, brush As Brush, text As FormattedText)
            dc.DrawRectangle(brush, Nothing, New Rect(x, y + (lineHeight - SwatchSize) / 2, SwatchSize, SwatchSize))
            dc.DrawText(text, New Point(x + SwatchSize + 4, y + (lineHeight - text.Height) / 2))
        End Sub

        Private Shared Function MakeBrush(r As Byte, g As Byte, b As Byte) As Brush
            Dim brush As New SolidColorBrush(Color.FromRgb(r, g, b))
            brush.Freeze()
            Return brush
        End Function

    End Class

End Namespace
