''' <summary>
''' One row of the settlement (cls_menuitem_balancer.Results): what a person paid in the period
''' and how far that is from the average of all selected persons.
''' </summary>
Public Class person_v01_balance

    Public Property person As person_v01
    Public Property amount As Decimal
    Public Property difference As Decimal

End Class
