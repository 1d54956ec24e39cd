' Stand-in for LiveCharts.Definitions.Series.ISeriesView (LiveCharts 0.9): what every series of a chart offers.

Namespace Global.LiveCharts.Definitions.Series

    ''' <summary>A series: its title and its values. The series of LiveCharts.Wpf implement it.</summary>
    Public Interface ISeriesView
        Property Title As String
        Property Values As LiveCharts.IChartValues
    End Interface

End Namespace
