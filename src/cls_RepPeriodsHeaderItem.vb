''' <summary>
''' Column head of the period report: one period (e.g. a month) from date_start to date_end.
''' </summary>
Public Class cls_RepPeriodsHeaderItem

    Public Property bezeichnung As String
    Public Property date_start As Date
    Public Property date_end As Date

End Class
