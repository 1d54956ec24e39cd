' Dashboard widget for a top-categories chart. The caption comes from the widget_bezeichnung
' override, while series, labels and formatter sit in private fields behind plain properties. The
' setters replace the stored reference without raising property-change events, so collections
' filled in place keep the same objects.
Imports LiveCharts
Imports LiveCharts.Wpf

Public Class cls_home_topcats
    Inherits cls_dashboard_base

    Public Overrides ReadOnly Property widget_bezeichnung As String
        Get
            Return "Top Kategorien"
        End Get
    End Property

#Region "Kategorien Top Charts"

    Private _Chart_TopCats_Series As New SeriesCollection
    Public Property Chart_TopCats_Series() As SeriesCollection
        Get
            Return _Chart_TopCats_Series
        End Get
        Set(ByVal value As SeriesCollection)
            _Chart_TopCats_Series = value
        End Set
    End Property

    Private _Chart_TopCats_Labels As New List(Of String)
    Public Property Chart_TopCats_Labels() As List(Of String)
        Get
            Return _Chart_TopCats_Labels
        End Get
        Set(ByVal value As List(Of String))
            _Chart_TopCats_Labels = value
        End Set
    End Property

    Private _Chart_TopCats_Formatter As Func(Of Double, String) = Function(value As Double) value.ToString("N")
    Public Property Chart_TopCats_Formatter() As Func(Of Double, String)
        Get
            Return _Chart_TopCats_Formatter
        End Get
        Set(ByVal value As Func(Of Double, String))
            _Chart_TopCats_Formatter = value
        End Set
    End Property

#End Region

End Class
