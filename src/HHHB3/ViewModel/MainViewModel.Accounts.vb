Imports System.Collections.Specialized
Imports System.ComponentModel
Imports MahApps.Metro.Controls.Dialogs

Namespace HHHB3.ViewModel

    Partial Public Class MainViewModel

#Region "Konten"

        ''' <summary>
        ''' Legt ein neues Konto im übergebenen Ordner an. Gespeichert wird nur, wenn der Dialog
        ''' bestätigt wird und das Konto gültig ist.
        ''' </summary>
        Private Sub KontoAdd(p As folder_v01)
            If p Is Nothing Then Return

            Dim lv_konto As New konto_v01 With {.bezeichnung = "Neues Konto", .parent_folder_id = p.fol_id}
            Dim lv_frm As New frm_konto_addedit With {.Title = "Konto hinzufügen", .DataContext = lv_konto}
            lv_frm.ShowDialog()

            If lv_frm.DialogResult = True AndAlso lv_konto.IsValid Then
                ' Ohne Buchungen ist der Kontostand der Startwert.
                lv_konto.Totalamount_Calculate()
                ' __konten ist die Local-Sammlung des Kontexts, das Hinzufügen legt das Konto dort an.
                __konten.Add(lv_konto)
                dbo.SaveChanges()
                dbo.ChangeTracker.DetectChanges()
            End If
        End Sub

        ''' <summary>
        ''' Neues Konto ohne vorher gewählten Ordner: es kommt in den aktuellen aktiven Ordner,
        ''' ohne aktuellen Ordner in den ersten.
        ''' </summary>
        Private Sub KontoAddDirect()
            If Folders_Aktiv Is Nothing OrElse Folders_Aktiv.Count = 0 Then Return
            If Folders_Aktiv.CurrentItem Is Nothing Then Folders_Aktiv.MoveCurrentToFirst()
            KontoAdd(TryCast(Folders_Aktiv.CurrentItem, folder_v01))
        End Sub

        ''' <summary>
        ''' Konten werden nur in aktive Ordner gelegt.
        ''' </summary>
        Private Function KontoCanAdd(p As folder_v01) As Boolean
            If p Is Nothing Then Return False
            Return p.aktiv.GetValueOrDefault(False)
        End Function

        ''' <summary>
        ''' Ein Konto kann nur gelöscht werden, wenn keine Buchung (auch keine Transferbuchung),
        ''' kein Sparziel, keine Wiederholungsbuchung und keine Vorlage mehr darauf verweist.
        ''' </summary>
        Private Function KontoCanDelete(p As konto_v01) As Boolean
            If p Is Nothing Then Return False
            If p.nv_kto_2_trans.Count > 0 OrElse p.nv_kto_2_trans_transfer.Count > 0 Then Return False
            If p.nv_kto_2_savingtargets.Count > 0 Then Return False
            If __transactions_repeat.Any(Function(x) x.konto_id = p.kto_id OrElse Nullable.Equals(x.to_konto_id, p.kto_id)) Then Return False
            If __transactions_template.Any(Function(x) x.konto_id = p.kto_id OrElse Nullable.Equals(x.to_konto_id, p.kto_id)) Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Bearbeitet das Konto im Dialog. BeginEdit vor dem Dialog, damit ein Abbruch die alten
        ''' Werte zurückholt.
        ''' </summary>
        Private Sub KontoEdit(p As konto_v01)
            If p Is Nothing Then Return

            p.BeginEdit()
            Dim lv_frm As New frm_konto_addedit With {.Title = "Konto bearbeiten", .DataContext = p}
            lv_frm.ShowDialog()

            If lv_frm.DialogResult = True AndAlso p.IsValid Then
                p.EndEdit()
                ' Der Startwert kann sich geändert haben.
                p.Totalamount_Calculate()
                dbo.SaveChanges()
                dbo.ChangeTracker.DetectChanges()
                ' Aktiv oder Ordner können sich geändert haben, die Kontenlisten werden neu gefiltert.
                __konten_CollectionChanged(Me, Nothing)
                ChartsLoadAndUpdate()
            Else
                p.CancelEdit()
            End If
        End Sub

        Private Sub KontoImage(p As konto_v01)
            If p IsNot Nothing Then
                ' A Nothing result from the dialog leaves the existing symbol untouched.
                Dim tmpStream As Byte() = mod_help.get_symbol_from_dialog()
                If tmpStream IsNot Nothing Then
                    p.symbol = tmpStream
                    dbo.SaveChanges()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Filtert die Buchungsansicht des Kontos auf seinen aktuellen Zeitraum. Ein Zeitraum aus
        ''' __timeframes_view mit scope D/M/Y und count n zeigt die letzten n Tage/Monate/Jahre bis
        ''' heute und später; ohne passenden Zeitraum oder mit count 0 werden alle Buchungen gezeigt.
        ''' Bei einem benutzerdefinierten Zeitraum (userdef_count) gelten die eingegebenen
        ''' ShowFrom/ShowTo.
        ''' </summary>
        Private Sub KontoFilterView(p As konto_v01)
            If p Is Nothing Then Return

            Dim lv_timeframe = __timeframes_view.FirstOrDefault(Function(x) x.Id = p.TimeFrameCurrent)
            If lv_timeframe Is Nothing Then
                p.SetShowDates("", "")
            ElseIf Not lv_timeframe.userdef_count Then
                Dim lv_from As Date? = konto_timeframe_start(lv_timeframe, Date.Today)
                p.SetShowDates(If(lv_from.HasValue, lv_from.Value.ToShortDateString, ""), "")
            End If

            konto_filter_apply(p)
        End Sub

        ''' <summary>
        ''' Wendet den erweiterten Filter des Kontos (filter_ext_definition) an, wenn
        ''' FilterExtendedUse gesetzt ist, zusammen mit dem angezeigten Zeitraum. Ohne
        ''' FilterExtendedUse bleibt nur der Zeitraum.
        ''' </summary>
        Private Sub FilterKontoViewExtended(p As konto_v01)
            If p Is Nothing Then Return
            konto_filter_apply(p)
        End Sub

        ''' <summary>
        ''' Beginn eines Ansichtszeitraums: v_today minus count Einheiten des scope. Nothing heißt
        ''' ohne untere Grenze.
        ''' </summary>
        Private Shared Function konto_timeframe_start(v_timeframe As cls_timeframe, v_today As Date) As Date?
            If v_timeframe Is Nothing OrElse v_timeframe.count <= 0 Then Return Nothing
            Select Case v_timeframe.scope
                Case "D"
                    Return v_today.AddDays(-v_timeframe.count)
                Case "M"
                    Return v_today.AddMonths(-v_timeframe.count)
                Case "Y"
                    Return v_today.AddYears(-v_timeframe.count)
                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Setzt den Filter von cvMixedChildren: Datum zwischen ShowFrom und ShowTo ("-" oder kein
        ''' Datum = offen) und, bei FilterExtendedUse, filter_ext_definition.Matches.
        ''' </summary>
        Private Sub konto_filter_apply(v_konto As konto_v01)
            Dim lv_from, lv_to As Date
            Dim lv_has_from = Date.TryParse(v_konto.ShowFrom, lv_from)
            Dim lv_has_to = Date.TryParse(v_konto.ShowTo, lv_to)
            Dim lv_ext As cls_filter_extended = If(v_konto.FilterExtendedUse, v_konto.filter_ext_definition, Nothing)

            With v_konto.cvMixedChildren
                ' A WPF collection view throws if Filter is set while an item is being added or
                ' edited, so the filter is left as it is in that case.
                If .IsAddingNew OrElse .IsEditingItem Then Return
                .Filter = Function(o As Object) As Boolean
                              Dim lv_trans = TryCast(o, transactions_v01)
                              If lv_trans Is Nothing Then Return False
                              If lv_has_from AndAlso lv_trans.datum.Date < lv_from.Date Then Return False
                              If lv_has_to AndAlso lv_trans.datum.Date > lv_to.Date Then Return False
                              Return lv_ext Is Nothing OrElse lv_ext.Matches(lv_trans)
                          End Function
            End With
            v_konto.ChangeFilterNecessary = False
        End Sub

        ''' <summary>
        ''' Statistik über die markierten Buchungen des Kontos, ohne Markierung über die angezeigten
        ''' (gefilterten) Buchungen. Beträge sind aus Sicht des Kontos (EffectiveAmountForKonto).
        ''' StdDev ist die Standardabweichung der Grundgesamtheit.
        ''' </summary>
        Private Sub KontoStatistikRibbon(p As konto_v01)
            If p Is Nothing Then Return

            Dim lv_bookings As IEnumerable(Of transactions_v01)
            If p.SelectedObject IsNot Nothing AndAlso p.SelectedObject.Count > 0 Then
                lv_bookings = p.SelectedObject
            Else
                lv_bookings = p.cvMixedChildren.OfType(Of transactions_v01)()
            End If
            Dim lv_amounts As List(Of Decimal) = lv_bookings.Select(Function(x) x.EffectiveAmountForKonto(p)).
                                                              Where(Function(x) x.HasValue).Select(Function(x) x.Value).ToList()

            With p
                .Stat_Count = lv_amounts.Count
                If lv_amounts.Count = 0 Then
                    .Stat_Min = 0
                    .Stat_Max = 0
                    .Stat_Sum = 0
                    .Stat_Avg = 0
                    .Stat_StdDev = 0
                    Return
                End If
                Dim lv_sum As Decimal = lv_amounts.Sum()
                Dim lv_avg As Decimal = lv_sum / lv_amounts.Count
                Dim lv_variance As Decimal = lv_amounts.Sum(Function(x) (x - lv_avg) * (x - lv_avg)) / lv_amounts.Count
                .Stat_Min = lv_amounts.Min()
                .Stat_Max = lv_amounts.Max()
                .Stat_Sum = lv_sum
                .Stat_Avg = lv_avg
                .Stat_StdDev = CDec(Math.Sqrt(CDbl(lv_variance)))
            End With
        End Sub

        Private Function KontoStatistikRibbonCanExecute(p As konto_v01) As Boolean
            If p Is Nothing Then Return False
            If p.SelectedObject IsNot Nothing AndAlso p.SelectedObject.Count > 0 Then Return True
            Return p.cvMixedChildren IsNot Nothing AndAlso Not p.cvMixedChildren.IsEmpty
        End Function

