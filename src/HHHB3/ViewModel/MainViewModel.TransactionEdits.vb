Imports HHHB3.updateSystemDotNet.Controller
Imports System.Data.Entity
Imports System.Data
Imports HHHB3.excelwriter
Imports GalaSoft.MvvmLight.Messaging
Imports MahApps.Metro.Controls.Dialogs
Imports MahApps.Metro.Controls
Imports NLog
Imports machine_client_v01
Imports System.Text
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports System.Windows.Controls
Imports LiveCharts.Geared
Imports HHHB3.Messages
Imports Microsoft.WindowsAPICodePack.Dialogs.Controls
Imports System.IO
Imports GeneralHelpersVb
Imports System.Windows.Documents
Imports HHHB3.HHHB3.ViewModel
Imports System.Windows


Namespace HHHB3.ViewModel

    Partial Public Class MainViewModel

        ''' <summary>
        ''' diese function sollte direkt anstelle der funktion add_receiver ausgeführt werden
        ''' dadurch wird für den entsprechenden vorgang kein modal dialog angeboten
        ''' </summary>
        ''' <param name="v_bezeichnung"></param>
        ''' <returns></returns>
        Private Async Function add_receiver_direct(ByVal v_bezeichnung As String) As Task(Of Integer)
            ' An empty, blank or missing name returns 0 without asking (the receiver's Required name
            ' would refuse it on saving). Callers treat 0 as a booking without a payee.
            If Not String.IsNullOrWhiteSpace(v_bezeichnung) Then
                Dim msg As New Text.StringBuilder
                msg.AppendLine($"Wollen Sie den neuen Empfänger {v_bezeichnung} anlegen?")
                msg.AppendLine("Hinweis: Wenn Sie keinen neuen Empfänger anlegen wird die Buchung ohne Angabe eines Empfängers durchgeführt.")
                Dim mySettings As New MetroDialogSettings() With {
                                                    .AffirmativeButtonText = "Ja",
                                                    .NegativeButtonText = "Nein"
                                                }
                Dim result = Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Empfänger anlegen", msg.ToString, MessageDialogStyle.AffirmativeAndNegative, mySettings)

                ' Any answer other than "Ja" also returns 0, so closing the dialog counts as
                ' "Nein".
                If result = MessageDialogResult.Affirmative Then
                    ' neuer empfänger soll auch angelegt werden
                    Dim new_rec As New receiver_v01 With {
                        .aktiv = True,
                        .bezeichnung = v_bezeichnung,
                        .predefined = False
                    }
                    Receivers_Aktiv.AddNewItem(new_rec)
                    Receivers_Aktiv.CommitNew()
                    ' rec_id is read only after SaveChanges, so a key filled in by the database is
                    ' already set on new_rec.
                    dbo.SaveChanges()
                    Return new_rec.rec_id
                Else
                    ' der neue empfänger soll nicht angelegt werden
                    Return 0
                End If
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        '''löschen einer auswahl von TRANSACTIONS vom SEARCH
        '''bei regulärer ausführung werden die hauptpageviews neugeladen (ansonsten von transactions nur soviel wieviel momentan angezeigt werden)
        ''' </summary>
        ''' <param name="v_obj">liste der datensätze die gelöscht werden sollen</param>
        Private Async Sub TransactionsDeleteSearch(ByVal v_obj As Collections.Generic.IList(Of Object))
            If Not v_obj Is Nothing AndAlso v_obj.Count > 0 Then


                ' The loop below shrinks its own copy, so the caller's v_obj is left untouched.
                Dim objList = New List(Of Object)(v_obj)
                Dim myMetroWindow = CType(Application.Current.MainWindow, MainWindow)

                Dim holdmsgtext As String = Nothing
                If objList.Count = 1 Then
                    holdmsgtext = "Wollen Sie die gewählte Buchung löschen?"
                Else
                    ' With 3 selected this reads "Wollen Sie die gewählten 3 Buchungen löschen?".
                    holdmsgtext = "Wollen Sie die gewählten {0} Buchungen löschen?"
                    holdmsgtext = String.Format(holdmsgtext, objList.Count.ToString)
                End If

                Dim mySettings = New MetroDialogSettings() With {
                                              .AffirmativeButtonText = "Ja",
                                              .NegativeButtonText = "Nein"
                                             }

                Dim result = Await DialogManager.ShowMessageAsync(myMetroWindow, "Löschvorgang bestätigen", holdmsgtext, MessageDialogStyle.AffirmativeAndNegative, mySettings)

                If result = MessageDialogResult.Affirmative Then
                    Do While objList.Count > 0
                        ' Every element must be a transactions_v01, otherwise the cast throws.
                        Dim tmp = CType(objList.First, transactions_v01)
                        dbo.m_transactions_v01.Remove(tmp)
                        dbo.ChangeTracker.DetectChanges()
                        objList.Remove(tmp)
                        tmp = Nothing
                    Loop
                    ' All removals are written in one SaveChanges, so either all deletions are
                    ' saved or none.
                    dbo.SaveChanges()
                End If
                ' This runs even when the user declined. Search results can come from several
                ' accounts, so every account is recalculated.
                For Each kt In __konten
                    ' notify die konten das sich wert geändert hat
                    kt.Totalamount_Calculate()
                    kt.notify_kontovaluechange()
                Next
                ChartsLoadAndUpdate()
                Konto_set_stati_all()
                RecalculateAllSavingTargets()
                ' The menu belongs to the open search page: its search runs again, so the deleted
                ' rows, the count and the sum leave the page.
                SearchExecute(TryCast(MenuCurrentObject, searchdefinition_v01))
            End If
        End Sub

        ''' <summary>
        ''' wird beim löschen von transactions aufgerufen
        ''' </summary>
        ''' <param name="v_kto">konto von welchem Transaktion gelöscht werden soll</param>
        Private Async Sub TransactionsDelete(ByVal v_kto As konto_v01)
            If v_kto Is Nothing Then
                Exit Sub
            End If

            Dim myMetroWindow = CType(Application.Current.MainWindow, MainWindow)

            Dim holdmsgtext As String = Nothing
            If v_kto.SelectedObject.Count = 1 Then
                holdmsgtext = "Wollen Sie die gewählte Buchung löschen?"
            Else
                holdmsgtext = "Wollen Sie die gewählten {0} Buchungen löschen?"
                holdmsgtext = String.Format(holdmsgtext, v_kto.SelectedObject.Count.ToString)
            End If

            Dim mySettings = New MetroDialogSettings() With {
                                          .AffirmativeButtonText = "Ja",
                                          .NegativeButtonText = "Nein"
                                         }

            Dim result = Await DialogManager.ShowMessageAsync(myMetroWindow, "Löschvorgang bestätigen", holdmsgtext, MessageDialogStyle.AffirmativeAndNegative, mySettings)

            If result = MessageDialogResult.Affirmative Then

                ' The removals below empty the account's own selection list. SelectedObject must
                ' really be a List(Of transactions_v01), otherwise the cast throws.
                With CType(v_kto.SelectedObject, List(Of transactions_v01))
                    Do While .Count > 0
                        Dim tmp = .First

                        'damit im controller die doks entsprechend gelöscht werden können
                        If tmp.nv_trans_2_doc IsNot Nothing AndAlso tmp.nv_trans_2_doc.Count > 0 Then
                            ' This loop only ends if removing from DocumentList also drops the
                            ' entry from tmp.nv_trans_2_doc. Files are deleted from the repository
                            ' before the booking is removed.
                            Do While tmp.nv_trans_2_doc.Count > 0
                                DocRepositoryManager(tmp.nv_trans_2_doc.First.path, Dokmanager_action.delete)
                                DocumentList.Remove(tmp.nv_trans_2_doc.First)
                            Loop
                        End If
                        ' The account ids are kept because tmp is removed and cleared before the
                        ' totals are recalculated.
                        Dim konto_id = tmp.konto_id
                        Dim to_konto_id = tmp.to_konto_id
                        dbo.m_transactions_v01.Remove(tmp)
                        dbo.ChangeTracker.DetectChanges()
                        .Remove(tmp)
                        tmp = Nothing

                        ' Every konto_id must exist in __konten, otherwise kt is Nothing and the
                        ' next call throws.
                        Dim kt = __konten.Where(Function(x) x.kto_id = konto_id).FirstOrDefault
                        kt.Totalamount_Calculate()
                        ' A transfer changes two accounts, so the target account is recalculated
                        ' as well.
                        If to_konto_id.HasValue Then
                            Dim kt2 = __konten.Where(Function(x) x.kto_id = to_konto_id.Value).FirstOrDefault
                            kt2.Totalamount_Calculate()
                        End If
                    Loop
                    ' All deletions are saved together after every booking has been removed from
                    ' the context.
                    dbo.SaveChanges()
                End With

            End If

            ' notify konto das sich wert geändert hat
            v_kto.notify_kontovaluechange()
            ChartsLoadAndUpdate()
            Konto_set_stati_all()
            RecalculateAllSavingTargets()
        End Sub

        ''' <summary>
        ''' wird beim duplizieren einer TRANSACTION aufgerufen
        ''' </summary>
        ''' <param name="v_kto"></param>
        Private Async Sub TransactionDuplicate(ByVal v_kto As konto_v01)
            If v_kto Is Nothing Then
                Exit Sub
            End If

            Dim myMetroWindow = CType(Application.Current.MainWindow, MainWindow)

            Dim holdmsgtext As String = Nothing
            If v_kto.SelectedObject.Count = 1 Then
                holdmsgtext = "Wollen Sie die gewählte Buchung duplizieren?"
            Else
                holdmsgtext = "Wollen Sie die gewählten {0} Buchungen duplizieren?"
                holdmsgtext = String.Format(holdmsgtext, v_kto.SelectedObject.Count.ToString)
            End If

            Dim mySettings = New MetroDialogSettings() With {
                                          .AffirmativeButtonText = "Ja",
                                          .NegativeButtonText = "Nein"
                                         }

            Dim result = Await DialogManager.ShowMessageAsync(myMetroWindow, "Vervielfältigung bestätigen", holdmsgtext, MessageDialogStyle.AffirmativeAndNegative, mySettings)

            If result = MessageDialogResult.Affirmative Then
                ' Only the listed fields are copied. The key and the document links
                ' (nv_trans_2_doc) are not, so the copy gets its own key and no documents.
                For Each trns In v_kto.SelectedObject
                    Dim newtrns As New transactions_v01
                    newtrns.comment = trns.comment
                    newtrns.datum = trns.datum
                    newtrns.konto_id = trns.konto_id
                    newtrns.to_konto_id = trns.to_konto_id
                    newtrns.transtyp_id = trns.transtyp_id
                    newtrns.transstatus_id = trns.transstatus_id

                    newtrns.receiver_id = trns.receiver_id
                    newtrns.person_id = trns.person_id

                    ' dto.nv_trans_t2k , amount , category_id
                    ' damit die trans_2_kat beziehungen zu transaction entstehen , werden nicht die navigation properties unverändert zugewiesen, sondern neue
                    For Each nt2k In trns.nv_trans_t2k
                        ' New rows are built so the originals stay attached to the source booking.
                        ' Reusing them would move them to the copy.
                        Dim holdt2k As New trans_2_kat With {
                           .amount = nt2k.amount,
                           .category_id = nt2k.category_id
                            }
                        newtrns.nv_trans_t2k.Add(holdt2k)
                        holdt2k = Nothing
                    Next


                    ' dto.nv_trans_transtag, bezeichnung_help, tagid
                    ' damit die trans_tag_v01 beziehungen zu transaction entstehen, werden nicht die navigation properties unverändert zugewiesen, sondern neue
                    For Each ntag In trns.nv_trans_transtag

                        Dim holdtrns_tag As New trans_tag_v01 With {
                            .bezeichnung_help = ntag.bezeichnung_help,
                            .tagid = ntag.tagid
                            }
                        newtrns.nv_trans_transtag.Add(holdtrns_tag)
                        holdtrns_tag = Nothing
                    Next

                    ' The total is computed only after all category amounts have been added.
                    newtrns.TotAmountCalc()

                    Transactions.AddNewItem(newtrns)
                    Transactions.MoveCurrentToLast()
                    Transactions.CommitNew()
                    ' Each copy is saved on its own. If a later save fails, earlier copies are
                    ' already stored. A transfer changes its target account as well.
                    dbo.SaveChanges()
                    KontenCalculate({newtrns.konto_id, newtrns.to_konto_id})
                    dbo.SaveChanges()
                Next
            End If

            ' notify konto das sich wert geändert hat
            v_kto.Totalamount_Calculate()
            v_kto.notify_kontovaluechange()

            ChartsLoadAndUpdate()
            Konto_set_stati_all()
            RecalculateAllSavingTargets()
        End Sub

        ''' <summary>
        ''' wird beim Verändern und speichern einer Transaction auf der hauptpage aufgerufen
        ''' </summary>
        Private Async Sub TransactionSaveChanges(ByVal v_trans As transactions_v01)
            If v_trans Is Nothing Then
                Exit Sub
            End If

            Dim mySettings As New MetroDialogSettings() With {.AffirmativeButtonText = "Ja",
                                                   .NegativeButtonText = "Nein"}

            Dim result = Await DialogManager.ShowMessageAsync(TryCast(Application.Current.MainWindow, MainWindow), "Änderungen speichern", "Wollen Sie die Änderungen an der Buchung speichern?", MessageDialogStyle.AffirmativeAndNegative, mySettings)
            If result = MessageDialogResult.Affirmative Then
                ' Only bookings that pass the consistency check are saved. A failing booking goes
                ' back to its values from before the edit. The target account is taken before the
                ' check, which clears it when the type is no longer a transfer.
                Dim lv_konto_ids As Integer?() = {v_trans.konto_id, v_trans.to_konto_id}
                If transaction_consistency_checker(v_trans) = True Then
                    v_trans.EndEdit()
                    dbo.SaveChanges()
                    KontenCalculate(lv_konto_ids)
                    dbo.SaveChanges()
                Else
                    v_trans.CancelEdit()
                End If
                v_trans.EndEdit()
            Else
                ' die Änderungen sollen verworfen werden
                v_trans.CancelEdit()
            End If
            ' Charts and saving targets are refreshed whether the changes were saved or discarded.
            ChartsLoadAndUpdate()
            RecalculateAllSavingTargets()
        End Sub

    End Class
End Namespace
