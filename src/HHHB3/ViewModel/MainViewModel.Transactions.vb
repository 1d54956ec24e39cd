' Keeps bookings, recurring bookings and categories loaded from the Entity Framework context dbo,
' and wraps each context Local collection in ListCollectionView objects so the UI can navigate,
' filter and sort them. The load methods must run before the views are used: they replace the
' WithEvents backing fields with the Local collections, and the assignment rewires the
' CollectionChanged handlers to the new instances. Line and document edits open a modal dialog and
' apply their changes only when DialogResult is True. After that they detect changes or save, and
' recompute totals and account balances as needed.
Imports System.Collections.ObjectModel
Imports GalaSoft.MvvmLight.CommandWpf
Imports MahApps.Metro.Controls.Dialogs
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Data.Entity

Namespace HHHB3.ViewModel
Partial Public Class MainViewModel
    Inherits GalaSoft.MvvmLight.ViewModelBase

#Region "Haushaltsbuchdiagramm: Sammlung von Methoden zur Liquiditation"

    ''' <summary>
    ''' Adds the count, in the unit given by scope ("D", "M" or "Y"), to _lastdate; _startdate is
    ''' only checked for being empty. For example, scope "M" with count 1 on the last day of January
    ''' gives the last day of February, because AddMonths clamps to the length of the month. An
    ''' unknown scope returns DateTime.MinValue.
    ''' </summary>
    Private Function transrep_calc_bookingdate(ByVal _timeframe As cls_timeframe,
                                          ByVal _startdate As DateTime,
                                          ByVal _lastdate As DateTime,
                                          Optional _timeframeuser As Int32 = 0) As DateTime

        ' Nothing on a DateTime return type yields DateTime.MinValue, and comparing _startdate
        ' with Nothing tests for that same value.
        If _timeframe Is Nothing Then Return Nothing
        If _startdate = Nothing Then Return Nothing

        Dim lv_count As Int32 = 0
        ' When the time frame lets the user set the count, the optional argument is used; if it is
        ' left at its default of 0, the result equals _lastdate.
        If _timeframe.userdef_count Then
            lv_count = _timeframeuser
        Else
            lv_count = _timeframe.count
        End If

        Dim lv_returnval As New DateTime()

        Select Case _timeframe.scope
            Case "D"
                lv_returnval = _lastdate.AddDays(lv_count)
            Case "M"
                lv_returnval = _lastdate.AddMonths(lv_count)
            Case "Y"
                lv_returnval = _lastdate.AddYears(lv_count)
        End Select

        Return lv_returnval

    End Function

#End Region

