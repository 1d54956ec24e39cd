''' <summary>
''' Row of the period report: a category with its amount in each period of the header and the sum.
''' </summary>
Public Class cls_RepPeriodsCategory

    Public Property bezeichnung As String
    Public Property amounts As New List(Of Decimal)
    Public ReadOnly Property totamount As Decimal
        Get
            Return amounts.Sum()
        End Get
    End Property

End Class
