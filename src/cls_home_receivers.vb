' Dashboard widget that holds the data for a receivers chart. It overrides the base caption and
' exposes a LiveCharts series collection, axis labels and a number formatter as properties. Each
' backing field starts as a new empty instance or a default lambda, so readers get non-null values
' before anything is assigned.
Imports LiveCharts
Imports LiveCharts.Wpf

Public Class cls_home_receivers
    Inherits cls_dashboard_base

    Public Overrides ReadOnly Property widget_bezeichnung As String
        Get
            Return "Empfänger"
        End Get
    End Property
#Region "Empfänger Charts"

    Private _Chart_Recs_Series As New SeriesCollection
    Public Property Chart_Recs_Series() As SeriesCollection
        Get
            Return _Chart_Recs_Series
        End Get
        Set(ByVal value As SeriesCollection)
            _Chart_Recs_Series = value
        End Set
    End Property

    Private _Chart_Recs_Labels As New List(Of String)
    Public Property Chart_Recs_Labels() As List(Of String)
        Get
            Return _Chart_Recs_Labels
        End Get
        Set(ByVal value As List(Of String))
            _Chart_Recs_Labels = value
        End Set
    End Property

    ''' <summary>
    ''' Shows doubles with format "N", which groups digits and keeps two decimals, so 0.5 becomes
    ''' 0.50.
    ''' </summary>
    Private _Chart_Recs_Formatter As Func(Of Double, String) = Function(value As Double) value.ToString("N")
    Public Property Chart_Recs_Formatter() As Func(Of Double, String)
        Get
            Return _Chart_Recs_Formatter
        End Get
        Set(ByVal value As Func(Of Double, String))
            _Chart_Recs_Formatter = value
        End Set
    End Property

#End Region

End Class
