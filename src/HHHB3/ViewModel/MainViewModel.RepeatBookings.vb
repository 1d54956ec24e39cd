' Runs recurring bookings and adds single transactions for the main view model.
' TransactionRepeatExecute books the next event of the selected recurring booking after a yes/no
' prompt. Transactions_RepExecute walks every recurring booking and books each due occurrence
' until the due date is in the future or the count limit is reached, writing progress into the
' shared field v_prgmsg_transrep_execute, which the Canceled handler closes. Both paths move
' faelligkeit on via transrep_calc_bookingdate, re-apply the upcoming view's filter and sort, and
' save through dbo. TransactionAdd fills a transaction from presets, shows the edit form, checks
' it, saves it and refreshes balances, charts and saving targets.
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.Command
Imports GalaSoft.MvvmLight.Messaging
Imports LiveCharts
Imports LiveCharts.Wpf
Imports System.ComponentModel
Imports HHHB3.PieChartsViewModel
Imports System.Data.Entity
Imports HHHB3.PopUps
Imports System.Windows
Imports System.Text
Imports System.Data.SqlClient
Imports updateSystemDotNet
Imports System.Windows.Media.Animation
Imports System.IO
Imports System.Data.Entity.Core.Objects
Imports HHHB3.PopUps.SearchDocument
Imports System.Data.Entity.Infrastructure
Imports MahApps.Metro.Controls.Dialogs

Namespace HHHB3.ViewModel
    Partial Public Class MainViewModel
        Inherits ViewModelBase
