Imports System.Windows.Controls
Public Class ucl_transactiontemplate

    ''' <summary>
    ''' Initialisiere die Datagrid-CurrentItem, dgcurrentItem value des Models erst, wenn es vom Nutzer aktiviert wurde
    ''' </summary>
    Private Sub dg_transactions_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles dg_transactions.SelectionChanged
        ' TryCast yields Nothing for an empty selection or the grid's new-row placeholder, so no
        ' edit starts then.
        Dim item As transactions_template_v01 = TryCast(Me.dg_transactions.CurrentItem, transactions_template_v01)
        If item IsNot Nothing Then
            item.BeginEdit()
        End If
    End Sub

End Class