#End Region

#Region "Buchungen"

        ''' <summary>
        ''' Bearbeitet eine Buchung im Buchungsdialog (wie TransactionAdd). Bei einem Kontowechsel
        ''' werden altes und neues Konto neu berechnet.
        ''' </summary>
        Private Async Sub TransactionEdit(p As transactions_v01)
            If p Is Nothing Then Return

            ' The accounts before the edit, so that an account that loses the booking is
            ' recalculated as well.
            Dim lv_konto_ids As New List(Of Integer?) From {p.konto_id, p.to_konto_id}
            Dim trans_win_edit As New frm_transaction_addedit

            p.BeginEdit()
            With trans_win_edit
                .Title = "Buchung bearbeiten"
                .DataContext = p
                .ShowDialog()

                If .DialogResult = True Then
                    If SettingsCurrent.active_status = True Then
                        p.transstatus_id = Await check_status(.cmb_status.SelectedItem, .cmb_status.Text)
                    End If
                    If SettingsCurrent.active_person = True Then
                        p.person_id = Await check_person(.cmb_person.SelectedItem, .cmb_person.Text)
                    End If
                    If SettingsCurrent.active_receiver = True Then
                        p.receiver_id = Await check_receiver(.cmb_empf.SelectedItem, .cmb_empf.Text)
                    End If

                    If transaction_consistency_checker(p) = True Then
                        p.EndEdit()
                        p.TotAmountCalc()
                        dbo.SaveChanges()
                        dbo.ChangeTracker.DetectChanges()

                        lv_konto_ids.Add(p.konto_id)
                        lv_konto_ids.Add(p.to_konto_id)
                        KontenCalculate(lv_konto_ids)
                        p.Collection_CollectionChanged(Me, Nothing)
                        dbo.SaveChanges()
                    Else
                        cls_logger.v_logger.Error("Transaction Consistency Check failed")
                        p.CancelEdit()
                    End If
                Else
                    p.CancelEdit()
                End If
            End With
            trans_win_edit = Nothing

            ChartsLoadAndUpdate()
            Konto_set_stati_all()
            RecalculateAllSavingTargets()
        End Sub

        ''' <summary>
        ''' Berechnet die Kontostände der Konten mit diesen Ids neu: Konto und Zielkonto der
        ''' geänderten Buchungen. Nothing (kein Zielkonto) wird übergangen.
        ''' </summary>
        Private Sub KontenCalculate(v_konto_ids As IEnumerable(Of Integer?))
            For Each kt In __konten.Where(Function(x) v_konto_ids.Contains(x.kto_id))
                kt.Totalamount_Calculate()
            Next
        End Sub

