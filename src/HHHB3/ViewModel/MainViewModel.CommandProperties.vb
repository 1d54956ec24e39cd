' Declares the main view model's bindable commands, option lists and shared collections, and runs
' the start-up sequence that fills them. Each RelayCommand pairs an action with an optional
' can-execute predicate. Many predicates only reject a Nothing command parameter; others test
' loaded state such as collection counts, so controls stay disabled until that data exists. All
' property initializers run as the object is built, before the constructor body, so every command
' and list exists before any loading starts. The constructor first probes the database and ends or
' relaunches the process if that fails. It then calls the loaders in a fixed order, posts progress
' text to the splash screen, and clears GlobalBusy as its last step.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Threading
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.CommandWpf
Imports HHHB3.HHHB3.Filters
Imports LiveCharts
Imports LiveCharts.Configurations
Imports LiveCharts.Wpf


Namespace HHHB3.ViewModel
Partial Public Class MainViewModel
    Inherits ViewModelBase

#Region "Application Archiv"
#Region "Commands"

    ''' <summary>
    ''' Show the Selected Archiv Page using the ApplattionMenu and Change the Context 
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property cmdArchivShowElement As New RelayCommand(Of String)(AddressOf ArchivShowElement, AddressOf ArchivShowElementCanExecute)


    ''' <summary>
    ''' Restore the selected Archiv Elements
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property cmdArchivRestoreElement As New RelayCommand(AddressOf ArchivRestoreElement, AddressOf ArchivRestoreElementCanExecute)


    ''' <summary>
    ''' Select all archiv items in the datagrid
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property cmdArchivSelectionChanged As New RelayCommand(Of System.Collections.IList)(AddressOf ArchivSelectionChanged)

#End Region

    ''' <summary>
    ''' Starts as Nothing, so any code reading the archive selection has to allow for no list having
    ''' been handed in yet. cmdArchivSelectionChanged receives the same non-generic IList type.
    ''' </summary>
    Public Property ArchivSelectedItems As System.Collections.IList = Nothing

#End Region

#Region "Folder with Source Data"


#Region "Properties"
    ''' <summary>
    ''' Ablageordner für die internen Verarbeitungslisten werden entspr. colog Classdefinitionen erstellt
    ''' aber immersichtbar ausgeschaltet
    ''' </summary>
    ''' <remarks></remarks>
    Private __specialfolders As ObservableCollection(Of cls_specialfolderitem) = New ObservableCollection(Of cls_specialfolderitem)
#End Region

#End Region

#Region "Datenbank innerhalb des Programms öffnen"

#Region "Commands"
    ''' <summary>
    ''' Mit diesem Command wird die Programminterne Erstellung einer neuen Datenbank durchgeführt
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property cmdNewDatabase As New RelayCommand(Of String)(AddressOf NewDatabase)

    ''' <summary>
    ''' Current Database Will be Saved to a new Datapath
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property cmdDatabaseSaveTo As New RelayCommand(Of String)(AddressOf DatabaseSaveTo)

    ''' <summary>
    ''' Voherige Datenbank soll nun geöffnet werden
    ''' und aktuelle Datenbanken sollen geschlossen werden.
    ''' </summary>
    ''' <remarks> Der Abruf erfolgt über das Hauptmenü
    ''' </remarks>
    Public ReadOnly Property cmdOpenDatabase As New RelayCommand(Of String)(AddressOf OpenDatabase)

    ''' <summary>
    ''' Die ausgewählte Datenbank aus der Liste der zuletzt benutzten Datenbanken wird geöffnet
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property cmdOpenDatabaseDirect As New RelayCommand(Of cls_lastdb)(AddressOf OpenDatabaseDirect, Function(p As cls_lastdb) p IsNot Nothing)

    ''' <summary>
    ''' Enabled only when a cls_lastdb entry is bound as the parameter. The same Nothing guard
    ''' protects the favourite removal and last-used deletion commands, so all three are off for an
    ''' empty selection.
    ''' </summary>
    Public ReadOnly Property cmdAddDB2Fav As New RelayCommand(Of cls_lastdb)(AddressOf AddDB2Fav, Function(p As cls_lastdb) p IsNot Nothing)

    ''' <summary>
    ''' The command name says "from" while the handler is DeleteDB2Fav. Both take the same
    ''' cls_lastdb entry, and a Nothing parameter disables the command.
    ''' </summary>
    Public ReadOnly Property cmdDeleteDBfromFav As New RelayCommand(Of cls_lastdb)(AddressOf DeleteDB2Fav, Function(p As cls_lastdb) p IsNot Nothing)

    ''' <summary>
    ''' Deletes an entry from the recently used list through DeleteLastUsedDB. As with the favourite
    ''' commands, only a Nothing parameter is rejected here.
    ''' </summary>
    Public ReadOnly Property cmdDeleteDatabaseLU As New RelayCommand(Of cls_lastdb)(AddressOf DeleteLastUsedDB, Function(p As cls_lastdb) p IsNot Nothing)

#End Region


#End Region

#Region "Balancer"

#Region "Commands"
    ''' <summary>
    ''' Adds one account to the balancer. The predicate only checks that a konto_v01 was passed, so
    ''' any further rule about which accounts may be added rests with BalancerKontoAdd.
    ''' </summary>
    Public ReadOnly Property cmdBalancerKontoAdd As New RelayCommand(Of konto_v01)(AddressOf BalancerKontoAdd, Function(p As konto_v01) p IsNot Nothing)

    ''' <summary>
    ''' The add-all variants take no parameter, so their enabled state comes entirely from the
    ''' parameterless can-execute methods, which can only consult view-model state.
    ''' </summary>
    Public ReadOnly Property cmdBalancerKontoAddAll As New RelayCommand(AddressOf BalancerKontoAddAll, AddressOf BalancerKontoAddAllCanExecute)

    ''' <summary>
    ''' Person counterpart of cmdBalancerKontoAdd, with the same Nothing-only guard on the
    ''' person_v01 parameter.
    ''' </summary>
    Public ReadOnly Property cmdBalancerPersonAdd As New RelayCommand(Of person_v01)(AddressOf BalancerPersonAdd, Function(p As person_v01) p IsNot Nothing)

    Public ReadOnly Property cmdBalancerPersonAddAll As New RelayCommand(AddressOf BalancerPersonAddAll, AddressOf BalancerPersonAddAllCanExecute)


    ''' <summary>
    ''' Removal commands mirror the add commands: one per entity type, disabled only when no item is
    ''' bound.
    ''' </summary>
    Public ReadOnly Property cmdBalancerKontoRemove As New RelayCommand(Of konto_v01)(AddressOf BalancerKontoRemove, Function(p As konto_v01) p IsNot Nothing)

    Public ReadOnly Property cmdBalancerPersonRemove As New RelayCommand(Of person_v01)(AddressOf BalancerPersonRemove, Function(p As person_v01) p IsNot Nothing)

    ''' <summary>
    ''' BalancerCanExecute takes no parameter, so whether a balance can run is decided from state
    ''' held by the view model, not from anything the view passes.
    ''' </summary>
    Public ReadOnly Property cmdBalancerExecute As New RelayCommand(AddressOf BalancerExecute, AddressOf BalancerCanExecute)

    ''' <summary>
    ''' Printing stays off until a balance has produced results. The AndAlso chain checks
    ''' MenuBalancer, then Results, then Count, and stops at the first failure, so nothing is
    ''' dereferenced on Nothing. An empty Results list gives Count = 0 and keeps the command
    ''' disabled.
    ''' </summary>
    Public ReadOnly Property cmdBalancerPrint As New RelayCommand(AddressOf BalancerPrint, Function() MenuBalancer IsNot Nothing AndAlso MenuBalancer.Results IsNot Nothing AndAlso MenuBalancer.Results.Count > 0)

#End Region
#End Region

#Region "Buchungsjournal"

#Region "Import"

#Region "Properties"

    ''' <summary>
    ''' Private backing collection of bookjournal_import_definition_v01 records. Outside code
    ''' reaches it only through members of this class.
    ''' </summary>
    Private __bj_import_definitions As New ObservableCollection(Of bookjournal_import_definition_v01)

    ''' <summary>
    ''' Starts as an empty list of string pairs. Being a settable List, it raises no
    ''' collection-change events, so a binding sees changes only if the property itself is replaced
    ''' and announced.
    ''' </summary>
    Public Property ImportColumns As List(Of Tuple(Of String, String)) = New List(Of Tuple(Of String, String))


#End Region

#Region "Commands"
    ''' <summary>
    ''' The import steps all take the bookjournal_v01 being imported. Creation and file selection
    ''' only need a non-Nothing journal; the later steps each have their own can-execute method,
    ''' which gets the same journal object.
    ''' </summary>
    Public ReadOnly Property cmdImportNew As New RelayCommand(Of bookjournal_v01)(AddressOf ImportNew, Function(p As bookjournal_v01) p IsNot Nothing)

    Public ReadOnly Property cmdImportGetFile As New RelayCommand(Of bookjournal_v01)(AddressOf ImportGetFile, Function(p As bookjournal_v01) p IsNot Nothing)

    ''' <summary>
    ''' Preview, assignment, validation and the final import are each gated by a dedicated
    ''' can-execute method. Any required order between these steps has to be expressed there,
    ''' because the command objects themselves hold no state.
    ''' </summary>
    Public ReadOnly Property cmdImportDoPreview As New RelayCommand(Of bookjournal_v01)(AddressOf ImportDoPreview, AddressOf ImportDoPreviewCanExecute)

    Public ReadOnly Property cmdImportDoAssigned As New RelayCommand(Of bookjournal_v01)(AddressOf ImportDoAssigned, AddressOf ImportDoAssignedCanExecute)

    Public ReadOnly Property cmdImportDefinitionSave As New RelayCommand(Of bookjournal_v01)(AddressOf ImportDefinitionSave, AddressOf ImportDefinitionSaveCanExecute)

    ''' <summary>
    ''' Loading a definition uses an Object() parameter, unlike the other import commands. Both
    ''' ImportDefinitionLoad and ImportDefinitionLoadCanExecute must accept that array type, because
    ''' RelayCommand(Of Object()) casts the bound parameter to it.
    ''' </summary>
    Public ReadOnly Property cmdImportDefinitionLoad As New RelayCommand(Of Object())(AddressOf ImportDefinitionLoad, AddressOf ImportDefinitionLoadCanExecute)

    Public ReadOnly Property cmdImportDoValidation As New RelayCommand(Of bookjournal_v01)(AddressOf ImportDoValidation, AddressOf ImportDoValidationCanExecute)

    ''' <summary>
    ''' The final import step has its own can-execute method, ImportDoCanExecute, separate from
    ''' validation. The two can therefore be enabled under different conditions.
    ''' </summary>
    Public ReadOnly Property cmdImportDo As New RelayCommand(Of bookjournal_v01)(AddressOf ImportDo, AddressOf ImportDoCanExecute)
