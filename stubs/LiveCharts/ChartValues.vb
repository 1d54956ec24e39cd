' Stand-in for LiveCharts.ChartValues(Of T) and LiveCharts.IChartValues (LiveCharts 0.9): the values of one series.
Imports System.Collections.ObjectModel

Namespace Global.LiveCharts

    ''' <summary>The values of a series, whatever their type.</summary>
    Public Interface IChartValues
        Inherits IList

        ''' <summary>Each value as a Double (values that cannot be converted give 0).</summary>
        Function GetDoubles() As List(Of Double)
    End Interface

    ''' <summary>The values of a series; New(), Add(value) come from the collection.</summary>
    Public Class ChartValues(Of T)
        Inherits ObservableCollection(Of T)
        Implements IChartValues

        Public Function GetDoubles() As List(Of Double) Implements IChartValues.GetDoubles
            Dim result As New List(Of Double)
            For Each entry As T In Me
                Dim value As Double = 0
                Try
                    value = Convert.ToDouble(entry, Globalization.CultureInfo.InvariantCulture)
                Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
                    value = 0
                End Try
                result.Add(value)
            Next
            Return result
        End Function

    End Class

End Namespace
