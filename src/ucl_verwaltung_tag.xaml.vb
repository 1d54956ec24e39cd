Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports MahApps.Metro.Controls.Dialogs
Public Class ucl_verwaltung_tag
    Private Async Sub DataGrid_PreviewExecuted(sender As Object, e As ExecutedRoutedEventArgs)
        Debug.Print($"in ucl_verwaltung_account.dataGrid_PreviewExecue")
        If e.Command Is DataGrid.DeleteCommand Then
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
                e.Handled = True
            Else
                Dim mySettings As New MetroDialogSettings() With {
                    .AffirmativeButtonText = "Ja",
                    .NegativeButtonText = "Nein"
                }
                ' Reached only when no selected tag is linked; the question lists all of them.
                Dim ok = Await DialogManager.ShowMessageAsync(mw, "Frage", sb.ToString, MessageDialogStyle.AffirmativeAndNegative, mySettings)
                ' Only Nein marks the command handled; Ja lets the grid delete the rows.
                If ok = MessageDialogResult.Negative Then
                    e.Handled = True
                End If
            End If

        End If
    End Sub
End Class