#End Region

#Region "Wiederholungsbuchungen"

        ''' <summary>
        ''' Legt eine Wiederholungsbuchung an. v_obj(0) ist der interne Typname, v_obj(1) optional
        ''' das Konto. Die erste Fälligkeit ist das im Dialog gewählte Datum.
        ''' </summary>
        Private Async Sub TransactionRepeatAdd(p As Object())
            Dim lv_frm As New frm_transactionrepeat_addedit
            Dim lv_transrep As New transactions_repeat_v01

            Dim lv_typ As String = ""
            Dim lv_konto As konto_v01 = Nothing
            If p IsNot Nothing Then
                lv_typ = p(0).ToString
                If p.Length > 1 Then lv_konto = TryCast(p(1), konto_v01)
            End If
            If lv_typ = "" Then lv_typ = "aus"

            ' First throws if no type has this internal name.
            lv_transrep.transtyp_id = (From x In __typen Where x.internal_name = lv_typ).First.typ_id

            If lv_konto Is Nothing Then
                ' Falls back to the first active account; TransactionRepeatAddCanExecute ensures one
                ' exists.
                If Konten_Aktiv.CurrentItem Is Nothing Then Konten_Aktiv.MoveCurrentToFirst()
                lv_konto = CType(Konten_Aktiv.CurrentItem, konto_v01)
            End If
            lv_transrep.konto_id = lv_konto.kto_id
            ' Without a timeframe the series could never be booked, so the first one is preset.
            If __timeframes.Count > 0 Then lv_transrep.rep_timeframe_id = __timeframes.First.Id

            With lv_frm
                .Title = "Wiederholungsbuchung hinzufügen"
                .DataContext = lv_transrep
                .ShowDialog()

                If .DialogResult = True Then
                    If SettingsCurrent.active_status = True Then
                        lv_transrep.transstatus_id = acc_id_or_nothing(Await check_status(.cmb_status.SelectedItem, .cmb_status.Text))
                    End If
                    If SettingsCurrent.active_person = True Then
                        lv_transrep.person_id = acc_id_or_nothing(Await check_person(.cmb_person.SelectedItem, .cmb_person.Text))
                    End If
                    If SettingsCurrent.active_receiver = True Then
                        lv_transrep.receiver_id = acc_id_or_nothing(Await check_receiver(.cmb_empf.SelectedItem, .cmb_empf.Text))
                    End If

                    If transactionrepeat_consistency_checker(lv_transrep) AndAlso TransactionRepeatConsistencyCheck(lv_transrep) Then
                        Transactions_Repeat.AddNewItem(lv_transrep)
                        Transactions_Repeat.CommitNew()
                        dbo.SaveChanges()
                        dbo.ChangeTracker.DetectChanges()
                    Else
                        cls_logger.v_logger.Error("Repeat Transaction Consistency Check failed")
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Löscht die markierten Kategoriezeilen einer Wiederholungsbuchung nach Rückfrage.
        ''' v_obj(0) ist die Wiederholungsbuchung, v_obj(1) die markierten Zeilen (Liste oder eine
        ''' Zeile).
        ''' </summary>
        Private Async Sub TransactionRepeatCatDelete(p As Object())
            If p Is Nothing Then Return
            Dim lv_transrep = TryCast(p(0), transactions_repeat_v01)
            If lv_transrep Is Nothing Then Return
            Dim lv_items As List(Of transrep_2_kat) = acc_selected_list(Of transrep_2_kat)(p(1))
            If lv_items.Count = 0 Then Return

            Dim lv_msg As New Text.StringBuilder
            lv_msg.AppendLine("Wollen Sie die folgenden Kategorien innerhalb der Wiederholungsbuchung löschen?")
            For Each item In lv_items
                If item.category Is Nothing Then
                    lv_msg.AppendLine(getCatBezeichnungById(item.category_id))
                Else
                    lv_msg.AppendLine(item.category.bezeichnung)
                End If
            Next

            If Await acc_ask_yes_no("Eintrag löschen", lv_msg.ToString) Then
                For Each item In lv_items
                    ' Rows not yet in the context (new series) are only taken out of the series.
                    If Not __trep2k.Remove(item) Then lv_transrep.categories_amount.Remove(item)
                Next
                lv_transrep.Collection_CollectionChanged(Me, Nothing)
                dbo.SaveChanges()
            End If
        End Sub

        ''' <summary>
        ''' Bearbeitet eine Wiederholungsbuchung im Dialog; Abbruch stellt die alten Werte wieder her.
        ''' </summary>
        Private Async Sub TransactionRepeatEdit(p As transactions_repeat_v01)
            If p Is Nothing Then Return

            Dim lv_frm As New frm_transactionrepeat_addedit
            p.BeginEdit()
            With lv_frm
                .Title = "Wiederholungsbuchung bearbeiten"
                .DataContext = p
                .ShowDialog()

                If .DialogResult = True Then
                    If SettingsCurrent.active_status = True Then
                        p.transstatus_id = acc_id_or_nothing(Await check_status(.cmb_status.SelectedItem, .cmb_status.Text))
                    End If
                    If SettingsCurrent.active_person = True Then
                        p.person_id = acc_id_or_nothing(Await check_person(.cmb_person.SelectedItem, .cmb_person.Text))
                    End If
                    If SettingsCurrent.active_receiver = True Then
                        p.receiver_id = acc_id_or_nothing(Await check_receiver(.cmb_empf.SelectedItem, .cmb_empf.Text))
                    End If

                    If transactionrepeat_consistency_checker(p) AndAlso TransactionRepeatConsistencyCheck(p) Then
                        p.EndEdit()
                        dbo.SaveChanges()
                        dbo.ChangeTracker.DetectChanges()
                        p.Collection_CollectionChanged(Me, Nothing)
                        ' Due date or counts may have changed, so the upcoming view is filtered again.
                        __transactions_repeat_CollectionChanged(Me, Nothing)
                    Else
                        cls_logger.v_logger.Error("Repeat Transaction Consistency Check failed")
                        p.CancelEdit()
                    End If
                Else
                    p.CancelEdit()
                End If
            End With
        End Sub

        Private Sub TransactionRepeatEditIndirect()
            TransactionRepeatEdit(TryCast(Transactions_Repeat.CurrentItem, transactions_repeat_v01))
        End Sub

        ''' <summary>
        ''' Speichert eine in der Übersicht geänderte Wiederholungsbuchung nach Rückfrage, sonst
        ''' werden die Änderungen verworfen.
        ''' </summary>
        Private Async Sub TransactionRepeatSaveChanges(p As transactions_repeat_v01)
            If p Is Nothing Then Return

            If Await acc_ask_yes_no("Änderungen speichern", "Wollen Sie die Änderungen an der Wiederholungsbuchung speichern?") Then
                If transactionrepeat_consistency_checker(p) AndAlso TransactionRepeatConsistencyCheck(p) Then
                    p.EndEdit()
                    dbo.SaveChanges()
                Else
                    p.CancelEdit()
                End If
            Else
                p.CancelEdit()
            End If
            __transactions_repeat_CollectionChanged(Me, Nothing)
        End Sub

        Private Async Sub TransactionsRepeatDelete()
            Dim lv_items = acc_selected_list(Of transactions_repeat_v01)(TransRepSelectedItems)
            If lv_items.Count = 0 Then Return

            Dim lv_text As String
            If lv_items.Count = 1 Then
                lv_text = "Wollen Sie die gewählte Wiederholungsbuchung löschen?"
            Else
                lv_text = String.Format("Wollen Sie die gewählten {0} Wiederholungsbuchungen löschen?", lv_items.Count)
            End If

            If Await acc_ask_yes_no("Löschvorgang bestätigen", lv_text) Then
                ' Removing from the Local collection marks the series and its rows for deletion.
                For Each item In lv_items
                    __transactions_repeat.Remove(item)
                Next
                TransRepSelectedItems.Clear()
                dbo.SaveChanges()
            End If
        End Sub

        ''' <summary>
        ''' Kopiert die markierten Wiederholungsbuchungen mit ihren Kategorien und Schlagworten.
        ''' </summary>
        Private Async Sub TransactionsRepeatDuplicate()
            Dim lv_items = acc_selected_list(Of transactions_repeat_v01)(TransRepSelectedItems)
            If lv_items.Count = 0 Then Return

            Dim lv_text As String
            If lv_items.Count = 1 Then
                lv_text = "Wollen Sie die gewählte Wiederholungsbuchung duplizieren?"
            Else
                lv_text = String.Format("Wollen Sie die gewählten {0} Wiederholungsbuchungen duplizieren?", lv_items.Count)
            End If

            If Await acc_ask_yes_no("Vervielfältigung bestätigen", lv_text) Then
                For Each item In lv_items
                    Dim lv_new As New transactions_repeat_v01 With {
                        .comment = item.comment, .datum = item.datum, .faelligkeit = item.faelligkeit,
                        .auto_book = item.auto_book, .user_confirm = item.user_confirm,
                        .konto_id = item.konto_id, .to_konto_id = item.to_konto_id, .transtyp_id = item.transtyp_id,
                        .transstatus_id = item.transstatus_id, .receiver_id = item.receiver_id, .person_id = item.person_id,
                        .rep_timeframe_id = item.rep_timeframe_id, .rep_timeframe_userdef = item.rep_timeframe_userdef,
                        .rep_max_count = item.rep_max_count, .rep_act_count = item.rep_act_count,
                        .rep_count_infinite = item.rep_count_infinite}
                    ' New rows, so the originals stay with the source series.
                    For Each t2k In item.categories_amount
                        lv_new.categories_amount.Add(New transrep_2_kat With {.amount = t2k.amount, .category_id = t2k.category_id})
                    Next
                    For Each t2t In item.tags
                        lv_new.tags.Add(New transrep_tag_v01 With {.tagid = t2t.tagid, .bezeichnung_help = t2t.bezeichnung_help})
                    Next
                    Transactions_Repeat.AddNewItem(lv_new)
                    Transactions_Repeat.CommitNew()
                    dbo.SaveChanges()
                Next
            End If
        End Sub

#End Region

#Region "Buchungsvorlagen"

        ''' <summary>
        ''' Löscht die markierten Kategoriezeilen einer Vorlage nach Rückfrage. v_obj(0) ist die
        ''' Vorlage, v_obj(1) die markierten Zeilen (Liste oder eine Zeile).
        ''' </summary>
        Private Async Sub TransactionTemplateCatDelete(p As Object())
            If p Is Nothing Then Return
            Dim lv_template = TryCast(p(0), transactions_template_v01)
            If lv_template Is Nothing Then Return
            Dim lv_items As List(Of transtemp_2_kat) = acc_selected_list(Of transtemp_2_kat)(p(1))
            If lv_items.Count = 0 Then Return

            Dim lv_msg As New Text.StringBuilder
            lv_msg.AppendLine("Wollen Sie die folgenden Kategorien innerhalb der Vorlage löschen?")
            For Each item In lv_items
                If item.nv_cat_2_transtemp_back Is Nothing Then
                    lv_msg.AppendLine(getCatBezeichnungById(item.category_id))
                Else
                    lv_msg.AppendLine(item.nv_cat_2_transtemp_back.bezeichnung)
                End If
            Next

            If Await acc_ask_yes_no("Eintrag löschen", lv_msg.ToString) Then
                For Each item In lv_items
                    If Not __ttemp2k.Remove(item) Then lv_template.nv_transtemp_2_kat.Remove(item)
                Next
                lv_template.Collection_CollectionChanged(Me, Nothing)
                dbo.SaveChanges()
            End If
        End Sub

        ''' <summary>
        ''' Kopiert die markierten Vorlagen mit ihren Kategorien und Schlagworten.
        ''' </summary>
        Private Async Sub TransactionTemplateDuplicate()
            Dim lv_items = acc_selected_list(Of transactions_template_v01)(TransTempSelectedItems)
            If lv_items.Count = 0 Then Return

            Dim lv_text As String
            If lv_items.Count = 1 Then
                lv_text = "Wollen Sie die gewählte Vorlage duplizieren?"
            Else
                lv_text = String.Format("Wollen Sie die gewählten {0} Vorlagen duplizieren?", lv_items.Count)
            End If

            If Await acc_ask_yes_no("Vervielfältigung bestätigen", lv_text) Then
                For Each item In lv_items
                    Dim lv_new As New transactions_template_v01 With {
                        .bezeichnung = item.bezeichnung, .comment = item.comment, .color = item.color, .symbol = item.symbol,
                        .totamount = item.totamount, .konto_id = item.konto_id, .to_konto_id = item.to_konto_id,
                        .transtyp_id = item.transtyp_id, .transstatus_id = item.transstatus_id,
                        .receiver_id = item.receiver_id, .person_id = item.person_id}
                    For Each t2k In item.nv_transtemp_2_kat
                        lv_new.nv_transtemp_2_kat.Add(New transtemp_2_kat With {.amount = t2k.amount, .category_id = t2k.category_id})
                    Next
                    For Each t2t In item.nv_transtemp_2_tag
                        lv_new.nv_transtemp_2_tag.Add(New transtemp_tag_v01 With {.tagid = t2t.tagid, .bezeichnung_help = t2t.bezeichnung_help})
                    Next
                    Transactions_Template.AddNewItem(lv_new)
                    Transactions_Template.CommitNew()
                    dbo.SaveChanges()
                Next
            End If
        End Sub

        Private Sub TransactionTemplateEditIndirect()
            TransactionTemplateEdit(TryCast(Transactions_Template.CurrentItem, transactions_template_v01))
        End Sub

        ''' <summary>
        ''' Speichert eine in der Übersicht geänderte Vorlage nach Rückfrage, sonst werden die
        ''' Änderungen verworfen.
        ''' </summary>
        Private Async Sub TransactionTemplateSaveChanges(p As transactions_template_v01)
            If p Is Nothing Then Return

            If Await acc_ask_yes_no("Änderungen speichern", "Wollen Sie die Änderungen an der Vorlage speichern?") Then
                If transactiontemplate_consistency_checker(p) Then
                    p.EndEdit()
                    dbo.SaveChanges()
                Else
                    p.CancelEdit()
                End If
            Else
                p.CancelEdit()
            End If
            p.Collection_CollectionChanged(Me, Nothing)
        End Sub

        Private Async Sub TransactionsTemplateDelete()
            Dim lv_items = acc_selected_list(Of transactions_template_v01)(TransTempSelectedItems)
            If lv_items.Count = 0 Then Return

            Dim lv_text As String
            If lv_items.Count = 1 Then
                lv_text = "Wollen Sie die gewählte Vorlage löschen?"
            Else
                lv_text = String.Format("Wollen Sie die gewählten {0} Vorlagen löschen?", lv_items.Count)
            End If

            If Await acc_ask_yes_no("Löschvorgang bestätigen", lv_text) Then
                For Each item In lv_items
                    __transactions_template.Remove(item)
                Next
                TransTempSelectedItems.Clear()
                dbo.SaveChanges()
            End If
        End Sub

