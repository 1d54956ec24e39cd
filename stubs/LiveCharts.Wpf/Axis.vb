' Stand-in for LiveCharts.Wpf.Axis and LiveCharts.Wpf.AxesCollection (LiveCharts.Wpf 0.9): the axes of a CartesianChart.
Imports System.Collections.ObjectModel
Imports System.Windows

Namespace Global.LiveCharts.Wpf

    ''' <summary>
    ''' An axis: its title, the labels of its positions (X) or the formatter of its values (Y). As in the library it is an
    ''' element in the chart's tree, so Labels takes a binding to the chart's DataContext.
    ''' </summary>
    Public Class Axis
        Inherits FrameworkElement

        Public Shared ReadOnly LabelsProperty As DependencyProperty =
            DependencyProperty.Register("Labels", GetType(IList(Of String)), GetType(Axis), New PropertyMetadata(Nothing, AddressOf OnLabelsChanged))

        Public Property Title As String

        Public Property Labels As IList(Of String)
            Get
                Return CType(GetValue(LabelsProperty), IList(Of String))
            End Get
            Set(value As IList(Of String))
                SetValue(LabelsProperty, value)
            End Set
        End Property

        Public Property LabelFormatter As Func(Of Double, String)

        ''' <summary>The chart draws the labels anew.</summary>
        Private Shared Sub OnLabelsChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            TryCast(CType(d, Axis).Parent, UIElement)?.InvalidateVisual()
        End Sub
    End Class

    ''' <summary>The axes of one direction of a CartesianChart.</summary>
    Public Class AxesCollection
        Inherits ObservableCollection(Of Axis)
    End Class

End Namespace
