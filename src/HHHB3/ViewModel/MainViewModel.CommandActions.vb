' Keeps the presets for new bookings, a save helper and the private methods that the view model's
' commands call. SetPresets copies the ids of the current items in the active receiver, status and
' person views into the preset properties, and each setter notifies bound views. SaveAll writes
' every pending change of the dbo context in a single call. Most command methods pass their
' parameter unchanged to a same-named action or enablement method of the class. A few decide
' enablement themselves from collection counts, settings or the balancer results.
Imports System.Data.Entity
Imports System.Data.Entity.Core.EntityClient
Imports GalaSoft.MvvmLight.Messaging
Imports GalaSoft.MvvmLight.CommandWpf
Imports System.Windows
Imports HHHB3.HHHB3.Model
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports Xceed.Wpf.AvalonDock.Layout

Imports System.Xml.Serialization


Imports System.Windows.Threading
Imports HHHB3.DataJournal
Imports HHHB3.HHHB3.ViewModel


Namespace HHHB3.ViewModel

    Partial Public Class MainViewModel
        Inherits GalaSoft.MvvmLight.ViewModelBase

#Region "declaration"
        ''' <summary>
        ''' Created with the view model, so CheckToasterLambda can always read ToastEnabled.
        ''' </summary>
        Dim ctoast As cls_toaster_win10 = New cls_toaster_win10
#End Region

#Region "Datadeclaration"

#Region "Collections"
        ''' <summary>
        ''' Set once, when the view model is constructed. SetPresets overwrites it with the current
        ''' time each time it runs.
        ''' </summary>
        Private v_preset_date As Date = Date.Now
        ''' <summary>
        ''' Receiver, status and person presets hold plain ids, not entity references, so 0 can
        ''' stand for "no selection".
        ''' </summary>
        Private v_preset_receiver_id As Integer
        Private v_preset_status_id As Integer
        Private v_preset_person_id As Integer
#End Region

#End Region

#Region "TOASTER"
        Private Sub checktoaster_cmd()
        End Sub


        ''' <summary>
        ''' Every new booking starts from these presets. A view without a current item (no
        ''' active entry) gives the id 0.
        ''' </summary>
        Private Sub SetPresets()
            preset_date = Date.Now


            ' TryCast together with ?. turns the value into a nullable Integer. If(x, 0) then
            ' falls back to 0 when there is no current item and also when the current item is not
            ' a receiver_v01. For example, a current receiver with rec_id 7 gives 7, while a
            ' current item of another type gives 0.
            preset_receiver_id = If(TryCast(Receivers_Aktiv.CurrentItem, receiver_v01)?.rec_id, 0)


            ' Status and person follow the same pattern as the receiver, each reading its own
            ' active view, so each preset falls back to 0 on its own.
            preset_status_id = If(TryCast(TransStatus_Aktiv.CurrentItem, trans_status_v01)?.status_id, 0)
            preset_person_id = If(TryCast(Persons_Aktiv.CurrentItem, person_v01)?.pers_id, 0)

        End Sub

        ''' <summary>
        ''' Bindable wrapper around v_preset_date. Unlike the three id presets, it raises
        ''' PropertyChanged only when the value really changes.
        ''' </summary>
        Public Property preset_date() As Date
            Get
                Return Me.v_preset_date
            End Get
            Set(ByVal value As Date)
                ' If SetPresets runs again within the same tick, the date is unchanged, so no
                ' notification is sent.
                If Me.v_preset_date <> value Then
                    Me.v_preset_date = value
                    RaisePropertyChanged("preset_date")

                End If
            End Set
        End Property
        ''' <summary>
        ''' The setter always stores the value and raises PropertyChanged, even when the id is
        ''' unchanged. Views bound to this property are therefore refreshed on every SetPresets
        ''' call.
        ''' </summary>
        Public Property preset_receiver_id() As Integer
            Get
                Return Me.v_preset_receiver_id
            End Get
            Set(ByVal value As Integer)
                ' There is no range check, so 0 or any id is accepted as it stands.
                Me.v_preset_receiver_id = value
                RaisePropertyChanged("preset_receiver_id")
            End Set
        End Property
        ''' <summary>
        ''' Works like preset_receiver_id: it stores the value without a check and always notifies.
        ''' </summary>
        Public Property preset_status_id() As Integer
            Get

                Return Me.v_preset_status_id
            End Get
            Set(ByVal value As Integer)
                Me.v_preset_status_id = value
                RaisePropertyChanged("preset_status_id")
            End Set
        End Property
        ''' <summary>
        ''' Works like preset_receiver_id: it stores the value without a check and always notifies.
        ''' </summary>
        Public Property preset_person_id() As Integer
            Get

                Return Me.v_preset_person_id
            End Get
            Set(ByVal value As Integer)
                Me.v_preset_person_id = value
                RaisePropertyChanged("preset_person_id")
            End Set
        End Property