#End Region

    ''' <summary>
    ''' Digit grouping separator choices offered for import: point or comma. For example, 1.234,56
    ''' uses "." for grouping, while 1,234.56 uses ",".
    ''' </summary>
    Public Property GroupSeparators As List(Of String) = New List(Of String)({".", ","})

    ''' <summary>
    ''' Text qualifier choices. The first literal is one double-quote character, written as four
    ''' quotes in VB, and the second is one apostrophe.
    ''' </summary>
    Public Property Textqualifier As List(Of String) = New List(Of String)({"""", "'"})
#End Region

#Region "Buchungen im Buchungsjournal bearbeiten"

#Region "Properties"

    ''' <summary>
    ''' Private backing collection of bookjournal_entry_v01 items for editing the journal's
    ''' bookings.
    ''' </summary>
    Private __bookjournalentries As New ObservableCollection(Of bookjournal_entry_v01)


#End Region

#Region "Commands"

    ''' <summary>
    ''' One command serves both opening and linking a transaction, through
    ''' JournalOpenTransOrLinkTrans. Its can-execute method receives the same journal entry, so both
    ''' the enabled state and the action depend on that entry.
    ''' </summary>
    Public ReadOnly Property cmdJournalOpenTrans As New RelayCommand(Of bookjournal_entry_v01)(AddressOf JournalOpenTransOrLinkTrans, AddressOf JournalOpenTransOrLinkTransCanExecute)

    ''' <summary>
    ''' Linking works on the whole bookjournal_v01, and JournalLinkCanExecute decides when it is
    ''' allowed.
    ''' </summary>
    Public ReadOnly Property cmdJournalLink As New RelayCommand(Of bookjournal_v01)(AddressOf JournalLink, AddressOf JournalLinkCanExecute)

    ''' <summary>
    ''' Link removal reuses JournalEntriesDeleteCanExecute. Removing links and deleting entries are
    ''' therefore enabled under exactly the same condition, and changing that method changes both
    ''' commands.
    ''' </summary>
    Public ReadOnly Property cmdJournalLinkRemove As New RelayCommand(Of bookjournal_v01)(AddressOf JournalLinkRemove, AddressOf JournalEntriesDeleteCanExecute)

    ''' <summary>
    ''' Unlinking starts from the transactions_v01 side rather than from the journal, so the bound
    ''' parameter here is a transaction.
    ''' </summary>
    Public ReadOnly Property cmdJournalUnlink As New RelayCommand(Of transactions_v01)(AddressOf JournalUnlink, AddressOf JournalUnlinkCanExecute)

    ''' <summary>
    ''' Creating a transaction from journal data is gated by JournalCreateTransactionCanExecute,
    ''' which gets the same journal.
    ''' </summary>
    Public ReadOnly Property cmdJournalCreateTransaction As New RelayCommand(Of bookjournal_v01)(AddressOf JournalCreateTransaction, AddressOf JournalCreateTransactionCanExecute)

    Public ReadOnly Property cmdJournalEntriesDelete As New RelayCommand(Of bookjournal_v01)(AddressOf JournalEntriesDelete, AddressOf JournalEntriesDeleteCanExecute)

    ''' <summary>
    ''' Filter arguments arrive together as an Object() array, and JournalFilterCanExecute sees the
    ''' same array.
    ''' </summary>
    Public ReadOnly Property cmdJournalFilter As New RelayCommand(Of Object())(AddressOf JournalFilter, AddressOf JournalFilterCanExecute)
#End Region

#End Region

#End Region

#Region "Budget Application"

#Region "Properties"

    ''' <summary>
    ''' Private backing collection of budget_v01 records.
    ''' </summary>
    Private __budgets As New ObservableCollection(Of budget_v01)

    ''' <summary>
    ''' Five budget periods, ordered from weekly to yearly. Each tuple holds a German label, a
    ''' lower-case key and a German period noun, e.g. ("monatlich", "month", "Monat"). The property
    ''' is read-only, so this list instance never changes.
    ''' </summary>
    Public ReadOnly Property Budgets_Fokus As New List(Of Tuple(Of String, String, String))({New Tuple(Of String, String, String)("wöchentlich", "week", "Woche"), New Tuple(Of String, String, String)("monatlich", "month", "Monat"), New Tuple(Of String, String, String)("viertel-jährlich", "quarteryear", "Quartal"), New Tuple(Of String, String, String)("halb-jährlich", "halfyear", "Halbjahr"), New Tuple(Of String, String, String)("jährlich", "year", "Jahr")})
#End Region

#Region "Commands"

    ''' <summary>
    ''' Adding a budget takes no parameter, so BudgetAddCanExecute decides from view-model state
    ''' alone.
    ''' </summary>
    Public ReadOnly Property cmdBudgetAdd As New RelayCommand(AddressOf BudgetAdd, AddressOf BudgetAddCanExecute)

    ''' <summary>
    ''' Editing, opening, deleting, image, archive, summary and print all use the same Nothing-only
    ''' guard on the budget_v01 parameter.
    ''' </summary>
    Public ReadOnly Property cmdBudgetEdit As New RelayCommand(Of budget_v01)(AddressOf BudgetEdit, Function(p As budget_v01) p IsNot Nothing)

    ''' <summary>
    ''' Opening a budget goes through MenuAdd, the same entry point cmdMenuAdd uses, with the budget
    ''' passed as the item to show.
    ''' </summary>
    Public ReadOnly Property cmdBudgetOpen As New RelayCommand(Of budget_v01)(AddressOf MenuAdd, Function(p As budget_v01) p IsNot Nothing)

    Public ReadOnly Property cmdBudgetDelete As New RelayCommand(Of budget_v01)(AddressOf BudgetDelete, Function(p As budget_v01) p IsNot Nothing)

    Public ReadOnly Property cmdBudgetImage As New RelayCommand(Of budget_v01)(AddressOf BudgetImage, Function(p As budget_v01) p IsNot Nothing)

    Public ReadOnly Property cmdBudgetArchive As New RelayCommand(Of budget_v01)(AddressOf BudgetArchive, Function(p As budget_v01) p IsNot Nothing)

    ''' <summary>
    ''' The summary command calls BudgetDoReport, even though the command name speaks of a summary.
    ''' </summary>
    Public ReadOnly Property cmdBudgetSummary As New RelayCommand(Of budget_v01)(AddressOf BudgetDoReport, Function(p As budget_v01) p IsNot Nothing)

    Public ReadOnly Property cmdBudgetPrint As New RelayCommand(Of budget_v01)(AddressOf BudgetPrint, Function(p As budget_v01) p IsNot Nothing)

    ''' <summary>
    ''' Category search works on a budget2cat_2_value_v01 entry, a different type from the
    ''' budget_2_cat_v01 used by the category edit commands below.
    ''' </summary>
    Public ReadOnly Property cmdBudgetCategorySearch As New RelayCommand(Of budget2cat_2_value_v01)(AddressOf BudgetCategorySearch, Function(p As budget2cat_2_value_v01) p IsNot Nothing)

    ''' <summary>
    ''' Income and expense category additions share BudgetKatIncomeExpendAddCanExecute, so both are
    ''' always enabled or disabled together.
    ''' </summary>
    Public ReadOnly Property cmdBudgetKatIncomeAdd As New RelayCommand(Of budget_v01)(AddressOf BudgetKatIncomeAdd, AddressOf BudgetKatIncomeExpendAddCanExecute)

    Public ReadOnly Property cmdBudgetKatExpendAdd As New RelayCommand(Of budget_v01)(AddressOf BudgetKatExpendAdd, AddressOf BudgetKatIncomeExpendAddCanExecute)

    ''' <summary>
    ''' Editing a budget category has its own can-execute method. Deleting one, on the next command,
    ''' only needs a non-Nothing entry.
    ''' </summary>
    Public ReadOnly Property cmdBudgetBudCatEdit As New RelayCommand(Of budget_2_cat_v01)(AddressOf BudgetBudCatEdit, AddressOf BudgetBudCatEditCanExecute)

    Public ReadOnly Property cmdBudgetBudCatDelete As New RelayCommand(Of budget_2_cat_v01)(AddressOf BudgetBudCatDelete, Function(p As budget_2_cat_v01) p IsNot Nothing)

    ''' <summary>
    ''' SetDivided and SetAll share BudgetCategorySetDividedAllCanExecute, so both follow the same
    ''' enable rule for the budget_2_cat_v01 entry.
    ''' </summary>
    Public ReadOnly Property cmdBudgetCategorySetDivided As New RelayCommand(Of budget_2_cat_v01)(AddressOf BudgetCategorySetDivided, AddressOf BudgetCategorySetDividedAllCanExecute)

    Public ReadOnly Property cmdBudgetCategorySetAll As New RelayCommand(Of budget_2_cat_v01)(AddressOf BudgetCategorySetAll, AddressOf BudgetCategorySetDividedAllCanExecute)
#End Region

#End Region

#Region "Dashboard"

#Region "Commands"

    ''' <summary>
    ''' Dashboard widget commands come in pairs per widget class: an update command and a settings
    ''' command. Both are typed to that class and disabled when no widget object is bound.
    ''' </summary>
    Public ReadOnly Property cmdChart_InOut_Update As New RelayCommand(Of cls_home_einaus)(AddressOf Chart_InOut_Updater, Function(p As cls_home_einaus) p IsNot Nothing)

    Public ReadOnly Property cmdDashboardWidgetSettingsEinAus As New RelayCommand(Of cls_home_einaus)(AddressOf DashboardWidgetSettingsEinAus, Function(p As cls_home_einaus) p IsNot Nothing)

    ''' <summary>
    ''' LiveCharts series for the accounts chart. The property is read-only, so the bound chart
    ''' keeps this one instance, and an update has to change its contents rather than assign a new
    ''' collection.
    ''' </summary>
    Public ReadOnly Property Chart_Accounts_Series As New SeriesCollection
    ''' <summary>
    ''' Axis labels for the accounts chart. As a plain List it raises no collection notification
    ''' when labels are added or removed.
    ''' </summary>
    Public ReadOnly Property Chart_Accounts_Labels As New List(Of String)
    ''' <summary>
    ''' Formats axis values with the "N" format, which groups thousands and uses the current
    ''' culture's default number of decimals. For example, 1234.5 becomes "1,234.50" under en-US and
    ''' "1.234,50" under de-DE.
    ''' </summary>
    Public ReadOnly Property Chart_Accounts_Formatter As Func(Of Double, String) =
        Function(value) value.ToString("N")

    ''' <summary>
    ''' Unlike the other chart update commands, this one takes no parameter and has no can-execute,
    ''' so it is always enabled.
    ''' </summary>
    Public ReadOnly Property cmdChart_Accounts_Update As New RelayCommand(Sub() Chart_Accounts_Updater())

    ''' <summary>
    ''' Positive and negative section values for the accounts chart start at 0. As plain
    ''' auto-properties, they raise no change notification when set.
    ''' </summary>
    Public Property v_chart_accounts_sectionposvalue As Double = 0

    Public Property v_chart_accounts_sectionnegvalue As Double = 0

    ''' <summary>
    ''' Top-categories widget pair. As with every pair here, the update and settings handlers
    ''' receive the widget instance itself.
    ''' </summary>
    Public ReadOnly Property cmdChart_TopCats_Update As New RelayCommand(Of cls_home_topcats)(AddressOf Chart_TopCats_Updater, Function(p As cls_home_topcats) p IsNot Nothing)

    Public ReadOnly Property cmdDashboardWidgetSettingsTopCats As New RelayCommand(Of cls_home_topcats)(AddressOf DashboardWidgetSettingsTopCats, Function(p As cls_home_topcats) p IsNot Nothing)

    Public ReadOnly Property cmdChart_Cats_Update As New RelayCommand(Of cls_home_cats)(AddressOf Chart_Cats_Updater, Function(p As cls_home_cats) p IsNot Nothing)

    Public ReadOnly Property cmdDashboardWidgetSettingsCats As New RelayCommand(Of cls_home_cats)(AddressOf DashboardWidgetSettingsCats, Function(p As cls_home_cats) p IsNot Nothing)

    ''' <summary>
    ''' Target gauge widget pair, guarded in the same way by a Nothing check on
    ''' cls_home_targetgauge.
    ''' </summary>
    Public ReadOnly Property cmdChart_TargetGauge_Update As New RelayCommand(Of cls_home_targetgauge)(AddressOf Chart_TargetGauge_Updater, Function(p As cls_home_targetgauge) p IsNot Nothing)

    Public ReadOnly Property cmdDashboardWidgetSettingsTargetGauge As New RelayCommand(Of cls_home_targetgauge)(AddressOf DashboardWidgetSettingsTargetGauge, Function(p As cls_home_targetgauge) p IsNot Nothing)

    ''' <summary>
    ''' Receiver and person widgets each have a top-N pair and a plain pair of commands, all with
    ''' the same Nothing-only guard.
    ''' </summary>
    Public ReadOnly Property cmdChart_TopReceivers_Update As New RelayCommand(Of cls_home_topreceivers)(AddressOf Chart_TopReceivers_Updater, Function(p As cls_home_topreceivers) p IsNot Nothing)

    Public ReadOnly Property cmdDashboardWidgetSettingsTopReceivers As New RelayCommand(Of cls_home_topreceivers)(AddressOf DashboardWidgetSettingsTopReceivers, Function(p As cls_home_topreceivers) p IsNot Nothing)

    Public ReadOnly Property cmdChart_Receivers_Update As New RelayCommand(Of cls_home_receivers)(AddressOf Chart_Receivers_Updater, Function(p As cls_home_receivers) p IsNot Nothing)

    Public ReadOnly Property cmdDashboardWidgetSettingsReceivers As New RelayCommand(Of cls_home_receivers)(AddressOf DashboardWidgetSettingsReceivers, Function(p As cls_home_receivers) p IsNot Nothing)

    Public ReadOnly Property cmdChart_TopPersons_Update As New RelayCommand(Of cls_home_toppersons)(AddressOf Chart_TopPersons_Updater, Function(p As cls_home_toppersons) p IsNot Nothing)

    Public ReadOnly Property cmdDashboardWidgetSettingsTopPersons As New RelayCommand(Of cls_home_toppersons)(AddressOf DashboardWidgetSettingsTopPersons, Function(p As cls_home_toppersons) p IsNot Nothing)

    Public ReadOnly Property cmdChart_Persons_Update As New RelayCommand(Of cls_home_persons)(AddressOf Chart_Persons_Updater, Function(p As cls_home_persons) p IsNot Nothing)

    Public ReadOnly Property cmdDashboardWidgetSettingsPersons As New RelayCommand(Of cls_home_persons)(AddressOf DashboardWidgetSettingsPersons, Function(p As cls_home_persons) p IsNot Nothing)

    ''' <summary>
    ''' Closing accepts any widget as Object, so one command serves every widget class. Only Nothing
    ''' is rejected.
    ''' </summary>
    Public ReadOnly Property cmdDashboardWidgetClose As New RelayCommand(Of Object)(AddressOf DashboardWidgetClose, Function(p As Object) p IsNot Nothing)

    ''' <summary>
    ''' Adding a widget has no can-execute and is always enabled.
    ''' </summary>
    Public ReadOnly Property cmdDashboardWidgetAdd As New RelayCommand(AddressOf DashboardWidgetAdd)

#End Region

#Region "properties"

    ''' <summary>
    ''' Private collection of widgets_v01 records. It is kept apart from Widgets, which holds widget
    ''' objects of mixed classes.
    ''' </summary>
    Private __widgetsdb As New ObservableCollection(Of widgets_v01)

    ''' <summary>
    ''' Typed as Object so one collection can hold instances of different widget classes, such as
    ''' cls_home_einaus and cls_home_topcats. The read-only property keeps the same instance bound
    ''' to the dashboard.
    ''' </summary>
    Public ReadOnly Property Widgets As New ObservableCollection(Of Object)

    ''' <summary>
    ''' Catalogue of eight widgets offered for adding, each with a display title, a class name and a
    ''' German description. The class names match the cls_home_ types that the chart and settings
    ''' commands use as parameters, e.g. "cls_home_einaus" for income versus expense.
    ''' </summary>
    Public ReadOnly Property WidgetsAvailable As New List(Of Tuple(Of String, String, String))({New Tuple(Of String, String, String)("Übersicht", "cls_home_overview", "Listet alle verfügbaren Konten mit den jeweiligen aktuellen Kontoständen auf. Durch Klick auf den Kontonamen wird das Konto direkt aufgerufen"), New Tuple(Of String, String, String)("Kommende Buchungen", "cls_home_upcoming", "Zeigt die kommenden Wiederholungsbuchungen für einen definierten Zeitraum an."), New Tuple(Of String, String, String)("Nachrichten", "cls_home_messages", "Zeigt aktuelle Nachrichten und Hinweise wie z.B. durchgeführte Wiederholungsbuchungen in einer Übersicht an"), New Tuple(Of String, String, String)("Grafische Kontenübersicht", "cls_home_grafic", "Zeigt die aktuellen Kontostände in einer Grafik an"), New Tuple(Of String, String, String)("Einnahmen zu Ausgaben gesamt", "cls_home_einaus", "Zeigt die Einnahmen und Ausgaben innerhalb eines definierten Zeitbereiches an"), New Tuple(Of String, String, String)("Top Kategorien (Anzahl & Zeitraum)", "cls_home_topcats", "Zeigt eine definierte Anzahl von Kategorien mit den höchsten Beträgen innerhalb eines bestimmten Zeitraums an"), New Tuple(Of String, String, String)("Kategorien Übersicht", "cls_home_cats", "Zeigt die Beträge der gewählten Kategorien in einem Zeitraum an"), New Tuple(Of String, String, String)("Zieldefinition", "cls_home_targetgauge", "Zeigt die Informationen eines gegebenen Ziels grafisch an")})


    ''' <summary>
    ''' A single cls_home_dummy created with the view model. The read-only property means it is
    ''' never replaced.
    ''' </summary>
    Public ReadOnly Property WidgetDummy As New cls_home_dummy

#End Region

#End Region

#Region "Dokumentenablage"

#Region "Properties"

    ''' <summary>
    ''' Private backing collection of documents_v01 records for the document store.
    ''' </summary>
    Private __documents As New ObservableCollection(Of documents_v01)

#End Region

#Region "Commands"

    ''' <summary>
    ''' Ein vorgegebener Zeitraum wird an die Datagrid Ansicht weitergegeben
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property cmdDocumentFilterView As New RelayCommand(Of cls_timeframe)(AddressOf DocumentsFilterView)

    ''' <summary>
    ''' Selected Transactions in the DocumentView datagrid change
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property cmdDocumentsSelectionChanged As New RelayCommand(Of System.Collections.IList)(AddressOf DocumentsSelectionChanged)

    ''' <summary>
    ''' Shows the selected Transactions concerning the selected doc
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property cmdDocumentsShowTransactions As New RelayCommand(AddressOf DocumentsShowTransactions, Function() DocumentsShowCanExecute)

    ''' <summary>
    ''' Loads and displays the selected document 
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property cmdDocumentsShowFile As New RelayCommand(AddressOf DocumentsShowFile, Function() DocumentsShowCanExecute)


    ''' <summary>
    ''' Load trash, select the final to delete file
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property cmdDocumentsShowTrash As New RelayCommand(AddressOf DocumentsShowTrash, Function() DocumentsShowDeleteTrashCanExecute)
    ''' <summary>
    ''' Delete the files in the trash
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property cmdDocumentsDeleteTrash As New RelayCommand(AddressOf DocumentsDeleteTrash, Function() DocumentsShowDeleteTrashCanExecute)


#End Region

    ''' <summary>
    ''' The from and to display strings for the document view both start as "-" rather than empty.
    ''' </summary>
    Public Property m_docshowfrom As String = "-"

    Public Property m_docshowto As String = "-"

    ''' <summary>
    ''' Starts as Nothing until a selection list is handed in. cmdDocumentsSelectionChanged receives
    ''' the same IList type.
    ''' </summary>
    Public Property DocumentsSelectedItems As System.Collections.IList = Nothing

#End Region

#Region "Document Watcher"

#Region "Properties"


    ''' <summary>
    ''' Declared WithEvents so handlers in this class can attach with Handles. A new
    ''' FileSystemWatcher raises no events until EnableRaisingEvents is set, and the constructor
    ''' calls InitDocWatcher only when the watcher setting is on.
    ''' </summary>
    Private WithEvents doc_watcher As New IO.FileSystemWatcher

    ''' <summary>
    ''' Watcher state flag, False by default. As a plain auto-property it raises no change
    ''' notification.
    ''' </summary>
    Public Property v_docwatcherstate As Boolean = False

    Public Property v_docwatcher As String
#End Region

#Region "Commands"

    ''' <summary>
    ''' Startet den internen Explorer an dem Überwachungspfad
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property cmdDocWatcherOpenPath As New RelayCommand(AddressOf DocWatcherOpenPath, Function() SettingsCurrent.doc_watcher_use = True AndAlso Not String.IsNullOrEmpty(SettingsCurrent.doc_watcher_path))

#End Region


#End Region

#Region "Konten Application"

#Region "Properties"
    'Global search of Konto

#End Region

#Region "Commands"

    ''' <summary>
    ''' Adding an account directly needs at least one active folder. With Folders_Aktiv empty, Count
    ''' = 0 and the command stays disabled.
    ''' </summary>
    Public ReadOnly Property cmdKontoAddDirect As New RelayCommand(AddressOf KontoAddDirect, Function() Folders_Aktiv.Count > 0)

    ''' <summary>
    ''' Adding into a given folder is decided by KontoCanAdd for that folder_v01.
    ''' </summary>
    Public ReadOnly Property cmdKontoAdd As New RelayCommand(Of folder_v01)(AddressOf KontoAdd, AddressOf KontoCanAdd)

    Public ReadOnly Property cmdKontoEdit As New RelayCommand(Of konto_v01)(AddressOf KontoEdit, Function(p As konto_v01) p IsNot Nothing)

    ''' <summary>
    ''' Deletion uses KontoCanDelete instead of a bare Nothing check, so conditions beyond a missing
    ''' account can disable it.
    ''' </summary>
    Public ReadOnly Property cmdKontoDelete As New RelayCommand(Of konto_v01)(AddressOf KontoDelete, AddressOf KontoCanDelete)

    Public ReadOnly Property cmdKontoImage As New RelayCommand(Of konto_v01)(AddressOf KontoImage, Function(p As konto_v01) p IsNot Nothing)


    Public ReadOnly Property cmdFilterKontoView As New RelayCommand(Of konto_v01)(AddressOf KontoFilterView, Function(p As konto_v01) p IsNot Nothing)

    ''' <summary>
    ''' This command has no can-execute, so the extended filter stays enabled even without a
    ''' parameter. FilterKontoViewExtended then receives whatever is bound, Nothing included.
    ''' </summary>
    Public ReadOnly Property cmdFilterKontoViewExtended As New RelayCommand(Of konto_v01)(AddressOf FilterKontoViewExtended)

    Public ReadOnly Property cmdKontoArchive As New RelayCommand(Of konto_v01)(AddressOf KontoArchive, Function(p As konto_v01) p IsNot Nothing)

#Region "Commands for Kontojournal"

    ''' <summary>
    ''' The statistics ribbon command uses its own can-execute method for the account.
    ''' </summary>
    Public ReadOnly Property cmdKontoStatistikRibbon As New RelayCommand(Of konto_v01)(AddressOf KontoStatistikRibbon, AddressOf KontoStatistikRibbonCanExecute)

    Public ReadOnly Property cmdKontoBookingJournal As New RelayCommand(Of konto_v01)(AddressOf KontoBookingJournal, Function(p As konto_v01) p IsNot Nothing)

#End Region

#Region "Commands for Kontoreport"
    ''' <summary>
    ''' Creating a report needs an account whose cvMixedChildren holds at least one item. AndAlso
    ''' keeps Count from being read on Nothing. An account with 0 items leaves the command disabled.
    ''' </summary>
    Public ReadOnly Property cmdCreateKontoReport As New RelayCommand(Of konto_v01)(Sub(p As konto_v01) CreateKontoReport(p), Function(p As konto_v01) (p IsNot Nothing) AndAlso (p.cvMixedChildren.Count > 0))

    ''' <summary>
    ''' Printing needs a report menu item that already carries a ReportDocument. An item with no
    ''' generated document stays disabled.
    ''' </summary>
    Public ReadOnly Property cmdKontoReportPrint As New RelayCommand(Of cls_menuitem_kontoreport)(AddressOf KontoReportPrint, Function(p As cls_menuitem_kontoreport) (p IsNot Nothing) AndAlso (p.ReportDocument IsNot Nothing))

#End Region


#End Region

#End Region

#Region "Menüsystem aufbauen"

#Region "Commands"

#Region "Klassenübergreifend außer Budget"

    ''' <summary>
    ''' Selected Item from Menu in the Treelist or Applicationmenu
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property cmdMenuAdd As New RelayCommand(Of Object)(AddressOf MenuAdd, AddressOf MenuAddCanExecute)




#End Region

#End Region

#Region "Menü vorbereiten"


#Region "Members"
    ''' ----------Verwaltung
    Public Property MenuVerwaltung As cls_menuitem_verwaltung = New cls_menuitem_verwaltung

    ''' ---------- Home
    Public Property MenuHome As cls_menuitem_home = New cls_menuitem_home

    ''' ---------- Wiederholungsbuchungen
    Public Property MenuTransRepeatOverview As cls_menuitem_transrep_overview = New cls_menuitem_transrep_overview

    ''' ---------- Vorlagen
    Public Property MenuTransTemplateOverview As cls_menuitem_transtemp_overview = New cls_menuitem_transtemp_overview

    ''' ---------- Stapelbuchungen
    Public Property MenuTransStack As cls_menuitem_transstack = New cls_menuitem_transstack

    ''' ---------- Dokumentenablage
    Public Property MenuDocuments As cls_menuitem_documents = New cls_menuitem_documents

    ''' ---------- Archiv
    Public Property MenuArchiv As cls_menuitem_archiv = New cls_menuitem_archiv

    ''' ---------- Balancer
    Public Property MenuBalancer As cls_menuitem_balancer = New cls_menuitem_balancer

    ''' ---------- Sparziele
    Public Property MenuSavingTargets As cls_menuitem_savingtargets = New cls_menuitem_savingtargets

#End Region

#End Region

#End Region

#Region "Ordner verwalten"

#Region "Commands"

#Region "Commands für die Buchhaltung"
    ''' <summary>
    ''' Hinzufügen eines Kontoordners
    ''' </summary>
    ''' <remarks>Handelt sich um einen Hauptordner. Unerordner werden vorgeschlagen und können ausgewählt werden</remarks>
    Public ReadOnly Property cmdFolderAdd As New RelayCommand(AddressOf FolderAdd)

    ''' <summary>
    ''' Folder editing and archiving only need a non-Nothing folder_v01.
    ''' </summary>
    Public ReadOnly Property cmdFolderEdit As New RelayCommand(Of folder_v01)(AddressOf FolderEdit, Function(p As folder_v01) p IsNot Nothing)

    ''' <summary>
    ''' Deletion is decided by FolderCanDelete rather than by a bare Nothing check.
    ''' </summary>
    Public ReadOnly Property cmdFolderDelete As New RelayCommand(Of folder_v01)(AddressOf FolderDelete, AddressOf FolderCanDelete)

    Public ReadOnly Property cmdFolderArchive As New RelayCommand(Of folder_v01)(AddressOf FolderArchive, Function(p As folder_v01) p IsNot Nothing)

#End Region

#End Region

#End Region

#Region "Programmnachrichten und Hinweise verwalten"


#Region "Commands"

    ''' <summary>
    ''' Marking one message as read needs the message_v01 itself.
    ''' </summary>
    Public ReadOnly Property cmdMessageSetRead As New RelayCommand(Of message_v01)(AddressOf MessageSetRead, Function(p As message_v01) p IsNot Nothing)

    ''' <summary>
    ''' Deleting and showing messages are enabled only while __messages holds at least one item.
    ''' Both read the same count, so they switch on and off together.
    ''' </summary>
    Public ReadOnly Property cmdMessagesDeleteAll As New RelayCommand(AddressOf MessagesDeleteAll, Function() __messages.Count > 0)

    ''' <summary>
    ''' Die nicht gelesenen Meldungen werden angezeigt bzw. alle Meldungen auf einen Rutsch
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property cmdMessagesShow As New RelayCommand(AddressOf MessagesShow, Function() __messages.Count > 0)


#End Region

#End Region


#Region "Globale Datenobject für Konten, Buchungen und Listen zur Verwaltung"

#Region "Report Application"

#Region "Properties"

    ''' <summary>
    ''' Starts empty, unlike WidgetsAvailable, whose entries are fixed here. As a settable List, it
    ''' raises no change events when its items change.
    ''' </summary>
    Public Property ReportsAvailable As New List(Of Tuple(Of String, String, String))

#End Region

#Region "Commands"


    ''' <summary>
    ''' Adding a report takes no parameter and is always enabled.
    ''' </summary>
    Public ReadOnly Property cmdReportAdd As New RelayCommand(AddressOf ReportAdd)

    ''' <summary>
    ''' Delete and run only need a non-Nothing report_base_v01. Print and save, on the next lines,
    ''' have dedicated can-execute methods.
    ''' </summary>
    Public ReadOnly Property cmdReportDelete As New RelayCommand(Of report_base_v01)(AddressOf ReportDelete, Function(p As report_base_v01) p IsNot Nothing)

    Public ReadOnly Property cmdReportDo As New RelayCommand(Of report_base_v01)(AddressOf ReportDo, Function(p As report_base_v01) p IsNot Nothing)

    Public ReadOnly Property cmdReportPrint As New RelayCommand(Of report_base_v01)(AddressOf ReportPrint, AddressOf ReportPrintCanExecute)

    Public ReadOnly Property cmdReportSave As New RelayCommand(Of report_base_v01)(AddressOf ReportSave, AddressOf ReportSaveCanExecute)

#End Region

#End Region


#Region "Sparziele"


#Region "Properties"

    ''' <summary>
    ''' Public and settable, unlike the private double-underscore collections in this class, so code
    ''' outside the class can replace the whole collection.
    ''' </summary>
    Public Property __savingtargets As ObservableCollection(Of savingtargets_v01) = New ObservableCollection(Of savingtargets_v01)

#End Region

#Region "Commands"


    ''' <summary>
    ''' Saving targets can be added only while Konten_Aktiv holds at least one account.
    ''' </summary>
    Public ReadOnly Property cmdSavingTargetAdd As New RelayCommand(AddressOf SavingTargetAdd, Function() Konten_Aktiv.Count > 0)

    ''' <summary>
    ''' Editing relies on the current item of SavingTargets rather than on a parameter. If the view
    ''' is empty, Count = 0 and AndAlso skips reading CurrentItem.
    ''' </summary>
    Public ReadOnly Property cmdSavingTargetEdit As New RelayCommand(AddressOf SavingTargetEdit, Function() SavingTargets.Count > 0 AndAlso SavingTargets.CurrentItem IsNot Nothing)

    ''' <summary>
    ''' Duplicate and delete share SavingTargetCanDeleteDuplicate, so both follow one enable rule.
    ''' </summary>
    Public ReadOnly Property cmdSavingTargetDuplicate As New RelayCommand(AddressOf SavingTargetsDuplicate, Function() SavingTargetCanDeleteDuplicate())

    Public ReadOnly Property cmdSavingTargetDelete As New RelayCommand(AddressOf SavingTargetsDelete, Function() SavingTargetCanDeleteDuplicate())

    ''' <summary>
    ''' Receives the grid's selected items as a non-generic IList.
    ''' </summary>
    Public ReadOnly Property cmdSavingTargetSelectionChanged As New RelayCommand(Of System.Collections.IList)(AddressOf SavingTargetsSelectedItemsSelectionChanged)

    ''' <summary>
    ''' Recalculation needs a non-Nothing, non-empty SavingTargets and at least one selected target.
    ''' For example, five targets with none selected keep the command off.
    ''' </summary>
    Public ReadOnly Property cmdSavingTargetRecalculateSelected As New RelayCommand(AddressOf SavingTargetRecalculateSelected, Function() SavingTargets IsNot Nothing AndAlso SavingTargets.Count > 0 AndAlso SavingTargetsSelectedItems.Count > 0)

#End Region

#End Region

#Region "SearchApp"

#Region "Commands"

    ''' <summary>
    ''' Both the action and the check build their own new searchdefinition_v01. Every requery of the
    ''' enabled state therefore constructs a throwaway definition just to ask MenuAddCanExecute.
    ''' </summary>
    Public ReadOnly Property cmdSearchAdd As New RelayCommand(Sub() MenuAdd(New searchdefinition_v01), Function() MenuAddCanExecute(New searchdefinition_v01))
    ''' <summary>
    ''' Opening a saved search goes through MenuAdd, the same route budgets and menu items use.
    ''' </summary>
    Public ReadOnly Property cmdSearchOpen As New RelayCommand(Of searchdefinition_v01)(AddressOf MenuAdd, Function(p As searchdefinition_v01) p IsNot Nothing)

    Public ReadOnly Property cmdSearchImage As New RelayCommand(Of searchdefinition_v01)(AddressOf SearchImage, Function(p As searchdefinition_v01) p IsNot Nothing)

    Public ReadOnly Property cmdSearchSave As New RelayCommand(Of searchdefinition_v01)(AddressOf SearchSave, Function(p As searchdefinition_v01) p IsNot Nothing)

    Public ReadOnly Property cmdSearchDelete As New RelayCommand(Of searchdefinition_v01)(AddressOf SearchDelete, Function(p As searchdefinition_v01) p IsNot Nothing)

    Public ReadOnly Property cmdSearchExecute As New RelayCommand(Of searchdefinition_v01)(AddressOf SearchExecute, Function(p As searchdefinition_v01) p IsNot Nothing)

    ''' <summary>
    ''' The statistics ribbon for searches has its own can-execute, like the account version.
    ''' </summary>
    Public ReadOnly Property cmdSearchStatistikRibbon As New RelayCommand(Of searchdefinition_v01)(AddressOf SearchStatistikRibbon, AddressOf SearchStatistikRibbonCanExecute)

    ''' <summary>
    ''' A search report needs results: the definition, its SearchResults and a Count above 0 are
    ''' checked in that order. A search returning 0 rows keeps the command disabled.
    ''' </summary>
    Public ReadOnly Property cmdCreateSearchReport As New RelayCommand(Of searchdefinition_v01)(Sub(p As searchdefinition_v01) CreateSearchReport(p), Function(p As searchdefinition_v01) (p IsNot Nothing) AndAlso (p.SearchResults IsNot Nothing) AndAlso (p.SearchResults.Count > 0))

    ''' <summary>
    ''' Multi-edit, transaction edit, delete and duplicate all need at least one selected object in
    ''' the search. The same three-step AndAlso check guards each of them.
    ''' </summary>
    Public ReadOnly Property cmdSearchMultiEdit As New RelayCommand(Of searchdefinition_v01)(AddressOf SearchMultiEdit, Function(p As searchdefinition_v01) (p IsNot Nothing) AndAlso (p.SelectedObject IsNot Nothing) AndAlso (p.SelectedObject.Count > 0))

    ''' <summary>
    ''' Adding a criterion line only needs the search definition.
    ''' </summary>
    Public ReadOnly Property cmdSearchItemAdd As New RelayCommand(Of searchdefinition_v01)(AddressOf SearchItemAdd, Function(p As searchdefinition_v01) p IsNot Nothing)

    ''' <summary>
    ''' Deleting and copying criterion lines take an Object() array and share
    ''' SearchItemDeleteCopyCanExecute.
    ''' </summary>
    Public ReadOnly Property cmdSearchItemDelete As New RelayCommand(Of Object())(AddressOf SearchItemDelete, AddressOf SearchItemDeleteCopyCanExecute)

    Public ReadOnly Property cmdSearchItemCopy As New RelayCommand(Of Object())(AddressOf SearchItemCopy, AddressOf SearchItemDeleteCopyCanExecute)

    Public ReadOnly Property cmdSearchTransactionEdit As New RelayCommand(Of searchdefinition_v01)(AddressOf SearchTransactionEdit, Function(p As searchdefinition_v01) (p IsNot Nothing) AndAlso (p.SelectedObject IsNot Nothing) AndAlso (p.SelectedObject.Count > 0))

    Public ReadOnly Property cmdSearchTransactionDelete As New RelayCommand(Of searchdefinition_v01)(AddressOf SearchTransactionDelete, Function(p As searchdefinition_v01) (p IsNot Nothing) AndAlso (p.SelectedObject IsNot Nothing) AndAlso (p.SelectedObject.Count > 0))

    Public ReadOnly Property cmdSearchTransactionDuplicate As New RelayCommand(Of searchdefinition_v01)(AddressOf SearchTransactionDuplicate, Function(p As searchdefinition_v01) (p IsNot Nothing) AndAlso (p.SelectedObject IsNot Nothing) AndAlso (p.SelectedObject.Count > 0))

#End Region

#Region "Properties"
    ''' <summary>
    ''' Base query for searches. The LEFT JOINs keep transactions that have no category or tag
    ''' links, with Nothing in those columns. Because GROUP BY includes the link tables' Id columns,
    ''' each link combination stays a separate row. For example, a transaction with 2 category links
    ''' and 3 tags yields 6 rows.
    ''' </summary>
    Private v_search_sql As String = "SELECT transactions_v01.trans_id, transactions_v01.comment, transactions_v01.datum, transactions_v01.konto_id, transactions_v01.to_konto_id, transactions_v01.transtyp_id, transactions_v01.transstatus_id, transactions_v01.receiver_id, transactions_v01.person_id, transactions_v01.journal_id, transactions_v01.totamount From (transactions_v01 LEFT JOIN trans_2_kat ON transactions_v01.trans_id = trans_2_kat.transaction_id) LEFT JOIN trans_tag_v01 ON transactions_v01.trans_id = trans_tag_v01.transaction_id GROUP BY transactions_v01.trans_id, transactions_v01.comment, transactions_v01.datum, transactions_v01.konto_id, transactions_v01.to_konto_id, transactions_v01.transtyp_id, transactions_v01.transstatus_id, transactions_v01.receiver_id, transactions_v01.person_id, transactions_v01.totamount, transactions_v01.journal_id, trans_2_kat.Id, trans_2_kat.transaction_id, trans_2_kat.category_id, trans_tag_v01.Id, trans_tag_v01.tagid, trans_tag_v01.transaction_id"

    ''' <summary>
    ''' Search entities start empty, as pairs of strings.
    ''' </summary>
    Public ReadOnly Property Search_Entities As New List(Of Tuple(Of String, String))
    ''' <summary>
    ''' Each parenthesis list holds only a single empty entry.
    ''' </summary>
    Public ReadOnly Property Search_Paren_Left As New List(Of String)({""})
    Public ReadOnly Property Search_Paren_Right As New List(Of String)({""})
    ''' <summary>
    ''' The empty first entry gives a blank default choice. Numeric comparisons offer all six
    ''' relations, while Search_Comparer_StrDate offers only "=" and "&lt;&gt;".
    ''' </summary>
    Public ReadOnly Property Search_Comparer As New List(Of String)({"", "<", "<=", "=", ">", ">="})
    Public ReadOnly Property Search_Comparer_StrDate As New List(Of String)({"", "=", "<>"})
    ''' <summary>
    ''' Criteria are joined with AND or OR, again after a blank first entry.
    ''' </summary>
    Public ReadOnly Property Search_Link As New List(Of String)({"", "AND", "OR"})

    ''' <summary>
    ''' Private backing collection of saved search definitions.
    ''' </summary>
    Private __searches As New ObservableCollection(Of searchdefinition_v01)

#End Region
#End Region


#Region "Timeframes über alle Logikbereiche nutzen"

#Region "Properties"
    ''' <summary>
    ''' Lokal und global nutzbare Liste von Zeitperioden
    ''' </summary>
    ''' <remarks></remarks>
    Public Property __timeframes As New ObservableCollection(Of cls_timeframe)

    ''' <summary>
    ''' Separate timeframe collections for targets, views and report periods. Each is a public
    ''' settable property, so each can be replaced independently.
    ''' </summary>
    Public Property __timeframestarget As New ObservableCollection(Of cls_timeframe)

    Public Property __timeframes_view As New ObservableCollection(Of cls_timeframe)

#End Region

#Region "Report param"
    ''' <summary>
    ''' Filled by TimeFramesPeriodsReportLoad, which the constructor calls just before ReportsLoad.
    ''' </summary>
    Public Property __timeframes_periods_report As New ObservableCollection(Of cls_timeframe)

#End Region

#End Region

#Region "Buchungsvorlagen verwalten"

#Region "Commands"

    ''' <summary>
    ''' Adding a template takes an Object() array, checked by TransactionTemplateAddCanExecute with
    ''' the same array.
    ''' </summary>
    Public ReadOnly Property cmdTransactionTemplateAdd As New RelayCommand(Of Object())(AddressOf TransactionTemplateAdd, AddressOf TransactionTemplateAddCanExecute)

    ''' <summary>
    ''' Wrapped in lambdas so that edit and can-edit both receive the same typed template.
    ''' </summary>
    Public ReadOnly Property cmdTransactionTemplateEdit As New RelayCommand(Of transactions_template_v01)(Sub(p) TransactionTemplateEdit(p), Function(p As transactions_template_v01) TransactionTemplateCanEdit(p))

    ''' <summary>
    ''' Receives the template grid's selected items as a non-generic IList.
    ''' </summary>
    Public ReadOnly Property cmdTransactionTemplateSelectionChanged As New RelayCommand(Of System.Collections.IList)(AddressOf TransactionTemplateSelectionChanged)

    ''' <summary>
    ''' Indirect editing uses the current item of Transactions_Template rather than a parameter, and
    ''' needs at least one template.
    ''' </summary>
    Public ReadOnly Property cmdTransactionTemplateEditIndirect As New RelayCommand(AddressOf TransactionTemplateEditIndirect, Function() Transactions_Template.Count > 0 And Transactions_Template.CurrentItem IsNot Nothing)

    ''' <summary>
    ''' Duplicate and delete share TransactionsTemplateCanDeleteDuplicate.
    ''' </summary>
    Public ReadOnly Property cmdTransactionTemplateDuplicate As New RelayCommand(AddressOf TransactionTemplateDuplicate, AddressOf TransactionsTemplateCanDeleteDuplicate)

    Public ReadOnly Property cmdTransactionsTemplateDelete As New RelayCommand(AddressOf TransactionsTemplateDelete, AddressOf TransactionsTemplateCanDeleteDuplicate)


    ''' ----------- Category Management Oberseite
    Public ReadOnly Property cmdTransactionTemplateCatAdd As New RelayCommand(Of transactions_template_v01)(AddressOf TransactionTemplateCatAdd, Function(p As transactions_template_v01) p IsNot Nothing)

    ''' <summary>
    ''' Category deletion for a template takes an Object() array, checked by
    ''' TransactionTemplateCatCanDelete.
    ''' </summary>
    Public ReadOnly Property cmdTransactionTemplateCatDelete As New RelayCommand(Of Object())(AddressOf TransactionTemplateCatDelete, AddressOf TransactionTemplateCatCanDelete)

    ''' ----------- Category Management Unterseite
    Public ReadOnly Property cmdTransactionTemplateCatEdit As New RelayCommand(Of transtemp_2_kat)(AddressOf TransactionTemplateCatEdit, Function(p As transtemp_2_kat) p IsNot Nothing)

    ''' <summary>
    ''' Saving is allowed only when TransactionTemplateCanSaveChanges accepts the template.
    ''' </summary>
    Public ReadOnly Property cmdTransactionTemplateSaveChanges As New RelayCommand(Of transactions_template_v01)(AddressOf TransactionTemplateSaveChanges, Function(p As transactions_template_v01) TransactionTemplateCanSaveChanges(p))

    ''' <summary>
    ''' Executing a template and changing its image only need a non-Nothing template.
    ''' </summary>
    Public ReadOnly Property cmdExecuteTransactionTemp As New RelayCommand(Of transactions_template_v01)(AddressOf ExecuteTransactionTemp, Function(p As transactions_template_v01) p IsNot Nothing)

    Public ReadOnly Property cmdTransTempImage As New RelayCommand(Of transactions_template_v01)(AddressOf TransTempImage, Function(p As transactions_template_v01) p IsNot Nothing)


#End Region

    ''' <summary>
    ''' Starts as Nothing until a template selection list is handed in.
    ''' </summary>
    Public Property TransTempSelectedItems As System.Collections.IList = Nothing

#End Region

#Region "Wiederholungsbuchungen verwalten"

#Region "Commands"

    ''' <summary>
    ''' Repeat bookings mirror the template commands: add with an Object() array, typed edit through
    ''' lambdas, and indirect edit via CurrentItem.
    ''' </summary>
    Public ReadOnly Property cmdTransactionRepeatAdd As New RelayCommand(Of Object())(AddressOf TransactionRepeatAdd, AddressOf TransactionRepeatAddCanExecute)

    Public ReadOnly Property cmdTransactionRepeatEdit As New RelayCommand(Of transactions_repeat_v01)(Sub(p) TransactionRepeatEdit(p), Function(p As transactions_repeat_v01) TransactionRepeatCanEdit(p))

    Public ReadOnly Property cmdTransactionRepeatSelectionChanged As New RelayCommand(Of System.Collections.IList)(AddressOf TransactionRepeatSelectionChanged)

    ''' <summary>
    ''' Enabled only when Transactions_Repeat has items and a current one. AndAlso skips CurrentItem
    ''' on an empty view.
    ''' </summary>
    Public ReadOnly Property cmdTransactionRepeatEditIndirect As New RelayCommand(AddressOf TransactionRepeatEditIndirect, Function() Transactions_Repeat.Count > 0 AndAlso Transactions_Repeat.CurrentItem IsNot Nothing)

    ''' <summary>
    ''' Duplicate and delete share TransactionsRepeatCanDeleteDuplicate.
    ''' </summary>
    Public ReadOnly Property cmdTransactionsRepeatDuplicate As New RelayCommand(AddressOf TransactionsRepeatDuplicate, AddressOf TransactionsRepeatCanDeleteDuplicate)

    Public ReadOnly Property cmdTransactionsRepeatDelete As New RelayCommand(AddressOf TransactionsRepeatDelete, AddressOf TransactionsRepeatCanDeleteDuplicate)


    ''' ----------- Category Management Oberseite
    Public ReadOnly Property cmdTransactionRepeatCatAdd As New RelayCommand(Of transactions_repeat_v01)(AddressOf TransactionRepeatCatAdd, Function(p As transactions_repeat_v01) p IsNot Nothing)

    ''' <summary>
    ''' Category deletion takes an Object() array, checked by TransactionRepeatCatCanDelete.
    ''' </summary>
    Public ReadOnly Property cmdTransactionRepeatCatDelete As New RelayCommand(Of Object())(AddressOf TransactionRepeatCatDelete, AddressOf TransactionRepeatCatCanDelete)

    ''' ----------- Category Management Unterseite
    Public ReadOnly Property cmdTransactionRepeatCatEdit As New RelayCommand(Of transrep_2_kat)(AddressOf TransactionRepeatCatEdit, Function(p As transrep_2_kat) p IsNot Nothing)

    ''' <summary>
    ''' Saving depends on TransactionRepeatCanSaveChanges for the same repeat booking.
    ''' </summary>
    Public ReadOnly Property cmdTransactionRepeatSaveChanges As New RelayCommand(Of transactions_repeat_v01)(AddressOf TransactionRepeatSaveChanges, Function(p As transactions_repeat_v01) TransactionRepeatCanSaveChanges(p))

    ''' <summary>
    ''' Executing repeat bookings uses the current item, the same condition as indirect edit.
    ''' </summary>
    Public ReadOnly Property cmdTransactionRepeatExecute As New RelayCommand(AddressOf TransactionRepeatExecute, Function() Transactions_Repeat.Count > 0 AndAlso Transactions_Repeat.CurrentItem IsNot Nothing)

#End Region

    ''' <summary>
    ''' Starts as Nothing until a repeat-booking selection list is handed in.
    ''' </summary>
    Public Property TransRepSelectedItems As System.Collections.IList = Nothing

#End Region

#Region "Buchungsübersicht"

#Region "Commands"
    '----------------------------------------------------------------------------------------------------------------------
    '-------------- TRANSACTIONS ----------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------------------------

    '########## TRANSACTIONS RIBBON CONTEXTMENU UND STANDARD-----------------------------------------------------------------

    ''' <summary>
    ''' Ausführung der Standard Buchungserfassung,... und Abbruchfunktion
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property cmdTransactionAdd As New RelayCommand(Of Object())(Sub(p As Object()) TransactionAdd(p), AddressOf TransactionAddCanExecute)

    ''' <summary>
    ''' Editing one booking only needs a non-Nothing transactions_v01.
    ''' </summary>
    Public ReadOnly Property cmdTransactionEdit As New RelayCommand(Of transactions_v01)(AddressOf TransactionEdit, Function(p As transactions_v01) p IsNot Nothing)

    ''' <summary>
    ''' Ribbon editing starts from the account, not the booking. TransactionEditRibbonCanExecute
    ''' decides using that konto_v01.
    ''' </summary>
    Public ReadOnly Property cmdTransactionEditRibbon As New RelayCommand(Of konto_v01)(AddressOf TransactionEditRibbon, AddressOf TransactionEditRibbonCanExecute)

    ''' <summary>
    ''' Deletion from search results takes a generic IList(Of Object). A Nothing or empty list
    ''' disables it; three selected rows give Count = 3 and enable it.
    ''' </summary>
    Public ReadOnly Property cmdTransactionsDeleteSearch As New RelayCommand(Of System.Collections.Generic.IList(Of Object))(AddressOf TransactionsDeleteSearch, Function(p As System.Collections.Generic.IList(Of Object)) p IsNot Nothing AndAlso p.Count > 0)

    ''' <summary>
    ''' Ribbon delete and ribbon duplicate share TransactionsDeleteDuplicateRibbonCanExecute for the
    ''' account.
    ''' </summary>
    Public ReadOnly Property cmdTransactionsDelete As New RelayCommand(Of konto_v01)(AddressOf TransactionsDelete, AddressOf TransactionsDeleteDuplicateRibbonCanExecute)

    ''' ----------- Category Management Oberseite
    Public ReadOnly Property cmdTransactionCatAdd As New RelayCommand(Of transactions_v01)(AddressOf TransactionCatAdd, Function(p As transactions_v01) p IsNot Nothing)

    ''' <summary>
    ''' Category delete and edit take Object() arrays, each checked by its own method.
    ''' </summary>
    Public ReadOnly Property cmdTransactionCatDelete As New RelayCommand(Of Object())(AddressOf TransactionCatDelete, AddressOf TransactionCatCanDelete)

    Public ReadOnly Property cmdTransactionCatEdit As New RelayCommand(Of Object())(AddressOf TransactionCatEdit, AddressOf TransactionCatEditCanExecute)

    ''' ----------- Tag Management Oberseite
    Public ReadOnly Property cmdTransactionTagDelete As New RelayCommand(Of trans_tag_v01)(AddressOf TransactionTagDelete, Function(p As trans_tag_v01) p IsNot Nothing)


    ''' ----------- Docs Management Oberseite
    Public ReadOnly Property cmdTransactionDocAdd As New RelayCommand(Of transactions_v01)(AddressOf TransactionDocAdd, Function(p As transactions_v01) p IsNot Nothing)

    ''' <summary>
    ''' Document removal from a booking takes an Object() array, checked by TransactionDocCanDelete.
    ''' </summary>
    Public ReadOnly Property cmdTransactionDocDelete As New RelayCommand(Of Object())(AddressOf TransactionDocDelete, AddressOf TransactionDocCanDelete)

    Public ReadOnly Property cmdTransactionDocShow As New RelayCommand(Of documents_v01)(AddressOf TransactionDocShow, Function(p As documents_v01) p IsNot Nothing)

    ''' <summary>
    ''' Saving uses TransactionCanSaveChanges on the same booking.
    ''' </summary>
    Public ReadOnly Property cmdTransactionSaveChanges As New RelayCommand(Of transactions_v01)(AddressOf TransactionSaveChanges, Function(p As transactions_v01) TransactionCanSaveChanges(p))


    '####################################################################################################################
    '--------------------------------------------------------------------------------------------------------------------

    Public ReadOnly Property cmdTransactionDuplicateRibbon As New RelayCommand(Of konto_v01)(AddressOf TransactionDuplicate, AddressOf TransactionsDeleteDuplicateRibbonCanExecute)

    ''' <summary>
    ''' Status changes take an Object() array, checked by TransactionsChangeStatusCanExecute.
    ''' </summary>
    Public ReadOnly Property cmdTransactionsChangeStatus As New RelayCommand(Of Object())(AddressOf TransactionsChangeStatus, AddressOf TransactionsChangeStatusCanExecute)

    ''' <summary>
    ''' Multi-edit from the account needs at least one selected object, checked in the same order as
    ''' the search version.
    ''' </summary>
    Public ReadOnly Property cmdTransactionsMultiEdit As New RelayCommand(Of konto_v01)(AddressOf TransactionsMultiEdit, Function(p As konto_v01) (p IsNot Nothing) AndAlso (p.SelectedObject IsNot Nothing) AndAlso (p.SelectedObject.Count > 0))

#End Region
#End Region

#Region "Kategorien verwalten"

#Region "Commands"

    ''' <summary>
    ''' Adding a main category takes no parameter and is always enabled.
    ''' </summary>
    Public ReadOnly Property cmdCategoryMainAdd As New RelayCommand(AddressOf CategoryMainAdd)

    Public ReadOnly Property cmdCategorySubAdd As New RelayCommand(Of category_v01)(AddressOf CategorySubAdd, Function(p As category_v01) p IsNot Nothing)

    Public ReadOnly Property cmdCategoryImage As New RelayCommand(Of category_v01)(AddressOf CategoryImage, Function(p As category_v01) p IsNot Nothing)

    ''' <summary>
    ''' Deletion depends on CategoryCanDelete for that category.
    ''' </summary>
    Public ReadOnly Property cmdCategoryDelete As New RelayCommand(Of category_v01)(AddressOf CategoryDelete, Function(p As category_v01) CategoryCanDelete(p))

#End Region

#End Region

#Region "Tags Logik"

#Region "Commands"

    Public ReadOnly Property cmdTagImage As New RelayCommand(Of tags_v01)(AddressOf TagImage, Function(p As tags_v01) p IsNot Nothing)

#End Region

#End Region

#Region "Personen Logik"

#Region "Commands"

    Public ReadOnly Property cmdPersonImage As New RelayCommand(Of person_v01)(AddressOf PersonImage, Function(p As person_v01) p IsNot Nothing)

#End Region

#End Region

#Region "Einstellungen ändern und abrufen"
#Region "Commands"




    ''' <summary>
    ''' Typed Of Boolean, so the bound flag reaches both SaveSettings and SaveSettingsCanExecute.
    ''' </summary>
    Public ReadOnly Property cmdSaveSettings As New RelayCommand(Of Boolean)(AddressOf SaveSettings, AddressOf SaveSettingsCanExecute)

    ''' <summary>
    ''' Cancelling is possible only while SettingsCurrent exists and is in edit mode.
    ''' </summary>
    Public ReadOnly Property cmdCancelSettings As New RelayCommand(AddressOf CancelSettings, Function() SettingsCurrent IsNot Nothing AndAlso SettingsCurrent.isinEdit)

    ''' <summary>
    ''' The three path pickers call GetDocPath and differ only in the DocTypes value passed. Another
    ''' path kind needs a new enum member and a matching command.
    ''' </summary>
    Public ReadOnly Property cmdGetDocumentPath As New RelayCommand(Sub() GetDocPath(MainViewModel.DocTypes.Doc))

    Public ReadOnly Property cmdGetDocumentWatchPath As New RelayCommand(Sub() GetDocPath(MainViewModel.DocTypes.DocWatch))

    Public ReadOnly Property cmdGetBackupPath As New RelayCommand(Sub() GetDocPath(MainViewModel.DocTypes.Backup))

#End Region
#End Region


#Region "Globale Informationen und ENUMS"

    ''' <summary>
    ''' Image sets offered to the views. The object is created once with the view model.
    ''' </summary>
    Public Property AppIcons As cls_imagesets_available = New cls_imagesets_available


#Region "Status"

#Region "Commands"

    ''' <summary>
    ''' Changing a status image only needs a non-Nothing trans_status_v01.
    ''' </summary>
    Public ReadOnly Property cmdTransStatusImage As New RelayCommand(Of trans_status_v01)(AddressOf TransStatusImage, Function(p As trans_status_v01) p IsNot Nothing)

#End Region

#End Region

#Region "TransactionStack für heute anlegen"
    ''' <summary>
    ''' Initial Buchung initialisieren nur eine Buchung und aktionen auf diese Buchung
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property shortcut_keys As New List(Of String)({"", "b", "d", "e", "f", "g", "h", "i", "j", "k", "l", "m", "n", "o", "p", "q", "r", "s", "t", "u", "w", "y", "z"})


    ''' <summary>
    ''' v_stacktransactions is settable, while StackTransactions is read-only. They start as two
    ''' separate instances.
    ''' </summary>
    Public Property v_stacktransactions As cls_stacktransactiondefinition = New cls_stacktransactiondefinition

    Public ReadOnly Property StackTransactions As cls_stacktransactiondefinition = New cls_stacktransactiondefinition


#Region "Commands"
    ''' <summary>
    ''' Execute and reset share TransactionsStackExecuteResetCanExecute, read without arguments.
    ''' </summary>
    Public ReadOnly Property cmdStackTransactionsExecute As New RelayCommand(Sub() TransactionsStackExecute(), Function() TransactionsStackExecuteResetCanExecute)

    Public ReadOnly Property cmdStackTransactionsItemReset As New RelayCommand(Sub() TransactionsStackReset(), Function() TransactionsStackExecuteResetCanExecute)

    ''' <summary>
    ''' Removing a tag from a stack booking only needs the transactions_stack item.
    ''' </summary>
    Public ReadOnly Property cmdTransStackTagDelete As New RelayCommand(Of transactions_stack)(AddressOf TransStackTagDelete, Function(p As transactions_stack) p IsNot Nothing)

#End Region

#End Region

#End Region

#End Region


#Region "Declarations"
    ''' <summary>
    ''' Captured while the instance is being built, so it is the dispatcher of the thread that
    ''' constructs the view model.
    ''' </summary>
    Private dispatcher As Dispatcher = Dispatcher.CurrentDispatcher

#End Region


#Region "Commands"
    ''' <summary>
    ''' Speichert alle wichtigen Items in die Datenbank nicht Oberservables
    ''' </summary>
    ''' <remarks>Für die periodische Autosicherung gedacht</remarks>
    Public ReadOnly Property cmdSaveAll As New RelayCommand(AddressOf SaveAll)


    ''' <summary>
    ''' Full recalculation needs both accounts and bookings loaded. If either collection is Nothing
    ''' or empty, the command stays off.
    ''' </summary>
    Public ReadOnly Property cmdRecalculateAll As New RelayCommand(AddressOf RecalculateAll, Function() (__konten IsNot Nothing) AndAlso (__konten.Count > 0) AndAlso (__transactions IsNot Nothing) AndAlso (__transactions.Count > 0))

    ''' <summary>
    ''' Account-only recalculation needs just a non-empty __konten.
    ''' </summary>
    Public ReadOnly Property cmdRecalculateAccounts As New RelayCommand(AddressOf RecalculateAccounts, Function() (__konten IsNot Nothing) AndAlso (__konten.Count > 0))

    ''' <summary>
    ''' Database repair has no can-execute and is always enabled.
    ''' </summary>
    Public ReadOnly Property cmdRepairDB As New RelayCommand(AddressOf RepairDB)


#End Region
#Region "FUNCTIONS"
    ''' <summary>
    ''' Runs after all property initializers, on the thread that created the object. Only the
    ''' database probe is inside Try, so an exception from any later loader propagates out of the
    ''' constructor.
    ''' </summary>
    Public Sub New()

        Try
            ' The return value is discarded. What matters here is whether the call throws, because
            ' every failure goes to the Catch below, which ends or restarts the process before any
            ' loading runs.
            dbo.GetValidationErrors()

        Catch ex As Exception

            'Hier behandeln wir einen falschen Datenbankpfad und erzeugen somit in dem Fall einen Restart des Programms

            If ex.HResult = -2147467259 Then
                'Do System restart and clear Lastused path
                cls_logger.v_logger.Error("Database Path invalid restart Application with empty lastused path")
                ' The stored path is cleared before any relaunch, so a new instance cannot pick up
                ' the same path from this key.
                SetValueFromRegistryKey("db_lastused", "")

                Dim dialogtext As New System.Text.StringBuilder("Der angegebene Datenbankpfad ist nicht gültig oder kann nicht erreicht werden.")
                dialogtext.AppendLine("Wollen Sie das Programm neu starten?")

                ' A Yes answer leads to a relaunch or an exit. A No answer falls through to the
                ' exit after this block.
                If (MessageBox.Show(dialogtext.ToString, "Frage", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes) Then

                    ' isRestart being True means this process is already a relaunch. It then exits
                    ' instead of starting another instance, so repeated failures cannot loop.
                    If Not isRestart Then

                        ' Starts the application's own executable again and passes "-isrestart" to
                        ' the new process.
                        Process.Start(Application.ResourceAssembly.Location, "-isrestart")
                        ' BeginInvoke queues CleanUpSplash on the dispatcher that owns _Splash and
                        ' returns at once, because WPF objects may only be touched from their
                        ' owning thread.
                        _Splash.Dispatcher.BeginInvoke(New Action(AddressOf CleanUpSplash))
                        ' Shutdown returns to the caller, so execution continues to the
                        ' Environment.Exit call below.
                        Application.Current.Shutdown()
                    Else
                        Environment.Exit(0)
                    End If

                End If
                ' Reached on every answer: after No, and after the relaunch path returns. The
                ' process therefore always ends here for this error code.
                Environment.Exit(0)

            Else
                ' Any other probe failure shows its message, is logged in full, and ends the
                ' process with exit code 0.
                MessageBox.Show(String.Concat("Programm wird beendet, folgender Fehler ist aufgetreten: ", System.Environment.NewLine, ex.Message), "Validierungsfehler", MessageBoxButton.OK, MessageBoxImage.Error)
                cls_logger.v_logger.Error(String.Concat("GetValidation Error: ", ex.ToString))

                'Anwendung verlassen
                Environment.Exit(0)
            End If


        End Try


        'Themes Neu laden
        TrySplashMessage("Themes laden")
        ' Themes load first, before the menu and the settings.
        ThemesLoad()

        TrySplashMessage("Menü laden")
        ' MenuLoad runs before SettingsLoad, so it cannot rely on anything SettingsLoad provides.
        MenuLoad()

        TrySplashMessage("Einstellungen laden")
        ' SettingsCurrent is read later, for the startup backup and the document watcher. The
        ' sequence places SettingsLoad before both.
        SettingsLoad()

        'Backupmanager Start
        TrySplashMessage("Backupsystem laden")
        ' The backup system loads before messages and before the optional startup backup.
        BackupLoad()

        TrySplashMessage("Nachrichtensystem laden")
        MessageLoad()

        'Backup between start and loading
        If Not SettingsCurrent.backup_onstartup Is Nothing Then
            ' The value is checked for Nothing first, so an unset option skips the backup.
            If SettingsCurrent.backup_onstartup Then
                TrySplashMessage("Backup durchführen")
                ' The startup backup runs before types, bookings and accounts are loaded.
                execute_backup()
            End If
        End If

        TrySplashMessage("Typen laden")
        ' Types, statuses, receivers, persons, tags and categories all load before documents,
        ' folders and bookings.
        TypenLoad()

        TrySplashMessage("Status laden")
        StatusLoad()

        TrySplashMessage("Empfänger laden")
        ReceiverLoad()

        TrySplashMessage("Personen laden")
        PersonenLoad()

        TrySplashMessage("Tags laden")
        TagsLoad()

        TrySplashMessage("Kategorien laden")
        CategoriesLoad()

        TrySplashMessage("Dokumentenablage initialisieren")
        ' Documents are initialized before folders and bookings.
        DocumentsLoad()

        TrySplashMessage("Ordner laden")
        FoldersLoad()

        TrySplashMessage("Buchungen laden")
        ' Bookings, repeat bookings and templates are all loaded before KontenLoad.
        TransactionsLoad()

        TrySplashMessage("Wiederholungsbuchungen laden")
        TransactionsRepeatLoad()

        TrySplashMessage("Vorlagen laden")
        TransactionsTemplateLoad()

        TrySplashMessage("Konten laden")
        ' Accounts load after all booking kinds, and the status totals are set right after them.
        KontenLoad()
        ' The amounts per status need the accounts and their bookings.
        Konto_set_stati_all()
        ' The booking journal loads after accounts and their status totals.
        BookingJournalLoad()

        ' TimeFramesTargetLoad has no splash text of its own and runs just before
        ' SavingTargetsLoad.
        TimeFramesTargetLoad()

        TrySplashMessage("Sparziele laden")
        ' Saving targets load after the target timeframes.
        SavingTargetsLoad()

        '-----Definition Timerperioden und laden
        TimeFramesViewLoad()                'Timeframes initialisieren und laden nur die Views
        ' The general timeframes load right after the view timeframes and before the budgets.
        TimeFramesLoad()

        TrySplashMessage("Budgets laden")
        ' Budgets load after every timeframe list except the report periods.
        BudgetsLoad()                       'Lade alle budgets


        'Update das gesamte Dashboard und die Hinweise/Nachrichten
        TrySplashMessage("Diagramme laden")
        ' Charts are built after budgets and before reports and the dashboard.
        ChartsLoadAndUpdate()

        'Vor dem Dashboard anlegen sonst wird das Grafic 3 widget nicht korrekt geladen
        TrySplashMessage("Berichte laden")

        ' Report periods load immediately before ReportsLoad.
        TimeFramesPeriodsReportLoad()

        ReportsLoad()

        TrySplashMessage("Zuletzt benutzte Datenbanken laden")
        ' The list of recently used databases is set up after all data loading.
        InitLastUsedDBs()


        TrySplashMessage("Jumplist aktivieren")
        ' The jumplist is enabled once the recently used databases are known.
        activate_jumplist()

        ''Erst am Schluss den Arbeitsordner bestimmen
        TrySplashMessage("Programminformationen laden")
        InitSpecialFolders()

        'Lade alle About Infos und bereite alles vor
        TrySplashMessage("About laden")
        ' About information loads after the special folders.
        AboutLoad()

        TrySplashMessage("Vorgaben setzen")
        ' Presets are applied before the dashboard is built.
        SetPresets()

        'DashboardWidgetInit
        TrySplashMessage("Dashboard laden")
        ' The dashboard is built after charts, reports and presets.
        DashboardLoad()

        'Document watcher starten
        TrySplashMessage("Dokumentenüberwachung starten")
        ' The watcher object always exists but is started only when the setting is on.
        ' cmdDocWatcherOpenPath checks the same setting plus a non-empty path.
        If True = SettingsCurrent.doc_watcher_use Then
            InitDocWatcher()
            TrySplashMessage("Dokumentenüberwachung wurde gestartet")
        End If

        TrySplashMessage("Gespeicherte Suchen laden")
        ' Saved searches load last, after the dashboard and the watcher.
        SearchesLoad()

        ' The busy flag is cleared only after the whole sequence completes. If a loader throws,
        ' this line is never reached.
        GlobalBusy = False
        TrySplashMessage("Startup abgeschlossen")

    End Sub

#End Region

End Class
End Namespace
