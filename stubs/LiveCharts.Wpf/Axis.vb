' Stand-in for LiveCharts.Wpf.Axis and LiveCharts.Wpf.AxesCollection (LiveCharts.Wpf 0.9): the axes of a CartesianChart.
Imports System.Collections.ObjectModel

Namespace Global.LiveCharts.Wpf

    ''' <summary>An axis: its title, the labels of its positions (X) or the formatter of its values (Y).</summary>
    Public Class Axis
        Public Property Title As String
        Public Property Labels As IList(Of String)
        Public Property LabelFormatter As Func(Of Double, String)
    End Class

    ''' <summary>The axes of one direction of a CartesianChart.</summary>
    Public Class AxesCollection
        Inherits ObservableCollection(Of Axis)
    End Class

End Namespace
