' Stand-in for LiveCharts.SeriesCollection (LiveCharts 0.9): the series a chart draws.
Imports System.Collections.ObjectModel

Namespace Global.LiveCharts

    ''' <summary>The series of a chart; New(), Add(series) and Clear() come from the collection.</summary>
    Public Class SeriesCollection
        Inherits ObservableCollection(Of LiveCharts.Definitions.Series.ISeriesView)

    End Class

End Namespace