#Region "Property, Command and Methods on Transactions_Repeat"

    ''' <summary>
    ''' False when nothing is selected or when the selection holds only a single Nothing entry.
    ''' </summary>
    Private Function TransactionsRepeatCanDeleteDuplicate() As Boolean
        If TransRepSelectedItems Is Nothing OrElse TransRepSelectedItems.Count = 0 Then Return False
        If TransRepSelectedItems.Count = 1 AndAlso TransRepSelectedItems(0) Is Nothing Then Return False

        Return True

    End Function

    Private Sub TransactionRepeatCatAdd(ByVal v_trans As transactions_repeat_v01)
        ' The parent is set here, as a series not saved yet gets no parent from the context;
        ' TransactionRepeatCatEdit reads it.
        Dim lv_t2k = New transrep_2_kat With {.transrep = v_trans}
        ' The dialog binds directly to the new row; the row joins the series only if the user
        ' confirms, and DetectChanges makes the context see it without saving.
        Dim lv_frm = New frm_transcat_addedit With {.Title = "Eintrag hinzufügen", .DataContext = lv_t2k}
        lv_frm.ShowDialog()

        If lv_frm.DialogResult Then
            v_trans.categories_amount.Add(lv_t2k)
            dbo.ChangeTracker.DetectChanges()
        Else
            lv_t2k = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Expects a two-element parameter array, and both elements must be set.
    ''' </summary>
    Private Function TransactionRepeatCatCanDelete(ByVal v_obj As Object()) As Boolean
        If v_obj Is Nothing Then Return False
        If v_obj(0) Is Nothing Then Return False
        If v_obj(1) Is Nothing Then Return False

        Return True

    End Function

    ''' <summary>
    ''' BeginEdit runs before the dialog opens so that Cancel can restore the old values through
    ''' CancelEdit. The parent series is read first, so it is still available for the notification
    ''' after saving.
    ''' </summary>
    Private Sub TransactionRepeatCatEdit(ByVal v_t2k As transrep_2_kat)
        If v_t2k Is Nothing Then Return

        Dim lv_frm = New frm_transcat_addedit
        Dim lv_transrep As transactions_repeat_v01 = v_t2k.transrep
        v_t2k.BeginEdit()
        lv_frm.Title = "Eintrag bearbeiten"
        lv_frm.DataContext = v_t2k
        lv_frm.ShowDialog()

        If lv_frm.DialogResult Then
            v_t2k.EndEdit()
            dbo.SaveChanges()
            dbo.ChangeTracker.DetectChanges()
            ' Passes Nothing as the event arguments, so the parent's handler is invoked only as a
            ' refresh signal after the edit has been stored.
            lv_transrep.Collection_CollectionChanged(Me, Nothing)
        Else
            v_t2k.CancelEdit()
            v_t2k = Nothing
        End If

    End Sub

    Private Function TransactionRepeatCanSaveChanges(ByVal v_trans As transactions_repeat_v01) As Boolean
        If v_trans Is Nothing Then Return False
        Return v_trans.IsValid

    End Function

    Private WithEvents v_prgmsg_transrep_execute As ProgressDialogController

    ''' <summary>
    ''' Builds a new booking from the series and computes its total. It is added through the view's
    ''' AddNewItem and CommitNew, so it enters the Local collection and is tracked by the context.
    ''' Returns False only for a missing series.
    ''' </summary>
    Private Function trans_rep_execute(ByVal _transrep As transactions_repeat_v01) As Boolean

        If _transrep Is Nothing Then Return False

        Dim lv_trans = New transactions_v01(_transrep)
        lv_trans.TotAmountCalc()
        lv_trans.NotifyPropertyChanged("tags_str") 'update all views

        Transactions.AddNewItem(lv_trans)
        Transactions.CommitNew()

        ' The first save stores the booking before the balances of its linked accounts are
        ' recalculated; the second save stores those balances.
        dbo.SaveChanges()

        If lv_trans.nv_kto_2_trans_back IsNot Nothing Then
            lv_trans.nv_kto_2_trans_back.Totalamount_Calculate()
        End If
        If lv_trans.nv_kto_2_trans_transfer_back IsNot Nothing Then
            lv_trans.nv_kto_2_trans_transfer_back.Totalamount_Calculate()
        End If

        dbo.SaveChanges()

        ' Selects the new booking, which CommitNew placed at the end of the view.
        Transactions.MoveCurrentToLast()

        Return True

    End Function

#End Region

#Region "Property, Command and Methods on Transactions"

