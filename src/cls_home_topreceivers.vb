' Dashboard widget for a top-receivers chart. The caption comes from overriding
' widget_bezeichnung, and a series collection, a label list and a formatter are exposed through
' properties over private fields. All start as fresh empty objects or a default lambda, and the
' setters store new references without raising any property-change notification.
Imports LiveCharts
Imports LiveCharts.Wpf

Public Class cls_home_topreceivers
    Inherits cls_dashboard_base

    Public Overrides ReadOnly Property widget_bezeichnung As String
        Get
            Return "Top Empfänger"
        End Get
    End Property

#Region "Empfänger Top Charts"

    Private _Chart_TopRecs_Series As New SeriesCollection
    Public Property Chart_TopRecs_Series() As SeriesCollection
        Get
            Return _Chart_TopRecs_Series
        End Get
        Set(ByVal value As SeriesCollection)
            _Chart_TopRecs_Series = value
        End Set
    End Property

    Private _Chart_TopRecs_Labels As New List(Of String)
    Public Property Chart_TopRecs_Labels() As List(Of String)
        Get
            Return _Chart_TopRecs_Labels
        End Get
        Set(ByVal value As List(Of String))
            _Chart_TopRecs_Labels = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the standard "N" numeric format with two decimals and group separators, so 15 becomes
    ''' 15.00 under en-US.
    ''' </summary>
    Private _Chart_TopRecs_Formatter As Func(Of Double, String) = Function(value As Double) value.ToString("N")
    Public Property Chart_TopRecs_Formatter() As Func(Of Double, String)
        Get
            Return _Chart_TopRecs_Formatter
        End Get
        Set(ByVal value As Func(Of Double, String))
            _Chart_TopRecs_Formatter = value
        End Set
    End Property

#End Region

End Class
