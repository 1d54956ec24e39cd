' When the grid's selection changes, the current row is put into edit mode if it holds a
' transactions_v01 item.
Imports MahApps.Metro.Controls.Dialogs
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Public Class ucl_transactionstack
    Private Sub dg_transactions_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles dg_transactions.SelectionChanged
        ' TryCast gives Nothing for any other item type, such as the new-row placeholder, so those
        ' rows are skipped.
        Dim lvi = TryCast(dg_transactions.CurrentItem, transactions_v01)
        If lvi IsNot Nothing Then
            lvi.BeginEdit()
        End If
    End Sub

End Class