#End Region

#Region "Stapelbuchung"

        ''' <summary>
        ''' Bucht jede noch nicht ausgeführte Zeile des Stapels mit Betrag und Kategorie als Buchung
        ''' (Kategorie und, falls gesetzt, Schlagwort der Zeile) und markiert sie als ausgeführt.
        ''' Zeilen ohne Betrag oder Kategorie bleiben stehen.
        ''' </summary>
        Private Async Sub TransactionsStackExecute()
            Dim lv_view = StackTransactions.StackTransactions
            ' An open row of the grid is committed first so that it is booked as well.
            If lv_view.IsAddingNew Then lv_view.CommitNew()
            If lv_view.IsEditingItem Then lv_view.CommitEdit()

            Dim lv_rows = lv_view.OfType(Of transactions_stack)().Where(Function(x) Not x.State_Executed).ToList()
            If lv_rows.Count = 0 Then Return

            If Not Await acc_ask_yes_no("Stapelbuchung durchführen", String.Format("Wollen Sie die {0} offenen Buchungen des Stapels durchführen?", lv_rows.Count)) Then Return

            Dim lv_done As Integer = 0
            For Each row In lv_rows
                If row.cont_amount = 0 OrElse row.cont_category_id = 0 Then Continue For

                Dim lv_trans = row.cont_transaction
                ' The split and the tag are added only to a consistent booking, so a row that
                ' failed stays as it was and can be booked again.
                If transaction_consistency_checker(lv_trans) Then
                    lv_trans.nv_trans_t2k.Add(New trans_2_kat With {.amount = row.cont_amount, .category_id = row.cont_category_id})
                    If row.cont_tag_id <> 0 Then
                        lv_trans.nv_trans_transtag.Add(New trans_tag_v01 With {.tagid = row.cont_tag_id})
                    End If
                    lv_trans.TotAmountCalc()

                    Transactions.AddNewItem(lv_trans)
                    Transactions.CommitNew()
                    dbo.SaveChanges()

                    If lv_trans.nv_kto_2_trans_back IsNot Nothing Then lv_trans.nv_kto_2_trans_back.Totalamount_Calculate()
                    If lv_trans.nv_kto_2_trans_transfer_back IsNot Nothing Then lv_trans.nv_kto_2_trans_transfer_back.Totalamount_Calculate()
                    lv_trans.NotifyPropertyChanged("tags_str")
                    dbo.SaveChanges()

                    row.State_Executed = True
                    lv_done += 1
                Else
                    cls_logger.v_logger.Error("Stack Transaction Consistency Check failed")
                End If
            Next

            MessageAdd(New message_v01("Stapelbuchung", $"Es wurden {lv_done} von {lv_rows.Count} Buchungen des Stapels durchgeführt", False, 1, 0, False))
            ChartsLoadAndUpdate()
            Konto_set_stati_all()
            RecalculateAllSavingTargets()
        End Sub

        ''' <summary>
        ''' Leert den Stapel. Sind noch nicht ausgeführte Zeilen darin, wird vorher gefragt.
        ''' </summary>
        Private Async Sub TransactionsStackReset()
            Dim lv_view = StackTransactions.StackTransactions
            If lv_view.IsAddingNew Then lv_view.CancelNew()
            If lv_view.IsEditingItem Then lv_view.CancelEdit()

            If lv_view.OfType(Of transactions_stack)().Any(Function(x) Not x.State_Executed) Then
                If Not Await acc_ask_yes_no("Stapel zurücksetzen", "Der Stapel enthält noch nicht durchgeführte Buchungen. Wollen Sie den Stapel trotzdem leeren?") Then Return
            End If

            ' Only the rows: the view also holds the grid's new-row placeholder, which cannot be
            ' removed.
            For Each row In lv_view.OfType(Of transactions_stack)().ToList()
                lv_view.Remove(row)
            Next
        End Sub