#Region "Transactions_Repeat"

        ''' <summary>
        ''' Manual single run. It returns silently when nothing is selected or the user answers
        ''' Nein. Any other outcome ends in either the success or the failure dialog.
        ''' </summary>
        Private Async Sub TransactionRepeatExecute()
            Dim i_trans As transactions_repeat_v01 = Transactions_Repeat.CurrentItem

            If i_trans Is Nothing Then Return
            Dim v_dialogsettings = New MetroDialogSettings() With {
                .AffirmativeButtonText = "Ja",
                .NegativeButtonText = "Nein"
                }
            Dim v_mainwindow As MainWindow = Application.Current.MainWindow

            Dim result As MessageDialogResult = Await DialogManager.ShowMessageAsync(v_mainwindow, "Manuelle Durchführung bestätigen", "Nächstes Event der selektierten Buchung durchführen?", MessageDialogStyle.AffirmativeAndNegative, v_dialogsettings)
            If result <> MessageDialogResult.Affirmative Then Return
            ' AndAlso short-circuits, so the count check runs first and no booking is attempted at
            ' the limit. For example, with rep_max_count 3 and rep_act_count 3, trans_rep_execute
            ' is never called and the failure dialog appears. A False result from
            ' trans_rep_execute also leads to the failure dialog.
            If (i_trans.rep_count_infinite = True OrElse i_trans.rep_act_count < i_trans.rep_max_count) AndAlso trans_rep_execute(i_trans) = True Then
                If i_trans.rep_count_infinite <> True Then i_trans.rep_act_count += 1
                ' First throws when no timeframe has this Id, whereas the batch run uses
                ' FirstOrDefault and logs the problem instead.
                Dim __timeframe As cls_timeframe = __timeframes.First(Function(x) x.Id = i_trans.rep_timeframe_id)
                i_trans.faelligkeit = transrep_calc_bookingdate(__timeframe, i_trans.datum, i_trans.faelligkeit, i_trans.rep_timeframe_userdef)
                ' A ListCollectionView rejects a Filter change during an AddNew or EditItem
                ' transaction, so the filter is only reassigned outside one. Reassigning it makes
                ' the view re-evaluate the changed due date.
                If Not (Transactions_RepeatUpcoming.IsAddingNew Or Transactions_RepeatUpcoming.IsEditingItem) Then
                    Transactions_RepeatUpcoming.Filter = AddressOf Filters.TransRepUpcoming
                End If
                ' Each call appends a further descending faelligkeit entry to the view's
                ' SortDescriptions.
                Transactions_RepeatUpcoming.SortDescriptions.Add(New SortDescription("faelligkeit", ListSortDirection.Descending))
                ' Persists the incremented count and the new due date together.
                dbo.SaveChanges()
                Await DialogManager.ShowMessageAsync(v_mainwindow, "Buchung erfolgreich", "Nächtes Event der Wiederholungsbuchung erfolgreich durchgeführt", MessageDialogStyle.Affirmative)
            Else
                Await DialogManager.ShowMessageAsync(v_mainwindow, "Buchung fehlgeschlagen", "Fehler bei der Durchführung des nächsten Events der Buchung", MessageDialogStyle.Affirmative)
            End If
        End Sub


        ''' <summary>
        ''' Batch catch-up over all recurring bookings. A booking counts as due when its due date is
        ''' unset or not later than now. Due bookings are booked repeatedly until their next date
        ''' lies in the future.
        ''' </summary>
        Public Async Sub Transactions_RepExecute()

            ' v_transcounter counts every booking examined, due or not. v_bookingdone counts
            ' single booking events, so one overdue booking can add several.
            Dim v_transcounter As Integer = 0
            Dim v_bookingdone As Integer = 0

            If Transactions_Repeat.Count = 0 Then Return
            Dim v_mainwindow As MainWindow = Application.Current.MainWindow

            ' Kept in a field so the Canceled handler can close it through its Schließen button.
            v_prgmsg_transrep_execute = Await DialogManager.ShowProgressAsync(v_mainwindow, "Wiederholungsbuchungen", "Buchungen werden jetzt durchgeführt", True, New MetroDialogSettings() With {.NegativeButtonText = "Schließen"})
            v_prgmsg_transrep_execute.SetIndeterminate()
            Dim msg As New StringBuilder
            For Each objReference As transactions_repeat_v01 In Transactions_Repeat
                v_transcounter += 1
                ' CDate("0:00:00") equals Date's default value, so an unset faelligkeit is treated
                ' as due. Or evaluates both sides, which is harmless here.
                If objReference.faelligkeit = CDate("0:00:00") Or objReference.faelligkeit <= Date.Now() Then
                    Dim __timeframe As cls_timeframe = __timeframes.FirstOrDefault(Function(x) x.Id = objReference.rep_timeframe_id)

                    ' Without a timeframe, the booking is reported in the message list, the
                    ' progress text and the log, then skipped without booking or saving.
                    If __timeframe Is Nothing Then
                        MessageAdd(New message_v01("Wiederholungsbuchung Fehler", "Zeitspanne der Wiederholungsbuchung konnte nicht ermittelt werden", True, 1, 1, True))
                        msg.AppendLine("Zeitspanne der Wiederholungsbuchung konnte nicht ermittelt werden")
                        v_prgmsg_transrep_execute.SetMessage(msg.ToString)
                        cls_logger.v_logger.Error("Timespan of TransRep is nothing occured in object booking id: " & objReference.trans_rep_id.ToString)
                    Else
                        ' An unset due date starts at datum, so the first occurrence is booked for
                        ' the start date.
                        If objReference.faelligkeit = CDate("0:00:00") Then
                            objReference.faelligkeit = objReference.datum
                        End If
                        ' The loop ends only because transrep_calc_bookingdate returns a later
                        ' date each pass. For example, if it advances a monthly booking by one
                        ' month and faelligkeit lies three months back, three bookings are made in
                        ' one run.
                        Do Until objReference.faelligkeit > Date.Now()
                            If objReference.rep_count_infinite = True Then
                                ' infinite repeat
                                trans_rep_execute(objReference)
                                objReference.faelligkeit = transrep_calc_bookingdate(__timeframe, objReference.datum, objReference.faelligkeit, objReference.rep_timeframe_userdef)
                                msg.AppendLine("Buchung durchgeführt")
                                v_prgmsg_transrep_execute.SetMessage(msg.ToString)
                                v_bookingdone += 1
                            Else
                                ' only max count repeat
                                If objReference.rep_act_count < objReference.rep_max_count Then
                                    trans_rep_execute(objReference)
                                    objReference.faelligkeit = transrep_calc_bookingdate(__timeframe, objReference.datum, objReference.faelligkeit, objReference.rep_timeframe_userdef)
                                    objReference.rep_act_count += 1
                                    msg.AppendLine("Buchung durchgeführt")
                                    v_prgmsg_transrep_execute.SetMessage(msg.ToString)
                                    v_bookingdone += 1
                                Else
                                    Exit Do
                                End If
                            End If
                        Loop
                        ' Saves once per due booking, after its whole catch-up loop.
                        dbo.SaveChanges()
                    End If
                End If
            Next
            msg.AppendLine($"Alle Buchungen überprüft, es wurden {v_transcounter} Buchungen geprüft und {v_bookingdone} durchgeführt")
            v_prgmsg_transrep_execute.SetMessage(msg.ToString)
            msg = Nothing
            MessageAdd(New message_v01("Wiederholungsbuchungen", $"Es wurden {v_transcounter} Buchungen geprüft und {v_bookingdone} durchgeführt", False, 1, 0, False))
            ' Same rule as in the manual run: the filter is only reassigned outside an add or edit
            ' transaction.
            If Not (Transactions_RepeatUpcoming.IsAddingNew Or Transactions_RepeatUpcoming.IsEditingItem) Then
                Transactions_RepeatUpcoming.Filter = AddressOf Filters.TransRepUpcoming
            End If
            Transactions_RepeatUpcoming.SortDescriptions.Add(New SortDescription("faelligkeit", ListSortDirection.Descending))
            ' The dialog closes by itself only when nothing was booked; otherwise it stays open
            ' with the log until the user clicks Schließen.
            If v_bookingdone = 0 Then
                Await v_prgmsg_transrep_execute.CloseAsync
            End If
        End Sub



        ''' <summary>
        ''' Fires on the dialog's negative button and closes the dialog.
        ''' </summary>
        Private Async Sub v_prgmsg_transrep_execute_Canceled(sender As Object, e As EventArgs) Handles v_prgmsg_transrep_execute.Canceled
            Await v_prgmsg_transrep_execute.CloseAsync
        End Sub

