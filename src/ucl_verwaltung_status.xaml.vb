Imports System.Data.Entity
Imports helperDb_v02

Public Class ucl_verwaltung_status
    Private Async Sub DataGrid_PreviewExecuted(sender As Object, e As ExecutedRoutedEventArgs)
        If e.Command Is DataGrid.DeleteCommand Then
            Dim dg As DataGrid = sender
            Dim sb_finddelete As New Text.StringBuilder
            sb_finddelete.AppendLine("Wollen Sie folgende Elemente löschen?")
            Dim sb_notPossible As New Text.StringBuilder
            sb_notPossible.AppendLine("Folgende Elemente sind verknüpft oder vordefiniert und können nicht gelöscht werden:")
            Dim b_notPossible As Boolean = False
            ' Every selected status is listed in the question. A single predefined or linked
            ' status replaces it with the error message.
            For Each row As trans_status_v01 In dg.SelectedItems
                sb_finddelete.AppendLine(row.bezeichnung)
                If row.predefined = True Then
                    sb_notPossible.AppendLine(row.bezeichnung)
                    b_notPossible = True
                End If
                ' Linked means at least one transaction or transaction template uses this status.
                ' A status that is also predefined is listed twice.
                If row.nv_transstatus_trans.Count > 0 Or row.nv_transstatus_2_transtemp.Count > 0 Then
                    sb_notPossible.AppendLine(row.bezeichnung)
                    b_notPossible = True
                End If
            Next

            Dim main As MainWindow = Application.Current.MainWindow
            ' The yes/no question appears only when no selected status is blocked.
            If b_notPossible Then
                Await MahApps.Metro.Controls.Dialogs.DialogManager.ShowMessageAsync(main, "Fehler", sb_notPossible.ToString)
                e.Handled = True
            Else
                Dim sett As New MahApps.Metro.Controls.Dialogs.MetroDialogSettings
                sett.AffirmativeButtonText = "Ja"
                sett.NegativeButtonText = "Nein"
                Dim result = Await MahApps.Metro.Controls.Dialogs.DialogManager.ShowMessageAsync(main, "Frage", sb_finddelete.ToString, MahApps.Metro.Controls.Dialogs.MessageDialogStyle.AffirmativeAndNegative, sett)
                If result = MahApps.Metro.Controls.Dialogs.MessageDialogResult.Negative Then
                    e.Handled = True
                    Return
                End If
            End If

        End If
    End Sub
End Class