#Region "Properties"

    Private WithEvents __t2k As New ObservableCollection(Of trans_2_kat)

    Private _Transactions As ListCollectionView
    Public Property Transactions As ListCollectionView
        Get
            Return _Transactions
        End Get
        Set(value As ListCollectionView)
            _Transactions = value
        End Set
    End Property

    ''' <summary>
    ''' Load pulls all rows into the context, and Local then exposes them as an observable
    ''' collection. The view is rebuilt over that collection, so any earlier view no longer reflects
    ''' changes.
    ''' </summary>
    Private Sub TransactionsLoad()

        __transactions.Clear()
        __t2k.Clear()

        dbo.m_transactions_v01.Load()
        dbo.m_trans_2_kat.Load()
        ' The tag rows are tracked too, so deleting a booking deletes them with it.
        dbo.m_trans_tag_v01.Load()

        __transactions = dbo.m_transactions_v01.Local
        __t2k = dbo.m_trans_2_kat.Local

        Transactions = New ListCollectionView(__transactions)

    End Sub

    ''' <summary>
    ''' After any change the current item moves one step forward. If that steps past the end,
    ''' MoveCurrentToNext returns False and the cursor moves back to the last item, so removing the
    ''' last row leaves its predecessor selected.
    ''' </summary>
    Private Sub __transactions_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs) Handles __transactions.CollectionChanged
        If Transactions IsNot Nothing AndAlso Not Transactions.MoveCurrentToNext Then
            Transactions.MoveCurrentToPrevious()
        End If
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Needs at least one active account and a non-empty first command parameter.
    ''' </summary>
    Private Function TransactionAddCanExecute(ByVal v_obj As Object()) As Boolean
        If Me.Konten_Aktiv.Count = 0 Then Return False
        If v_obj Is Nothing Then Return False
        If v_obj(0).ToString = "" Then Return False

        Return True
    End Function

    Private Sub TransactionEditRibbon(ByVal v_konto As konto_v01)
        If v_konto Is Nothing Then Return

        ' Edits only the first selected booking of the account; the matching CanExecute ensures
        ' the selection is not empty.
        TransactionEdit(v_konto.SelectedObject.First)

    End Sub

    Private Function TransactionEditRibbonCanExecute(ByVal v_konto As konto_v01) As Boolean
        If v_konto Is Nothing Then Return False
        If v_konto.SelectedObject Is Nothing Then Return False
        If v_konto.SelectedObject.Count = 0 Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Normalises a booking before it is stored and returns False only for a missing booking or an
    ''' unknown type. A type multiplier of 0 marks an internal booking, which loses its receiver;
    ''' otherwise the target account is cleared. Empty person, receiver and status fields are then
    ''' filled with the entries flagged as predefined. For an internal booking, the receiver cleared
    ''' above is refilled by this step.
    ''' </summary>
    Private Function transaction_consistency_checker(ByVal v_trans As transactions_v01) As Boolean
        If v_trans Is Nothing Then Return False
        Dim lv_trans_typ = __typen.FirstOrDefault(Function(x) x.typ_id = v_trans.transtyp_id)
        If lv_trans_typ Is Nothing Then Return False

        If lv_trans_typ.multiplier = 0 Then
            'intern - buchung
            If v_trans.receiver_id IsNot Nothing Then
                v_trans.receiver_id = Nothing
            End If
        Else
            If v_trans.to_konto_id IsNot Nothing Then
                v_trans.to_konto_id = Nothing
            End If
        End If

        With v_trans
            If .person_id Is Nothing Then
                .person_id = (From x In __persons Where x.predefined.Value).FirstOrDefault.pers_id
            End If
        End With

        With v_trans
            If .receiver_id Is Nothing Then
                .receiver_id = (From x In __reveicer Where x.predefined.Value).FirstOrDefault.rec_id
            End If


        End With

        With v_trans
            If .transstatus_id Is Nothing Then
                .transstatus_id = (From x In __status Where x.predefined.Value).FirstOrDefault.status_id
            End If
        End With

        Return True

    End Function

    ''' <summary>
    ''' True whenever at least one item is selected.
    ''' </summary>
    Private Function TransactionsCanDelete(ByVal v_obj As IList(Of Object)) As Boolean
        If v_obj Is Nothing Then Return False
        If v_obj.Count = 0 Then Return False

        Return True

    End Function

    Private Function TransactionsDeleteDuplicateRibbonCanExecute(ByVal v_kto As konto_v01) As Boolean
        If v_kto Is Nothing OrElse
            v_kto.SelectedObject Is Nothing Then Return False
        If v_kto.SelectedObject.Count = 0 Then Return False

        Return True

    End Function

    Private Function TransactionCanSaveChanges(ByVal v_trans As transactions_v01) As Boolean
        If v_trans Is Nothing Then Return False
        Return v_trans.IsValid

    End Function

    ''' <summary>
    ''' The first element must be a non-empty string. The second must be a ContentPresenter whose
    ''' Content is an account; the status change runs against that account.
    ''' </summary>
    Private Function TransactionsChangeStatusCanExecute(ByVal v_obj As Object()) As Boolean
        If v_obj Is Nothing Then Return False
        If v_obj(0) Is Nothing Then Return False
        If DirectCast(v_obj(0), String) = Nothing OrElse DirectCast(v_obj(0), String) = "" Then Return False
        If v_obj(1) Is Nothing Then Return False
        If TypeOf v_obj(1) IsNot ContentPresenter Then Return False
        Dim lv_cp = CType(v_obj(1), ContentPresenter)
        If lv_cp.Content Is Nothing Then Return False
        If TypeOf lv_cp.Content IsNot konto_v01 Then Return False

        Return True
    End Function

#Region "Categories each transaction"

    ''' <summary>
    ''' The line is added before TotAmountCalc so the new total includes it, and the balances of the
    ''' booking's accounts follow. Nothing is saved here.
    ''' </summary>
    Private Sub TransactionCatAdd(ByVal v_trans As transactions_v01)
        Dim lv_t2k = New trans_2_kat
        Dim lv_frm = New frm_transcat_addedit With {.Title = "Eintrag hinzufügen"}
        lv_frm.DataContext = lv_t2k
        lv_frm.ShowDialog()

        If lv_frm.DialogResult Then
            v_trans.nv_trans_t2k.Add(lv_t2k)
            v_trans.TotAmountCalc()
            v_trans.notify_value_changed()
            dbo.ChangeTracker.DetectChanges()
            ' to_konto_id is empty for bookings without a target account, and both ids are passed
            ' so a transfer updates both balances.
            KontenCalculate({v_trans.konto_id, v_trans.to_konto_id})
        Else
            lv_t2k = Nothing
        End If
    End Sub

    ''' <summary>
    ''' For an Int32, comparing with Nothing tests for 0, so id 0 and ids without a matching
    ''' category both give an empty string.
    ''' </summary>
    Private Function getCatBezeichnungById(ByVal v_catid As Int32) As String
        If v_catid = Nothing Then Return String.Empty

        Dim lv_cat = __categories.Where(Function(x) x.cat_id = v_catid).FirstOrDefault
        If lv_cat Is Nothing Then Return String.Empty

        Return lv_cat.bezeichnung

    End Function

    Private Function TransactionCatCanDelete(ByVal v_obj As Object()) As Boolean
        If v_obj Is Nothing Then Return False
        If v_obj(0) Is Nothing Then Return False
        If v_obj(1) Is Nothing Then Return False

        Return True

    End Function

    ''' <summary>
    ''' The first parameter is the category line and the second is the booking it belongs to; CType
    ''' fails if the elements have other types.
    ''' </summary>
    Private Sub TransactionCatEdit(ByVal v_obj As Object())
        If v_obj Is Nothing Then Return

        Dim lv_t2k = CType(v_obj(0), trans_2_kat)
        Dim lv_trans = CType(v_obj(1), transactions_v01)
        If lv_t2k Is Nothing Then Return
        If lv_trans Is Nothing Then Return

        Dim lv_frm = New frm_transcat_addedit
        lv_t2k.BeginEdit()
        lv_frm.Title = "Eintrag bearbeiten"
        lv_frm.DataContext = lv_t2k
        lv_frm.ShowDialog()

        If lv_frm.DialogResult Then
            lv_t2k.EndEdit()
            If lv_trans IsNot Nothing Then
                ' The total and the balances of the booking's accounts are recalculated before
                ' SaveChanges so that the stored values include the edited amount.
                lv_trans.TotAmountCalc()
                KontenCalculate({lv_trans.konto_id, lv_trans.to_konto_id})
            End If
            ' Saves first and then notifies the booking and its bindings, so the views show the
            ' stored values.
            dbo.SaveChanges()
            dbo.ChangeTracker.DetectChanges()
            If lv_trans IsNot Nothing Then
                lv_trans.Collection_CollectionChanged(Me, Nothing)
            End If
            If lv_trans IsNot Nothing Then
                lv_trans.notify_value_changed()
            End If
        Else
            ' CancelEdit restores the values captured by BeginEdit, which undoes whatever the
            ' dialog changed through binding.
            lv_t2k.CancelEdit()
            lv_t2k = Nothing
        End If

    End Sub

    Private Function TransactionCatEditCanExecute(ByVal v_obj As Object()) As Boolean
        If v_obj Is Nothing Then Return False
        If v_obj(0) Is Nothing OrElse v_obj(1) Is Nothing Then Return False

        Return True

    End Function

#End Region

#Region "Tags each transaction"

    Private Sub TransactionTagDelete(ByVal v_t2tag As trans_tag_v01)
        If v_t2tag Is Nothing Then Return
        ' A row of a booking not saved yet is not in the context; the grid of the booking dialog
        ' takes it out of the booking.
        If dbo.Entry(v_t2tag).State = EntityState.Detached Then Return

        ' A tracked tag row is removed and saved at once, independently of any pending booking
        ' edits.
        dbo.m_trans_tag_v01.Remove(v_t2tag)
        dbo.SaveChanges()
        dbo.ChangeTracker.DetectChanges()

    End Sub

#End Region

#Region "Documents for every transaction"

    ''' <summary>
    ''' Lets the user pick a file; on cancel nothing changes. The repository manager's add action
    ''' returns the path that is stored with the new document entry.
    ''' </summary>
    Private Sub TransactionDocAdd(ByVal v_trans As transactions_v01)
        If v_trans Is Nothing Then Return

        Dim lv_paths = New Microsoft.WindowsAPICodePack.Dialogs.CommonOpenFileDialog()
        Dim lv_result As Microsoft.WindowsAPICodePack.Dialogs.CommonFileDialogResult = lv_paths.ShowDialog()
        If lv_result <> Microsoft.WindowsAPICodePack.Dialogs.CommonFileDialogResult.Ok Then Return

        v_trans.nv_trans_2_doc.Add(New documents_v01() With {.bezeichnung = "Neues Dokument",
                                                             .path = DocRepositoryManager(lv_paths.FileName, Dokmanager_action.add),
                                                             .transaction_id = v_trans.trans_id})

        ' DetectChanges runs before SaveChanges because the document was only added to the
        ' booking's navigation collection, not to a DbSet.
        dbo.ChangeTracker.DetectChanges()
        dbo.SaveChanges()

    End Sub

    Private Function TransactionDocCanDelete(ByVal v_obj As Object()) As Boolean
        If v_obj Is Nothing Then Return False
        If v_obj(0) Is Nothing Then Return False
        If v_obj(1) Is Nothing Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Opening is delegated entirely to the repository manager's open action using the stored path.
    ''' </summary>
    Private Sub TransactionDocShow(ByVal v_document As documents_v01)
        If v_document Is Nothing Then Return

        DocRepositoryManager(v_document.path, Dokmanager_action.open)

    End Sub

