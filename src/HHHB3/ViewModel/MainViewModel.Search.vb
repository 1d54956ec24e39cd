Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Text
Imports LiveCharts
Imports LiveCharts.Wpf
Imports MahApps.Metro.Controls.Dialogs

Namespace HHHB3.ViewModel

    Partial Public Class MainViewModel

#Region "Searches"

        ''' <summary>
        ''' Handles saved searches, reports and budgets of the main view model. Searches and budgets
        ''' are loaded from the context into views over its tracked Local collections. SearchExecute
        ''' runs a search in memory over the loaded bookings: it combines the definition's active
        ''' filters with the item chain, which SearchItemsMatch and SearchItemMatch evaluate, and
        ''' then fills the statistics through SearchStatistikSet. RepPeriodsDo computes period
        ''' reports, and ReportPrintPrepare and PrintTable turn results into FlowDocuments that
        ''' PrintFlowDocument sends to a printer. Budgets are shown through two complementary
        ''' filtered views, which __budgets_CollectionChanged refreshes after additions, removals
        ''' and archiving. Most actions end in dbo.SaveChanges on the shared context, so adding to
        ''' or removing from the Local collections is what gets written.
        ''' </summary>
        Private _Searches As ListCollectionView
        ''' <summary>
        ''' The saved searches, by name.
        ''' </summary>
        Public Property Searches As ListCollectionView
            Get
                Return _Searches
            End Get
            Set(value As ListCollectionView)
                _Searches = value
                RaisePropertyChanged("Searches")
            End Set
        End Property

        ''' <summary>
        ''' Evaluates the AND/OR/parenthesis chain of the search items (see SearchItemsMatch).
        ''' </summary>
        Private ReadOnly __search_expression As New DataTable

        ''' <summary>
        ''' Loads every definition and every search item into the context, then wraps the tracked
        ''' Local collection in a view sorted by name; Search_Entities is rebuilt with the entity
        ''' keys that SearchItemMatch understands.
        ''' </summary>
        Private Sub SearchesLoad()
            __searches.Clear()
            dbo.m_searchdefinition_v01.Load()
            ' The items are tracked too, so removing a search from Local (SearchDelete) deletes them with it.
            dbo.Set(Of searchitem_v01)().Load()
            ' __searches becomes the context's Local collection itself, so Add and Remove on it
            ' are what SaveChanges later writes as inserts and deletes.
            __searches = dbo.m_searchdefinition_v01.Local

            ' The view wraps __searches directly rather than a copy, so changes to the collection
            ' appear in the view.
            Searches = New ListCollectionView(__searches)
            Searches.SortDescriptions.Add(New SortDescription("search_bezeichnung", ListSortDirection.Ascending))

            ' Item1 is the entity_str of a search item, Item2 the name shown.
            Search_Entities.Clear()
            ' These keys must match the Case labels in SearchItemMatch; an item with any other key
            ' matches no booking.
            Search_Entities.Add(New Tuple(Of String, String)("date", "Datum"))
            Search_Entities.Add(New Tuple(Of String, String)("value", "Betrag"))
            Search_Entities.Add(New Tuple(Of String, String)("comment", "Bemerkung"))
        End Sub

        ''' <summary>
        ''' Runs the search over the loaded bookings (__transactions): every active filter of the
        ''' definition and, when there are search items, their chain must hold. SQLQuery gets a
        ''' readable text of the conditions after "HAVING", the statistics cover all results.
        ''' </summary>
        Private Sub SearchExecute(v_search As searchdefinition_v01)
            ' is_busy is set before any work and reset in Finally, so it returns to False even
            ' when a condition throws.
            If v_search Is Nothing Then Exit Sub
            v_search.is_busy = True
            ' Each active filter adds one predicate and one readable text. A booking is a result
            ' only when all predicates return True; with no predicate at all, every loaded booking
            ' is returned, because All over an empty list is True.
            Dim l_conditions As New List(Of Func(Of transactions_v01, Boolean))
            Dim l_text As New List(Of String)
            Try
                With v_search
                    ' A filter counts only when its aktiv flag is set and a value is present, so
                    ' values stored behind an inactive flag are ignored.
                    If .aktiv_category AndAlso .search_category.HasValue Then
                        Dim l_cat_ids As New List(Of Integer) From {.search_category.Value}
                        ' Subcategories of every level: the list grows while it is walked.
                        Dim i As Integer = 0
                        ' Breadth-first walk: i points to the next id whose children are appended.
                        ' Example: category 5 with children 7 and 8, and 9 under 7, gives [5],
                        ' then [5,7,8], then [5,7,8,9]. Without search_category_subcats the loop
                        ' does not run and only 5 counts.
                        While .search_category_subcats AndAlso i < l_cat_ids.Count
                            Dim l_parent = l_cat_ids(i)
                            l_cat_ids.AddRange(__categories.Where(Function(c) c.parent_cat_id.HasValue AndAlso c.parent_cat_id.Value = l_parent).Select(Function(c) c.cat_id))
                            i += 1
                        End While
                        ' A booking matches when at least one of its category links points to one
                        ' of the collected ids.
                        l_conditions.Add(Function(t) t.nv_trans_t2k.Any(Function(k) l_cat_ids.Contains(k.category_id)))
                        ' The text names the chosen category, which is always the first id; if it
                        ' is not among the loaded categories, its number is shown instead.
                        Dim l_cat = __categories.FirstOrDefault(Function(c) c.cat_id = l_cat_ids(0))
                        l_text.Add($"Kategorie = {If(l_cat?.fullname, l_cat_ids(0).ToString)}{If(.search_category_subcats, " (mit Unterkategorien)", "")}")
                    End If
                    If .aktiv_konto AndAlso .search_konto.HasValue Then
                        Dim l_id = .search_konto.Value
                        ' Each filter copies its value into its own l_id, so every predicate keeps
                        ' the value it was built with.
                        l_conditions.Add(Function(t) t.konto_id = l_id)
                        l_text.Add($"Konto = {If(__konten.FirstOrDefault(Function(x) x.kto_id = l_id)?.bezeichnung, l_id.ToString)}")
                    End If
                    If .aktiv_tokonto AndAlso .search_tokonto.HasValue Then
                        Dim l_id = .search_tokonto.Value
                        ' Here and for person, receiver and status the booking field is nullable,
                        ' so a booking without a value never matches the filter.
                        l_conditions.Add(Function(t) t.to_konto_id.HasValue AndAlso t.to_konto_id.Value = l_id)
                        l_text.Add($"zu Konto = {If(__konten.FirstOrDefault(Function(x) x.kto_id = l_id)?.bezeichnung, l_id.ToString)}")
                    End If
                    If .aktiv_person AndAlso .search_person.HasValue Then
                        Dim l_id = .search_person.Value
                        l_conditions.Add(Function(t) t.person_id.HasValue AndAlso t.person_id.Value = l_id)
                        l_text.Add($"Person = {If(__persons.FirstOrDefault(Function(x) x.pers_id = l_id)?.bezeichnung, l_id.ToString)}")
                    End If
                    If .aktiv_receiver AndAlso .search_receiver.HasValue Then
                        Dim l_id = .search_receiver.Value
                        l_conditions.Add(Function(t) t.receiver_id.HasValue AndAlso t.receiver_id.Value = l_id)
                        l_text.Add($"Empfänger = {If(__reveicer.FirstOrDefault(Function(x) x.rec_id = l_id)?.bezeichnung, l_id.ToString)}")
                    End If
                    If .aktiv_status AndAlso .search_status.HasValue Then
                        Dim l_id = .search_status.Value
                        l_conditions.Add(Function(t) t.transstatus_id.HasValue AndAlso t.transstatus_id.Value = l_id)
                        l_text.Add($"Status = {If(__status.FirstOrDefault(Function(x) x.status_id = l_id)?.bezeichnung, l_id.ToString)}")
                    End If
                    If .aktiv_typ AndAlso .search_typ.HasValue Then
                        Dim l_id = .search_typ.Value
                        l_conditions.Add(Function(t) t.transtyp_id = l_id)
                        l_text.Add($"Typ = {If(__typen.FirstOrDefault(Function(x) x.typ_id = l_id)?.bezeichnung, l_id.ToString)}")
                    End If
                    If .aktiv_tag AndAlso .search_tag.HasValue Then
                        Dim l_id = .search_tag.Value
                        l_conditions.Add(Function(t) t.nv_trans_transtag.Any(Function(x) x.tagid = l_id))
                        l_text.Add($"Schlagwort = {If(__tags.FirstOrDefault(Function(x) x.tag_id = l_id)?.bezeichnung, l_id.ToString)}")
                    End If
                    If .aktiv_time Then
                        ' Whole days: the booking's date without its time.
                        Dim l_from = .search_time_from
                        Dim l_to = .search_time_to
                        ' Either bound may be missing: only a start gives that day and later, only
                        ' an end gives up to that day, and both bounds are inclusive. The text
                        ' then leaves the missing side empty.
                        If l_from.HasValue Then l_conditions.Add(Function(t) t.datum.Date >= l_from.Value.Date)
                        If l_to.HasValue Then l_conditions.Add(Function(t) t.datum.Date <= l_to.Value.Date)
                        l_text.Add($"Datum von {l_from?.ToShortDateString} bis {l_to?.ToShortDateString}")
                    End If
                    If .aktiv_value Then
                        ' The booked amount without the sign of its type.
                        Dim l_from = .search_value_from
                        Dim l_to = .search_value_to
                        ' Both bounds are inclusive: with 10 to 50, bookings of 10 and 50 match
                        ' and 50.01 does not.
                        If l_from.HasValue Then l_conditions.Add(Function(t) t.totamount >= l_from.Value)
                        If l_to.HasValue Then l_conditions.Add(Function(t) t.totamount <= l_to.Value)
                        l_text.Add($"Betrag von {l_from?.ToString("N2")} bis {l_to?.ToString("N2")}")
                    End If
                    ' An empty or missing note switches the note filter off even when aktiv_note
                    ' is set.
                    If .aktiv_note AndAlso Not String.IsNullOrEmpty(.search_note) Then
                        Dim l_note = .search_note
                        If .search_note_exact Then
                            ' Exact mode uses String.Equals, which compares ordinally and is
                            ' case-sensitive; l_note is not empty here, so bookings without a
                            ' comment never match.
                            l_conditions.Add(Function(t) String.Equals(t.comment, l_note))
                            l_text.Add($"Bemerkung = '{l_note}'")
                        Else
                            ' Contains mode ignores case under the current culture: "miete" is
                            ' found in "Monatliche MIETE".
                            l_conditions.Add(Function(t) t.comment IsNot Nothing AndAlso t.comment.IndexOf(l_note, StringComparison.CurrentCultureIgnoreCase) >= 0)
                            l_text.Add($"Bemerkung enthält '{l_note}'")
                        End If
                    End If

                    ' The items are sorted by sortorder once, before the predicate is built; the
                    ' lambda keeps this list and reuses it for each booking.
                    Dim l_items = .nv_search_2_searchitem.OrderBy(Function(x) x.sortorder).ToList
                    If l_items.Count > 0 Then
                        ' The chain is evaluated per booking through DataTable.Compute; a
                        ' malformed chain, such as unbalanced parentheses, throws inside the Where
                        ' below and ends up in the Catch.
                        l_conditions.Add(Function(t) SearchItemsMatch(l_items, t))
                        ' Text form of the chain: each item as "left entity comparer value right
                        ' link", trimmed, with the link of the last item left out, and all wrapped
                        ' in one outer pair of parentheses.
                        l_text.Add("(" & String.Join(" ", l_items.Select(Function(x, n) $"{x.left_parenthesis} {x.entity_str} {x.comparer} {x.search_value_display} {x.right_parenthesis} {If(n < l_items.Count - 1, x.link, "")}".Trim)) & ")")
                    End If

                    ' ToList runs the query at once, so errors surface here, and the result list
                    ' no longer follows later changes to __transactions.
                    Dim l_result = __transactions.Where(Function(t) l_conditions.All(Function(c) c(t))).ToList
                    ' The results are shown newest first.
                    .SearchResults = New ListCollectionView(l_result)
                    .SearchResults.SortDescriptions.Add(New SortDescription("datum", ListSortDirection.Descending))
                    ' The print of the search formats the text after HAVING, so braces are doubled.
                    .SQLQuery = ("HAVING " & If(l_text.Count = 0, "alle Buchungen", String.Join(" AND ", l_text))).Replace("{", "{{").Replace("}", "}}")
                    ' These statistics cover all results; SearchStatistikRibbon overwrites them
                    ' with the figures for the selection.
                    SearchStatistikSet(v_search, l_result)
                End With
            Catch ex As Exception
                ' SearchResults and SQLQuery are assigned only after the result list is built, so
                ' a failed chain leaves the previous results in place.
                cls_logger.v_logger.Error("SearchExecute failed: " & ex.Message)
                ' The dialog is started without Await because this method is not Async, so Finally
                ' runs while the dialog is still open.
                DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Suche", "Die Suche konnte nicht ausgeführt werden, bitte die Suchdefinition (z.B. die Klammern) prüfen." & Environment.NewLine & ex.Message)
            Finally
                v_search.is_busy = False
            End Try
        End Sub

        ''' <summary>
        ''' True when the booking fulfils the chain of search items, read as
        ''' "( entity comparer value ) link ...": AND binds before OR, parentheses group. A missing
        ''' link counts as AND, the link of the last item is ignored.
        ''' </summary>
        Private Function SearchItemsMatch(v_items As List(Of searchitem_v01), v_trans As transactions_v01) As Boolean
            ' The expression is built from each item's own result. Example: three items with links
            ' AND and OR and results true, false, true give " true  AND  false  OR  true ", which
            ' is (true AND false) OR true = True. With "(" on the second item and ")" on the
            ' third, it gives " true  AND ( false  OR  true )" = True.
            Dim sb As New StringBuilder
            For i As Integer = 0 To v_items.Count - 1
                With v_items(i)
                    ' Only "(" characters in left_parenthesis are counted, so other characters are
                    ' dropped and Nothing counts as none; "((" opens two groups.
                    sb.Append(New String("("c, If(.left_parenthesis, "").Count(Function(c) c = "("c)))
                    sb.Append(If(SearchItemMatch(v_items(i), v_trans), " true ", " false "))
                    sb.Append(New String(")"c, If(.right_parenthesis, "").Count(Function(c) c = ")"c)))
                    ' Any link other than "OR", including Nothing, becomes AND.
                    If i < v_items.Count - 1 Then sb.Append(If(.link = "OR", " OR ", " AND "))
                End With
            Next
            ' Compute returns an Object that holds the Boolean, and CBool unwraps it.
            ' SearchExecute adds this predicate only when there are items, so the expression is
            ' never empty.
            Return CBool(__search_expression.Compute(sb.ToString, Nothing))
        End Function

        ''' <summary>
        ''' One search item against one booking. An item without comparer does not restrict; a value
        ''' that cannot be read as date or amount matches nothing.
        ''' </summary>
        Private Function SearchItemMatch(v_item As searchitem_v01, v_trans As transactions_v01) As Boolean
            ' l_cmp carries the sign of the booking's value compared with the search value:
            ' negative when the booking's value is smaller, 0 when they are equal.
            Dim l_cmp As Integer
            Select Case v_item.entity_str
                Case "date"
                    Dim l_date As Date
                    ' search_value is stored as text and parsed for each booking under the current
                    ' culture; an unreadable date makes the item False for every booking.
                    If Not Date.TryParse(v_item.search_value, l_date) Then Return False
                    l_cmp = v_trans.datum.Date.CompareTo(l_date.Date)
                Case "value"
                    Dim l_value As Decimal
                    If Not Decimal.TryParse(v_item.search_value, l_value) Then Return False
                    l_cmp = v_trans.totamount.CompareTo(l_value)
                Case "comment"
                    ' The comment comparison is an ordering, not a contains: "<" means
                    ' alphabetically before. A missing comment counts as empty text, so "=" with
                    ' an empty value matches bookings without a comment.
                    l_cmp = String.Compare(If(v_trans.comment, ""), If(v_item.search_value, ""), StringComparison.CurrentCultureIgnoreCase)
                Case Else
                    Return False
            End Select
            ' Example: value "100" with comparer ">=" and a booking of 120 gives CompareTo = 1, so
            ' the item is True; with "<" it would be False.
            Select Case v_item.comparer
                Case "<" : Return l_cmp < 0
                Case "<=" : Return l_cmp <= 0
                Case "=" : Return l_cmp = 0
                Case ">" : Return l_cmp > 0
                Case ">=" : Return l_cmp >= 0
                Case "<>" : Return l_cmp <> 0
                Case Else : Return True
            End Select
        End Function

        ''' <summary>
        ''' Count, sum, minimum, maximum, average and (sample) standard deviation of the signed
        ''' amounts (real_totamount).
        ''' </summary>
        Private Sub SearchStatistikSet(v_search As searchdefinition_v01, v_trans As IEnumerable(Of transactions_v01))
            ' The statistics use the signed real_totamount, while the amount filter in
            ' SearchExecute uses totamount.
            Dim l_values = v_trans.Select(Function(t) t.real_totamount).ToList
            With v_search
                .Stat_Count = l_values.Count
                ' Without results every figure is set to 0 and Average, Min and Max are not
                ' called, because they throw on an empty sequence.
                If l_values.Count = 0 Then
                    .Stat_Sum = 0
                    .Stat_Min = 0
                    .Stat_Max = 0
                    .Stat_Avg = 0
                    .Stat_StdDev = 0
                    Exit Sub
                End If
                Dim l_avg As Decimal = l_values.Average
                .Stat_Sum = l_values.Sum
                .Stat_Min = l_values.Min
                .Stat_Max = l_values.Max
                .Stat_Avg = l_avg
                ' Sample deviation: the sum of squared deviations divided by Count - 1, computed
                ' in Double and converted back. Example: 10, 20 and 30 give an average of 20,
                ' squares 100 + 0 + 100 = 200, 200 / 2 = 100, root 10. A single value gives 0,
                ' since the divisor would be 0.
                .Stat_StdDev = If(l_values.Count > 1, CDec(Math.Sqrt(l_values.Sum(Function(v) CDbl((v - l_avg) * (v - l_avg))) / (l_values.Count - 1))), 0D)
            End With
        End Sub

        ''' <summary>
        ''' Stores the search: a new one joins the saved searches. A search without name is refused.
        ''' </summary>
        Private Async Sub SearchSave(v_search As searchdefinition_v01)
            If v_search Is Nothing Then Exit Sub
            If Not v_search.IsValid Then
                Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Suche speichern", "Die Suche kann nicht gespeichert werden, die Bezeichnung darf nicht leer sein.")
                Exit Sub
            End If
            ' Contains checks membership in the tracked Local collection. A search built
            ' elsewhere, such as one from BudgetCategorySearch, is added here and inserted by
            ' SaveChanges, while a search that is already saved is only updated.
            If Not __searches.Contains(v_search) Then __searches.Add(v_search)
            dbo.SaveChanges()
        End Sub

        Private Sub SearchImage(v_search As searchdefinition_v01)
            If v_search Is Nothing Then Exit Sub
            ' A Nothing result from the dialog leaves the existing symbol untouched.
            Dim l_symbol As Byte() = mod_help.get_symbol_from_dialog()
            If l_symbol IsNot Nothing Then
                v_search.symbol = l_symbol
                ' A saved search keeps its new symbol at once; a new one with SearchSave.
                If __searches.Contains(v_search) Then dbo.SaveChanges()
            End If
        End Sub

        Private Sub SearchItemAdd(v_search As searchdefinition_v01)
            If v_search Is Nothing Then Exit Sub
            Dim l_items = v_search.nv_search_2_searchitem
            ' The next sortorder is one above the highest, not the count: orders 1, 2 and 5 give
            ' 6, and an empty list gives 1.
            Dim l_next As Integer = If(l_items.Count = 0, 1, l_items.Max(Function(x) x.sortorder) + 1)
            ' The back reference is set so that SearchItemFromParameter can find the search from
            ' the item alone.
            l_items.Add(New searchitem_v01 With {.sortorder = l_next, .nv_searchitem_back = v_search})
        End Sub

        ''' <summary>
        ''' The command parameter holds the search and one of its items, in either order.
        ''' </summary>
        Private Function SearchItemFromParameter(v_obj As Object(), ByRef v_search As searchdefinition_v01) As searchitem_v01
            If v_obj Is Nothing Then Return Nothing
            Dim l_item = v_obj.OfType(Of searchitem_v01).FirstOrDefault
            If l_item Is Nothing Then Return Nothing
            ' A definition passed in the parameter takes precedence over the item's back
            ' reference.
            v_search = If(v_obj.OfType(Of searchdefinition_v01).FirstOrDefault, l_item.nv_searchitem_back)
            ' The item must belong to the found search; otherwise Nothing is returned, and copy,
            ' delete and their CanExecute do nothing.
            If v_search Is Nothing OrElse Not v_search.nv_search_2_searchitem.Contains(l_item) Then Return Nothing
            Return l_item
        End Function

        ''' <summary>
        ''' Inserts a copy of the item right after it; the items are numbered anew.
        ''' </summary>
        Private Sub SearchItemCopy(v_obj As Object())
            Dim l_search As searchdefinition_v01 = Nothing
            Dim l_item = SearchItemFromParameter(v_obj, l_search)
            If l_item Is Nothing Then Exit Sub
            ' The copy takes every field of the source except sortorder, which the renumbering
            ' below assigns.
            Dim l_copy As New searchitem_v01 With {.left_parenthesis = l_item.left_parenthesis,
                                                   .entity_str = l_item.entity_str,
                                                   .comparer = l_item.comparer,
                                                   .search_value = l_item.search_value,
                                                   .right_parenthesis = l_item.right_parenthesis,
                                                   .link = l_item.link,
                                                   .nv_searchitem_back = l_search}
            ' Example: with orders 1, 2 and 3, copying the second item gives [1, 2, copy, 3],
            ' renumbered to 1, 2, 3, 4, so the copy is evaluated right after its source.
            Dim l_sorted = l_search.nv_search_2_searchitem.OrderBy(Function(x) x.sortorder).ToList
            l_sorted.Insert(l_sorted.IndexOf(l_item) + 1, l_copy)
            For i As Integer = 0 To l_sorted.Count - 1
                l_sorted(i).sortorder = i + 1
            Next
            ' The copy is also placed next to its source in the collection's own order; evaluation
            ' order comes from sortorder alone.
            l_search.nv_search_2_searchitem.Insert(l_search.nv_search_2_searchitem.IndexOf(l_item) + 1, l_copy)
        End Sub

        Private Sub SearchItemDelete(v_obj As Object())
            Dim l_search As searchdefinition_v01 = Nothing
            Dim l_item = SearchItemFromParameter(v_obj, l_search)
            If l_item Is Nothing Then Exit Sub
            ' The item leaves the collection first; its entry state then decides what SaveChanges
            ' does with it.
            l_search.nv_search_2_searchitem.Remove(l_item)
            ' A stored item is deleted with the next save; a new one is simply dropped.
            Dim l_entry = dbo.Entry(l_item)
            ' An entry that is already Detached is left as it is, because the context does not
            ' track it.
            If l_entry.State = EntityState.Added Then
                l_entry.State = EntityState.Detached
            ElseIf l_entry.State <> EntityState.Detached Then
                l_entry.State = EntityState.Deleted
            End If
        End Sub

        Private Function SearchItemDeleteCopyCanExecute(v_obj As Object()) As Boolean
            ' Nothing is passed for the ByRef search, since only whether an item is found matters
            ' here.
            Return SearchItemFromParameter(v_obj, Nothing) IsNot Nothing
        End Function

        ''' <summary>
        ''' Opens the first selected result for editing.
        ''' </summary>
        Private Sub SearchTransactionEdit(v_search As searchdefinition_v01)
            ' Without a selection nothing happens, so TransactionEdit never receives Nothing.
            If v_search Is Nothing OrElse v_search.SelectedObject Is Nothing OrElse v_search.SelectedObject.Count = 0 Then Exit Sub
            TransactionEdit(v_search.SelectedObject(0))
        End Sub

        ''' <summary>
        ''' Statistics of the selected results (SearchExecute gives those of all results).
        ''' </summary>
        Private Sub SearchStatistikRibbon(v_search As searchdefinition_v01)
            ' The check is repeated, so a direct call behaves like the command.
            If Not SearchStatistikRibbonCanExecute(v_search) Then Exit Sub
            ' The figures for the selection replace those for all results until the next
            ' SearchExecute.
            SearchStatistikSet(v_search, v_search.SelectedObject)
        End Sub

        Private Function SearchStatistikRibbonCanExecute(v_search As searchdefinition_v01) As Boolean
            Return v_search IsNot Nothing AndAlso v_search.SelectedObject IsNot Nothing AndAlso v_search.SelectedObject.Count > 0
        End Function

        ''' <summary>
        ''' The results as a printable statement page (CreateKontoReport without account).
        ''' </summary>
        Private Sub CreateSearchReport(v_search As searchdefinition_v01)
            ' A search that has not been executed has no SearchResults and produces no report.
            If v_search Is Nothing OrElse v_search.SearchResults Is Nothing Then Exit Sub
            CreateKontoReport(Nothing, v_search)
        End Sub

#End Region

#Region "Reports"

        ''' <summary>
        ''' Period report: the time from date_start to date_end cut into periods of the chosen kind
        ''' (selected_period_period = Id in __timeframes_periods_report, e.g. months), at most count
        ''' periods when count is set. Each chosen income (selected_category_ids) and expense
        ''' (selected_period_negative_category_ids) category gets its amount per period.
        ''' </summary>
        Private Sub RepPeriodsDo(v_rep As report_base_v01)
            If v_rep Is Nothing Then Exit Sub
            ' An unknown selected_period_period is logged and the method exits before
            ' clear_report, so the earlier results stay.
            Dim l_period = __timeframes_periods_report.FirstOrDefault(Function(x) x.Id = v_rep.selected_period_period)
            If l_period Is Nothing Then
                cls_logger.v_logger.Error("RepPeriodsDo: no period kind selected")
                Exit Sub
            End If
            With v_rep
                .clear_report()
                Dim l_start As Date = .date_start
                ' The loop ends at date_end or, when count is above 0, after count periods; a
                ' count of 0 or less means no limit.
                While l_start <= .date_end AndAlso (.count <= 0 OrElse .ResultPeriodsHeader.Count < .count)
                    Dim l_end As Date
                    ' Example: scope "M" with count 1, starting on the first of a month, ends on
                    ' the last day of that month, and the next period starts on the following
                    ' first. "D" with count 7 gives seven-day periods; every scope other than "D"
                    ' and "M" is read as years.
                    Select Case l_period.scope
                        Case "D"
                            l_end = l_start.AddDays(l_period.count - 1)
                        Case "M"
                            l_end = l_start.AddMonths(l_period.count).AddDays(-1)
                        Case Else
                            l_end = l_start.AddYears(l_period.count).AddDays(-1)
                    End Select
                    ' The last period is cut at date_end, so it may be shorter than the others.
                    If l_end > .date_end Then l_end = .date_end
                    ' A period count of 0 or less would put l_end before l_start; clamping to a
                    ' single day keeps l_start moving forward, so the loop ends.
                    If l_end < l_start Then l_end = l_start
                    ' A one-day period is labelled with its date alone, a longer one as "from -
                    ' to".
                    .ResultPeriodsHeader.Add(New cls_RepPeriodsHeaderItem With {
                                             .bezeichnung = If(l_start = l_end, l_start.ToShortDateString, $"{l_start.ToShortDateString} - {l_end.ToShortDateString}"),
                                             .date_start = l_start,
                                             .date_end = l_end})
                    ' The next period starts the day after the previous one ends, so periods
                    ' neither overlap nor leave gaps.
                    l_start = l_end.AddDays(1)
                End While

                ' Expense categories come out negative (income minus expense of the category).
                For Each l_part In {Tuple.Create(.selected_category_ids, .ResultPeriodsPosCats),
                                    Tuple.Create(.selected_period_negative_category_ids, .ResultPeriodsNegCats)}
                    ' Category ids are stored as one text separated by ";". Empty parts are
                    ' skipped and ids not among the loaded categories are ignored: "3;;17;99" with
                    ' no category 99 gives rows for 3 and 17.
                    For Each l_id In If(l_part.Item1, "").Split({";"}, StringSplitOptions.RemoveEmptyEntries)
                        Dim l_cat = __categories.FirstOrDefault(Function(c) c.cat_id.ToString = l_id)
                        If l_cat Is Nothing Then Continue For
                        Dim l_row As New cls_RepPeriodsCategory With {.bezeichnung = l_cat.fullname}
                        For Each h In .ResultPeriodsHeader
                            ' There is one amount per header, in header order, so amounts(i)
                            ' belongs to ResultPeriodsHeader(i); the chart and ReportPrintPrepare
                            ' both index the amounts this way.
                            l_row.amounts.Add(l_cat.totamount_timespan_caluclator(h.date_start, h.date_end))
                        Next
                        l_part.Item2.Add(l_row)
                    Next
                Next
                ' The totals are taken from each category row's totamount.
                .ResultPeriodsPosAmount = .ResultPeriodsPosCats.Sum(Function(c) c.totamount)
                .ResultPeriodsNegAmount = .ResultPeriodsNegCats.Sum(Function(c) c.totamount)

                Dim l_pos As New ChartValues(Of Double)
                Dim l_neg As New ChartValues(Of Double)
                For i As Integer = 0 To .ResultPeriodsHeader.Count - 1
                    ' l_i gives the lambdas below their own copy of the loop index.
                    Dim l_i = i
                    .Chart_Labels.Add(.ResultPeriodsHeader(i).bezeichnung)
                    ' Each column is the sum of one period over all categories of its kind; the
                    ' expense column holds negative values.
                    l_pos.Add(Convert.ToDouble(.ResultPeriodsPosCats.Sum(Function(c) c.amounts(l_i))))
                    l_neg.Add(Convert.ToDouble(.ResultPeriodsNegCats.Sum(Function(c) c.amounts(l_i))))
                Next
                .Chart_Series.Add(New ColumnSeries With {.Title = "Einnahmen", .Values = l_pos, .Fill = SettingsCurrent.color_pos_value_brush})
                .Chart_Series.Add(New ColumnSeries With {.Title = "Ausgaben", .Values = l_neg, .Fill = SettingsCurrent.color_neg_value_brush})
            End With
        End Sub

        ''' <summary>
        ''' Builds the report's PrintDocument (receiver and person reports through
        ''' RepReceiverPersonTopReceiverTopPersonPrintPrepare) and prints it.
        ''' </summary>
        Private Sub ReportPrint(v_rep As report_base_v01)
            If v_rep Is Nothing Then Exit Sub
            Dim l_ready As Boolean
            ' Receiver and person reports share one preparation step, told apart by the label text
            ' and by a flag that is True for the rep_top types.
            Select Case v_rep.type
                Case "rep_receiver"
                    l_ready = RepReceiverPersonTopReceiverTopPersonPrintPrepare(v_rep, "Empfänger", False)
                Case "rep_topreceiver"
                    l_ready = RepReceiverPersonTopReceiverTopPersonPrintPrepare(v_rep, "Empfänger", True)
                Case "rep_person"
                    l_ready = RepReceiverPersonTopReceiverTopPersonPrintPrepare(v_rep, "Personen", False)
                Case "rep_topperson"
                    l_ready = RepReceiverPersonTopReceiverTopPersonPrintPrepare(v_rep, "Personen", True)
                Case Else
                    l_ready = ReportPrintPrepare(v_rep)
            End Select
            ' The preparation returns False when there is nothing to print, so no print dialog
            ' opens.
            If Not l_ready Then
                cls_logger.v_logger.Error("ReportPrint: no printable result for report type " & v_rep.type)
                Exit Sub
            End If
            PrintFlowDocument(v_rep.PrintDocument, v_rep.rep_bezeichnung)
        End Sub

        ''' <summary>
        ''' PrintDocument of the capital, folder, income/expense, category and period reports:
        ''' title, date range, the bar chart when print_diagram is set, and the result table.
        ''' </summary>
        Private Function ReportPrintPrepare(v_rep As report_base_v01) As Boolean
            Dim l_header As String()
            Dim l_rows As New List(Of String())
            With v_rep
                Select Case .type
                    ' Capital, category and top-category reports share ResultCapital, with three
                    ' columns (group, name, amount); only the header texts differ.
                    Case "rep_capital", "rep_cats", "rep_topcats"
                        If .ResultCapital.Count = 0 Then Return False
                        l_header = If(.type = "rep_capital", {"Ordner", "Konto", "Betrag"}, {"Hauptkategorie", "Kategorie", "Betrag"})
                        For Each r In .ResultCapital
                            ' Amounts use the currency format "C" of the current culture.
                            l_rows.Add({r.Item1, r.Item2, r.Item3.ToString("C")})
                        Next
                        l_rows.Add({"Summe", "", .ResultCapitalEndsum.ToString("C")})
                    Case "rep_foldertrans", "rep_einaus"
                        If .ResultFolderTrans.Count = 0 Then Return False
                        l_header = {If(.type = "rep_foldertrans", "Ordner", "Art"), "Betrag"}
                        For Each r In .ResultFolderTrans
                            l_rows.Add({r.Item1, r.Item2.ToString("C")})
                        Next
                        ' The sum row is computed here from the result rows.
                        l_rows.Add({"Summe", .ResultFolderTrans.Sum(Function(x) x.Item2).ToString("C")})
                    Case "rep_periods"
                        If .ResultPeriodsHeader.Count = 0 Then Return False
                        Dim l_count = .ResultPeriodsHeader.Count
                        ' The header is "Kategorie", then one column per period, then "Summe":
                        ' three months give five columns.
                        l_header = {"Kategorie"}.Concat(.ResultPeriodsHeader.Select(Function(h) h.bezeichnung)).Concat({"Summe"}).ToArray
                        ' l_sumrow builds a total row: for each period index i, the sum of
                        ' amounts(i) over the given categories, then the sum of their totamount.
                        Dim l_sumrow = Function(v_title As String, v_cats As IEnumerable(Of cls_RepPeriodsCategory)) As String()
                                           Return {v_title}.Concat(Enumerable.Range(0, l_count).Select(Function(i) v_cats.Sum(Function(c) c.amounts(i)).ToString("N2"))).
                                                            Concat({v_cats.Sum(Function(c) c.totamount).ToString("N2")}).ToArray
                                       End Function
                        For Each c In .ResultPeriodsPosCats
                            l_rows.Add({c.bezeichnung}.Concat(c.amounts.Select(Function(a) a.ToString("N2"))).Concat({c.totamount.ToString("N2")}).ToArray)
                        Next
                        l_rows.Add(l_sumrow("Summe Einnahmen", .ResultPeriodsPosCats))
                        For Each c In .ResultPeriodsNegCats
                            l_rows.Add({c.bezeichnung}.Concat(c.amounts.Select(Function(a) a.ToString("N2"))).Concat({c.totamount.ToString("N2")}).ToArray)
                        Next
                        l_rows.Add(l_sumrow("Summe Ausgaben", .ResultPeriodsNegCats))
                        ' Differenz adds the income and expense rows together; since expense
                        ' amounts are negative, income of 500 and expense of -300 give 200.
                        l_rows.Add(l_sumrow("Differenz", .ResultPeriodsPosCats.Concat(.ResultPeriodsNegCats)))
                    ' Any other type returns False, so ReportPrint logs it and prints nothing.
                    Case Else
                        Return False
                End Select

                ' The report's own PrintDocument is reused, and clearing its blocks keeps repeated
                ' prints from stacking older content.
                Dim l_doc = .PrintDocument
                l_doc.Blocks.Clear()
                ' The title uses the display name that ReportsAvailable pairs with the type; an
                ' unknown type leaves the name part empty.
                Dim l_name = ReportsAvailable.Where(Function(x) x.Item1 = v_rep.type).Select(Function(x) x.Item2).FirstOrDefault
                l_doc.Blocks.Add(New Paragraph(New Run($"{l_name} - {.rep_bezeichnung}")) With {.FontSize = SettingsCurrent.header_fontsize})
                l_doc.Blocks.Add(New Paragraph(New Run(DateTime.Now.ToShortDateString)) With {.FontSize = 12, .TextAlignment = TextAlignment.Right})
                l_doc.Blocks.Add(New Paragraph(New Run($"Datumsbereich von {.date_start.ToShortDateString} bis {.date_end.ToShortDateString}")) With {.FontSize = 12})

                ' The chart is printed only when print_diagram is set and Chart_Series holds at
                ' least one series.
                If .print_diagram AndAlso .Chart_Series.Count > 0 Then
                    ' The chart reuses the report's series, labels and formatter; animations are
                    ' off so the values are drawn at once.
                    Dim l_chart As New CartesianChart With {.LegendLocation = LegendLocation.Top,
                                                            .Series = v_rep.Chart_Series,
                                                            .Height = 200,
                                                            .Width = 700,
                                                            .HorizontalAlignment = HorizontalAlignment.Center,
                                                            .DisableAnimations = True}
                    l_chart.AxisX.Add(New Axis With {.Title = "Beträge", .Labels = v_rep.Chart_Labels})
                    l_chart.AxisY.Add(New Axis With {.Title = "Wert (€)", .LabelFormatter = v_rep.Chart_Formatter})
                    ' Laid out by hand, as in RepReceiverPersonTopReceiverTopPersonPrintPrepare,
                    ' because the chart is never shown in a window.
                    Dim l_viewbox As New Viewbox With {.Child = l_chart}
                    l_viewbox.Measure(l_chart.RenderSize)
                    l_viewbox.Arrange(New Rect(New Point(0, 0), l_chart.RenderSize))
                    l_chart.Update(True, True)
                    l_viewbox.UpdateLayout()
                    l_doc.Blocks.Add(New Paragraph(New Run("Grafische Übersicht")))
                    l_doc.Blocks.Add(New BlockUIContainer(l_viewbox))
                End If

                l_doc.Blocks.Add(New Paragraph(New Run("Übersicht")))
                l_doc.Blocks.Add(PrintTable(l_header, l_rows))
            End With
            Return True
        End Function

        ''' <summary>
        ''' A table for printed documents: header row, then the rows in alternating row colours;
        ''' the first column is aligned left, the others (amounts) right.
        ''' </summary>
        Private Function PrintTable(v_header As String(), v_rows As List(Of String())) As Table
            ' Column widths are star-based: the first column takes 2 shares and each other column
            ' 1, so with four columns the first gets 2/5 of the width and the others 1/5 each.
            Dim l_table As New Table With {.CellSpacing = 0, .FontSize = SettingsCurrent.row_fontsize}
            For i As Integer = 0 To v_header.Length - 1
                l_table.Columns.Add(New TableColumn With {.Width = New GridLength(If(i = 0, 2, 1), GridUnitType.Star)})
            Next
            Dim l_group As New TableRowGroup
            l_table.RowGroups.Add(l_group)
            ' The header goes first in the same list, so r = 0 is the header and data rows start
            ' at 1.
            Dim l_all = {v_header}.Concat(v_rows).ToList
            For r As Integer = 0 To l_all.Count - 1
                ' Row 0 gets the header brush; after it, rows 1, 3, 5 get the odd-row brush and
                ' rows 2, 4 the other brush.
                Dim l_row As New TableRow With {.Background = If(r = 0, SettingsCurrent.color_background_header_brush,
                                                              If(r Mod 2 = 1, SettingsCurrent.color_background_oddrow_brush, SettingsCurrent.color_background_justrow_brush))}
                ' Cells are created per entry of each row, so a row shorter than the header leaves
                ' its last columns empty.
                For c As Integer = 0 To l_all(r).Length - 1
                    l_row.Cells.Add(New TableCell(New Paragraph(New Run(l_all(r)(c))) With {.TextAlignment = If(c = 0, TextAlignment.Left, TextAlignment.Right)}) With {
                                    .BorderBrush = Media.Brushes.Black,
                                    .BorderThickness = New Thickness(0.5),
                                    .Padding = New Thickness(3),
                                    .FontWeight = If(r = 0, FontWeights.Bold, FontWeights.Normal)})
                Next
                l_group.Rows.Add(l_row)
            Next
            Return l_table
        End Function

        ''' <summary>
        ''' Prints a flow document on the printer chosen in the print dialog, with page numbers
        ''' (DocumentPaginatorWrapper, as KontoReportPrint).
        ''' </summary>
        Private Sub PrintFlowDocument(v_doc As FlowDocument, v_title As String)
            ' A missing document exits before the dialog opens, and cancelling the dialog exits as
            ' well.
            If v_doc Is Nothing Then Exit Sub
            Dim l_dialog As New PrintDialog
            If Not l_dialog.ShowDialog().GetValueOrDefault Then Exit Sub
            Try
                Dim l_source As IDocumentPaginatorSource = v_doc
                ' ComputePageCount lays out the whole document before its paginator is handed to
                ' the wrapper.
                l_source.DocumentPaginator.ComputePageCount()
                l_dialog.PrintDocument(New DocumentPaginatorWrapper(l_source.DocumentPaginator, New Size(v_doc.PageWidth, v_doc.PageHeight), New Size(20, 45)), v_title)
            Catch ex As Exception
                ' Printing errors are only logged; the user sees no message.
                cls_logger.v_logger.Error("PrintFlowDocument failed: " & ex.Message)
            End Try
        End Sub

        Private Function ReportPrintCanExecute(v_rep As report_base_v01) As Boolean
            ' One non-empty result of any kind enables printing; ReportPrint still checks the
            ' result that fits the type.
            Return v_rep IsNot Nothing AndAlso (v_rep.ResultCapital.Count > 0 OrElse v_rep.ResultFolderTrans.Count > 0 OrElse v_rep.ResultPeriodsHeader.Count > 0)
        End Function

        ''' <summary>
        ''' A report page is in edit from opening (MenuAdd) on; saving begins a new edit.
        ''' </summary>
        Private Function ReportSaveCanExecute(v_rep As report_base_v01) As Boolean
            Return v_rep IsNot Nothing AndAlso v_rep.isinEdit
        End Function

