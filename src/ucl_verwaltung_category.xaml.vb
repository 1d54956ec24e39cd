' Handles two events of a category data grid: the end of a row edit and the preview of a routed
' command. A row edit is first ended on the category_v01 item, then committed or cancelled on the
' grid's ListCollectionView. Delete commands are intercepted, checked for linked records and
' confirmed by a dialog. b_deleteConfirmed lets the confirmed re-run of the command pass through.
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Input
Public Class ucl_verwaltung_category
    ''' <summary>
    ''' True only while the confirmed delete command runs again; the Finally block resets it.
    ''' </summary>
    Private b_deleteConfirmed As Boolean = False

    Private Sub dataGrid_RowEditEnding(sender As Object, e As DataGridRowEditEndingEventArgs)
        Dim listCollectionView = DirectCast(DirectCast(sender, DataGrid).ItemsSource, ListCollectionView)
        If e.EditAction = DataGridEditAction.Commit Then
            Dim v_category = TryCast(e.Row.DataContext, category_v01)
            v_category.EndEdit()

            ' A new row and an edited row are separate pending states, so each one is committed on
            ' its own.
            If listCollectionView.IsAddingNew Then
                listCollectionView.CommitNew()
            End If

            If listCollectionView.IsEditingItem Then
                listCollectionView.CommitEdit()
            End If
        Else
            ' Any action other than Commit cancels whichever add or edit the view still has
            ' pending.
            If listCollectionView.IsAddingNew Then listCollectionView.CancelNew()
            If listCollectionView.IsEditingItem Then listCollectionView.CancelEdit()
        End If
    End Sub

    Private Async Sub dataGrid_PreviewExecuted(sender As Object, e As ExecutedRoutedEventArgs)
        Debug.Print($"in ucl_verwaltungs_category.dataGrid_PreviewExecue")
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
            ' Each selected item goes into the question text. One with entries in any of the four
            ' navigation collections also goes into the error text.
            For Each ite As category_v01 In def.SelectedItems
                sb.AppendLine(ite.bezeichnung)
                With ite
                    ' Or evaluates all four counts without short-circuiting. One linked item
                    ' blocks the whole delete, not just its own row.
                    If .nv_category_2_budcat.Count > 0 Or .nv_cat_2_transtemp.Count > 0 Or .nv_cat_trans2kat.Count > 0 Or .nv_subcats.Count > 0 Then
                        sbFehler.AppendLine(ite.bezeichnung)
                        fehler = True
                    End If
                End With
            Next
            Dim mw = CType(Application.Current.MainWindow, MetroWindow)
            ' If any item is blocked, only the error dialog is shown and nothing is deleted.
            If fehler Then
                If mw IsNot Nothing Then
                    Await DialogManager.ShowMessageAsync(mw, "Fehler", sbFehler.ToString)
                End If
            Else
                Dim mySettings As New MetroDialogSettings() With {
                    .AffirmativeButtonText = "Ja",
                    .NegativeButtonText = "Nein"
                }
                Dim ok = Await DialogManager.ShowMessageAsync(mw, "Frage", sb.ToString, MessageDialogStyle.AffirmativeAndNegative, mySettings)
                ' Only Ja runs the delete command again, and the grid deletes the rows.
                If ok = MessageDialogResult.Affirmative Then
                    b_deleteConfirmed = True
                    Try
                        ' Execute enters this handler again synchronously with the flag set, so
                        ' the check is skipped there.
                        DataGrid.DeleteCommand.Execute(Nothing, def)
                    Finally
                        b_deleteConfirmed = False
                    End Try
                End If
            End If

        End If
    End Sub
End Class