#End Region

#End Region

#End Region

#Region "Property, Command and Methods on category"

#Region "Properties"

    ''' <summary>
    ''' CategoriesLoad reassigns this field to the context's Local collection; WithEvents keeps the
    ''' CollectionChanged handler attached to whichever instance is current.
    ''' </summary>
    Private WithEvents __categories As ObservableCollection(Of category_v01) = New ObservableCollection(Of category_v01)

    Private _Categories As ListCollectionView
    Public Property Categories As ListCollectionView
        Get
            Return _Categories
        End Get
        Set(value As ListCollectionView)
            _Categories = value
        End Set
    End Property

    Private _Categories_MainCats_All As ListCollectionView
    Public Property Categories_MainCats_All As ListCollectionView
        Get
            Return _Categories_MainCats_All
        End Get
        Set(value As ListCollectionView)
            _Categories_MainCats_All = value
        End Set
    End Property

    Private _Categories_MainCats_Aktiv As ListCollectionView
    Public Property Categories_MainCats_Aktiv As ListCollectionView
        Get
            Return _Categories_MainCats_Aktiv
        End Get
        Set(value As ListCollectionView)
            _Categories_MainCats_Aktiv = value
        End Set
    End Property

    Private _Categories_Aktiv As ListCollectionView
    Public Property Categories_Aktiv As ListCollectionView
        Get
            Return _Categories_Aktiv
        End Get
        Set(value As ListCollectionView)
            _Categories_Aktiv = value
        End Set
    End Property

    ''' <summary>
    ''' Builds four views over the same collection. One shows all categories, two show main
    ''' categories (all or only active) through Filters, and one shows active categories sorted by
    ''' fullname, which is the sort order for the full name.
    ''' </summary>
    Private Sub CategoriesLoad()

        Me.__categories.Clear()
        dbo.m_category_v01.Load()
        Me.__categories = dbo.m_category_v01.Local

        Me.Categories = New ListCollectionView(Me.__categories)

        'for all _MainCats_****
        Me.Categories_MainCats_All = New ListCollectionView(Me.__categories) With {.Filter = AddressOf Filters.MainCatsAll}

        Me.Categories_MainCats_Aktiv = New ListCollectionView(Me.__categories) With {.Filter = AddressOf Filters.MainCatsAktiv}

        Me.Categories_Aktiv = New ListCollectionView(Me.__categories) With {.Filter = AddressOf Filters.CatsAktiv}
        Me.Categories_Aktiv.SortDescriptions.Clear()
        Me.Categories_Aktiv.SortDescriptions.Add(New System.ComponentModel.SortDescription("fullname", System.ComponentModel.ListSortDirection.Ascending))

    End Sub

    ''' <summary>
    ''' Ignores its arguments, so the add methods also call it directly. Each view steps its cursor
    ''' as in the booking handler, and then re-assigns its filter, which makes the view re-filter.
    ''' That step is skipped while the view is adding or editing an item, because ListCollectionView
    ''' rejects a filter change during those transactions.
    ''' </summary>
    Private Sub __categories_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs) Handles __categories.CollectionChanged

        If Me.Categories IsNot Nothing Then
            If Not Me.Categories.MoveCurrentToNext Then
                Me.Categories.MoveCurrentToPrevious()
            End If
            Me.Categories.SortDescriptions.Clear()
            Me.Categories.SortDescriptions.Add(New System.ComponentModel.SortDescription("fullname", System.ComponentModel.ListSortDirection.Ascending))

        End If

        If Me.Categories_MainCats_All IsNot Nothing Then
            If Not Me.Categories_MainCats_All.MoveCurrentToNext Then
                Me.Categories_MainCats_All.MoveCurrentToPrevious()
            End If
            If Not (Me.Categories_MainCats_All.IsAddingNew OrElse Me.Categories_MainCats_All.IsEditingItem) Then
                Me.Categories_MainCats_All.Filter = AddressOf Filters.MainCatsAll
            End If
        End If

        If Me.Categories_MainCats_Aktiv IsNot Nothing Then
            If Not Me.Categories_MainCats_Aktiv.MoveCurrentToNext Then
                Me.Categories_MainCats_Aktiv.MoveCurrentToPrevious()
            End If
            If Not (Me.Categories_MainCats_Aktiv.IsAddingNew Or Me.Categories_MainCats_Aktiv.IsEditingItem) Then
                Me.Categories_MainCats_Aktiv.Filter = AddressOf Filters.MainCatsAktiv
            End If
        End If

        If Me.Categories_Aktiv IsNot Nothing Then
            If Not Me.Categories_Aktiv.MoveCurrentToNext Then
                Me.Categories_Aktiv.MoveCurrentToPrevious()
            End If
            If Not (Me.Categories_Aktiv.IsAddingNew Or Me.Categories_Aktiv.IsEditingItem) Then
                Me.Categories_Aktiv.Filter = AddressOf Filters.CatsAktiv
                Me.Categories_Aktiv.SortDescriptions.Clear()
                Me.Categories_Aktiv.SortDescriptions.Add(New System.ComponentModel.SortDescription("fullname", System.ComponentModel.ListSortDirection.Ascending))
            End If
        End If

    End Sub

#End Region

#Region "Methods"

    Private Sub CategoryMainAdd()

        ' Adding to the Local collection marks the category as added in the context without saving
        ' it; the direct handler call refreshes the filtered views so the new entry appears.
        Me.__categories.Add(New category_v01() With {.aktiv = True, .bezeichnung = "<Neue Kategorie>"})
        __categories_CollectionChanged(Me, Nothing)

    End Sub

    ''' <summary>
    ''' The subcategory is added through the parent's subcategory collection rather than to
    ''' __categories. For that reason the views are refreshed explicitly before the save stores the
    ''' new row.
    ''' </summary>
    Private Sub CategorySubAdd(ByVal v_maincat As category_v01)
        If v_maincat Is Nothing Then Return

        v_maincat.nv_subcats.Add(New category_v01() With {.bezeichnung = "<Neue Unterkategorie>", .parent_cat_id = v_maincat.cat_id})
        __categories_CollectionChanged(Me, Nothing)
        dbo.SaveChanges()

    End Sub


#End Region

#End Region

#Region "Properties"

#End Region

End Class
End Namespace