#End Region

#Region "Budgets"

        Private _Budgets_Aktiv As ListCollectionView
        Public Property Budgets_Aktiv As ListCollectionView
            Get
                Return _Budgets_Aktiv
            End Get
            Set(value As ListCollectionView)
                _Budgets_Aktiv = value
                RaisePropertyChanged("Budgets_Aktiv")
            End Set
        End Property

        Private _Budgets_InAktiv As ListCollectionView
        ''' <summary>
        ''' Archived budgets (aktiv = False), shown in the archive.
        ''' </summary>
        Public Property Budgets_InAktiv As ListCollectionView
            Get
                Return _Budgets_InAktiv
            End Get
            Set(value As ListCollectionView)
                _Budgets_InAktiv = value
                RaisePropertyChanged("Budgets_InAktiv")
            End Set
        End Property

        ''' <summary>
        ''' Loads the budgets and builds two views over the same tracked Local collection: active
        ''' budgets sorted by name, and archived budgets unsorted.
        ''' </summary>
        Private Sub BudgetsLoad()
            __budgets.Clear()
            dbo.m_budget_v01.Load()
            __budgets = dbo.m_budget_v01.Local

            ' The second view's filter is the negation of the first, so each budget appears in
            ' exactly one of the two views.
            Budgets_Aktiv = New ListCollectionView(__budgets) With {.Filter = AddressOf Filters.ObjAktiv}
            Budgets_Aktiv.SortDescriptions.Add(New SortDescription("bezeichnung", ListSortDirection.Ascending))
            Budgets_InAktiv = New ListCollectionView(__budgets) With {.Filter = Function(x) Not Filters.ObjAktiv(x)}
            ' Attached after the views, so they have taken in a change before the handler runs.
            AddHandler __budgets.CollectionChanged, AddressOf __budgets_CollectionChanged
        End Sub

        ''' <summary>
        ''' Also called directly (with Nothing) after aktiv changed, so it must not read e.
        ''' </summary>
        Private Sub __budgets_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            ' Views that are not built yet are skipped, which also covers direct calls such as the
            ' one from BudgetArchive.
            For Each l_view In {Budgets_Aktiv, Budgets_InAktiv}
                If l_view Is Nothing Then Continue For
                ' The current item moves on, or back when it was the last, so the view keeps a
                ' current item. Refresh is skipped during an add or an edit, because
                ' ListCollectionView does not allow Refresh while AddNew or EditItem is in
                ' progress.
                If Not l_view.MoveCurrentToNext Then l_view.MoveCurrentToPrevious()
                ' Refiltering moves budgets whose aktiv changed between the views.
                If Not l_view.IsAddingNew AndAlso Not l_view.IsEditingItem Then l_view.Refresh()
            Next
        End Sub

        Private Sub BudgetAdd()
            ' New budgets start with a placeholder name and the "month" scope.
            Dim l_budget As New budget_v01 With {.bezeichnung = "Neues Budget", .budget_scope = "month"}
            ' AddNewItem adds the budget to __budgets through the view, which makes it a new
            ' entity for the context; the CollectionChanged handler runs while the view is still
            ' adding, so it skips Refresh.
            Budgets_Aktiv.AddNewItem(l_budget)
            Budgets_Aktiv.CommitNew()
            ' The budget is inserted before its page opens.
            dbo.SaveChanges()
            ' Name, dates and scope are edited on the budget's page.
            MenuAdd(l_budget)
        End Sub

        ''' <summary>
        ''' A budget is planned on categories, so at least one active category must exist.
        ''' </summary>
        Private Function BudgetAddCanExecute() As Boolean
            Return Budgets_Aktiv IsNot Nothing AndAlso Categories_Aktiv IsNot Nothing AndAlso Categories_Aktiv.Count > 0
        End Function

        ''' <summary>
        ''' The budget is edited on its page (name, comment, colour, dates and scope while changes_allowed);
        ''' Speichern keeps the changes.
        ''' </summary>
        Private Sub BudgetEdit(v_budget As budget_v01)
            If v_budget Is Nothing Then Exit Sub
            MenuAdd(v_budget)
        End Sub

        ''' <summary>
        ''' Archives a budget by setting aktiv to False instead of removing it, then saves.
        ''' </summary>
        Private Async Sub BudgetArchive(v_budget As budget_v01)
            If v_budget Is Nothing Then Exit Sub
            Dim mySettings = New MetroDialogSettings() With {.AffirmativeButtonText = "Ja", .NegativeButtonText = "Nein"}
            Dim r = Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Budget archivieren",
                                                         $"Wollen Sie das Budget {v_budget.bezeichnung} wirklich archivieren?",
                                                         MessageDialogStyle.AffirmativeAndNegative, mySettings)
            If r <> MessageDialogResult.Affirmative Then Exit Sub
            With v_budget
                .BeginEdit()
                .aktiv = False
                .EndEdit()
            End With
            ' A change of aktiv raises no CollectionChanged, so the handler is called by hand; its
            ' Refresh moves the budget from Budgets_Aktiv to Budgets_InAktiv.
            __budgets_CollectionChanged(Me, Nothing)
            dbo.SaveChanges()
        End Sub

        ''' <summary>
        ''' Deletes a budget with its categories and their period values, after confirmation.
        ''' </summary>
        Private Async Sub BudgetDelete(v_budget As budget_v01)
            If v_budget Is Nothing Then Exit Sub
            Dim msg As New StringBuilder
            msg.AppendLine($"Wollen Sie das Budget {v_budget.bezeichnung} wirklich löschen?")
            msg.AppendLine("Hinweis: Vorgang kann nicht rückgängig gemacht werden.")
            Dim mySettings = New MetroDialogSettings() With {.AffirmativeButtonText = "Ja", .NegativeButtonText = "Nein"}
            Dim r = Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Budget löschen", msg.ToString,
                                                         MessageDialogStyle.AffirmativeAndNegative, mySettings)
            If r <> MessageDialogResult.Affirmative Then Exit Sub
            ' Period values are marked Deleted first, then their category links. ToList walks
            ' copies, so state changes that alter the navigation collections do not disturb the
            ' loops.
            For Each l_b2c In v_budget.nv_budget_2_budcat.ToList
                For Each l_value In l_b2c.nv_budget2cat_2_value.ToList
                    dbo.Entry(l_value).State = EntityState.Deleted
                Next
                dbo.Entry(l_b2c).State = EntityState.Deleted
            Next
            ' Removing the budget from the Local collection marks it Deleted and refreshes both
            ' views; one SaveChanges then writes all three kinds of deletion.
            __budgets.Remove(v_budget)
            dbo.SaveChanges()
        End Sub

        Private Sub BudgetImage(v_budget As budget_v01)
            If v_budget Is Nothing Then Exit Sub
            ' A Nothing result from the dialog leaves the existing symbol untouched.
            Dim l_symbol As Byte() = mod_help.get_symbol_from_dialog()
            If l_symbol IsNot Nothing Then
                v_budget.symbol = l_symbol
                ' Unlike SearchImage, a budget's new symbol is always saved at once.
                dbo.SaveChanges()
            End If
        End Sub

        ''' <summary>
        ''' Builds the summary afresh and prints it.
        ''' </summary>
        Private Sub BudgetPrint(v_budget As budget_v01)
            If v_budget Is Nothing Then Exit Sub
            ' The report is rebuilt right before printing, so it shows the current Soll and Ist
            ' values.
            BudgetDoReport(v_budget)
            PrintFlowDocument(v_budget.budget_report, v_budget.bezeichnung)
        End Sub

        ''' <summary>
        ''' Summary of the budget: planned (Soll) against booked (Ist) per category, income and
        ''' expense apart, as charts (Chart_Series_in/out) and as the document budget_report.
        ''' </summary>
        Private Sub BudgetDoReport(v_budget As budget_v01)
            If v_budget Is Nothing Then Exit Sub
            With v_budget
                ' The chart collections are cleared and refilled in place rather than replaced, so
                ' whatever is bound to them keeps the same objects.
                BudgetChartFill(v_budget, True, .Chart_Series_in, .Chart_Labels_in)
                BudgetChartFill(v_budget, False, .Chart_Series_out, .Chart_Labels_out)

                ' A new document is built on each run; page and column width are both 768, so the
                ' content flows in a single column.
                Dim l_doc As New FlowDocument With {.PageWidth = 768.0, .PageHeight = 1104.0, .ColumnWidth = 768.0, .ColumnGap = 0.0, .IsColumnWidthFlexible = True}
                l_doc.Blocks.Add(New Paragraph(New Run($"Budget: {.bezeichnung}")) With {.FontSize = SettingsCurrent.header_fontsize})
                l_doc.Blocks.Add(New Paragraph(New Run($"Erstellt am {DateTime.Now.ToShortDateString}")) With {.FontSize = SettingsCurrent.row_fontsize, .TextAlignment = TextAlignment.Right})
                ' Budgets_Fokus pairs a display text (Item1) with the stored scope key (Item2);
                ' the text is looked up by key, and an unknown key leaves it empty.
                Dim l_scope = Budgets_Fokus.Where(Function(x) x.Item2 = v_budget.budget_scope).Select(Function(x) x.Item1).FirstOrDefault
                l_doc.Blocks.Add(New Paragraph(New Run($"Zeitraum {.start_date.ToShortDateString} bis {.end_date.ToShortDateString}, {.scope_based_value_amount} Perioden ({l_scope})")) With {.FontSize = SettingsCurrent.row_fontsize})
                ' The income table comes first, then the expense table; a kind without categories
                ' gets neither heading nor table.
                For Each l_income In {True, False}
                    Dim l_inc = l_income
                    ' Categories are sorted by name; a link without a category has a Nothing name
                    ' and sorts first.
                    Dim l_cats = .nv_budget_2_budcat.Where(Function(x) x.income = l_inc).OrderBy(Function(x) x.nv_category_2_budcat_back?.fullname).ToList
                    If l_cats.Count = 0 Then Continue For
                    Dim l_rows = l_cats.Select(Function(b) {If(b.nv_category_2_budcat_back?.fullname, ""), b.sum_soll.ToString("C"), b.sum_ist.ToString("C"), b.sum_delta.ToString("C")}).ToList
                    l_rows.Add({"Summe", l_cats.Sum(Function(b) b.sum_soll).ToString("C"), l_cats.Sum(Function(b) b.sum_ist).ToString("C"), l_cats.Sum(Function(b) b.sum_delta).ToString("C")})
                    ' Subheadings are two points smaller than the header, except when the header
                    ' size is 3 or less, so the size stays positive.
                    l_doc.Blocks.Add(New Paragraph(New Run(If(l_inc, "Einnahmen", "Ausgaben"))) With {.FontSize = If(SettingsCurrent.header_fontsize > 3, SettingsCurrent.header_fontsize - 2, SettingsCurrent.header_fontsize)})
                    l_doc.Blocks.Add(PrintTable({"Kategorie", "Soll", "Ist", "Differenz"}, l_rows))
                Next
                ' The result line subtracts booked expenses from booked income, independent of the
                ' planned values.
                l_doc.Blocks.Add(New Paragraph(New Run($"Ergebnis (Ist Einnahmen - Ist Ausgaben): {(.sum_is_income - .sum_is_expend).ToString("C")}")) With {.FontSize = SettingsCurrent.row_fontsize})
                .budget_report = l_doc
                .notify_changes()
            End With
        End Sub

        ''' <summary>
        ''' One column series for Soll and one for Ist, a label per category of the given kind.
        ''' </summary>
        Private Sub BudgetChartFill(v_budget As budget_v01, v_income As Boolean, v_series As SeriesCollection, v_labels As List(Of String))
            ' Both collections are emptied first, so repeated runs do not add duplicate series or
            ' labels.
            v_series.Clear()
            v_labels.Clear()
            Dim l_soll As New ChartValues(Of Double)
            Dim l_ist As New ChartValues(Of Double)
            ' Labels and values are added in the same loop, so label k belongs to value k in both
            ' series.
            For Each l_b2c In v_budget.nv_budget_2_budcat.Where(Function(x) x.income = v_income)
                v_labels.Add(If(l_b2c.nv_category_2_budcat_back?.fullname, ""))
                l_soll.Add(Convert.ToDouble(l_b2c.sum_soll))
                l_ist.Add(Convert.ToDouble(l_b2c.sum_ist))
            Next
            ' Soll keeps the chart's default fill, and Ist takes the income or expense colour.
            v_series.Add(New ColumnSeries With {.Title = "Soll", .Values = l_soll})
            v_series.Add(New ColumnSeries With {.Title = "Ist", .Values = l_ist,
                                                .Fill = If(v_income, SettingsCurrent.color_pos_value_brush, SettingsCurrent.color_neg_value_brush)})
        End Sub

        Private Sub BudgetKatIncomeAdd(v_budget As budget_v01)
            BudgetKatAdd(v_budget, True)
        End Sub

        Private Sub BudgetKatExpendAdd(v_budget As budget_v01)
            BudgetKatAdd(v_budget, False)
        End Sub

        ''' <summary>
        ''' Active categories the budget does not hold yet, in the order of Categories_Aktiv.
        ''' </summary>
        Private Function BudgetFreeCategories(v_budget As budget_v01) As IEnumerable(Of category_v01)
            If v_budget Is Nothing OrElse Categories_Aktiv Is Nothing Then Return Enumerable.Empty(Of category_v01)
            ' The query is lazy and is evaluated anew each time it is enumerated, for example by
            ' Any in the CanExecute and by ToList in BudgetKatAdd.
            Return Categories_Aktiv.Cast(Of category_v01).Where(Function(c) Not v_budget.nv_budget_2_budcat.Any(Function(b) b.category_id = c.cat_id))
        End Function

        ''' <summary>
        ''' Links the first free category as income or expense and opens it in the category editor
        ''' (BudgetBudCatEdit), which builds its period values; there the user picks one of the free categories.
        ''' </summary>
        Private Sub BudgetKatAdd(v_budget As budget_v01, v_income As Boolean)
            ' The snapshot is taken before the link is added, so the list handed to the editor
            ' still contains the category just linked.
            Dim l_free = BudgetFreeCategories(v_budget).ToList
            Dim l_cat = l_free.FirstOrDefault
            If l_cat Is Nothing Then Exit Sub
            Dim l_b2c As New budget_2_cat_v01 With {.income = v_income,
                                                    .category_id = l_cat.cat_id,
                                                    .nv_category_2_budcat_back = l_cat,
                                                    .nv_budget_2_budcat_back = v_budget}
            v_budget.nv_budget_2_budcat.Add(l_b2c)
            ' The link is saved at once, before the editor opens.
            dbo.SaveChanges()
            v_budget.notify_changes()
            BudgetBudCatEdit(l_b2c, l_free)
        End Sub

        ''' <summary>
        ''' Categories can be added while the budget has periods and a free active category exists.
        ''' </summary>
        Private Function BudgetKatIncomeExpendAddCanExecute(v_budget As budget_v01) As Boolean
            ' Both conditions are needed: without periods the editor cannot build values, and
            ' without a free category BudgetKatAdd would exit without doing anything.
            Return v_budget IsNot Nothing AndAlso v_budget.scope_based_value_amount > 0 AndAlso BudgetFreeCategories(v_budget).Any
        End Function

        ''' <summary>
        ''' The editor builds one value per period of the budget, so the budget must have periods.
        ''' </summary>
        Private Function BudgetBudCatEditCanExecute(v_b2c As budget_2_cat_v01) As Boolean
            Return v_b2c IsNot Nothing AndAlso v_b2c.nv_budget_2_budcat_back IsNot Nothing AndAlso v_b2c.nv_budget_2_budcat_back.scope_based_value_amount > 0
        End Function

        Private Function BudgetCategorySetDividedAllCanExecute(v_b2c As budget_2_cat_v01) As Boolean
            Return v_b2c IsNot Nothing AndAlso v_b2c.nv_budget2cat_2_value IsNot Nothing AndAlso v_b2c.nv_budget2cat_2_value.Count > 0
        End Function

        ''' <summary>
        ''' Opens a search for the bookings of the category within the period of the value.
        ''' </summary>
        Private Sub BudgetCategorySearch(v_value As budget2cat_2_value_v01)
            If v_value Is Nothing OrElse v_value.nv_budget_2_cat_back Is Nothing Then Exit Sub
            Dim l_b2c = v_value.nv_budget_2_cat_back
            ' The generated search is not saved: it is named after the category and the period,
            ' filters by the category and by real_from to real_to, and is run before its page
            ' opens; SearchSave would add it to the saved searches.
            Dim l_search As New searchdefinition_v01 With {
                .search_bezeichnung = $"{If(l_b2c.nv_category_2_budcat_back?.fullname, "Budget")} - {v_value.bezeichnung}",
                .aktiv_category = True,
                .search_category = l_b2c.category_id,
                .aktiv_time = True,
                .search_time_from = v_value.real_from,
                .search_time_to = v_value.real_to}
            SearchExecute(l_search)
            MenuAdd(l_search)
        End Sub

        ''' <summary>
        ''' Sets the planned amount of each period from should_amount_internal: v_divided spreads it
        ''' over the periods (100 over 12 gives 8.33 each), otherwise each period gets the full
        ''' amount; v_overwrite replaces every value, otherwise only values equal to 0.
        ''' </summary>
        Private Sub SetBudgetShouldAmount(v_b2c As budget_2_cat_v01, v_divided As Boolean, v_overwrite As Boolean)
            If v_b2c Is Nothing OrElse v_b2c.nv_budget2cat_2_value Is Nothing OrElse v_b2c.nv_budget2cat_2_value.Count = 0 Then Exit Sub
            Dim l_amount As Decimal = v_b2c.should_amount_internal
            ' The rounded parts need not add up to the total: 100 over 12 periods gives 8.33 each,
            ' which sums to 99.96.
            If v_divided Then l_amount = Math.Round(l_amount / v_b2c.nv_budget2cat_2_value.Count, 2, MidpointRounding.AwayFromZero)
            For Each l_value In v_b2c.nv_budget2cat_2_value
                ' Without v_overwrite only periods still at 0 take the amount, so values entered
                ' by hand stay as they are.
                If v_overwrite OrElse l_value.should_amount = 0 Then l_value.should_amount = l_amount
            Next
            ' The link and its budget are both notified, since the link's sums and the budget's
            ' totals depend on the period values.
            v_b2c.notify_all()
            v_b2c.nv_budget_2_budcat_back?.notify_changes()
            ' Inside the category editor the values are saved (or dropped) with the editor.
            If Not v_b2c.isinEdit Then dbo.SaveChanges()
        End Sub

#End Region

    End Class

End Namespace
