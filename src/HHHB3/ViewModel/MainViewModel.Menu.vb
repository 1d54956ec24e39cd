' Keeps the main window's list of open menu pages and the ribbon context flags that follow the
' selected page. MenuAdd queues MenuAddDo, which hooks the item's PropertyChanged event to
' MenuItemPropertyChanged, adds the item to MenuCollection once, makes it current and sets one
' Context…Active flag per item type. Each of those flags also sets its …Selected flag and, for
' most types, clears AllgemeinSelected. When an item raises IsClosed, MenuItemPropertyChanged
' removes it, the collection's Remove handler moves the current position to a neighbour, and the
' check_… functions collapse contexts whose type is no longer open. MenuAddCanExecute and
' MenuCanClose gate the open and close commands, and FoldersLoad reads folders from the shared
' context dbo into one list shown through three views.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Threading
Imports GalaSoft.MvvmLight.CommandWpf
Imports LiveCharts

Namespace HHHB3.ViewModel
Partial Public Class MainViewModel
    Inherits GalaSoft.MvvmLight.ViewModelBase

    ''' <summary>
    ''' Supplies the filter predicates that FoldersLoad assigns to Folders_Aktiv and
    ''' Folders_Inaktiv. Those filters are method references on this one instance.
    ''' </summary>
    Private Filters As Global.HHHB3.HHHB3.Filters.all_filters = New Global.HHHB3.HHHB3.Filters.all_filters
    ''' <summary>
    ''' The single Entity Framework context behind the menu operations. SaveChanges in
    ''' MenuItemPropertyChanged writes every change this context tracks, not only those of the
    ''' sender, and FoldersLoad binds folder views to its Local collection.
    ''' </summary>
    Private dbo As hhhb3_model = New hhhb3_model

#Region "Normal Properties"
    ''' <summary>
    ''' Holds the view that FoldersLoad does not touch; MenuLoad creates it over __menucollection,
    ''' and every add, remove, current-item move and check_… scan in this file goes through it.
    ''' </summary>
    Private _MenuCollection As ListCollectionView
    Public Property MenuCollection As ListCollectionView
        Get
            Return _MenuCollection
        End Get
        Set(value As ListCollectionView)
            _MenuCollection = value
        End Set
    End Property

    ''' <summary>
    ''' Any item type may be stored here; only the types tested in the setter switch on a ribbon
    ''' context, and every other type leaves all contexts collapsed.
    ''' </summary>
    Private v_menucurrentobject As Object
    Public Property MenuCurrentObject As Object
        Get
            Return v_menucurrentobject
        End Get
        Set(value As Object)
            ' The field is stored and announced first; the rest of the setter then rebuilds the
            ' context flags from the new value's type.
            v_menucurrentobject = value
            RaisePropertyChanged("MenuCurrentObject")

            ' All contexts are collapsed before the switch, so at most one context from the switch
            ' ends up visible. Collapsing also clears each matching …Selected flag through the
            ' property setters.
            ContextKontoActive = Visibility.Collapsed
            ContextKontoJournalActive = Visibility.Collapsed
            ContextReportsActive = Visibility.Collapsed
            ContextSearchActive = Visibility.Collapsed
            ContextBudgetActive = Visibility.Collapsed
            ContextTransRepActive = Visibility.Collapsed
            ContextTransTempActive = Visibility.Collapsed
            ContextTransStackActive = Visibility.Collapsed
            ContextDocumentsActive = Visibility.Collapsed
            ContextArchivActive = Visibility.Collapsed
            ContextBalancerActive = Visibility.Collapsed
            ContextSavingTargetsActive = Visibility.Collapsed

            ' Select Case True runs the first Case whose TypeOf test is true, so the order of the
            ' Cases matters if one type derives from another.
            Select Case True
                Case TypeOf value Is konto_v01
                    ContextKontoActive = Visibility.Visible
                Case TypeOf value Is bookjournal_v01
                    ContextKontoJournalActive = Visibility.Visible
                Case TypeOf value Is report_base_v01
                    ContextReportsActive = Visibility.Visible
                Case TypeOf value Is searchdefinition_v01
                    ContextSearchActive = Visibility.Visible
                Case TypeOf value Is budget_v01
                    ContextBudgetActive = Visibility.Visible
                Case TypeOf value Is cls_menuitem_transrep_overview
                    ContextTransRepActive = Visibility.Visible
                Case TypeOf value Is cls_menuitem_transtemp_overview
                    ContextTransTempActive = Visibility.Visible
                Case TypeOf value Is cls_menuitem_transstack
                    ContextTransStackActive = Visibility.Visible
                Case TypeOf value Is cls_menuitem_documents
                    ContextDocumentsActive = Visibility.Visible
                Case TypeOf value Is cls_menuitem_archiv
                    ContextArchivActive = Visibility.Visible
                Case TypeOf value Is cls_menuitem_balancer
                    ContextBalancerActive = Visibility.Visible
                Case TypeOf value Is cls_menuitem_kontoreport
                    ContextKontoReportActive = Visibility.Visible
                Case TypeOf value Is cls_menuitem_savingtargets
                    ContextSavingTargetsActive = Visibility.Visible
            End Select


            ' Falls back to the general tab when no context tab is selected. Example: a
            ' cls_menuitem_home value matches no Case, all the flags stay collapsed, every
            ' …Selected flag is False, and AllgemeinSelected becomes True.
            If Not ContextKontoSelected AndAlso Not ContextKontoJournalSelected AndAlso Not ContextTransTempSelected AndAlso Not ContextTransRepSelected AndAlso Not ContextTransStackSelected AndAlso Not ContextDocumentsSelected AndAlso Not ContextSearchSelected AndAlso Not ContextBudgetSelected AndAlso Not ContextBalancerSelected AndAlso Not ContextSavingTargetsSelected AndAlso Not ContextReportsSelected AndAlso Not ContextKontoReportSelected Then
                AllgemeinSelected = True
            End If

        End Set
    End Property

    ''' <summary>
    ''' Starts True so the general tab is the one selected before any menu page has been opened.
    ''' </summary>
    Private v_allgemein_selected As Boolean = True
    Public Property AllgemeinSelected As Boolean
        Get
            Return v_allgemein_selected
        End Get
        Set(value As Boolean)
            v_allgemein_selected = value
            RaisePropertyChanged("AllgemeinSelected")
        End Set
    End Property

    ''' <summary>
    ''' Each context uses a pair of fields: …Active (Visibility) shows or hides the ribbon tab, and
    ''' …Selected (Boolean) is the tab's selection state. Making a context Visible selects its tab
    ''' and clears AllgemeinSelected. Collapsing it only deselects the tab; AllgemeinSelected is
    ''' restored by the check in MenuCurrentObject.
    ''' </summary>
    Private v_context_konto_active As Visibility = Visibility.Collapsed

    Public Property ContextKontoActive As Visibility
        Get
            Return v_context_konto_active
        End Get
        Set(value As Visibility)
            ' The …Selected flag is set before the Active notification is raised, so handlers of
            ' ContextKontoActive already see the matching selection.
            v_context_konto_active = value
            If v_context_konto_active = Visibility.Visible Then
                ContextKontoSelected = True
                AllgemeinSelected = False
            Else
                ContextKontoSelected = False
            End If
            RaisePropertyChanged("ContextKontoActive")
        End Set
    End Property

    Private v_context_konto_selected As Boolean
    Public Property ContextKontoSelected As Boolean
        Get
            Return v_context_konto_selected
        End Get
        Set(value As Boolean)
            v_context_konto_selected = value
            RaisePropertyChanged("ContextKontoSelected")
        End Set
    End Property

    Private v_context_kontojournal_active As Visibility = Visibility.Collapsed

    Public Property ContextKontoJournalActive As Visibility
        Get
            Return v_context_kontojournal_active
        End Get
        Set(value As Visibility)
            ' Unlike the account context, making the journal context visible selects its tab but
            ' leaves AllgemeinSelected unchanged.
            v_context_kontojournal_active = value
            If v_context_kontojournal_active = Visibility.Visible Then
                ContextKontoJournalSelected = True
            Else
                ContextKontoJournalSelected = False
            End If
            RaisePropertyChanged("ContextKontoJournalActive")
        End Set
    End Property

    Private v_context_kontojournal_selected As Boolean
    Public Property ContextKontoJournalSelected As Boolean
        Get
            Return v_context_kontojournal_selected
        End Get
        Set(value As Boolean)
            v_context_kontojournal_selected = value
            RaisePropertyChanged("ContextKontoJournalSelected")
        End Set
    End Property

    Private v_context_kontoreport_active As Visibility = Visibility.Collapsed

    Public Property ContextKontoReportActive As Visibility
        Get
            Return v_context_kontoreport_active
        End Get
        Set(value As Visibility)
            ' Like the journal context, this one selects its own tab without changing
            ' AllgemeinSelected.
            v_context_kontoreport_active = value
            If v_context_kontoreport_active = Visibility.Visible Then
                ContextKontoReportSelected = True
            Else
                ContextKontoReportSelected = False
            End If
            RaisePropertyChanged("ContextKontoReportActive")
        End Set
    End Property

    Private v_context_kontoreport_selected As Boolean
    Public Property ContextKontoReportSelected As Boolean
        Get
            Return v_context_kontoreport_selected
        End Get
        Set(value As Boolean)
            v_context_kontoreport_selected = value
            RaisePropertyChanged("ContextKontoReportSelected")
        End Set
    End Property


    Private v_context_search_active As Visibility = Visibility.Collapsed

    Public Property ContextSearchActive As Visibility
        Get
            Return v_context_search_active
        End Get
        Set(value As Visibility)
            v_context_search_active = value
            If v_context_search_active = Visibility.Visible Then
                ContextSearchSelected = True
                AllgemeinSelected = False
            Else
                ContextSearchSelected = False
            End If
            RaisePropertyChanged("ContextSearchActive")
        End Set
    End Property

    Private v_context_search_selected As Boolean
    Public Property ContextSearchSelected As Boolean
        Get
            Return v_context_search_selected
        End Get
        Set(value As Boolean)
            v_context_search_selected = value
            RaisePropertyChanged("ContextSearchSelected")
        End Set
    End Property

    Private v_context_budget_active As Visibility = Visibility.Collapsed

    Public Property ContextBudgetActive As Visibility
        Get
            Return v_context_budget_active
        End Get
        Set(value As Visibility)
            v_context_budget_active = value
            If v_context_budget_active = Visibility.Visible Then
                ContextBudgetSelected = True
                AllgemeinSelected = False
            Else
                ContextBudgetSelected = False
            End If
            RaisePropertyChanged("ContextBudgetActive")
        End Set
    End Property

    Private v_context_budget_selected As Boolean
    Public Property ContextBudgetSelected As Boolean
        Get
            Return v_context_budget_selected
        End Get
        Set(value As Boolean)
            v_context_budget_selected = value
            RaisePropertyChanged("ContextBudgetSelected")
        End Set
    End Property

    Private v_context_transrep_active As Visibility = Visibility.Collapsed

    Public Property ContextTransRepActive As Visibility
        Get
            Return v_context_transrep_active
        End Get
        Set(value As Visibility)
            v_context_transrep_active = value
            If v_context_transrep_active = Visibility.Visible Then
                ContextTransRepSelected = True
                AllgemeinSelected = False
            Else
                ContextTransRepSelected = False
            End If
            RaisePropertyChanged("ContextTransRepActive")
        End Set
    End Property

    Private v_context_transrep_selected As Boolean
    Public Property ContextTransRepSelected As Boolean
        Get
            Return v_context_transrep_selected
        End Get
        Set(value As Boolean)
            v_context_transrep_selected = value
            RaisePropertyChanged("ContextTransRepSelected")
        End Set
    End Property

    Private v_context_transtemp_active As Visibility = Visibility.Collapsed

    Public Property ContextTransTempActive As Visibility
        Get
            Return v_context_transtemp_active
        End Get
        Set(value As Visibility)
            v_context_transtemp_active = value
            If v_context_transtemp_active = Visibility.Visible Then
                ContextTransTempSelected = True
                AllgemeinSelected = False
            Else
                ContextTransTempSelected = False
            End If
            RaisePropertyChanged("ContextTransTempActive")
        End Set
    End Property

    Private v_context_transtemp_selected As Boolean
    Public Property ContextTransTempSelected As Boolean
        Get
            Return v_context_transtemp_selected
        End Get
        Set(value As Boolean)
            v_context_transtemp_selected = value
            RaisePropertyChanged("ContextTransTempSelected")
        End Set
    End Property

    Private v_context_transstack_active As Visibility = Visibility.Collapsed

    Public Property ContextTransStackActive As Visibility
        Get
            Return v_context_transstack_active
        End Get
        Set(value As Visibility)
            v_context_transstack_active = value
            If v_context_transstack_active = Visibility.Visible Then
                ContextTransStackSelected = True
                AllgemeinSelected = False
            Else
                ContextTransStackSelected = False
            End If
            RaisePropertyChanged("ContextTransStackActive")
        End Set
    End Property

    Private v_context_transstack_selected As Boolean
    Public Property ContextTransStackSelected As Boolean
        Get
            Return v_context_transstack_selected
        End Get
        Set(value As Boolean)
            v_context_transstack_selected = value
            RaisePropertyChanged("ContextTransStackSelected")
        End Set
    End Property

    Private v_context_documents_active As Visibility = Visibility.Collapsed

    Public Property ContextDocumentsActive As Visibility
        Get
            Return v_context_documents_active
        End Get
        Set(value As Visibility)
            v_context_documents_active = value
            If v_context_documents_active = Visibility.Visible Then
                ContextDocumentsSelected = True
                AllgemeinSelected = False
            Else
                ContextDocumentsSelected = False
            End If
            RaisePropertyChanged("ContextDocumentsActive")
        End Set
    End Property

    Private v_context_documents_selected As Boolean
    Public Property ContextDocumentsSelected As Boolean
        Get
            Return v_context_documents_selected
        End Get
        Set(value As Boolean)
            v_context_documents_selected = value
            RaisePropertyChanged("ContextDocumentsSelected")
        End Set
    End Property


    Private v_context_archiv_active As Visibility = Visibility.Collapsed

    Public Property ContextArchivActive As Visibility
        Get
            Return v_context_archiv_active
        End Get
        Set(value As Visibility)
            v_context_archiv_active = value
            If v_context_archiv_active = Visibility.Visible Then
                ContextArchivSelected = True
                AllgemeinSelected = False
            Else
                ContextArchivSelected = False
            End If
            RaisePropertyChanged("ContextArchivActive")
        End Set
    End Property

    Private v_context_archiv_selected As Boolean
    Public Property ContextArchivSelected As Boolean
        Get
            Return v_context_archiv_selected
        End Get
        Set(value As Boolean)
            v_context_archiv_selected = value
            RaisePropertyChanged("ContextArchivSelected")
        End Set
    End Property

    Private v_context_balancer_active As Visibility = Visibility.Collapsed

    Public Property ContextBalancerActive As Visibility
        Get
            Return v_context_balancer_active
        End Get
        Set(value As Visibility)
            v_context_balancer_active = value
            If v_context_balancer_active = Visibility.Visible Then
                ContextBalancerSelected = True
                AllgemeinSelected = False
            Else
                ContextBalancerSelected = False
            End If
            RaisePropertyChanged("ContextBalancerActive")
        End Set
    End Property

    Private v_context_balancer_selected As Boolean
    Public Property ContextBalancerSelected As Boolean
        Get
            Return v_context_balancer_selected
        End Get
        Set(value As Boolean)
            v_context_balancer_selected = value
            RaisePropertyChanged("ContextBalancerSelected")
        End Set
    End Property

    Private v_context_savingtargets_active As Visibility = Visibility.Collapsed

    Public Property ContextSavingTargetsActive As Visibility
        Get
            Return v_context_savingtargets_active
        End Get
        Set(value As Visibility)
            v_context_savingtargets_active = value
            If v_context_savingtargets_active = Visibility.Visible Then
                ContextSavingTargetsSelected = True
                AllgemeinSelected = False
            Else
                ContextSavingTargetsSelected = False
            End If
            RaisePropertyChanged("ContextSavingTargetsActive")
        End Set
    End Property

    Private v_context_savingtargets_selected As Boolean
    Public Property ContextSavingTargetsSelected As Boolean
        Get
            Return v_context_savingtargets_selected
        End Get
        Set(value As Boolean)
            v_context_savingtargets_selected = value
            RaisePropertyChanged("ContextSavingTargetsSelected")
        End Set
    End Property

    Private v_context_reports_active As Visibility = Visibility.Collapsed

    Public Property ContextReportsActive As Visibility
        Get
            Return v_context_reports_active
        End Get
        Set(value As Visibility)
            v_context_reports_active = value
            If v_context_reports_active = Visibility.Visible Then
                ContextReportsSelected = True
                AllgemeinSelected = False
            Else
                ContextReportsSelected = False
            End If
            RaisePropertyChanged("ContextReportsActive")
        End Set
    End Property

    Private v_context_reports_selected As Boolean
    Public Property ContextReportsSelected As Boolean
        Get
            Return v_context_reports_selected
        End Get
        Set(value As Boolean)
            v_context_reports_selected = value
            RaisePropertyChanged("ContextReportsSelected")
        End Set
    End Property