#End Region

#Region "Status, Person, Empfänger aus den Dialogen"

        ''' <summary>
        ''' Id des gewählten Status; ist ein neuer Name eingegeben, wird nach Rückfrage ein neuer
        ''' Status angelegt. Sonst 0.
        ''' </summary>
        Private Async Function check_status(selectedItem As Object, text As String) As Task(Of Integer)
            Dim lv_status = TryCast(selectedItem, trans_status_v01)
            If lv_status IsNot Nothing Then Return lv_status.status_id

            Dim lv_new As New trans_status_v01 With {.aktiv = True, .bezeichnung = text, .predefined = False}
            If Await add_lookup_direct(text, lv_new, TransStatus_Aktiv, "Status", "den neuen Status", "keinen neuen Status", "eines Status") Then
                Return lv_new.status_id
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Id der gewählten Person; ist ein neuer Name eingegeben, wird nach Rückfrage eine neue
        ''' Person angelegt. Sonst 0.
        ''' </summary>
        Private Async Function check_person(selectedItem As Object, text As String) As Task(Of Integer)
            Dim lv_person = TryCast(selectedItem, person_v01)
            If lv_person IsNot Nothing Then Return lv_person.pers_id

            Dim lv_new As New person_v01 With {.aktiv = True, .bezeichnung = text, .predefined = False}
            If Await add_lookup_direct(text, lv_new, Persons_Aktiv, "Person", "die neue Person", "keine neue Person", "einer Person") Then
                Return lv_new.pers_id
            End If
            Return 0
        End Function

        ''' <summary>
        ''' Id des gewählten Empfängers; ist ein neuer Name eingegeben, wird nach Rückfrage ein
        ''' neuer Empfänger angelegt. Sonst 0.
        ''' </summary>
        Private Async Function check_receiver(selectedItem As Object, text As String) As Task(Of Integer)
            Dim lv_receiver = TryCast(selectedItem, receiver_v01)
            If lv_receiver IsNot Nothing Then Return lv_receiver.rec_id

            Return Await add_receiver_direct(text)
        End Function

        ''' <summary>
        ''' Fragt wie add_receiver_direct, ob ein neuer Eintrag (Person, Status) mit dem eingegebenen
        ''' Namen angelegt werden soll, und legt v_new_item dann über die View an und speichert; die Id
        ''' ist danach gesetzt. Für den gerade laufenden Vorgang wird kein eigener Dialog angeboten.
        ''' </summary>
        Private Async Function add_lookup_direct(v_bezeichnung As String, v_new_item As Object, v_view As ListCollectionView,
                                                v_art As String, v_neu As String, v_kein As String, v_ohne As String) As Task(Of Boolean)
            ' An empty, blank or missing name returns False without asking (the entry's Required name
            ' would refuse it on saving). Callers treat 0 as a booking without this entry.
            If String.IsNullOrWhiteSpace(v_bezeichnung) Then Return False

            Dim msg As New Text.StringBuilder
            msg.AppendLine($"Wollen Sie {v_neu} {v_bezeichnung} anlegen?")
            msg.AppendLine($"Hinweis: Wenn Sie {v_kein} anlegen wird die Buchung ohne Angabe {v_ohne} durchgeführt.")

            ' Any answer other than "Ja" counts as "Nein".
            If Not Await acc_ask_yes_no($"{v_art} anlegen", msg.ToString) Then Return False

            v_view.AddNewItem(v_new_item)
            v_view.CommitNew()
            ' The id is read only after SaveChanges, so a key filled in by the database is
            ' already set.
            dbo.SaveChanges()
            Return True
        End Function

#End Region

#Region "Hilfen"

        ''' <summary>
        ''' Ja/Nein-Rückfrage über den MahApps-Dialog im Hauptfenster; True nur bei "Ja".
        ''' </summary>
        Private Async Function acc_ask_yes_no(v_title As String, v_message As String) As Task(Of Boolean)
            Dim mySettings As New MetroDialogSettings() With {
                                                .AffirmativeButtonText = "Ja",
                                                .NegativeButtonText = "Nein"
                                            }
            Dim result = Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, v_title, v_message, MessageDialogStyle.AffirmativeAndNegative, mySettings)
            Return result = MessageDialogResult.Affirmative
        End Function

        ''' <summary>
        ''' Die Elemente vom Typ T aus einer Auswahl (Liste oder einzelnes Element) als eigene Liste,
        ''' damit beim Löschen nicht über die sich ändernde Auswahl gelaufen wird. Nothing-Einträge
        ''' fallen weg.
        ''' </summary>
        Private Shared Function acc_selected_list(Of T As Class)(v_selection As Object) As List(Of T)
            Dim lv_list = TryCast(v_selection, IList)
            If lv_list Is Nothing Then
                Dim lv_item = TryCast(v_selection, T)
                Return If(lv_item Is Nothing, New List(Of T), New List(Of T) From {lv_item})
            End If
            Return lv_list.OfType(Of T)().ToList()
        End Function

        ''' <summary>
        ''' 0 aus check_* heißt "kein Eintrag"; Wiederholungsbuchungen speichern das als Nothing.
        ''' </summary>
        Private Shared Function acc_id_or_nothing(v_id As Integer) As Integer?
            If v_id = 0 Then Return Nothing
            Return v_id
        End Function

#End Region

    End Class

End Namespace