#End Region

#Region "Commands"


#Region "Command Property"

#Region "Save"


        ''' <summary>
        ''' Commits every tracked change of the dbo context, not only changes made by one command.
        ''' There is no exception handler here, so a failure from SaveChanges reaches whoever called
        ''' SaveAll.
        ''' </summary>
        Private Sub SaveAll()

            Me.dbo.SaveChanges()
        End Sub

#End Region




#End Region

#Region "Command Actions"

        ''' <summary>
        ''' The toast appears only when ToastEnabled is set on the ctoast instance. Otherwise the
        ''' call does nothing.
        ''' </summary>
        Private Sub CheckToasterLambda()
            If ctoast.ToastEnabled Then
                ctoast.define_toaster("Dokumentenüberwachung", "Neues Dokument wurde gefunden!", True, "")
            End If
        End Sub

        ''' <summary>
        ''' The archive show command's execute and can-execute methods both receive the same string
        ''' parameter, so enablement is judged on exactly what execution will get.
        ''' </summary>
        Private Sub ArchivShowElementLambda(ByVal p As String)
            ArchivShowElement(p)
        End Sub

        Private Function ArchivShowElementCanExecuteLambda(ByVal p As String) As Boolean
            Return ArchivShowElementCanExecute(p)
        End Function

        ''' <summary>
        ''' The selection-changed methods receive the view's selected items as an untyped IList.
        ''' Element types are not checked here.
        ''' </summary>
        Private Sub ArchivSelectionChangedLambda(ByVal p As IList)
            ArchivSelectionChanged(p)
        End Sub

        Private Sub NewDatabaseLambda(ByVal p As String)
            NewDatabase(p)
        End Sub

        Private Sub DatabaseSaveToLambda(ByVal p As String)
            DatabaseSaveTo(p)
        End Sub

        Private Sub OpenDatabaseLambda(ByVal p As String)
            OpenDatabase(p)
        End Sub

        ''' <summary>
        ''' The last-used and favourite database commands work on a cls_lastdb entry, not a path
        ''' string. OpenDatabaseLambda and NewDatabaseLambda, by contrast, take a string.
        ''' </summary>
        Private Sub OpenDatabaseDirectLambda(ByVal p As cls_lastdb)
            OpenDatabaseDirect(p)
        End Sub

        Private Sub AddDB2FavLambda(ByVal p As cls_lastdb)
            AddDB2Fav(p)
        End Sub

        Private Sub DeleteDB2FavLambda(ByVal p As cls_lastdb)
            DeleteDB2Fav(p)
        End Sub

        Private Sub DeleteLastUsedDBLambda(ByVal p As cls_lastdb)
            DeleteLastUsedDB(p)
        End Sub

        Private Sub BalancerKontoAddLambda(ByVal p As konto_v01)
            BalancerKontoAdd(p)
        End Sub

        Private Sub BalancerPersonAddLambda(ByVal p As person_v01)
            BalancerPersonAdd(p)
        End Sub

        Private Sub BalancerKontoRemoveLambda(ByVal p As konto_v01)
            BalancerKontoRemove(p)
        End Sub

        Private Sub BalancerPersonRemoveLambda(ByVal p As person_v01)
            BalancerPersonRemove(p)
        End Sub

        ''' <summary>
        ''' Enabled only when MenuBalancer exists, its Results exists and Results holds at least one
        ''' item. The left-to-right AndAlso chain stops at the first Nothing, so it never reads
        ''' Results.Count on a missing object.
        ''' </summary>
        Private Function BalancerHasResultsLambda() As Boolean
            Return MenuBalancer IsNot Nothing AndAlso MenuBalancer.Results IsNot Nothing AndAlso MenuBalancer.Results.Count > 0
        End Function

        Private Sub ImportNewLambda(ByVal p As bookjournal_v01)
            ImportNew(p)
        End Sub

        Private Sub ImportGetFileLambda(ByVal p As bookjournal_v01)
            ImportGetFile(p)
        End Sub

        Private Sub ImportDoPreviewLambda(ByVal p As bookjournal_v01)
            ImportDoPreview(p)
        End Sub

        Private Function ImportDoPreviewCanExecuteLambda(ByVal p As bookjournal_v01) As Boolean
            Return ImportDoPreviewCanExecute(p)
        End Function

        Private Sub ImportDoAssignedLambda(ByVal p As bookjournal_v01)
            ImportDoAssigned(p)
        End Sub

        Private Function ImportDoAssignedCanExecuteLambda(ByVal p As bookjournal_v01) As Boolean
            Return ImportDoAssignedCanExecute(p)
        End Function

        Private Sub ImportDefinitionSaveLambda(ByVal p As bookjournal_v01)
            ImportDefinitionSave(p)
        End Sub

        Private Function ImportDefinitionSaveCanExecuteLambda(ByVal p As bookjournal_v01) As Boolean
            Return ImportDefinitionSaveCanExecute(p)
        End Function

        ''' <summary>
        ''' The parameter is an object array, so several bound values can arrive as one command
        ''' parameter. The array is passed on without a length or type check.
        ''' </summary>
        Private Sub ImportDefinitionLoadLambda(ByVal p As Object())
            ImportDefinitionLoad(p)
        End Sub

        Private Function ImportDefinitionLoadCanExecuteLambda(ByVal p As Object()) As Boolean
            Return ImportDefinitionLoadCanExecute(p)
        End Function

        Private Sub ImportDoValidationLambda(ByVal p As bookjournal_v01)
            ImportDoValidation(p)
        End Sub

        Private Function ImportDoValidationCanExecuteLambda(ByVal p As bookjournal_v01) As Boolean
            Return ImportDoValidationCanExecute(p)
        End Function

        Private Sub ImportDoLambda(ByVal p As bookjournal_v01)
            ImportDo(p)
        End Sub

        Private Function ImportDoCanExecuteLambda(ByVal p As bookjournal_v01) As Boolean
            Return ImportDoCanExecute(p)
        End Function

        ''' <summary>
        ''' The journal-entry command receives a single bookjournal_entry_v01. The other journal
        ''' commands here receive the whole bookjournal_v01, and JournalUnlinkLambda receives a
        ''' transactions_v01.
        ''' </summary>
        Private Sub JournalOpenTransOrLinkTransLambda(ByVal p As bookjournal_entry_v01)
            JournalOpenTransOrLinkTrans(p)
        End Sub

        Private Function JournalOpenTransOrLinkTransCanExecuteLambda(ByVal p As bookjournal_entry_v01) As Boolean
            Return JournalOpenTransOrLinkTransCanExecute(p)
        End Function

        Private Sub JournalLinkLambda(ByVal p As bookjournal_v01)
            JournalLink(p)
        End Sub

        Private Function JournalLinkCanExecuteLambda(ByVal p As bookjournal_v01) As Boolean
            Return JournalLinkCanExecute(p)
        End Function

        Private Sub JournalLinkRemoveLambda(ByVal p As bookjournal_v01)
            JournalLinkRemove(p)
        End Sub

        Private Function JournalLinkRemoveCanExecuteLambda(ByVal p As bookjournal_v01) As Boolean
            Return JournalEntriesDeleteCanExecute(p)
        End Function

        Private Sub JournalUnlinkLambda(ByVal p As transactions_v01)
            JournalUnlink(p)
        End Sub

        Private Function JournalUnlinkCanExecuteLambda(ByVal p As transactions_v01) As Boolean
            Return JournalUnlinkCanExecute(p)
        End Function

        Private Sub JournalCreateTransactionLambda(ByVal p As bookjournal_v01)
            JournalCreateTransaction(p)
        End Sub

        Private Function JournalCreateTransactionCanExecuteLambda(ByVal p As bookjournal_v01) As Boolean
            Return JournalCreateTransactionCanExecute(p)
        End Function

        Private Sub JournalEntriesDeleteLambda(ByVal p As bookjournal_v01)
            JournalEntriesDelete(p)
        End Sub

        Private Function JournalEntriesDeleteCanExecuteLambda(ByVal p As bookjournal_v01) As Boolean
            Return JournalEntriesDeleteCanExecute(p)
        End Function

        ''' <summary>
        ''' Like ImportDefinitionLoadLambda, this takes an object array and passes it on unchanged
        ''' for both execution and enablement.
        ''' </summary>
        Private Sub JournalFilterLambda(ByVal p As Object())
            JournalFilter(p)
        End Sub

        Private Function JournalFilterCanExecuteLambda(ByVal p As Object()) As Boolean
            Return JournalFilterCanExecute(p)
        End Function

        Private Sub BudgetEditLambda(ByVal p As budget_v01)
            BudgetEdit(p)
        End Sub

        ''' <summary>
        ''' Adding a budget goes through the general MenuAdd rather than a budget-specific method.
        ''' MenuAddLambda and SearchMenuAddLambda share the same path.
        ''' </summary>
        Private Sub BudgetMenuAddLambda(ByVal p As budget_v01)
            MenuAdd(p)
        End Sub

        Private Sub BudgetDeleteLambda(ByVal p As budget_v01)
            BudgetDelete(p)
        End Sub

        Private Sub BudgetImageLambda(ByVal p As budget_v01)
            BudgetImage(p)
        End Sub

        Private Sub BudgetArchiveLambda(ByVal p As budget_v01)
            BudgetArchive(p)
        End Sub

        Private Sub BudgetDoReportLambda(ByVal p As budget_v01)
            BudgetDoReport(p)
        End Sub

        Private Sub BudgetPrintLambda(ByVal p As budget_v01)
            BudgetPrint(p)
        End Sub

        Private Sub BudgetCategorySearchLambda(ByVal p As budget2cat_2_value_v01)
            BudgetCategorySearch(p)
        End Sub

        Private Sub BudgetKatIncomeAddLambda(ByVal p As budget_v01)
            BudgetKatIncomeAdd(p)
        End Sub

        ''' <summary>
        ''' The income and expense category add commands share one enablement rule,
        ''' BudgetKatIncomeExpendAddCanExecute. Changing that rule affects both buttons.
        ''' </summary>
        Private Function BudgetKatIncomeAddCanExecuteLambda(ByVal p As budget_v01) As Boolean
            Return BudgetKatIncomeExpendAddCanExecute(p)
        End Function

        Private Sub BudgetKatExpendAddLambda(ByVal p As budget_v01)
            BudgetKatExpendAdd(p)
        End Sub

        Private Function BudgetKatExpendAddCanExecuteLambda(ByVal p As budget_v01) As Boolean
            Return BudgetKatIncomeExpendAddCanExecute(p)
        End Function

        Private Sub BudgetBudCatEditLambda(ByVal p As budget_2_cat_v01)
            BudgetBudCatEdit(p)
        End Sub

        Private Function BudgetBudCatEditCanExecuteLambda(ByVal p As budget_2_cat_v01) As Boolean
            Return BudgetBudCatEditCanExecute(p)
        End Function

        Private Sub BudgetBudCatDeleteLambda(ByVal p As budget_2_cat_v01)
            BudgetBudCatDelete(p)
        End Sub

        Private Sub BudgetCategorySetDividedLambda(ByVal p As budget_2_cat_v01)
            BudgetCategorySetDivided(p)
        End Sub

        ''' <summary>
        ''' The "divided" and "all" category commands both use
        ''' BudgetCategorySetDividedAllCanExecute, so they are always enabled or disabled together
        ''' for the same budget_2_cat_v01.
        ''' </summary>
        Private Function BudgetCategorySetDividedCanExecuteLambda(ByVal p As budget_2_cat_v01) As Boolean
            Return BudgetCategorySetDividedAllCanExecute(p)
        End Function

        Private Sub BudgetCategorySetAllLambda(ByVal p As budget_2_cat_v01)
            BudgetCategorySetAll(p)
        End Sub

        Private Function BudgetCategorySetAllCanExecuteLambda(ByVal p As budget_2_cat_v01) As Boolean
            Return BudgetCategorySetDividedAllCanExecute(p)
        End Function

        ''' <summary>
        ''' Each dashboard widget type has a pair of methods: one refreshes its chart and one opens
        ''' its settings. Each takes the widget object of its own type.
        ''' </summary>
        Private Sub ChartInOutUpdaterLambda(ByVal p As cls_home_einaus)
            Chart_InOut_Updater(p)
        End Sub

        Private Sub DashboardWidgetSettingsEinAusLambda(ByVal p As cls_home_einaus)
            DashboardWidgetSettingsEinAus(p)
        End Sub

        ''' <summary>
        ''' The accounts chart refresh is the only chart method here that takes no widget parameter.
        ''' </summary>
        Private Sub ChartAccountsUpdaterLambda()
            Chart_Accounts_Updater()
        End Sub

        Private Sub ChartTopCatsUpdaterLambda(ByVal p As cls_home_topcats)
            Chart_TopCats_Updater(p)
        End Sub

        Private Sub DashboardWidgetSettingsTopCatsLambda(ByVal p As cls_home_topcats)
            DashboardWidgetSettingsTopCats(p)
        End Sub

        Private Sub ChartCatsUpdaterLambda(ByVal p As cls_home_cats)
            Chart_Cats_Updater(p)
        End Sub

        Private Sub DashboardWidgetSettingsCatsLambda(ByVal p As cls_home_cats)
            DashboardWidgetSettingsCats(p)
        End Sub

        Private Sub ChartTargetGaugeUpdaterLambda(ByVal p As cls_home_targetgauge)
            Chart_TargetGauge_Updater(p)
        End Sub

        Private Sub DashboardWidgetSettingsTargetGaugeLambda(ByVal p As cls_home_targetgauge)
            DashboardWidgetSettingsTargetGauge(p)
        End Sub

        Private Sub ChartTopReceiversUpdaterLambda(ByVal p As cls_home_topreceivers)
            Chart_TopReceivers_Updater(p)
        End Sub

        Private Sub DashboardWidgetSettingsTopReceiversLambda(ByVal p As cls_home_topreceivers)
            DashboardWidgetSettingsTopReceivers(p)
        End Sub

        Private Sub ChartReceiversUpdaterLambda(ByVal p As cls_home_receivers)
            Chart_Receivers_Updater(p)
        End Sub

        Private Sub DashboardWidgetSettingsReceiversLambda(ByVal p As cls_home_receivers)
            DashboardWidgetSettingsReceivers(p)
        End Sub

        Private Sub ChartTopPersonsUpdaterLambda(ByVal p As cls_home_toppersons)
            Chart_TopPersons_Updater(p)
        End Sub

        Private Sub DashboardWidgetSettingsTopPersonsLambda(ByVal p As cls_home_toppersons)
            DashboardWidgetSettingsTopPersons(p)
        End Sub

        Private Sub ChartPersonsUpdaterLambda(ByVal p As cls_home_persons)
            Chart_Persons_Updater(p)
        End Sub

        Private Sub DashboardWidgetSettingsPersonsLambda(ByVal p As cls_home_persons)
            DashboardWidgetSettingsPersons(p)
        End Sub

        ''' <summary>
        ''' Closing takes a plain Object, so any widget instance can be passed. Telling the widget
        ''' types apart is left to DashboardWidgetClose.
        ''' </summary>
        Private Sub DashboardWidgetCloseLambda(ByVal p As Object)
            DashboardWidgetClose(p)
        End Sub

        Private Sub DocumentsFilterViewLambda(ByVal p As cls_timeframe)
            DocumentsFilterView(p)
        End Sub

        Private Sub DocumentsSelectionChangedLambda(ByVal p As IList)
            DocumentsSelectionChanged(p)
        End Sub

        Private Function DocumentsShowCanExecuteLambda() As Boolean
            Return DocumentsShowCanExecute()
        End Function

        ''' <summary>
        ''' Returns exactly the same value as DocumentsShowCanExecuteLambda. Having two methods lets
        ''' two commands each bind their own delegate.
        ''' </summary>
        Private Function DocumentsShowCanExecuteLambda2() As Boolean
            Return DocumentsShowCanExecute()
        End Function

        Private Function DocumentsShowDeleteTrashCanExecuteLambda() As Boolean
            Return DocumentsShowDeleteTrashCanExecute()
        End Function

        ''' <summary>
        ''' Duplicates DocumentsShowDeleteTrashCanExecuteLambda for the same reason: a second
        ''' command needs its own can-execute delegate.
        ''' </summary>
        Private Function DocumentsShowDeleteTrashCanExecuteLambda2() As Boolean
            Return DocumentsShowDeleteTrashCanExecute()
        End Function

        Private Sub DocWatcherOpenPathLambda()
            DocWatcherOpenPath()
        End Sub

        ''' <summary>
        ''' Opening the watched folder requires two things: the document watcher is switched on in
        ''' SettingsCurrent, and a path is set. An empty string counts as no path, just like
        ''' Nothing.
        ''' </summary>
        Private Function DocWatcherOpenPathCanExecuteLambda() As Boolean
            Return SettingsCurrent.doc_watcher_use AndAlso Not String.IsNullOrEmpty(SettingsCurrent.doc_watcher_path)
        End Function

        Private Sub KontoAddDirectLambda()
            KontoAddDirect()
        End Sub

        ''' <summary>
        ''' Adding an account directly needs at least one active folder. With an empty Folders_Aktiv
        ''' the command stays disabled.
        ''' </summary>
        Private Function KontoAddDirectCanExecuteLambda() As Boolean
            Return Folders_Aktiv.Count > 0
        End Function

        Private Sub KontoAddLambda(ByVal p As folder_v01)
            KontoAdd(p)
        End Sub

        Private Function KontoCanAddLambda(ByVal p As folder_v01) As Boolean
            Return KontoCanAdd(p)
        End Function

        Private Sub KontoEditLambda(ByVal p As konto_v01)
            KontoEdit(p)
        End Sub

        Private Sub KontoDeleteLambda(ByVal p As konto_v01)
            KontoDelete(p)
        End Sub

        Private Function KontoCanDeleteLambda(ByVal p As konto_v01) As Boolean
            Return KontoCanDelete(p)
        End Function

        Private Sub KontoImageLambda(ByVal p As konto_v01)
            KontoImage(p)
        End Sub

        Private Sub KontoFilterViewLambda(ByVal p As konto_v01)
            KontoFilterView(p)
        End Sub

        Private Sub FilterKontoViewExtendedLambda(ByVal p As konto_v01)
            FilterKontoViewExtended(p)
        End Sub

        Private Sub KontoArchiveLambda(ByVal p As konto_v01)
            KontoArchive(p)
        End Sub

        Private Sub KontoStatistikRibbonLambda(ByVal p As konto_v01)
            KontoStatistikRibbon(p)
        End Sub

        Private Function KontoStatistikRibbonCanExecuteLambda(ByVal p As konto_v01) As Boolean
            Return KontoStatistikRibbonCanExecute(p)
        End Function

        Private Sub KontoBookingJournalLambda(ByVal p As konto_v01)
            KontoBookingJournal(p)
        End Sub

        ''' <summary>
        ''' The report is always created with Nothing as the second argument, so this command never
        ''' passes the optional second value on.
        ''' </summary>
        Private Sub CreateKontoReportLambda(ByVal p As konto_v01)
            CreateKontoReport(p, Nothing)
        End Sub

        Private Sub KontoReportPrintLambda(ByVal p As cls_menuitem_kontoreport)
            KontoReportPrint(p)
        End Sub

        ''' <summary>
        ''' The general add command takes any object. MenuAdd and MenuAddCanExecute decide what to
        ''' do from the runtime type of the parameter.
        ''' </summary>
        Private Sub MenuAddLambda(ByVal p As Object)
            MenuAdd(p)
        End Sub

        Private Function MenuAddCanExecuteLambda(ByVal p As Object) As Boolean
            Return MenuAddCanExecute(p)
        End Function

        Private Sub FolderEditLambda(ByVal p As folder_v01)
            FolderEdit(p)
        End Sub

        Private Sub FolderDeleteLambda(ByVal p As folder_v01)
            FolderDelete(p)
        End Sub

        Private Function FolderCanDeleteLambda(ByVal p As folder_v01) As Boolean
            Return FolderCanDelete(p)
        End Function

        Private Sub FolderArchiveLambda(ByVal p As folder_v01)
            FolderArchive(p)
        End Sub

        Private Sub MessageSetReadLambda(ByVal p As message_v01)
            MessageSetRead(p)
        End Sub

        ''' <summary>
        ''' Enabled while __messages holds at least one message. MessagesExistLambda2 repeats the
        ''' same check so a second command can have its own delegate.
        ''' </summary>
        Private Function MessagesExistLambda() As Boolean
            Return __messages.Count > 0
        End Function

        Private Function MessagesExistLambda2() As Boolean
            Return __messages.Count > 0
        End Function

        Private Sub ReportDeleteLambda(ByVal p As report_base_v01)
            ReportDelete(p)
        End Sub

        Private Sub ReportDoLambda(ByVal p As report_base_v01)
            ReportDo(p)
        End Sub

        Private Sub ReportPrintLambda(ByVal p As report_base_v01)
            ReportPrint(p)
        End Sub

        Private Function ReportPrintCanExecuteLambda(ByVal p As report_base_v01) As Boolean
            Return ReportPrintCanExecute(p)
        End Function

        Private Sub ReportSaveLambda(ByVal p As report_base_v01)
            ReportSave(p)
        End Sub

        Private Function ReportSaveCanExecuteLambda(ByVal p As report_base_v01) As Boolean
            Return ReportSaveCanExecute(p)
        End Function

        ''' <summary>
        ''' Commands bound to this stay disabled until at least one active account exists.
        ''' </summary>
        Private Function KontenExistLambda() As Boolean
            Return Konten_Aktiv.Count > 0
        End Function

        ''' <summary>
        ''' Needs both a non-empty SavingTargets view and a current item. The view can hold items
        ''' while CurrentItem is Nothing, and in that case this returns False.
        ''' </summary>
        Private Function SavingTargetSelectedLambda() As Boolean
            Return SavingTargets.Count > 0 AndAlso SavingTargets.CurrentItem IsNot Nothing
        End Function

        ''' <summary>
        ''' SavingTargetCanDeleteDuplicateLambda and the Lambda2 version give the same result. Each
        ''' serves as the can-execute delegate for a different command.
        ''' </summary>
        Private Function SavingTargetCanDeleteDuplicateLambda() As Boolean
            Return SavingTargetCanDeleteDuplicate()
        End Function

        Private Function SavingTargetCanDeleteDuplicateLambda2() As Boolean
            Return SavingTargetCanDeleteDuplicate()
        End Function

        Private Sub SavingTargetsSelectionChangedLambda(ByVal p As IList)
            SavingTargetsSelectedItemsSelectionChanged(p)
        End Sub

        ''' <summary>
        ''' Checks that SavingTargets exists and holds items, and that the tracked multi-selection
        ''' SavingTargetsSelectedItems is not empty.
        ''' </summary>
        Private Function SavingTargetsSelectionExistsLambda() As Boolean
            Return SavingTargets IsNot Nothing AndAlso SavingTargets.Count > 0 AndAlso SavingTargetsSelectedItems.Count > 0
        End Function

        ''' <summary>
        ''' Every call creates a fresh, empty searchdefinition_v01, so each "new search" command
        ''' starts from a blank definition instead of reusing an earlier one.
        ''' </summary>
        Private Sub SearchMenuAddNewLambda()
            MenuAdd(New searchdefinition_v01())
        End Sub

        ''' <summary>
        ''' A throwaway searchdefinition_v01 is built only to ask MenuAddCanExecute whether adding a
        ''' search is allowed. It is never stored, so each query allocates a new instance.
        ''' </summary>
        Private Function SearchMenuAddNewCanExecuteLambda() As Boolean
            Return MenuAddCanExecute(New searchdefinition_v01())
        End Function

        ''' <summary>
        ''' Adding from an existing search definition passes that instance to MenuAdd, unlike
        ''' SearchMenuAddNewLambda, which always creates a new one.
        ''' </summary>
        Private Sub SearchMenuAddLambda(ByVal p As searchdefinition_v01)
            MenuAdd(p)
        End Sub

        Private Sub SearchImageLambda(ByVal p As searchdefinition_v01)
            SearchImage(p)
        End Sub

        Private Sub SearchSaveLambda(ByVal p As searchdefinition_v01)
            SearchSave(p)
        End Sub

        Private Sub SearchDeleteLambda(ByVal p As searchdefinition_v01)
            SearchDelete(p)
        End Sub

        Private Sub SearchExecuteLambda(ByVal p As searchdefinition_v01)
            SearchExecute(p)
        End Sub

        Private Sub SearchStatistikRibbonLambda(ByVal p As searchdefinition_v01)
            SearchStatistikRibbon(p)
        End Sub

        Private Function SearchStatistikRibbonCanExecuteLambda(ByVal p As searchdefinition_v01) As Boolean
            Return SearchStatistikRibbonCanExecute(p)
        End Function

        ''' <summary>
        ''' Search reports take only the search definition, while CreateKontoReportLambda passes an
        ''' extra Nothing argument.
        ''' </summary>
        Private Sub CreateSearchReportLambda(ByVal p As searchdefinition_v01)
            CreateSearchReport(p)
        End Sub

        Private Sub SearchMultiEditLambda(ByVal p As searchdefinition_v01)
            SearchMultiEdit(p)
        End Sub

        ''' <summary>
        ''' Adds an item to the given search definition. Like the other search commands, it has no
        ''' can-execute method here.
        ''' </summary>
        Private Sub SearchItemAddLambda(ByVal p As searchdefinition_v01)
            SearchItemAdd(p)
        End Sub

#End Region

#End Region


    End Class

End Namespace