#End Region
#Region "Menu Helpers"

    ''' <summary>
    ''' Empties the backing list and wraps it in a new view. Any current position or filter of the
    ''' old view is dropped with it.
    ''' </summary>
    Private Sub MenuLoad()
        __menucollection.Clear()
        MenuCollection = New ListCollectionView(__menucollection)
    End Sub

    ''' <summary>
    ''' Runs for every change to the backing list of open pages; only Remove is handled here.
    ''' </summary>
    Private Sub __menucollection_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs) Handles __menucollection.CollectionChanged
        If e.Action = Specialized.NotifyCollectionChangedAction.Remove Then
            ' After a removal the view's current position is moved forward. MoveCurrentToNext
            ' returns False when it moves past the last item, and in that case the position goes
            ' back one step. Example: with pages A, B, C where C is current and C is removed, the
            ' move to the next page fails, so the view steps back to B. MenuItemPropertyChanged
            ' then reads CurrentItem to set MenuCurrentObject.
            If MenuCollection.MoveCurrentToNext = False Then
                MenuCollection.MoveCurrentToPrevious()
            End If
        End If
    End Sub

#Region "cmdMenuAdd"


    ''' <summary>
    ''' Decides whether a menu item may be opened. Order of tests: a Nothing item gives False; an
    ''' archive item needs at least one inactive folder, account or budget; management, settings and
    ''' home items always give True. Every other item, and an archive item that passes its own test,
    ''' needs at least one active folder and one active account, and then report, documents and
    ''' balancer items each need their own non-empty list.
    ''' </summary>
    Private Function MenuAddCanExecute(ByVal v_obj As Object) As Boolean
        '
        '   Kann nur ausgeführt werden, wenn zugehörige Objekte vorhanden sind - ausgenommen  
        '   Archiv und Zuordnung
        '
        If v_obj Is Nothing Then
            Return False
        End If

        If TypeOf v_obj Is cls_menuitem_archiv Then
            ' Each flag starts True and is cleared when its inactive list is missing or empty. The
            ' test fails only when all three are cleared. Example: no inactive folders and
            ' accounts but one inactive budget leaves created_budget True, so the archive item
            ' goes on to the active-list checks below.
            Dim created_konto As Boolean = True
            Dim created_folder As Boolean = True
            Dim created_budget As Boolean = True

            If Folders_Inaktiv Is Nothing OrElse Folders_Inaktiv.Count = 0 Then
                created_folder = False
            End If

            If Konten_Inaktiv Is Nothing OrElse Konten_Inaktiv.Count = 0 Then
                created_konto = False
            End If

            If Budgets_InAktiv Is Nothing OrElse Budgets_InAktiv.Count = 0 Then
                created_budget = False
            End If

            If Not created_konto AndAlso Not created_budget AndAlso Not created_folder Then
                Return False
            End If
        End If

        ' These three item types return before the active folder and account tests, so they stay
        ' available in a database that has no folders or accounts yet.
        If TypeOf v_obj Is cls_menuitem_verwaltung Then
            Return True
        End If

        If TypeOf v_obj Is settings Then
            Return True
        End If

        If TypeOf v_obj Is cls_menuitem_home Then
            Return True
        End If


        ' From here on, Nothing and an empty view are treated the same way: both make the command
        ' unavailable.
        If Folders_Aktiv Is Nothing OrElse Folders_Aktiv.Count = 0 Then
            Return False
        End If

        If Konten_Aktiv Is Nothing OrElse Konten_Aktiv.Count = 0 Then
            Return False
        End If

        Select Case True
            Case TypeOf v_obj Is report_base_v01
                ' Report pages need at least one transaction in __transactions.
                If Not __transactions Is Nothing AndAlso __transactions.Count <> 0 Then
                    Return True
                Else
                    Return False
                End If
            Case TypeOf v_obj Is cls_menuitem_documents
                If Not DocumentList Is Nothing AndAlso DocumentList.Count <> 0 Then
                    Return True
                Else
                    Return False
                End If
            Case TypeOf v_obj Is cls_menuitem_balancer
                If Not Persons_Aktiv Is Nothing AndAlso Persons_Aktiv.Count <> 0 Then
                    Return True
                Else
                    Return False
                End If
            ' Any other item type, such as account, journal, search or budget, is allowed once an
            ' active folder and account exist.
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Opening is queued on the UI thread's dispatcher so the command returns at once, and
    ''' GlobalBusy is raised before. The page's views belong to the UI thread, which is why the
    ''' opening runs there and not on a thread of its own.
    ''' </summary>
    Private Sub MenuAdd(ByVal v_mobj As Object)
        ' A Nothing argument returns before GlobalBusy is set, so the busy flag is never raised
        ' without a queued MenuAddDo to clear it.
        If v_mobj Is Nothing Then Return

        GlobalBusy = True
        System.Windows.Application.Current.Dispatcher.BeginInvoke(New Action(Sub() MenuAddDo(v_mobj)))
    End Sub

    ''' <summary>
    ''' Runs on the dispatcher thread. It hooks the item, adds it to the open pages only if it is
    ''' not yet present, selects it, sets every context flag from the item's type and prepares the
    ''' filters the page needs. GlobalBusy, raised by MenuAdd, is cleared at the end.
    ''' </summary>
    Private Sub MenuAddDo(ByVal v_mobj As Object)
        '
        '   Objekt wurde hinzugefügt: Bleibt solange in Liste bestehen , bis es geschlossen wird
        '
        Dim v_event = v_mobj.GetType().GetEvent("PropertyChanged")
        ' The item is looked up through reflection. An item with no PropertyChanged event is
        ' logged and not added, because without that event MenuItemPropertyChanged would never see
        ' it close.
        If v_event Is Nothing Then
            cls_logger.v_logger.Error("Fehler in MenuAdd mit Objekt:" & v_mobj.ToString & " " & v_mobj.GetType().ToString)
            Exit Sub
        End If
        ' The handler is how closing and saving reach this view model: MenuItemPropertyChanged
        ' reacts to every property change the item raises.
        v_event.AddEventHandler(v_mobj, New System.ComponentModel.PropertyChangedEventHandler(AddressOf MenuItemPropertyChanged))

        ' Contains keeps each object at most once in the open pages; opening an item that is
        ' already open only makes it current again.
        If Not MenuCollection.Contains(v_mobj) Then
            ' AddNewItem followed by CommitNew adds the existing object to the backing list
            ' through the view and ends the view's add transaction at once, so no new item stays
            ' pending.
            MenuCollection.AddNewItem(v_mobj)
            MenuCollection.CommitNew()
            If TypeOf v_mobj Is settings Then
                ' A settings page starts an edit on SettingsCurrent when it is first opened; later
                ' property changes on the settings object trigger dbo.SaveChanges in
                ' MenuItemPropertyChanged.
                SettingsCurrent.BeginEdit()
            End If

        End If

        '   Aktuelles Objekt
        MenuCurrentObject = v_mobj

        ' Selects the page in the view as well, so the tab strip and MenuCurrentObject point at
        ' the same item.
        MenuCollection.MoveCurrentTo(v_mobj)

        ' Each type test below sets its context Visible or Collapsed outright, so after this chain
        ' only the context that matches v_mobj stays visible. Some branches also set up that
        ' page's filters and sorting.
        If TypeOf v_mobj Is konto_v01 Then
            ContextKontoActive = Visibility.Visible
            ' Filtering and sorting for the account page are set up each time it is opened or
            ' reselected, with the account object as argument.
            KontoFilterView(v_mobj)
            KontoSorterView(v_mobj)
        Else
            ContextKontoActive = Visibility.Collapsed
        End If

        If TypeOf v_mobj Is cls_menuitem_kontoreport Then
            ContextKontoReportActive = Visibility.Visible
        Else
            ContextKontoReportActive = Visibility.Collapsed
        End If

        If TypeOf v_mobj Is report_base_v01 Then
            ContextReportsActive = Visibility.Visible
            ' Opening a report page starts an edit on the report object.
            CType(v_mobj, report_base_v01).BeginEdit()
        Else
            ContextReportsActive = Visibility.Collapsed
        End If

        If TypeOf v_mobj Is bookjournal_v01 Then
            ContextKontoJournalActive = Visibility.Visible

            ' Looks up the time frame whose Id is 2 and passes it, together with the journal, as a
            ' two-element array to JournalFilter, which sets the journal's initial filter.
            Dim v_timeframeaktiv = (__timeframes_view.First(Function(p) p.Id = 2))
            If Not v_timeframeaktiv Is Nothing Then
                JournalFilter(New Object() {v_mobj, v_timeframeaktiv})
            End If

            JournalSorter(v_mobj)
        Else
            ContextKontoJournalActive = Visibility.Collapsed
        End If

        If TypeOf v_mobj Is searchdefinition_v01 Then
            ContextSearchActive = Visibility.Visible
        Else
            ContextSearchActive = Visibility.Collapsed
        End If

        If TypeOf v_mobj Is budget_v01 Then
            ContextBudgetActive = Visibility.Visible
        Else
            ContextBudgetActive = Visibility.Collapsed
        End If

        If TypeOf v_mobj Is cls_menuitem_transrep_overview Then
            ContextTransRepActive = Visibility.Visible
        Else
            ContextTransRepActive = Visibility.Collapsed
        End If

        If TypeOf v_mobj Is cls_menuitem_savingtargets Then
            ContextSavingTargetsActive = Visibility.Visible
        Else
            ContextSavingTargetsActive = Visibility.Collapsed
        End If

        If TypeOf v_mobj Is cls_menuitem_transtemp_overview Then
            ContextTransTempActive = Visibility.Visible
        Else
            ContextTransTempActive = Visibility.Collapsed
        End If

        If TypeOf v_mobj Is cls_menuitem_transstack Then
            ' Each preset takes the id of its view's CurrentItem. A view without a current item
            ' (a new database has no category) gives 0, which means no preset. MenuAddCanExecute
            ' only guarantees that an active account exists.
            With StackTransactions
                .preset_date = Date.Now
                .preset_konto_id = If(TryCast(Konten_Aktiv.CurrentItem, konto_v01)?.kto_id, 0)
                .preset_person_id = If(TryCast(Persons_Aktiv.CurrentItem, person_v01)?.pers_id, 0)
                .preset_receiver_id = If(TryCast(Receivers_Aktiv.CurrentItem, receiver_v01)?.rec_id, 0)
                .preset_status_id = If(TryCast(TransStatus_Aktiv.CurrentItem, trans_status_v01)?.status_id, 0)
                .preset_category_id = If(TryCast(Categories_Aktiv.CurrentItem, category_v01)?.cat_id, 0)
                .preset_typ_id = If(TryCast(TransTypen.CurrentItem, trans_typ_v01)?.typ_id, 0)
            End With

            ContextTransStackActive = Visibility.Visible
        Else
            ContextTransStackActive = Visibility.Collapsed
        End If

        If TypeOf v_mobj Is cls_menuitem_documents Then
            ContextDocumentsActive = Visibility.Visible
            ' Selects position 1 of the time frame view, its second entry, and filters the
            ' documents by that entry.
            TimeFramesView.MoveCurrentToPosition(1)
            DocumentsFilterView(TimeFramesView.CurrentItem)
        Else
            ContextDocumentsActive = Visibility.Collapsed
        End If

        If TypeOf v_mobj Is cls_menuitem_archiv Then
            ContextArchivActive = Visibility.Visible
        Else
            ContextArchivActive = Visibility.Collapsed
        End If

        If TypeOf v_mobj Is cls_menuitem_balancer Then
            ContextBalancerActive = Visibility.Visible
        Else
            ContextBalancerActive = Visibility.Collapsed
        End If

        ' Cleared here on the dispatcher thread, after all flags and filters are set, so the busy
        ' state covers the whole opening.
        GlobalBusy = False
    End Sub

