' Handles actions on transactions picked in a search result (setting fields on many at once,
' deleting, duplicating) and adds or edits transaction templates through a modal form. Each action
' writes through the shared context dbo and then refreshes derived state: account balances via
' KontenCalculate, the charts, account statuses and saving targets. The delete and duplicate
' actions then rerun the search so the result list shows the change. All methods are Async Sub, so
' callers cannot await them, and an exception thrown after an Await goes to the UI synchronization
' context.
Imports System.Collections.ObjectModel
Imports GalaSoft.MvvmLight.CommandWpf
Imports HHHB3.HHHB3.DBModel
Imports HHHB3.HHHB3.Model
Imports System.Data.Entity

Imports System.Data.Entity.SqlServer
Imports System.Data.Entity.Migrations
Imports System.Data.Entity.Core.Objects
Imports GalaSoft.MvvmLight
Imports System.Windows
Imports MahApps.Metro.Controls.Dialogs
Imports MahApps.Metro.Controls

Namespace HHHB3.ViewModel
    Partial Public Class MainViewModel
        Inherits ViewModelBase
        ' SearchExecute

        Private Async Sub SearchMultiEdit(v_searchdef As searchdefinition_v01)
            If v_searchdef IsNot Nothing Then
                ' An empty selection ends the method before any dialog is shown.
                If v_searchdef.SelectedObject.Count = 0 Then
                    Exit Sub
                End If

                ' The dialog returns a pair: Item1 is the confirmation, and Item2 holds the new
                ' values, each with its own _active flag.
                Dim item = Await MultiEditDefinitionandDialog()

                If item.Item1 = True Then
                    For Each row In v_searchdef.SelectedObject

                        row.BeginEdit()

                        With item.Item2

                            ' Only fields whose flag is set are overwritten. For example, with
                            ' Datum_active True and Status_active False, every row gets the new
                            ' date and keeps its own transstatus_id.
                            If .Datum_active = True Then
                                row.datum = .Datum
                            End If

                            If .Person_active = True Then
                                row.person_id = .PersonId
                            End If

                            If .Receiver_active = True Then
                                row.receiver_id = .ReceiverId
                            End If

                            If .Status_active = True Then
                                row.transstatus_id = .StatusId
                            End If

                        End With

                        row.EndEdit()

                    Next

                    ' One SaveChanges stores all edited rows together, after the loop.
                    dbo.SaveChanges()

                    dbo.ChangeTracker.DetectChanges()

                    ChartsLoadAndUpdate()
                    Konto_set_stati_all()
                    RecalculateAllSavingTargets()

                End If
            End If

        End Sub

        ''' <summary>
        ''' Asks for confirmation, deletes the selected transactions, recalculates the balances of
        ''' the accounts they touched and reruns the search.
        ''' </summary>
        Private Async Sub SearchTransactionDelete(v_searchdefinition As searchdefinition_v01)
            If v_searchdefinition IsNot Nothing Then

                Dim str_message As String

                ' Exactly one selected row gets the singular question; any other count is put into
                ' the plural text.
                If v_searchdefinition.SelectedObject.Count = 1 Then
                    str_message = "Wollen Sie die gewählte Buchung löschen?"
                Else
                    str_message = "Wollen Sie die gewählten {0} Buchungen löschen?"
                    str_message = String.Format(str_message, v_searchdefinition.SelectedObject.Count.ToString)
                End If

                Dim mySettings = New MetroDialogSettings() With {.AffirmativeButtonText = "Ja", .NegativeButtonText = "Nein"}

                Dim result = Await DialogManager.ShowMessageAsync(CType(Application.Current.MainWindow, MainWindow), "Löschvorgang bestätigen", str_message, MessageDialogStyle.AffirmativeAndNegative, mySettings)


                ' Only "Ja" deletes; "Nein" or closing the dialog skips to the refresh below.
                If result = MessageDialogResult.Affirmative _
            Then


                    ' collectns refers to the same list object as SelectedObject, so the loop
                    ' below also empties the selection.
                    Dim collectns As List(Of transactions_v01) = v_searchdefinition.SelectedObject
                    ' The accounts and target accounts of the deleted bookings, for their balances.
                    Dim lv_konto_ids = collectns.SelectMany(Function(x) {x.konto_id, x.to_konto_id}).ToList()

                    ' Each pass removes the first item from the context and then from the list, so
                    ' the loop ends when the list is empty.
                    Do While collectns.Count > 0
                        Dim objitem = collectns.First
                        dbo.m_transactions_v01.Remove(objitem)
                        dbo.ChangeTracker.DetectChanges()
                        collectns.Remove(objitem)
                        objitem = Nothing
                    Loop

                    ' The deletions are stored before KontenCalculate runs, and the second
                    ' SaveChanges stores whatever the recalculation changed. The ids were
                    ' collected before the loop because the list is empty by now; two bookings 1→2
                    ' and 1→3 give {1, 2, 1, 3}.
                    dbo.SaveChanges()
                    KontenCalculate(lv_konto_ids)
                    dbo.SaveChanges()

                End If

                ' This refresh runs whether or not the user confirmed.
                For Each kto In __konten
                    kto.notify_kontovaluechange()
                Next

                ChartsLoadAndUpdate()
                Konto_set_stati_all()
                RecalculateAllSavingTargets()

                ' The search is rerun so that deleted rows drop out of the result.
                SearchExecute(v_searchdefinition)


            End If

        End Sub


        ''' <summary>
        ''' Asks for confirmation, then creates one new transaction for each selected one, with the
        ''' same fields, category splits and tags.
        ''' </summary>
        Private Async Sub SearchTransactionDuplicate(v_searchdefinition As searchdefinition_v01)

            If v_searchdefinition IsNot Nothing Then

                Dim str_message As String

                If v_searchdefinition.SelectedObject.Count = 1 Then
                    str_message = "Wollen Sie die gewählte Buchung duplizieren?"
                Else
                    str_message = "Wollen Sie die gewählten {0} Buchungen duplizieren?"
                    str_message = String.Format(str_message, v_searchdefinition.SelectedObject.Count.ToString)
                End If

                Dim mySettings = New MetroDialogSettings() With {.AffirmativeButtonText = "Ja", .NegativeButtonText = "Nein"}

                Dim result = Await DialogManager.ShowMessageAsync(CType(Application.Current.MainWindow, MainWindow), "Vervielfältigung bestätigen", str_message, MessageDialogStyle.AffirmativeAndNegative, mySettings)

                If result = MessageDialogResult.Affirmative Then

                    For Each item In v_searchdefinition.SelectedObject

                        ' Only the listed fields are copied onto a fresh object, so the new row
                        ' does not reuse the original's entity.
                        Dim newtrans = New transactions_v01
                        newtrans.comment = item.comment
                        newtrans.datum = item.datum
                        newtrans.konto_id = item.konto_id
                        newtrans.to_konto_id = item.to_konto_id
                        newtrans.transtyp_id = item.transtyp_id
                        newtrans.transstatus_id = item.transstatus_id
                        newtrans.receiver_id = item.receiver_id
                        newtrans.person_id = item.person_id

                        ' Each split and tag is rebuilt as a new child object from its amount and
                        ' category, or its label and tag id. The children of the original stay
                        ' attached to it.
                        For Each t2k In item.nv_trans_t2k
                            Dim new_t2k = New trans_2_kat With {.amount = t2k.amount, .category_id = t2k.category_id}
                            newtrans.nv_trans_t2k.Add(new_t2k)
                            new_t2k = Nothing
                        Next

                        For Each t2t In item.nv_trans_transtag
                            Dim newtrans_transtag = New trans_tag_v01 With {.bezeichnung_help = t2t.bezeichnung_help, .tagid = t2t.tagid}
                            newtrans.nv_trans_transtag.Add(newtrans_transtag)
                            newtrans_transtag = Nothing
                        Next

                        ' The total is computed after the splits are added, so it comes from the
                        ' copied amounts.
                        newtrans.TotAmountCalc()

                        ' The copy is added through the Transactions view and committed there,
                        ' which makes it the view's last, current item.
                        Me.Transactions.AddNewItem(newtrans)
                        Me.Transactions.MoveCurrentToLast()
                        Me.Transactions.CommitNew()

                        ' SaveChanges runs once per copy, so if a later copy fails, the earlier
                        ' ones are already stored, with the balances of the copy's accounts.
                        dbo.SaveChanges()
                        ' Only the copy's own account and target account are recalculated.
                        KontenCalculate({newtrans.konto_id, newtrans.to_konto_id})
                        dbo.SaveChanges()


                    Next

                End If

                For Each kto In __konten
                    kto.notify_kontovaluechange()
                Next

                ChartsLoadAndUpdate()
                Konto_set_stati_all()
                RecalculateAllSavingTargets()

                ' The search is rerun so that the copies appear in the result.
                SearchExecute(v_searchdefinition)
            End If

        End Sub

        ''' <summary>
        ''' v_obj, when given, holds a type name at index 0 and an account at index 1. Each is used
        ''' as the default for the new template.
        ''' </summary>
        Private Async Sub TransactionTemplateAdd(Optional v_obj() As Object = Nothing)
            Dim frm_transtemplate_addnew = New frm_transactiontemplate_addedit
            Dim trans_template_addnew As New transactions_template_v01

            Dim v_Typ As String = ""
            Dim v_konto As konto_v01 = Nothing
            If Not v_obj Is Nothing Then
                v_Typ = v_obj(0).ToString
                v_konto = TryCast(v_obj(1), konto_v01)
            End If

            ' Without a type name, the template defaults to the type whose internal_name is "ein".
            If v_Typ = "" Then
                v_Typ = "ein"
            End If

            Dim trans_typ As New trans_typ_v01

            ' First throws if no entry in __typen has this internal_name.
            trans_typ = (From x In __typen Where x.internal_name = v_Typ).First
            trans_template_addnew.transtyp_id = trans_typ.typ_id
            trans_typ = Nothing

            ' Without an account argument, the template takes the active account that is currently
            ' selected, moving to the first one if none is.
            If v_konto Is Nothing = True Then
                If Konten_Aktiv.CurrentItem Is Nothing = True Then
                    Konten_Aktiv.MoveCurrentToFirst()
                End If

                trans_template_addnew.konto_id = CType(Konten_Aktiv.CurrentItem, konto_v01).kto_id
            Else
                trans_template_addnew.konto_id = v_konto.kto_id
            End If

            With frm_transtemplate_addnew
                .Title = "Vorlage-Buchung hinzufügen"
                .DataContext = trans_template_addnew
                ' ShowDialog blocks until the form closes, and the form edits the new template
                ' directly through binding.
                .ShowDialog()

                If .DialogResult = True Then

                    ' Status, person and receiver are resolved only when the settings enable them.
                    ' Each check takes the combo box's selected item and its typed text.
                    If SettingsCurrent.active_status = True Then
                        trans_template_addnew.transstatus_id = Await check_status(.cmb_status.SelectedItem, .cmb_status.Text)
                    End If

                    If SettingsCurrent.active_person = True Then
                        trans_template_addnew.person_id = Await check_person(.cmb_person.SelectedItem, .cmb_person.Text)
                    End If

                    If SettingsCurrent.active_receiver = True Then
                        trans_template_addnew.receiver_id = Await check_receiver(.cmb_empf.SelectedItem, .cmb_empf.Text)
                    End If


                    ' The template is added and saved only if it passes the check. Otherwise the
                    ' error is logged and an exception is thrown, and its message says the program
                    ' will end.
                    If transactiontemplate_consistency_checker(trans_template_addnew) _
                Then

                        Transactions_Template.AddNewItem(trans_template_addnew)
                        Transactions_Template.CommitNew()

                        dbo.SaveChanges()
                        dbo.ChangeTracker.DetectChanges()
                    Else
                        cls_logger.v_logger.Error("Template Transaction Consistency Check failed")
                        Throw New Exception("Validierung der Vorlage-Transaktion fehlgeschlagen, um Fehler zu vermeiden wird das Programm beendet")
                    End If
                End If
            End With

        End Sub


        ''' <summary>
        ''' Opens the template form on an existing template and saves the changes, or reverts them
        ''' if the dialog is cancelled.
        ''' </summary>
        Private Async Sub TransactionTemplateEdit(v_trans As transactions_template_v01)
            If v_trans IsNot Nothing Then

                Dim frm_transtemplate_edit As New frm_transactiontemplate_addedit

                ' BeginEdit is called before the form binds to v_trans, so CancelEdit can undo
                ' what the form changed.
                v_trans.BeginEdit()

                With frm_transtemplate_edit
                    .Title = "Vorlage Buchung bearbeiten"
                    .DataContext = v_trans
                    .ShowDialog()

                    ' Status, person and receiver are resolved in the same way as when adding a
                    ' template.
                    If .DialogResult = True Then

                        If SettingsCurrent.active_status = True Then
                            v_trans.transstatus_id = Await check_status(.cmb_status.SelectedItem, .cmb_status.Text)
                        End If

                        If SettingsCurrent.active_person = True Then
                            v_trans.person_id = Await check_person(.cmb_person.SelectedItem, .cmb_person.Text)
                        End If

                        If SettingsCurrent.active_receiver = True Then
                            v_trans.receiver_id = Await check_receiver(.cmb_empf.SelectedItem, .cmb_empf.Text)
                        End If

                        If transactiontemplate_consistency_checker(v_trans) _
                    Then

                            ' EndEdit commits the edit before saving, and only after the template
                            ' has passed the check.
                            v_trans.EndEdit()

                            dbo.SaveChanges()
                            dbo.ChangeTracker.DetectChanges()
                            ' update collection
                            v_trans.Collection_CollectionChanged(Me, Nothing)
                        Else

                            cls_logger.v_logger.Error("Template Transaction Consistency Check failed")
                            Throw New Exception("Validierung der Vorlage-Transaktion fehlgeschlagen, um Fehler zu vermeiden wird das Programm beendet")

                        End If
                    Else
                        ' Cancelling the dialog restores the values the template had at BeginEdit,
                        ' and nothing is saved.
                        v_trans.CancelEdit()

                    End If
                End With
            End If
        End Sub

    End Class
End Namespace
