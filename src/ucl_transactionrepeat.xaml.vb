' A selection change puts the grid's current row into edit mode.
Imports System.Windows.Controls
Public Class ucl_transactionrepeat

    Private Sub dg_transactions_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles dg_transactions.SelectionChanged
        ' TryCast gives Nothing for any other row type, which is then skipped.
        Dim item As transactions_repeat_v01 = TryCast(Me.dg_transactions.CurrentItem, transactions_repeat_v01)
        If item IsNot Nothing Then
            item.BeginEdit()
        End If
    End Sub

End Class