#End Region
#Region "cmdMenuClose"

    ''' <summary>
    ''' Throws away pending edits and new rows in the management lists when the management page
    ''' closes. For each view CancelEdit runs first, because ListCollectionView does not allow
    ''' CancelNew while an item is being edited. CancelNew then drops any row that was added but not
    ''' committed.
    ''' </summary>
    Sub VerwaltungClose()
        '   Menüpunkt Verwaltung wurde geschlossen - alle Änderungen verwerfen
        '   Abschliessen aller Neuinserts bzw. Updates in dboundinescollections
        '   Transtyp
        If TransTypen.CanCancelEdit Then
            TransTypen.CancelEdit()
        End If

        '   Status
        TransTypen.CancelNew()
        If TransStatus.CanCancelEdit Then
            TransStatus.CancelEdit()
        End If

        TransStatus.CancelNew()
        '   Empfänger
        If Receivers.CanCancelEdit Then
            Receivers.CancelEdit()
        End If

        Receivers.CancelNew()
        '   Personen
        If Persons.CanCancelEdit Then
            Persons.CancelEdit()
        End If

        Persons.CancelNew()
        '   Schlagworte
        If Tags.CanCancelEdit Then
            Tags.CancelEdit()
        End If

        Tags.CancelNew()
        '   Kategorien
        If Categories_MainCats_All.CanCancelEdit Then
            Categories_MainCats_All.CancelEdit()
        End If

        Categories_MainCats_All.CancelNew()


    End Sub

    ''' <summary>
    ''' Called for every property change of every open item. Management and settings items save
    ''' through dbo on each change. Any sender whose changed property is IsClosed is then removed,
    ''' and contexts whose type is no longer open are collapsed.
    ''' </summary>
    Private Sub MenuItemPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Select Case True
            Case TypeOf sender Is cls_menuitem_verwaltung
                VerwaltungClose()
                ' Discarding edits through VerwaltungClose comes before SaveChanges, so only
                ' changes already committed in the views are written to the database.
                dbo.SaveChanges()

                ' The collection-changed handlers are called directly with Nothing arguments to
                ' rebuild whatever they derive from status, receiver, person, tag, category and
                ' type data after the save.
                __Status_CollectionChanged(Nothing, Nothing)
                __reveicer_CollectionChanged(Nothing, Nothing)
                __persons_CollectionChanged(Nothing, Nothing)
                __tags_CollectionChanged(Nothing, Nothing)
                __categories_CollectionChanged(Nothing, Nothing)
                __typen_CollectionChanged(Nothing, Nothing)

            Case TypeOf sender Is settings
                dbo.SaveChanges()

        End Select

        ' The comparison ignores case, so a property named IsClosed in any casing closes the item.
        If e.PropertyName.ToLower = "IsClosed".ToLower Then
            ' Remove fires the Remove branch of __menucollection_CollectionChanged, which moves
            ' the current position to a neighbour first, so CurrentItem on the next line is
            ' already that neighbour, or Nothing when the list is now empty.
            MenuCollection.Remove(sender)
            MenuCurrentObject = MenuCollection.CurrentItem
        End If



        '   Kontrolle Visibility
        If Not check_konto_present() Then ContextKontoActive = Visibility.Collapsed

        ' Each check scans the open pages and collapses a context only when no page of its type
        ' remains. Example: two journals are open and one closes, so check_konto_journal_present
        ' still finds the other and the journal context stays as it is.
        If Not check_konto_journal_present() Then ContextKontoJournalActive = Visibility.Collapsed

        If Not check_konto_report_present() Then ContextKontoReportActive = Visibility.Collapsed


        If Not check_search_present() Then ContextSearchActive = Visibility.Collapsed

        If Not check_budget_present() Then ContextBudgetActive = Visibility.Collapsed

        If Not check_report_present() Then ContextReportsActive = Visibility.Collapsed

    End Sub

    ''' <summary>
    ''' Linear scan over the view's items; the first match returns True, so the cost depends on the
    ''' number of open pages.
    ''' </summary>
    Private Function check_konto_present() As Boolean
        '
        '   Kontrolliert ob zumindestens EIN Objekt vom Typ KONTO vorhanden ist
        '
        For Each itm In MenuCollection
            If TypeOf itm Is konto_v01 Then Return True
        Next
        Return False
    End Function

    Private Function check_konto_journal_present() As Boolean
        '
        '   Kontrolliert ob zumindestens EIN Objekt vom Typ KONTOJOURNAL vorhanden ist
        '
        For Each itm In MenuCollection
            If TypeOf itm Is bookjournal_v01 Then Return True
        Next
        Return False
    End Function

    Private Function check_konto_report_present() As Boolean
        '
        '   Kontrolliert ob zumindestens EIN Objekt vom Typ KONTOREPORT vorhanden ist
        '
        For Each itm In MenuCollection
            If TypeOf itm Is cls_menuitem_kontoreport Then Return True
        Next
        Return False
    End Function
    Private Function check_search_present() As Boolean
        '
        '   Kontrolliert ob zumindestens EIN Objekt vom Typ SEARCH vorhanden ist
        '
        For Each itm In MenuCollection
            If TypeOf itm Is searchdefinition_v01 Then Return True
        Next
        Return False
    End Function

    Private Function check_budget_present() As Boolean
        '
        '   Kontrolliert ob zumindestens EIN Objekt vom Typ BUDGET vorhanden ist
        '
        For Each itm In MenuCollection
            If TypeOf itm Is budget_v01 Then Return True
        Next
        Return False
    End Function

    Private Function check_report_present() As Boolean
        '
        '   Kontrolliert ob zumindestens EIN Objekt vom Typ REPORT vorhanden ist
        '
        For Each itm In MenuCollection
            If TypeOf itm Is report_base_v01 Then Return True
        Next
        Return False
    End Function

#End Region
#Region "cmdMenuCanClose"

    ''' <summary>
    ''' Reports whether a page may be closed. The result depends only on whether the item's type
    ''' declares a public property named canClose, matched case-sensitively; the property's value is
    ''' never read.
    ''' </summary>
    Private Function MenuCanClose(ByVal v_mobj As Object) As Boolean
        '
        '   Bestimmte Menüeinträge können nicht geschlossen werden
        '
        If v_mobj Is Nothing Then
            ' In a Boolean function, Nothing converts to False, so a Nothing item cannot be
            ' closed.
            Return Nothing
        End If

        If v_mobj.GetType.GetProperty("canClose") IsNot Nothing Then
            Return True
        Else
            Return False
        End If

    End Function

