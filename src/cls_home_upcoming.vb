''' <summary>
''' Dashboard widget whose only member is its overridden caption; it holds no chart data.
''' </summary>
Public Class cls_home_upcoming
    Inherits cls_dashboard_base

    Public Overrides ReadOnly Property widget_bezeichnung As String
        Get
            Return "Kommende Buchungen"
        End Get
    End Property

End Class
