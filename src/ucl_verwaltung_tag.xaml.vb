Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports MahApps.Metro.Controls.Dialogs
Public Class ucl_verwaltung_tag
    Private b_deleteConfirmed As Boolean = False

    Private Async Sub DataGrid_PreviewExecuted(sender As Object, e As ExecutedRoutedEventArgs)
        Debug.Print($"in ucl_verwaltung_account.dataGrid_PreviewExecue")
        If e.Command Is DataGrid.DeleteCommand AndAlso Not b_deleteConfirmed Then
            ' The grid deletes as soon as this handler yields at its first Await, so the command
            ' is stopped here; after Ja it is run again below and the grid deletes the rows itself.
            e.Handled = True
            Dim def = DirectCast(sender, DataGrid)
            Dim sb = New StringBuilder
            sb.AppendLine("Wollen Sie folgende Elemente löschen?")
            Dim sbFehler = New StringBuilder
            sbFehler.AppendLine("Folgende Elemente sind verknüpft und können nicht gelöscht werden:")
            Dim fehler = False
            ' One tag with entries in nv_tag_tt refuses the whole delete, not just that tag.
            For Each ite As tags_v01 In def.SelectedItems
                sb.AppendLine(ite.bezeichnung)
                If ite.nv_tag_tt.Count > 0 Then
                    sbFehler.AppendLine(ite.bezeichnung)
                    fehler = True
                End If
            Next
            Dim mw = CType(Application.Current.MainWindow, MainWindow)
            If fehler Then
                ' The error lists every linked tag name collected above.
                Await DialogManager.ShowMessageAsync(mw, "Fehler", sbFehler.ToString())
            Else
                Dim mySettings As New MetroDialogSettings() With {
                    .AffirmativeButtonText = "Ja",
                    .NegativeButtonText = "Nein"
                }
                ' Reached only when no selected tag is linked; the question lists all of them.
                Dim ok = Await DialogManager.ShowMessageAsync(mw, "Frage", sb.ToString, MessageDialogStyle.AffirmativeAndNegative, mySettings)
                ' Only Ja runs the delete command again, and the grid deletes the rows.
                If ok = MessageDialogResult.Affirmative Then
                    b_deleteConfirmed = True
                    Try
                        DataGrid.DeleteCommand.Execute(Nothing, def)
                    Finally
                        b_deleteConfirmed = False
                    End Try
                End If
            End If

        End If
    End Sub
End Class
