' Keeps the main view model's lists of transaction templates and repeating transactions in step
' with the database context and with the WPF views bound to them. The load methods pull each table
' into dbo, take the context's Local collections as the backing lists and wrap them in
' ListCollectionViews, so rows added to or removed from those lists are tracked by the context.
' Collection-changed handlers move each view's current item and refresh visibility, filter and
' sort after a change. Command predicates gate adding, editing, deleting and saving, and the
' dialog and execute methods edit category rows or turn a template into a new transaction.
Option Explicit On
Imports System.Windows.Data
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Windows
Imports Fluent
Imports GalaSoft.MvvmLight.CommandWpf
Imports HHHB3.HHHB3.Filters

Namespace HHHB3.ViewModel
    Partial Public Class MainViewModel
        Inherits GalaSoft.MvvmLight.ViewModelBase

        'FILTERS

#Region "PRIVATE objects"

#End Region 'PRIVATE objects

#Region "Observable-collections"
        ''' <summary>
        ''' Moves the view's current item off a removed row: it tries the next item, and when that
        ''' runs past the end it steps back to the previous one. Other actions leave the current
        ''' item alone.
        ''' </summary>
        Private Sub __timeframestarget_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            If e.Action = NotifyCollectionChangedAction.Remove Then
                If TimeFramesTarget.MoveCurrentToNext = False Then
                    TimeFramesTarget.MoveCurrentToPrevious()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the fixed list of six report periods from scratch, so repeated calls never
        ''' duplicate entries. Each entry pairs a scope letter with a count, e.g. Id 4 is scope "M"
        ''' with count 3, and none allows a user-defined count.
        ''' </summary>
        Private Sub TimeFramesPeriodsReportLoad()
            __timeframes_periods_report.Clear()
            With __timeframes_periods_report
                .Add(New cls_timeframe With {.Id = 1, .bezeichnung = "Tag", .scope = "D", .count = 1, .userdef_count = False})
                .Add(New cls_timeframe With {.Id = 2, .bezeichnung = "Woche", .scope = "D", .count = 7, .userdef_count = False})
                .Add(New cls_timeframe With {.Id = 3, .bezeichnung = "Monat", .scope = "M", .count = 1, .userdef_count = False})
                .Add(New cls_timeframe With {.Id = 4, .bezeichnung = "Quartal", .scope = "M", .count = 3, .userdef_count = False})
                .Add(New cls_timeframe With {.Id = 5, .bezeichnung = "Halbjahr", .scope = "M", .count = 6, .userdef_count = False})
                .Add(New cls_timeframe With {.Id = 6, .bezeichnung = "Jahr", .scope = "Y", .count = 1, .userdef_count = False})
            End With
            ' GetDefaultView returns the one shared view for this collection, so every binding to
            ' it shares a single current item.
            Me.TimeFramesPeriodsReport = CollectionViewSource.GetDefaultView(__timeframes_periods_report)
        End Sub

        ''' <summary>
        ''' Same current-item handling as the time-frame handler, applied to the report-period view
        ''' on removals.
        ''' </summary>
        Private Sub __timeframes_periods_report_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            If e.Action = NotifyCollectionChangedAction.Remove Then
                If TimeFramesPeriodsReport.MoveCurrentToNext = False Then
                    TimeFramesPeriodsReport.MoveCurrentToPrevious()
                End If
            End If
        End Sub

        ''' <summary>
        '''  06.08.2019 klappt der trick von persons mit e.action=reset auch hier! hat keine abhängigen collections referenzen in collections!
        ''' </summary>
        Private WithEvents __transactions_template As New ObservableCollection(Of transactions_template_v01)
        ''' <summary>
        '''  06.08.2019 klappt der trick von persons mit e.action=reset auch hier! hat keine abhängigen collections referenzen in collections!
        ''' </summary>
        Private WithEvents __ttemp2k As New ObservableCollection(Of transtemp_2_kat)

        ''' <summary>
        ''' Replaced on each load. The setter raises no change notification, so bindings are not
        ''' told when a load swaps the view.
        ''' </summary>
        Private _Transactions_Template As ListCollectionView
        Public Property Transactions_Template As ListCollectionView
            Get
                Return _Transactions_Template
            End Get
            Set(value As ListCollectionView)
                _Transactions_Template = value
            End Set
        End Property

        ''' <summary>
        ''' Visible only when templates are switched on in the current settings and at least one
        ''' template exists. It has no setter, so the template collection-changed handler raises its
        ''' notification.
        ''' </summary>
        Public ReadOnly Property Trans_temp_visibility As Visibility
            Get
                Dim dummy As Visibility
                If SettingsCurrent.active_templates Then
                    If __transactions_template.Count > 0 Then
                        dummy = Visibility.Visible
                    Else
                        dummy = Visibility.Collapsed
                    End If
                Else
                    dummy = Visibility.Collapsed
                End If
                Return dummy
            End Get
        End Property

        ''' <summary>
        ''' Loads templates, their category rows and their tag rows into the context, then swaps the
        ''' backing fields for the context's Local collections and builds the view over them.
        ''' </summary>
        Private Sub TransactionsTemplateLoad()
            __transactions_template.Clear()
            __ttemp2k.Clear()
            dbo.m_transactions_template_v01.Load()
            dbo.m_transtemp_2_kat.Load()
            ' The tag rows are tracked too, so removing a template from Local deletes them with it.
            dbo.Set(Of transtemp_tag_v01)().Load()
            ' Assigning a WithEvents field re-points its Handles subscription, so
            ' __transactions_template_CollectionChanged now listens to the context's Local
            ' collection and not to the one created with the field.
            __transactions_template = dbo.m_transactions_template_v01.Local
            __ttemp2k = dbo.m_transtemp_2_kat.Local
            Transactions_Template = New ListCollectionView(__transactions_template)
            ' Builds a list, empties it and seeds it with the first template, so the selection
            ' starts on one row. With no templates it holds a single Nothing, which
            ' TransactionsTemplateCanDeleteDuplicate treats as no selection.
            TransTempSelectedItems = __transactions_template.ToList()
            TransTempSelectedItems.Clear()
            TransTempSelectedItems.Add(__transactions_template.FirstOrDefault())
        End Sub

        ''' <summary>
        ''' Runs on every change, not only removals. It nudges the current item forward, falls back
        ''' to the previous one at the end, and raises Trans_temp_visibility because that property
        ''' depends on the template count. The null check covers changes made before the view
        ''' exists.
        ''' </summary>
        Private Sub __transactions_template_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles __transactions_template.CollectionChanged
            If Transactions_Template IsNot Nothing Then
                If Transactions_Template.MoveCurrentToNext = False Then
                    Transactions_Template.MoveCurrentToPrevious()
                End If
            End If
            RaisePropertyChanged("Trans_temp_visibility")
        End Sub

#End Region 'Observable-collections

#Region "Transactions_Template"

        ''' <summary>
        ''' Turns a template into a new transaction dated now. It copies the account, target
        ''' account, type, status, receiver, person and comment, plus one new category row (amount
        ''' and category) per template category row and one new tag row per template tag. The result
        ''' goes to TransactionAdd, and a null template does nothing.
        ''' </summary>
        Private Sub ExecuteTransactionTemp(v_seltemplate As transactions_template_v01)
            Dim a_trans As New transactions_v01
            If v_seltemplate IsNot Nothing Then
                With a_trans
                    .comment = v_seltemplate.comment
                    .datum = Date.Now
                    .konto_id = v_seltemplate.konto_id
                    .to_konto_id = v_seltemplate.to_konto_id
                    .transtyp_id = v_seltemplate.transtyp_id
                    .transstatus_id = v_seltemplate.transstatus_id
                    .receiver_id = v_seltemplate.receiver_id
                    .person_id = v_seltemplate.person_id

                    If v_seltemplate.nv_transtemp_2_kat.Count > 0 Then
                        For Each t2k As transtemp_2_kat In v_seltemplate.nv_transtemp_2_kat
                            .nv_trans_t2k.Add(New trans_2_kat With {.amount = t2k.amount, .category_id = t2k.category_id, .transaction_id = .transaction_id})
                        Next
                    End If

                    If v_seltemplate.nv_transtemp_2_tag.Count > 0 Then
                        For Each t2k_tag As transtemp_tag_v01 In v_seltemplate.nv_transtemp_2_tag
                            .nv_trans_transtag.Add(New trans_tag_v01 With {.tagid = t2k_tag.tagid, .bezeichnung_help = t2k_tag.bezeichnung_help})
                        Next
                    End If
                End With
                TransactionAdd(Nothing, Nothing, a_trans)
            End If
        End Sub



        ''' <summary>
        ''' Replaces the tracked selection with a new list of the items the view reports as
        ''' selected, after emptying the old list. Cast throws if any selected item is not a
        ''' template.
        ''' </summary>
        Private Sub TransactionTemplateSelectionChanged(v_selected_items As IList)
            If TransTempSelectedItems IsNot Nothing Then
                TransTempSelectedItems.Clear()
            End If
            TransTempSelectedItems = v_selected_items.Cast(Of transactions_template_v01).Cast(Of transactions_template_v01).ToList
        End Sub

        ''' <summary>
        ''' Enabled only when at least one active account exists and the first parameter is a
        ''' non-empty string.
        ''' </summary>
        Private Function TransactionTemplateAddCanExecute(v_obj As Object()) As Boolean
            If Konten_Aktiv.Count = 0 Then
                Return False
            ElseIf v_obj Is Nothing Then
                Return False
            ElseIf v_obj(0).ToString = "" Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Editing needs at least one active account and a template to edit.
        ''' </summary>
        Private Function TransactionTemplateCanEdit(v_trans As transactions_template_v01) As Boolean
            If Konten_Aktiv.Count = 0 Then
                Return False
            ElseIf v_trans Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' True when the selection holds at least one entry, except when its only entry is Nothing,
        ''' the placeholder that TransactionsTemplateLoad leaves when there are no templates. A list
        ''' of two entries returns True without checking either one.
        ''' </summary>
        Private Function TransactionsTemplateCanDeleteDuplicate() As Boolean
            If TransTempSelectedItems Is Nothing Then
                Return False
            Else
                If TransTempSelectedItems.Count = 0 Then
                    Return False
                Else
                    If TransTempSelectedItems.Count = 1 Then
                        If TransTempSelectedItems(0) Is Nothing Then
                            Return False
                        End If
                    End If
                    Return True
                End If
            End If
        End Function

        ''' <summary>
        ''' Looks up the template's type in __typen and returns False when it is missing. Otherwise
        ''' it changes the template: a type with multiplier 0 loses its receiver_id, and any other
        ''' multiplier loses its to_konto_id. For example, a multiplier-0 template with receiver 5
        ''' and target account 3 keeps only the target account, and True is returned.
        ''' </summary>
        Private Function transactiontemplate_consistency_checker(v_transtemplate As transactions_template_v01) As Boolean
            Dim a_transtyp As trans_typ_v01

            If v_transtemplate Is Nothing Then
                transactiontemplate_consistency_checker = False
            Else
                With v_transtemplate
                    'empfänger erst nach typ checken -> konsistenzcheck
                    a_transtyp = __typen.FirstOrDefault(Function(x) x.typ_id = v_transtemplate.transtyp_id)
                    If a_transtyp Is Nothing Then
                        transactiontemplate_consistency_checker = False
                    Else
                        If a_transtyp.multiplier = 0 Then
                            'negativ
                            If v_transtemplate.receiver_id IsNot Nothing Then v_transtemplate.receiver_id = Nothing
                        Else
                            'positiv
                            If v_transtemplate.to_konto_id IsNot Nothing Then v_transtemplate.to_konto_id = Nothing
                        End If
                        transactiontemplate_consistency_checker = True
                    End If
                End With
            End If
        End Function

        ''' <summary>
        ''' Delete is allowed for any non-empty list of selected objects; the items themselves are
        ''' not checked.
        ''' </summary>
        Private Function TransactionsTemplateCanDelete(v_obj As IList(Of Object)) As Boolean
            If v_obj Is Nothing Then
                Return False
            ElseIf v_obj.Count = 0 Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Asks the symbol dialog for image bytes. A Nothing result leaves the existing symbol, so
        ''' cancelling never erases it.
        ''' </summary>
        Private Sub TransTempImage(v_transtemp As transactions_template_v01)
            Dim a_byte As Byte()

            If v_transtemp Is Nothing Then
                'kein symbol selektiert!
                Exit Sub
            End If
            a_byte = get_symbol_from_dialog()
            If a_byte IsNot Nothing Then
                v_transtemp.symbol = a_byte
            End If
        End Sub

        ''' <summary>
        ''' Shows the add dialog bound to a new category row, and only a positive result adds the
        ''' row to the template's collection. DetectChanges makes the context notice the row, and
        ''' Collection_CollectionChanged is called by hand so the template's bindings pick up the
        ''' entry. Nothing is written to the database here.
        ''' </summary>
        Private Sub TransactionTemplateCatAdd(v_trans As transactions_template_v01)
            ' The parent is set here, as a template not saved yet gets no parent from the
            ' context; TransactionTemplateCatEdit reads it.
            Dim x_t2k As New transtemp_2_kat With {.nv_transtemp_2_kat_back = v_trans}
            Dim form_help As New frm_transcat_addedit With {.Title = "Eintrag hinzufügen", .DataContext = x_t2k}
            form_help.ShowDialog()
            If form_help.DialogResult Then
                'kategorie wurde hinzugefügt
                v_trans.nv_transtemp_2_kat.Add(x_t2k)
                dbo.ChangeTracker.DetectChanges()

                'binding des ersten expander wird aktualisiert hierdurch:
                v_trans.Collection_CollectionChanged(Me, Nothing)
            Else
                x_t2k = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Deleting a category row needs a parameter array whose first two elements are both set.
        ''' </summary>
        Private Function TransactionTemplateCatCanDelete(v_obj As Object()) As Boolean
            If v_obj Is Nothing Then
                Return False
            ElseIf v_obj(0) Is Nothing Then
                Return False
            ElseIf v_obj(1) Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Edits a category row in place through a dialog bound directly to it. BeginEdit before
        ''' the dialog, then EndEdit or CancelEdit after it, bracket those direct edits. On
        ''' confirmation, SaveChanges writes at once, unlike TransactionTemplateCatAdd. The parent
        ''' template is read before the dialog so its bindings can be refreshed afterwards.
        ''' </summary>
        Private Sub TransactionTemplateCatEdit(v_t2k As transtemp_2_kat)
            If v_t2k IsNot Nothing Then
                Dim form_help As New frm_transcat_addedit
                Dim a_trans As transactions_template_v01 = v_t2k.nv_transtemp_2_kat_back
                v_t2k.BeginEdit()
                form_help.Title = "Eintrag bearbeiten"
                form_help.DataContext = v_t2k
                form_help.ShowDialog()
                If form_help.DialogResult Then
                    v_t2k.EndEdit()
                    dbo.SaveChanges()
                    dbo.ChangeTracker.DetectChanges()
                    a_trans.Collection_CollectionChanged(Me, Nothing)
                Else
                    v_t2k.CancelEdit()
                    v_t2k = Nothing
                End If
            End If
        End Sub

        ''' <summary>
        ''' Save is enabled when a template is given and its own IsValid check passes.
        ''' </summary>
        Private Function TransactionTemplateCanSaveChanges(v_trans As transactions_template_v01) As Boolean
            If v_trans Is Nothing Then
                Return False
            Else
                Return v_trans.IsValid()
            End If
        End Function
#End Region 'Transactions_Template

#Region "TRansactions repeat"
        ''' <summary>
        ''' Backing lists for the series views. Load replaces them with the context's Local
        ''' collections, and the WithEvents declaration lets the Handles clause follow that
        ''' replacement.
        ''' </summary>
        Private WithEvents __transactions_repeat As New ObservableCollection(Of transactions_repeat_v01)
        Private WithEvents __trep2k As New ObservableCollection(Of transrep_2_kat)

        Private _Transactions_Repeat As ListCollectionView
        Public Property Transactions_Repeat As ListCollectionView
            Get
                Return _Transactions_Repeat
            End Get
            Set(value As ListCollectionView)
                _Transactions_Repeat = value
            End Set
        End Property

        ''' <summary>
        ''' Second view over the same series list, filtered to upcoming entries. It shares items
        ''' with Transactions_Repeat but keeps its own filter, sort and current item.
        ''' </summary>
        Private _Transactions_RepeatUpcoming As ListCollectionView
        Public Property Transactions_RepeatUpcoming As ListCollectionView
            Get
                Return _Transactions_RepeatUpcoming
            End Get
            Set(value As ListCollectionView)
                _Transactions_RepeatUpcoming = value
            End Set
        End Property

        ''' <summary>
        ''' Loads series and their category and tag rows, then points the fields at the context's
        ''' Local collections. Transactions_Repeat sorts by faelligkeit ascending with live sorting,
        ''' while Transactions_RepeatUpcoming applies Filters.TransRepUpcoming and the same sort
        ''' without live sorting. The selection is seeded with the first series, or with a single
        ''' Nothing when none exist.
        ''' </summary>
        Private Sub TransactionsRepeatLoad()
            __transactions_repeat.Clear()
            __trep2k.Clear()
            dbo.m_transactions_repeat_v01.Load()
            dbo.m_transrep_2_kat.Load()
            ' The tag rows are tracked too, so removing a series from Local deletes them with it.
            dbo.Set(Of transrep_tag_v01)().Load()
            __transactions_repeat = dbo.m_transactions_repeat_v01.Local
            __trep2k = dbo.m_transrep_2_kat.Local
            Transactions_Repeat = New ListCollectionView(__transactions_repeat)
            With Transactions_Repeat
                ' Live sorting needs the property in LiveSortingProperties as well as a
                ' SortDescription. IsLiveSorting then re-sorts the row as soon as its faelligkeit
                ' changes.
                .LiveSortingProperties.Add("faelligkeit")
                .SortDescriptions.Add(New SortDescription("faelligkeit", ListSortDirection.Ascending))
                .IsLiveSorting = True
            End With
            Transactions_RepeatUpcoming = New ListCollectionView(__transactions_repeat) With {.Filter = AddressOf Filters.TransRepUpcoming}
            Transactions_RepeatUpcoming.SortDescriptions.Add(New SortDescription("faelligkeit", ListSortDirection.Ascending))
            TransRepSelectedItems = __transactions_repeat.ToList()
            TransRepSelectedItems.Clear()
            TransRepSelectedItems.Add(__transactions_repeat.FirstOrDefault())
        End Sub

        ''' <summary>
        ''' Keeps both views' current item on a neighbour after each change. The upcoming view has
        ''' no live filtering or sorting, so it is re-filtered and re-sorted here. Setting Filter to
        ''' Nothing and back forces every row to be evaluated again.
        ''' </summary>
        Private Sub __transactions_repeat_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles __transactions_repeat.CollectionChanged
            If Transactions_Repeat IsNot Nothing Then
                If Transactions_Repeat.MoveCurrentToNext = False Then
                    Transactions_Repeat.MoveCurrentToPrevious()
                End If
            End If
            If Transactions_RepeatUpcoming IsNot Nothing Then
                If Transactions_RepeatUpcoming.MoveCurrentToNext = False Then
                    Transactions_RepeatUpcoming.MoveCurrentToPrevious()
                End If
                ' ListCollectionView throws if it is refreshed during an AddNew or EditItem
                ' transaction, so the refresh waits until no row is being added or edited.
                If Not (Transactions_RepeatUpcoming.IsAddingNew Or Transactions_RepeatUpcoming.IsEditingItem) Then
                    With Transactions_RepeatUpcoming
                        .Filter = Nothing
                        .Filter = AddressOf Filters.TransRepUpcoming
                        .SortDescriptions.Clear()
                        .SortDescriptions.Add(New SortDescription("faelligkeit", ListSortDirection.Ascending))
                    End With
                End If
            End If
        End Sub

        ''' <summary>
        ''' 08.08.2019 checkt, ob property eine inhalt hat. wenn nicht, wird er gesetzt. Kann irgendwann entfernt werden
        ''' </summary>
        Private Function TransactionRepeatConsistencyCheck(v_trans As transactions_repeat_v01) As Boolean
            ' Fills a null status, person or receiver with the first entry marked predefined in
            ' __status, __persons or __reveicer. Fields that already hold a value are left
            ' untouched, and only a null series returns False.
            If v_trans Is Nothing Then
                Return False
            End If

            With v_trans
                If .transstatus_id Is Nothing Then .transstatus_id = __status.Where(Function(x) x.predefined).FirstOrDefault.status_id
                If .person_id Is Nothing Then .person_id = __persons.Where(Function(x) x.predefined).FirstOrDefault.pers_id
                If .receiver_id Is Nothing Then .receiver_id = __reveicer.Where(Function(x) x.predefined).FirstOrDefault.rec_id
            End With
            Return True
        End Function

        ''' <summary>
        ''' Adding a series has the same requirement as adding a template: an active account and a
        ''' non-empty first parameter.
        ''' </summary>
        Private Function TransactionRepeatAddCanExecute(v_obj As Object()) As Boolean
            If Konten_Aktiv.Count = 0 Then
                Return False
            ElseIf v_obj Is Nothing Then
                Return False
            ElseIf v_obj(0).ToString = "" Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Replaces the series selection with a new list of the view's selected items; Cast throws
        ''' if any item is not a series.
        ''' </summary>
        Private Sub TransactionRepeatSelectionChanged(v_selected_items As IList)
            If TransRepSelectedItems IsNot Nothing Then
                TransRepSelectedItems.Clear()
            End If
            TransRepSelectedItems = v_selected_items.Cast(Of transactions_repeat_v01).Cast(Of transactions_repeat_v01).ToList
        End Sub

        ''' <summary>
        ''' Editing a series needs at least one active account and a series to edit.
        ''' </summary>
        Private Function TransactionRepeatCanEdit(v_trans As transactions_repeat_v01) As Boolean
            If Konten_Aktiv.Count = 0 Then
                Return False
            ElseIf v_trans Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Mirrors the template checker for a series. An unknown transtyp_id gives False; otherwise
        ''' a multiplier-0 type clears receiver_id, any other multiplier clears to_konto_id, and
        ''' True is returned.
        ''' </summary>
        Private Function transactionrepeat_consistency_checker(v_transrep As transactions_repeat_v01) As Boolean
            Dim a_transtyp As trans_typ_v01

            If v_transrep Is Nothing Then
                transactionrepeat_consistency_checker = False
            Else
                With v_transrep
                    'empfänger erst nach typ checken -> konsistenzcheck
                    a_transtyp = __typen.FirstOrDefault(Function(x) x.typ_id = v_transrep.transtyp_id)
                    If a_transtyp Is Nothing Then
                        transactionrepeat_consistency_checker = False
                    Else
                        If a_transtyp.multiplier = 0 Then
                            'negativ
                            If v_transrep.receiver_id IsNot Nothing Then v_transrep.receiver_id = Nothing
                        Else
                            'positiv
                            If v_transrep.to_konto_id IsNot Nothing Then v_transrep.to_konto_id = Nothing
                        End If
                        transactionrepeat_consistency_checker = True
                    End If
                End With
            End If
        End Function
#End Region 'TRansactions repeat

    End Class
End Namespace