#End Region
#End Region

#Region "Folder"

    ''' <summary>
    ''' WithEvents lets handlers declared with Handles follow the field when FoldersLoad assigns a
    ''' new collection to it.
    ''' </summary>
    Private WithEvents __folders As ObservableCollection(Of folder_v01) = New ObservableCollection(Of folder_v01)

    Private _Folders As ListCollectionView
    Public Property Folders As ListCollectionView
        Get
            Return _Folders
        End Get
        Set(value As ListCollectionView)
            _Folders = value
        End Set
    End Property

    ''' <summary>
    ''' Shows only the folders that Filters.FoldersAktiv accepts. MenuAddCanExecute blocks most
    ''' pages while this view is Nothing or empty.
    ''' </summary>
    Private _Folders_Aktiv As ListCollectionView
    Public Property Folders_Aktiv As ListCollectionView
        Get
            Return _Folders_Aktiv
        End Get
        Set(value As ListCollectionView)
            _Folders_Aktiv = value
        End Set
    End Property

    ''' <summary>
    ''' Shows the folders that Filters.FoldersInAktiv accepts. An archive page can only be opened
    ''' when this view, the inactive accounts or the inactive budgets have entries.
    ''' </summary>
    Private _Folders_Inaktiv As ListCollectionView
    Public Property Folders_Inaktiv As ListCollectionView
        Get
            Return _Folders_Inaktiv
        End Get
        Set(value As ListCollectionView)
            _Folders_Inaktiv = value
        End Set
    End Property

    ''' <summary>
    ''' Loads all folders into the context and points __folders at the context's Local collection.
    ''' Folders added to or removed from Local through the context therefore show up in all three
    ''' views.
    ''' </summary>
    Private Sub FoldersLoad()
        __folders.Clear()

        dbo.m_folder_v01.Load()

        __folders = dbo.m_folder_v01.Local

        ' The three views share one source list but keep separate filters and current positions,
        ' so moving in Folders_Aktiv does not move Folders_Inaktiv.
        Folders = New ListCollectionView(__folders)
        Folders_Aktiv = New ListCollectionView(__folders)
        ' Filter is a predicate on each item; the view calls it for every folder when the filter
        ' is assigned and again on refresh.
        Folders_Aktiv.Filter = AddressOf Filters.FoldersAktiv

        Folders_Inaktiv = New ListCollectionView(__folders)
        Folders_Inaktiv.Filter = AddressOf Filters.FoldersInAktiv

    End Sub


#End Region

End Class
End Namespace
