' Puts a confirmation step in front of row deletion in the status grid. The handler catches the
' grid's delete command and cancels it. It builds a list of all selected names and a list of rows
' that are predefined or used by nv_transstatus_trans or nv_transstatus_2_transtemp. If any row is
' blocked, a Fehler dialog ends the attempt. Otherwise a Ja/Nein dialog decides whether the
' command is executed again with b_deleteConfirmed set.
Imports System.Data.Entity
Imports helperDb_v02

Public Class ucl_verwaltung_status
    ''' <summary>
    ''' This lets the handler recognise its own re-issued delete command and let it pass.
    ''' </summary>
    Private b_deleteConfirmed As Boolean = False

    Private Async Sub DataGrid_PreviewExecuted(sender As Object, e As ExecutedRoutedEventArgs)
        If e.Command Is DataGrid.DeleteCommand AndAlso Not b_deleteConfirmed Then
            ' The grid deletes as soon as this handler yields at its first Await, so the command
            ' is stopped here; after Ja it is run again below and the grid deletes the rows itself.
            e.Handled = True
            Dim dg As DataGrid = sender
            Dim sb_finddelete As New Text.StringBuilder
            sb_finddelete.AppendLine("Wollen Sie folgende Elemente löschen?")
            Dim sb_notPossible As New Text.StringBuilder
            sb_notPossible.AppendLine("Folgende Elemente sind verknüpft oder vordefiniert und können nicht gelöscht werden:")
            Dim b_notPossible As Boolean = False
            ' For two selected rows where only the second is predefined, both names go into the
            ' question, but only the second goes into the blocked list.
            For Each row As trans_status_v01 In dg.SelectedItems
                sb_finddelete.AppendLine(row.bezeichnung)
                If row.predefined = True Then
                    sb_notPossible.AppendLine(row.bezeichnung)
                    b_notPossible = True
                End If
                If row.nv_transstatus_trans.Count > 0 Or row.nv_transstatus_2_transtemp.Count > 0 Then
                    sb_notPossible.AppendLine(row.bezeichnung)
                    b_notPossible = True
                End If
            Next

            Dim main As MainWindow = Application.Current.MainWindow
            ' Blocking is all-or-nothing: one blocked row stops deletion of the whole selection.
            If b_notPossible Then
                Await MahApps.Metro.Controls.Dialogs.DialogManager.ShowMessageAsync(main, "Fehler", sb_notPossible.ToString)
            Else
                Dim sett As New MahApps.Metro.Controls.Dialogs.MetroDialogSettings
                sett.AffirmativeButtonText = "Ja"
                sett.NegativeButtonText = "Nein"
                Dim result = Await MahApps.Metro.Controls.Dialogs.DialogManager.ShowMessageAsync(main, "Frage", sb_finddelete.ToString, MahApps.Metro.Controls.Dialogs.MessageDialogStyle.AffirmativeAndNegative, sett)
                ' Nein or a dismissed dialog leaves the rows in place, because the original
                ' command was already marked handled.
                If result = MahApps.Metro.Controls.Dialogs.MessageDialogResult.Affirmative Then
                    b_deleteConfirmed = True
                    Try
                        DataGrid.DeleteCommand.Execute(Nothing, dg)
                    Finally
                        ' The flag is reset in Finally, so the next delete is checked again even
                        ' after an exception.
                        b_deleteConfirmed = False
                    End Try
                End If
            End If

        End If
    End Sub
End Class
