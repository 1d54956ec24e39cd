' Stand-in for the series of LiveCharts.Wpf 0.9 (Series, ColumnSeries, PieSeries): a title, values and a fill.
Imports System.Windows.Media

Namespace Global.LiveCharts.Wpf

    ''' <summary>What every series has: a title, its values and the brush it is drawn with (Nothing = a colour of the chart's palette).</summary>
    Public MustInherit Class Series
        Implements LiveCharts.Definitions.Series.ISeriesView

        Public Property Title As String Implements LiveCharts.Definitions.Series.ISeriesView.Title
        Public Property Values As LiveCharts.IChartValues Implements LiveCharts.Definitions.Series.ISeriesView.Values
        Public Property Fill As Brush

    End Class

    ''' <summary>A series drawn as one bar per value in a CartesianChart.</summary>
    Public Class ColumnSeries
        Inherits Series
    End Class

    ''' <summary>A series drawn as one slice (the sum of its values) in a PieChart.</summary>
    Public Class PieSeries
        Inherits Series
    End Class

End Namespace