#End Region
#Region "Transactions"
        ''' <summary>
        ''' Adds a transaction from <see cref="frm_transaction_addedit"/>
        ''' Reads preset value and calls the edit form
        ''' Runs consistency check on add and saves the db
        ''' </summary>
        ''' <param name="v_obj">object containing the direction @ [0] and the konto @ [1]</param>
        Private Async Sub TransactionAdd(Optional v_obj() As Object = Nothing, Optional v_doc As documents_v01 = Nothing, Optional v_transtemp As transactions_v01 = Nothing)
            ' The doc comment describes v_obj. v_transtemp, when given, is used as the transaction
            ' itself, and the default and preset block below is skipped.
            Dim trans_win_addedit As New frm_transaction_addedit
            Dim transaction_act As transactions_v01
            If v_transtemp Is Nothing Then
                transaction_act = New transactions_v01
            Else
                transaction_act = v_transtemp
            End If

            Dim v_str_direction As String = ""
            Dim v_konto As konto_v01 = Nothing


            If v_obj IsNot Nothing Then
                ' v_obj(0) must not be Nothing because ToString is called on it. TryCast leaves
                ' v_konto Nothing when v_obj(1) is not a konto_v01.
                v_str_direction = v_obj(0).ToString()
                v_konto = TryCast(v_obj(1), konto_v01)
            End If
            ' The second condition always holds here, so only v_transtemp decides whether defaults
            ' and presets apply.
            If v_transtemp Is Nothing And transaction_act IsNot Nothing Then
                If v_str_direction = "" Then
                    v_str_direction = "aus"
                End If
                Dim __trans_typ As New trans_typ_v01
                ' First throws if no type has this internal_name, for example when __typen lacks
                ' "aus".
                __trans_typ = (From _a In __typen Where _a.internal_name = v_str_direction).First
                If transaction_act.transtyp_id = 0 Then
                    transaction_act.transtyp_id = __trans_typ.typ_id
                End If
                __trans_typ = Nothing
                If v_konto Is Nothing Then
                    ' Falls back to the first active account. If Konten_Aktiv is empty,
                    ' CurrentItem stays Nothing and reading kto_id throws.
                    If Konten_Aktiv.CurrentItem Is Nothing Then Konten_Aktiv.MoveCurrentToFirst()
                    transaction_act.konto_id = CType(Konten_Aktiv.CurrentItem, konto_v01).kto_id
                Else
                    transaction_act.konto_id = v_konto.kto_id
                End If
                With transaction_act
                    ' Zero ids and the default date mean "no preset", so those fields keep their
                    ' values.
                    If preset_date <> CDate("0:00:00") Then
                        .datum = preset_date
                    End If
                    If SettingsCurrent.active_person = True Then
                        If preset_person_id <> 0 Then .person_id = preset_person_id
                    End If
                    If SettingsCurrent.active_receiver = True Then
                        If preset_receiver_id <> 0 Then .receiver_id = preset_receiver_id
                    End If
                    If SettingsCurrent.active_status = True Then
                        If preset_status_id <> 0 Then .transstatus_id = preset_status_id
                    End If
                End With
            End If
            ' DocRepositoryManager runs with the add action for every document in the collection,
            ' including any already attached to a template.
            If v_doc IsNot Nothing Then
                transaction_act.nv_trans_2_doc.Add(v_doc)
                For Each document As documents_v01 In transaction_act.nv_trans_2_doc
                    document.path = DocRepositoryManager(document.path, Dokmanager_action.add)
                Next
            End If
            With trans_win_addedit
                .Title = "Buchung hinzufügen"
                .DataContext = transaction_act
                ' ShowDialog blocks until the form closes; only a DialogResult of True leads to
                ' saving.
                .ShowDialog()
                If .DialogResult = True Then
                    If SettingsCurrent.active_status = True Then
                        ' Each check_* call turns the combo box selection, or the typed text, into
                        ' the id that is stored.
                        transaction_act.transstatus_id = Await check_status(.cmb_status.SelectedItem, .cmb_status.Text)
                    End If
                    If SettingsCurrent.active_person = True Then
                        transaction_act.person_id = Await check_person(.cmb_person.SelectedItem, .cmb_person.Text)
                    End If
                    If SettingsCurrent.active_receiver = True Then
                        transaction_act.receiver_id = Await check_receiver(.cmb_empf.SelectedItem, .cmb_empf.Text)
                    End If
                    ' A failed check throws out of this Async Sub. The exception text says the
                    ' program will end.
                    If transaction_consistency_checker(transaction_act) = True Then
                        Transactions.AddNewItem(transaction_act)
                        Transactions.CommitNew()

                        ' The first save persists the new transaction before the account
                        ' notification and the total recalculations. The second SaveChanges stores
                        ' whatever those recalculations changed.
                        dbo.SaveChanges()
                        transaction_act.nv_kto_2_trans_back.notify_kontovaluechange()
                        dbo.ChangeTracker.DetectChanges()
                        transaction_act.TotAmountCalc()

                        If Not transaction_act.nv_kto_2_trans_back Is Nothing Then
                            transaction_act.nv_kto_2_trans_back.Totalamount_Calculate()
                        End If
                        ' For a transfer, the target account's total is recalculated as well.
                        If Not transaction_act.nv_kto_2_trans_transfer_back Is Nothing Then
                            transaction_act.nv_kto_2_trans_transfer_back.Totalamount_Calculate()
                        End If
                        transaction_act.NotifyPropertyChanged("tags_str")
                        dbo.SaveChanges()
                        If SettingsCurrent.basic_transaction_sound = True Then System.Media.SystemSounds.Beep.Play()
                    Else
                        cls_logger.v_logger.Error("Transaction Consistency Check failed")
                        Throw New Exception("Validierung der Transaktion fehlgeschlagen, um Fehler zu vermeiden wird das Programm beendet")
                    End If
                End If
            End With
            trans_win_addedit = Nothing
            ' These refreshes run whether or not the dialog was confirmed.
            ChartsLoadAndUpdate()
            Konto_set_stati_all()
            RecalculateAllSavingTargets()
        End Sub

#End Region

    End Class
End Namespace
