' Dashboard widget for a top-persons chart, with the caption set by the widget_bezeichnung
' override. It exposes a LiveCharts series collection, a label list and a value formatter through
' simple properties over private fields. Each field is initialised on construction, so none is
' null unless a caller assigns null.
Imports LiveCharts
Imports LiveCharts.Wpf

Public Class cls_home_toppersons
    Inherits cls_dashboard_base

    Public Overrides ReadOnly Property widget_bezeichnung As String
        Get
            Return "Top Personen"
        End Get
    End Property

#Region "Personen Top Charts"

    Private _Chart_TopPers_Series As New SeriesCollection
    Public Property Chart_TopPers_Series() As SeriesCollection
        Get
            Return _Chart_TopPers_Series
        End Get
        Set(ByVal value As SeriesCollection)
            _Chart_TopPers_Series = value
        End Set
    End Property

    Private _Chart_TopPers_Labels As New List(Of String)
    Public Property Chart_TopPers_Labels() As List(Of String)
        Get
            Return _Chart_TopPers_Labels
        End Get
        Set(ByVal value As List(Of String))
            _Chart_TopPers_Labels = value
        End Set
    End Property

    ''' <summary>
    ''' Formats axis values with "N", which gives culture-specific grouping and two decimals, so
    ''' 2000 becomes 2,000.00 under en-US.
    ''' </summary>
    Private _Chart_TopPers_Formatter As Func(Of Double, String) = Function(value As Double) value.ToString("N")
    Public Property Chart_TopPers_Formatter() As Func(Of Double, String)
        Get
            Return _Chart_TopPers_Formatter
        End Get
        Set(ByVal value As Func(Of Double, String))
            _Chart_TopPers_Formatter = value
        End Set
    End Property


#End Region

End Class
