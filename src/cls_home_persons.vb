' Dashboard widget that holds the data for a persons chart. It overrides the base caption and
' exposes a LiveCharts series collection, axis labels and a value formatter as properties. All
' three start non-null, and the setters swap references without raising change notification.
Imports LiveCharts
Imports LiveCharts.Wpf

Public Class cls_home_persons
    Inherits cls_dashboard_base

    Public Overrides ReadOnly Property widget_bezeichnung As String
        Get
            Return "Personen"
        End Get
    End Property

#Region "Personen Charts"

    Private _Chart_Pers_Series As New SeriesCollection
    Public Property Chart_Pers_Series() As SeriesCollection
        Get
            Return _Chart_Pers_Series
        End Get
        Set(ByVal value As SeriesCollection)
            _Chart_Pers_Series = value
        End Set
    End Property

    Private _Chart_Pers_Labels As New List(Of String)
    Public Property Chart_Pers_Labels() As List(Of String)
        Get
            Return _Chart_Pers_Labels
        End Get
        Set(ByVal value As List(Of String))
            _Chart_Pers_Labels = value
        End Set
    End Property

    ''' <summary>
    ''' The "N" format uses the current culture's group separators and two decimals, so 1234.5
    ''' becomes 1,234.50 under en-US.
    ''' </summary>
    Private _Chart_Pers_Formatter As Func(Of Double, String) = Function(value As Double) value.ToString("N")
    Public Property Chart_Pers_Formatter() As Func(Of Double, String)
        Get
            Return _Chart_Pers_Formatter
        End Get
        Set(ByVal value As Func(Of Double, String))
            _Chart_Pers_Formatter = value
        End Set
    End Property

#End Region

End Class
