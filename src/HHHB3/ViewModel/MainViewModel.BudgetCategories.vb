' Handles the dialogs for one budget-category line: editing or adding it along with its per-period
' target values, confirming its deletion, and spreading or copying its target amount to its
' periods. The edit routine first compares the stored period values with the budget's
' scope_based_value_amount and, with the user's consent, deletes them if the counts differ. It
' then builds one value per period from the budget's start date and scope before opening
' frm_budcat_edit. Deletion and a cancelled add both end in BudgetBudCatRemove. All changes go
' through the shared context dbo and are saved at once.
Imports HHHB3.HHHB3.Model
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.Command
Imports HHHB3.HHHB3.ViewModel
Imports System.Windows
Imports LiveCharts
Imports LiveCharts.Wpf
Imports MahApps.Metro.Controls.Dialogs
Imports MahApps.Metro.Controls
Imports System.Data.Entity
Imports System.Text
Namespace HHHB3.ViewModel
Partial Public Class MainViewModel
    Inherits ViewModelBase

#Region "Instance Budget Bud Cat Dialogs"

    ''' <summary>
    ''' As an Async Sub, this returns to the caller at the first Await, and the caller cannot wait
    ''' for it. When a line is added, v_categories are the categories the user may pick for it.
    ''' </summary>
    Private Async Sub BudgetBudCatEdit(v_b2c As budget_2_cat_v01, Optional v_categories As List(Of category_v01) = Nothing)
        ' A Nothing line is ignored with no dialog.
        If IsNothing(v_b2c) = False Then


            ' MessageDialogStyle=1  -> mdsAffirmativeAndNegative
            Dim mySettings As New MetroDialogSettings() With {
            .AffirmativeButtonText = "Verstanden",
            .NegativeButtonText = "Abbrechen"}

            Dim metroWindow As MetroWindow = Application.Current.MainWindow
            Dim result As MessageDialogResult


            If v_b2c.nv_budget2cat_2_value.Count > 0 Then

                ' Example: a budget whose scope_based_value_amount is 12 while the line holds 10
                ' values asks for a reset; equal counts go straight to the editor.
                If v_b2c.nv_budget2cat_2_value.Count = v_b2c.nv_budget_2_budcat_back.scope_based_value_amount Then
                    ' kleiner Test
                Else
                    ' The Await hands control back to the caller while the message is shown, and
                    ' the rest of the method runs after the user answers.
                    result = Await metroWindow.ShowMessageAsync("Budget Soll-Werte Vergleich",
                                                                "Die Anzahl der Perioden innerhalb der Budget Kategorie entspricht nicht der Periodenanzahl des Budgets." &
                                                                Environment.NewLine &
                                                                "Anscheinend wurde die Anzahl der Perioden geändert, die Kategorie Perioden werden zurückgesetzt",
                                                               MessageDialogStyle.AffirmativeAndNegative, mySettings)
                    Select Case result
                        Case MessageDialogResult.Affirmative
                            ' The loop ends only because marking a value Deleted takes it out of
                            ' the collection; otherwise First would return the same value forever.
                            While v_b2c.nv_budget2cat_2_value.Count > 0
                                dbo.Entry(v_b2c.nv_budget2cat_2_value.First).State = EntityState.Deleted
                            End While
                            dbo.ChangeTracker.DetectChanges()
                            dbo.SaveChanges()
                        ' Cancelling leaves the mismatched values in place and never opens the
                        ' editor.
                        Case Else
                            Exit Sub
                    End Select
                End If

            End If

            ' Reached when the line had no values or after the reset above, so the periods are
            ' always rebuilt from the budget's current settings.
            If v_b2c.nv_budget2cat_2_value.Count = 0 Then
                ' prepare scope values:
                With v_b2c.nv_budget_2_budcat_back
                    Dim out_from_date As Date = .start_date
                    Dim out_to_date As Date = .end_date
                    ' Each period starts the day after the previous one ends. Example for "month"
                    ' from 15 Jan: 15 Jan to 14 Feb, then 15 Feb to 14 Mar. A scope matching no
                    ' case keeps the budget's end_date as the first period's end.
                    For i As Int64 = 1 To .scope_based_value_amount Step 1
                        ' out_from_date, out_to_date:
                        Select Case .budget_scope
                            ' Seven days inclusive: from plus 6.
                            Case "week"
                                ' date from + 6 Tage für KW
                                out_to_date = out_from_date.AddDays(6)
                            Case "month"
                                ' date from +1 Monat -1 Tag:
                                out_to_date = out_from_date.AddMonths(1).AddDays(-1)
                            Case "quarteryear"
                                out_to_date = out_from_date.AddMonths(3).AddDays(-1)
                            Case "halfyear"
                                out_to_date = out_from_date.AddMonths(6).AddDays(-1)
                            Case "year"
                                out_to_date = out_from_date.AddYears(1).AddDays(-1)
                        End Select

                        ' The label is Item3 of the first Budgets_Fokus entry whose Item2 equals
                        ' the scope, plus the period number, e.g. "<Item3> 3"; First throws if no
                        ' entry matches.
                        Dim out_name As String = String.Concat(Me.Budgets_Fokus.Where(Function(x) x.Item2 = .budget_scope).First.Item3, " ", i.ToString)

                        ' scope_order runs from 1 up to the period count, in date order.
                        v_b2c.nv_budget2cat_2_value.Add(New budget2cat_2_value_v01 With {.scope_order = i,
                                                                                    .bezeichnung = out_name,
                                                                                    .real_from = out_from_date,
                                                                                    .real_to = out_to_date})
                        out_from_date = out_to_date.AddDays(1)
                    Next
                End With
                ' The new values are saved before the editor opens, so cancelling the edit of an
                ' existing line keeps them; cancelling an add removes the line with them below.
                dbo.SaveChanges()
            End If

            ' BeginEdit lets CancelEdit below restore the values held before the dialog opened.
            v_b2c.BeginEdit()
            Dim dialog As New frm_budcat_edit With {
                .WindowStartupLocation = WindowStartupLocation.CenterScreen,
                .ShowActivated = True,
                .DataContext = v_b2c
            }
            ' A category list marks an add: the category picker is shown only then, and cancelling
            ' removes the new line.
            If v_categories IsNot Nothing Then
                dialog.cmb_category.ItemsSource = v_categories
                dialog.cmb_category.Visibility = Visibility.Visible
            End If

            dialog.ShowDialog()
            ' DialogResult is a nullable Boolean, so both False and Nothing take the cancel
            ' branches.
            If dialog.DialogResult = True Then
                v_b2c.EndEdit()
                ' The whole entity is marked Modified so every edited field is written.
                dbo.Entry(v_b2c).State = EntityState.Modified
                dbo.SaveChanges()
            ElseIf v_categories IsNot Nothing Then
                v_b2c.CancelEdit()
                ' Exit Sub skips the notifications below, as BudgetBudCatRemove refreshes the
                ' budget itself.
                BudgetBudCatRemove(v_b2c)
                Exit Sub
            Else
                v_b2c.CancelEdit()
            End If
            ' The line's sums and the budget's totals follow its values.
            v_b2c.notify_all()
            v_b2c.nv_budget_2_budcat_back.notify_changes()

        End If

    End Sub

    ''' <summary>
    ''' Asks for confirmation, naming the category's fullname, and removes the line only on Ja; Nein
    ''' or closing the dialog leaves it untouched.
    ''' </summary>
    Private Async Sub BudgetBudCatDelete(v_b2c As budget_2_cat_v01)
        If IsNothing(v_b2c) = False Then
            ' MessageDialogStyle=1  -> mdsAffirmativeAndNegative
            Dim mySettings As New MetroDialogSettings() With {
                .AffirmativeButtonText = "Ja",
                .NegativeButtonText = "Nein"}
            Dim metroWindow As MetroWindow = Application.Current.MainWindow
            Dim result As MessageDialogResult

            result = Await metroWindow.ShowMessageAsync("Budget Kategorie löschen",
                                                                $"Wollen Sie die Kategorie {v_b2c.nv_category_2_budcat_back.fullname} wirklich aus dem Budget entfernen?",
                                                               MessageDialogStyle.AffirmativeAndNegative, mySettings)

            If result = MessageDialogResult.Affirmative Then
                BudgetBudCatRemove(v_b2c)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Deletes the line and its period values and refreshes the budget's sums.
    ''' </summary>
    Private Sub BudgetBudCatRemove(v_b2c As budget_2_cat_v01)
        ' The budget is kept in a local before the line is deleted, and the null-conditional call
        ' at the end skips the refresh for a line without a budget.
        Dim v_budget = v_b2c.nv_budget_2_budcat_back
        ' Soll-Werte löschen:
        If v_b2c.nv_budget2cat_2_value IsNot Nothing Then
            ' Same delete loop as in the editor: it relies on each Deleted value leaving the
            ' collection.
            If v_b2c.nv_budget2cat_2_value.Count > 0 Then
                While v_b2c.nv_budget2cat_2_value.Count > 0
                    dbo.Entry(v_b2c.nv_budget2cat_2_value.First).State = EntityState.Deleted
                End While
                ' The period values are saved in their own SaveChanges before the line itself is
                ' marked Deleted.
                dbo.SaveChanges()
            End If
        End If

        ' Jetzt die Kategorie löschen:
        dbo.Entry(v_b2c).State = EntityState.Deleted
        dbo.SaveChanges()
        v_budget?.notify_changes()
    End Sub

    ''' <summary>
    ''' Asks how to split the line's should_amount_internal across its periods and passes True as
    ''' the second argument of SetBudgetShouldAmount. Only lines that already have period values get
    ''' the dialog.
    ''' </summary>
    Private Async Sub BudgetCategorySetDivided(v_b2c As budget_2_cat_v01)
        If IsNothing(v_b2c) = False AndAlso IsNothing(v_b2c.nv_budget2cat_2_value) = False AndAlso v_b2c.nv_budget2cat_2_value.Count > 0 Then
            ' Aufteilung in Werte:
            Dim _myText As New StringBuilder
            ' The amount is formatted with "N", so the message shows the current culture's number
            ' format.
            _myText.AppendLine(String.Format("Wollen Sie den Vorgabewert {0} für alle {1} Perioden aufteilen?",
                                             v_b2c.should_amount_internal.ToString("N"), v_b2c.nv_budget2cat_2_value.Count.ToString))
            _myText.AppendLine("Hinweis: Wenn 'Ja, mit überschreiben' gewählt wurde werden alle Werte ersetzt, mit 'Nein, ohne überschreiben' werden nur Werte gleich 0 ersetzt.")
            _myText.AppendLine("Beispiel: Vorgabewert 100€ für 12 Perioden wird (100/12) 8,33€ als Zielwert für jede Periode übernommen.")
            ' MessageDialogStyle=2  -> mdsAffirmativeAndNegativeAndSingleAuxiliary
            Dim mySettings As New MetroDialogSettings() With {
                .AffirmativeButtonText = "Ja, mit überschreiben",
                .NegativeButtonText = "Nein",
                .FirstAuxiliaryButtonText = "Nein, ohne überschreiben"}

            ' The dialog goes on whichever window is active, not on MainWindow, so it can appear
            ' over an open editor window.
            Dim metroWindow As MetroWindow = Application.Current.Windows.OfType(Of Window).SingleOrDefault(Function(x) x.IsActive)
            Dim result As MessageDialogResult = Await metroWindow.ShowMessageAsync("Vorgabewert aufteilen", _myText.ToString,
                                                                                   MessageDialogStyle.AffirmativeAndNegativeAndSingleAuxiliary, mySettings)

            ' Affirmative passes True as the third argument to overwrite all values;
            ' FirstAuxiliary passes False, which the message text describes as replacing only
            ' values equal to 0. Nein or any other result changes nothing.
            Select Case result
                Case MessageDialogResult.Affirmative
                    SetBudgetShouldAmount(v_b2c, True, True)
                Case MessageDialogResult.FirstAuxiliary
                    SetBudgetShouldAmount(v_b2c, True, False)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Same dialog as BudgetCategorySetDivided, but SetBudgetShouldAmount gets False as its second
    ''' argument, matching the message that the full amount is set for every period.
    ''' </summary>
    Private Async Sub BudgetCategorySetAll(v_b2c As budget_2_cat_v01)
        If IsNothing(v_b2c) = False AndAlso IsNothing(v_b2c.nv_budget2cat_2_value) = False AndAlso v_b2c.nv_budget2cat_2_value.Count > 0 Then
            ' Aufteilung in Werte:
            Dim _myText As New StringBuilder
            _myText.AppendLine(String.Format("Wollen Sie den Vorgabewert {0} für alle {1} Perioden definieren?",
                                             v_b2c.should_amount_internal.ToString("N"), v_b2c.nv_budget2cat_2_value.Count.ToString))
            _myText.AppendLine("Hinweis: Wenn 'Ja, mit überschreiben' gewählt wurde werden alle Werte ersetzt, mit 'Nein, ohne überschreiben' werden nur Werte gleich 0 ersetzt.")
            _myText.AppendLine("Beispiel: Vorgabewert 100€ für 12 Perioden wird 100€ als Zielwert für jede Periode übernommen.")
            ' MessageDialogStyle=2  -> mdsAffirmativeAndNegativeAndSingleAuxiliary
            Dim mySettings As New MetroDialogSettings() With {
                .AffirmativeButtonText = "Ja, mit überschreiben",
                .NegativeButtonText = "Nein",
                .FirstAuxiliaryButtonText = "Nein, ohne überschreiben"}

            ' As in BudgetCategorySetDivided, the dialog is attached to the active window.
            Dim metroWindow As MetroWindow = Application.Current.Windows.OfType(Of Window).SingleOrDefault(Function(x) x.IsActive)
            Dim result As MessageDialogResult = Await metroWindow.ShowMessageAsync("Vorgabewert setzen", _myText.ToString,
                                                                                   MessageDialogStyle.AffirmativeAndNegativeAndSingleAuxiliary, mySettings)

            ' The third argument again carries the overwrite choice; Nein falls through with no
            ' change.
            Select Case result
                Case MessageDialogResult.Affirmative
                    SetBudgetShouldAmount(v_b2c, False, True)
                Case MessageDialogResult.FirstAuxiliary
                    SetBudgetShouldAmount(v_b2c, False, False)
            End Select
        End If

    End Sub

#End Region

End Class
End Namespace
