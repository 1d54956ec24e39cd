' Chooses which DataTemplate WPF uses for the content objects of the main window and of the
' dashboard, through two DataTemplateSelector overrides. Each selector keeps its templates in
' DataTemplate properties over plain backing fields. SelectTemplate only reads them, so they have
' to hold templates by the time WPF calls it. The item's runtime type is tested against a fixed
' list in order, and the first match returns its property. For report_base_v01 items a second
' switch on the report's type string follows, because one class serves several report views.
' Unmatched items in both selectors fall back to StandardTemplate, and a property that was never
' assigned comes back as Nothing.
Imports System.Windows
Imports System.Windows.Controls
Imports HHHB3.HHHB3.Models

Namespace HHHB3.Selectors

    ''' <summary>
    ''' Holds one DataTemplate per page kind: accounts, journals, budgets, search, documents,
    ''' archive and each report view. Every template is a plain property filled in the XAML resource
    ''' that creates this selector. SelectTemplate picks the template from the runtime type of the
    ''' open item, and for reports from their type key.
    ''' </summary>
    Public Class avalon_templateselector
        Inherits DataTemplateSelector


        ''' <summary>
        ''' If this is never assigned, every fallback path in SelectTemplate returns Nothing instead
        ''' of a template.
        ''' </summary>
        Public Property StandardTemplate() As DataTemplate
            Get
                Return Me.m_standardtemplate
            End Get

            Set(value As DataTemplate)
                Me.m_standardtemplate = value
            End Set
        End Property
        ''' <summary>
        ''' The setter only stores the reference and raises no change notification, so assigning a
        ''' template after WPF has already asked for one does not make it ask again; the same holds
        ''' for every property of both selectors.
        ''' </summary>
        Private m_standardtemplate As DataTemplate

        ''' <summary>
        ''' Returned for an item of type settings, the first type SelectTemplate tests, so it wins
        ''' over any later case the same object might also match.
        ''' </summary>
        Public Property SettingsTemplate() As DataTemplate
            Get
                Return Me.m_settingstemplate
            End Get

            Set(value As DataTemplate)
                Me.m_settingstemplate = value
            End Set
        End Property
        Private m_settingstemplate As DataTemplate

        ''' <summary>
        ''' Returned for cls_menuitem_verwaltung items.
        ''' </summary>
        Public Property VerwaltungTemplate() As DataTemplate
            Get
                Return Me.m_VerwaltungTemplate
            End Get

            Set(value As DataTemplate)
                Me.m_VerwaltungTemplate = value
            End Set
        End Property
        Private m_VerwaltungTemplate As DataTemplate

        ''' <summary>
        ''' Returned for cls_menuitem_home items.
        ''' </summary>
        Public Property HomeTemplate() As DataTemplate
            Get
                Return Me.m_HomeTemplate
            End Get

            Set(value As DataTemplate)
                Me.m_HomeTemplate = value
            End Set
        End Property
        Private m_HomeTemplate As DataTemplate

        ''' <summary>
        ''' Returned for konto_v01 items.
        ''' </summary>
        Public Property KontoTemplate() As DataTemplate
            Get
                Return Me.m_kontotemplate
            End Get

            Set(value As DataTemplate)
                Me.m_kontotemplate = value
            End Set
        End Property
        Private m_kontotemplate As DataTemplate

        ''' <summary>
        ''' Returned for bookjournal_v01 items, which are tested as their own type after konto_v01.
        ''' </summary>
        Public Property KontoJournalTemplate() As DataTemplate
            Get
                Return Me.m_kontojournaltemplate
            End Get

            Set(value As DataTemplate)
                Me.m_kontojournaltemplate = value
            End Set
        End Property
        Private m_kontojournaltemplate As DataTemplate

        ''' <summary>
        ''' Chosen by the cls_menuitem_kontoreport case, which is separate from the report_base_v01
        ''' key switch and is tested before it.
        ''' </summary>
        Public Property KontoReportTemplate() As DataTemplate
            Get
                Return Me.m_kontoreporttemplate
            End Get

            Set(value As DataTemplate)
                Me.m_kontoreporttemplate = value
            End Set
        End Property
        Private m_kontoreporttemplate As DataTemplate

        ''' <summary>
        ''' Returned for searchdefinition_v01 items.
        ''' </summary>
        Public Property SearchTemplate() As DataTemplate
            Get
                Return Me.m_searchtemplate
            End Get

            Set(value As DataTemplate)
                Me.m_searchtemplate = value
            End Set
        End Property
        Private m_searchtemplate As DataTemplate

        ''' <summary>
        ''' Returned for budget_v01 items.
        ''' </summary>
        Public Property BudgetTemplate() As DataTemplate
            Get
                Return Me.m_budgettemplate
            End Get

            Set(value As DataTemplate)
                Me.m_budgettemplate = value
            End Set
        End Property
        Private m_budgettemplate As DataTemplate

        ''' <summary>
        ''' TransRep, TransTemp and TransStack each answer to their own cls_menuitem_ type, so the
        ''' three never share a template.
        ''' </summary>
        Public Property TransRepTemplate() As DataTemplate
            Get
                Return Me.m_transreptemplate
            End Get

            Set(value As DataTemplate)
                Me.m_transreptemplate = value
            End Set
        End Property
        Private m_transreptemplate As DataTemplate

        Public Property TransTempTemplate() As DataTemplate
            Get
                Return Me.m_transtemptemplate
            End Get

            Set(value As DataTemplate)
                Me.m_transtemptemplate = value
            End Set
        End Property
        Private m_transtemptemplate As DataTemplate

        Public Property TransStackTemplate() As DataTemplate
            Get
                Return Me.m_transstacktemplate
            End Get

            Set(value As DataTemplate)
                Me.m_transstacktemplate = value
            End Set
        End Property
        Private m_transstacktemplate As DataTemplate

        ''' <summary>
        ''' Returned for cls_menuitem_documents items.
        ''' </summary>
        Public Property DocumentsTemplate() As DataTemplate
            Get
                Return Me.m_documentstemplate
            End Get

            Set(value As DataTemplate)
                Me.m_documentstemplate = value
            End Set
        End Property
        Private m_documentstemplate As DataTemplate

        ''' <summary>
        ''' Returned for cls_menuitem_archiv items.
        ''' </summary>
        Public Property ArchivTemplate() As DataTemplate
            Get
                Return Me.m_archivtemplate
            End Get

            Set(value As DataTemplate)
                Me.m_archivtemplate = value
            End Set
        End Property
        Private m_archivtemplate As DataTemplate

        ''' <summary>
        ''' Returned for cls_menuitem_balancer items.
        ''' </summary>
        Public Property BalancerTemplate() As DataTemplate
            Get
                Return Me.m_balancertemplate
            End Get

            Set(value As DataTemplate)
                Me.m_balancertemplate = value
            End Set
        End Property
        Private m_balancertemplate As DataTemplate

        ''' <summary>
        ''' Returned for cls_menuitem_savingtargets items, the last type tested before the report
        ''' switch.
        ''' </summary>
        Public Property SavingTargetTemplate() As DataTemplate
            Get
                Return Me.m_savingtargettemplate
            End Get

            Set(value As DataTemplate)
                Me.m_savingtargettemplate = value
            End Set
        End Property
        Private m_savingtargettemplate As DataTemplate


        ''' <summary>
        ''' First of the twelve report templates; each is returned only for a report_base_v01 item
        ''' whose type string equals its key, here "rep_capital".
        ''' </summary>
        Public Property RepCapitalTemplate() As DataTemplate
            Get
                Return Me.m_rep_capital
            End Get

            Set(value As DataTemplate)
                Me.m_rep_capital = value
            End Set
        End Property
        Private m_rep_capital As DataTemplate

        ''' <summary>
        ''' Key "rep_foldertrans".
        ''' </summary>
        Public Property RepFoldertransTemplate() As DataTemplate
            Get
                Return Me.m_rep_foldertrans
            End Get

            Set(value As DataTemplate)
                Me.m_rep_foldertrans = value
            End Set
        End Property
        Private m_rep_foldertrans As DataTemplate

        ''' <summary>
        ''' Key "rep_einaus"; the keys are compared whole, so "rep_einaus" never selects
        ''' RepEinTemplate or RepAusTemplate.
        ''' </summary>
        Public Property RepEinausTemplate() As DataTemplate
            Get
                Return Me.m_rep_einaus
            End Get

            Set(value As DataTemplate)
                Me.m_rep_einaus = value
            End Set
        End Property
        Private m_rep_einaus As DataTemplate

        ''' <summary>
        ''' Key "rep_ein".
        ''' </summary>
        Public Property RepEinTemplate() As DataTemplate
            Get
                Return Me.m_rep_ein
            End Get

            Set(value As DataTemplate)
                Me.m_rep_ein = value
            End Set
        End Property
        Private m_rep_ein As DataTemplate
        ''' <summary>
        ''' Key "rep_aus".
        ''' </summary>
        Public Property RepAusTemplate() As DataTemplate
            Get
                Return Me.m_rep_aus
            End Get

            Set(value As DataTemplate)
                Me.m_rep_aus = value
            End Set
        End Property
        Private m_rep_aus As DataTemplate

        ''' <summary>
        ''' Key "rep_cats"; "rep_topcats" is a separate key with its own template.
        ''' </summary>
        Public Property RepCatsTemplate() As DataTemplate
            Get
                Return Me.m_rep_cats
            End Get

            Set(value As DataTemplate)
                Me.m_rep_cats = value
            End Set
        End Property
        Private m_rep_cats As DataTemplate
        ''' <summary>
        ''' Key "rep_topcats".
        ''' </summary>
        Public Property RepTopCatsTemplate() As DataTemplate
            Get
                Return Me.m_rep_topcats
            End Get

            Set(value As DataTemplate)
                Me.m_rep_topcats = value
            End Set
        End Property
        Private m_rep_topcats As DataTemplate
        ''' <summary>
        ''' Key "rep_receiver".
        ''' </summary>
        Public Property RepReceiverTemplate() As DataTemplate
            Get
                Return Me.m_rep_receiver
            End Get

            Set(value As DataTemplate)
                Me.m_rep_receiver = value
            End Set
        End Property
        Private m_rep_receiver As DataTemplate
        ''' <summary>
        ''' Key "rep_topreceiver".
        ''' </summary>
        Public Property RepTopReceiverTemplate() As DataTemplate
            Get
                Return Me.m_rep_topreceiver
            End Get

            Set(value As DataTemplate)
                Me.m_rep_topreceiver = value
            End Set
        End Property
        Private m_rep_topreceiver As DataTemplate
        ''' <summary>
        ''' Key "rep_person".
        ''' </summary>
        Public Property RepPersonTemplate() As DataTemplate
            Get
                Return Me.m_rep_person
            End Get

            Set(value As DataTemplate)
                Me.m_rep_person = value
            End Set
        End Property
        Private m_rep_person As DataTemplate

        ''' <summary>
        ''' Key "rep_topperson".
        ''' </summary>
        Public Property RepTopPersonTemplate() As DataTemplate
            Get
                Return Me.m_rep_topperson
            End Get

            Set(value As DataTemplate)
                Me.m_rep_topperson = value
            End Set
        End Property
        Private m_rep_topperson As DataTemplate

        ''' <summary>
        ''' Key "rep_periods", the last key in the switch.
        ''' </summary>
        Public Property RepPeriodsTemplate() As DataTemplate
            Get
                Return Me.m_rep_periods
            End Get

            Set(value As DataTemplate)
                Me.m_rep_periods = value
            End Set
        End Property
        Private m_rep_periods As DataTemplate

        ''' <summary>
        ''' The item is an open page of MenuCollection. Reports share one class, so their type key
        ''' (the Item1 of ReportsAvailable) picks the report template. Nothing, an unknown type and
        ''' an unknown report key get StandardTemplate.
        ''' </summary>
        Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate

            ' For Nothing every TypeOf test below is False and Case Else would return the same
            ' template, so this early return only skips running them.
            If item Is Nothing Then
                Return StandardTemplate
            End If

            ' Select Case True runs the cases in order and returns at the first TypeOf that holds,
            ' so if one listed class derives from another, the earlier case takes it; a new type
            ' that inherits from a listed one must sit above that case to get its own template.
            Select Case True
                Case TypeOf item Is settings
                    Return SettingsTemplate
                Case TypeOf item Is cls_menuitem_verwaltung
                    Return VerwaltungTemplate
                Case TypeOf item Is cls_menuitem_home
                    Return HomeTemplate
                Case TypeOf item Is konto_v01
                    Return KontoTemplate
                Case TypeOf item Is bookjournal_v01
                    Return KontoJournalTemplate
                Case TypeOf item Is cls_menuitem_kontoreport
                    Return KontoReportTemplate
                Case TypeOf item Is searchdefinition_v01
                    Return SearchTemplate
                Case TypeOf item Is budget_v01
                    Return BudgetTemplate
                Case TypeOf item Is cls_menuitem_transrep_overview
                    Return TransRepTemplate
                Case TypeOf item Is cls_menuitem_transtemp_overview
                    Return TransTempTemplate
                Case TypeOf item Is cls_menuitem_transstack
                    Return TransStackTemplate
                Case TypeOf item Is cls_menuitem_documents
                    Return DocumentsTemplate
                Case TypeOf item Is cls_menuitem_archiv
                    Return ArchivTemplate
                Case TypeOf item Is cls_menuitem_balancer
                    Return BalancerTemplate
                Case TypeOf item Is cls_menuitem_savingtargets
                    Return SavingTargetTemplate
                ' TypeOf also matches subclasses of report_base_v01, so they go through the same
                ' key switch.
                Case TypeOf item Is report_base_v01
                    ' The keys are those ReportDo switches on; rep_ein and rep_aus are the keys
                    ' has_konto_selection knows.
                    Select Case DirectCast(item, report_base_v01).type
                        ' The key is compared with each literal in turn: a report whose type is
                        ' "rep_topcats" fails the first six and returns RepTopCatsTemplate, while
                        ' a key not listed, or a Nothing key, matches none and reaches Case Else.
                        Case "rep_capital"
                            Return RepCapitalTemplate
                        Case "rep_foldertrans"
                            Return RepFoldertransTemplate
                        Case "rep_einaus"
                            Return RepEinausTemplate
                        Case "rep_ein"
                            Return RepEinTemplate
                        Case "rep_aus"
                            Return RepAusTemplate
                        Case "rep_cats"
                            Return RepCatsTemplate
                        Case "rep_topcats"
                            Return RepTopCatsTemplate
                        Case "rep_receiver"
                            Return RepReceiverTemplate
                        Case "rep_topreceiver"
                            Return RepTopReceiverTemplate
                        Case "rep_person"
                            Return RepPersonTemplate
                        Case "rep_topperson"
                            Return RepTopPersonTemplate
                        Case "rep_periods"
                            Return RepPeriodsTemplate
                        ' A new report key needs both a new property and a Case here; without the
                        ' Case its page is drawn with StandardTemplate.
                        Case Else
                            Return StandardTemplate
                    End Select
                ' Reached by any page object of a type not tested above, including a type added
                ' elsewhere without a Case here.
                Case Else
                    Return StandardTemplate
            End Select
        End Function

    End Class

    ''' <summary>
    ''' Picks the template for each dashboard element by runtime type alone: each of twelve
    ''' cls_home_ types maps to one property, with no second key step. Anything else, including
    ''' Nothing, gets StandardTemplate. Its templates sit in plain properties with backing fields,
    ''' and it keeps no other state.
    ''' </summary>
    Public Class dashboard_templateselector
        Inherits DataTemplateSelector

        ''' <summary>
        ''' If this is never assigned, Nothing and unrecognised items get Nothing as their template.
        ''' </summary>
        Public Property StandardTemplate() As DataTemplate
            Get
                Return Me.m_standardtemplate
            End Get

            Set(value As DataTemplate)
                Me.m_standardtemplate = value
            End Set
        End Property
        Private m_standardtemplate As DataTemplate

        ''' <summary>
        ''' Returned for cls_home_einaus items.
        ''' </summary>
        Public Property EinausTemplate() As DataTemplate
            Get
                Return Me.v_einaus
            End Get

            Set(value As DataTemplate)
                Me.v_einaus = value
            End Set
        End Property
        Private v_einaus As DataTemplate

        ''' <summary>
        ''' Returned for cls_home_grafic items.
        ''' </summary>
        Public Property GraficTemplate() As DataTemplate
            Get
                Return Me.v_grafic
            End Get

            Set(value As DataTemplate)
                Me.v_grafic = value
            End Set
        End Property
        Private v_grafic As DataTemplate

        ''' <summary>
        ''' Returned for cls_home_messages items.
        ''' </summary>
        Public Property MessagesTemplate() As DataTemplate
            Get
                Return Me.v_messages
            End Get

            Set(value As DataTemplate)
                Me.v_messages = value
            End Set
        End Property
        Private v_messages As DataTemplate

        ''' <summary>
        ''' Returned for cls_home_overview items.
        ''' </summary>
        Public Property OverviewTemplate() As DataTemplate
            Get
                Return Me.v_overview
            End Get

            Set(value As DataTemplate)
                Me.v_overview = value
            End Set
        End Property
        Private v_overview As DataTemplate

        ''' <summary>
        ''' cls_home_topcats and cls_home_cats are tested as separate types, each with its own
        ''' template.
        ''' </summary>
        Public Property TopcatsTemplate() As DataTemplate
            Get
                Return Me.v_topcats
            End Get

            Set(value As DataTemplate)
                Me.v_topcats = value
            End Set
        End Property
        Private v_topcats As DataTemplate

        Public Property CatsTemplate() As DataTemplate
            Get
                Return Me.v_cats
            End Get

            Set(value As DataTemplate)
                Me.v_cats = value
            End Set
        End Property
        Private v_cats As DataTemplate

        ''' <summary>
        ''' Returned for cls_home_upcoming items.
        ''' </summary>
        Public Property UpcomingTemplate() As DataTemplate
            Get
                Return Me.v_upcoming
            End Get

            Set(value As DataTemplate)
                Me.v_upcoming = value
            End Set
        End Property
        Private v_upcoming As DataTemplate

        ''' <summary>
        ''' Returned for cls_home_targetgauge items.
        ''' </summary>
        Public Property TargetGaugeTemplate() As DataTemplate
            Get
                Return Me.v_targetgauge
            End Get

            Set(value As DataTemplate)
                Me.v_targetgauge = value
            End Set
        End Property
        Private v_targetgauge As DataTemplate

        ''' <summary>
        ''' Chosen for cls_home_topreceivers, a type tested after the two person types even though
        ''' its property is declared before them.
        ''' </summary>
        Public Property TopReceiversTemplate() As DataTemplate
            Get
                Return Me.v_topreceivers
            End Get

            Set(value As DataTemplate)
                Me.v_topreceivers = value
            End Set
        End Property
        Private v_topreceivers As DataTemplate

        Public Property ReceiversTemplate() As DataTemplate
            Get
                Return Me.v_receivers
            End Get

            Set(value As DataTemplate)
                Me.v_receivers = value
            End Set
        End Property
        Private v_receivers As DataTemplate

        ''' <summary>
        ''' Chosen for cls_home_toppersons; cls_home_persons has its own case and template.
        ''' </summary>
        Public Property TopPersonsTemplate() As DataTemplate
            Get
                Return Me.v_toppersons
            End Get

            Set(value As DataTemplate)
                Me.v_toppersons = value
            End Set
        End Property
        Private v_toppersons As DataTemplate

        Public Property PersonsTemplate() As DataTemplate
            Get
                Return Me.v_persons
            End Get

            Set(value As DataTemplate)
                Me.v_persons = value
            End Set
        End Property
        Private v_persons As DataTemplate

        Public Overrides Function SelectTemplate(item As Object, container As DependencyObject) As DataTemplate


            ' For Nothing every TypeOf test below would be False and Case Else would give the same
            ' template.
            If item Is Nothing Then
                Return StandardTemplate
            End If

            ' Cases run in order and the first TypeOf that holds returns, so a cls_home_ type that
            ' derives from another listed one must stay above it to keep its own template.
            Select Case True

                Case TypeOf item Is cls_home_einaus
                    Return EinausTemplate
                Case TypeOf item Is cls_home_grafic
                    Return GraficTemplate
                Case TypeOf item Is cls_home_messages
                    Return MessagesTemplate
                Case TypeOf item Is cls_home_overview
                    Return OverviewTemplate
                Case TypeOf item Is cls_home_topcats
                    Return TopcatsTemplate
                Case TypeOf item Is cls_home_cats
                    Return CatsTemplate
                Case TypeOf item Is cls_home_upcoming
                    Return UpcomingTemplate
                Case TypeOf item Is cls_home_targetgauge
                    Return TargetGaugeTemplate
                Case TypeOf item Is cls_home_toppersons
                    Return TopPersonsTemplate
                Case TypeOf item Is cls_home_persons
                    Return PersonsTemplate
                Case TypeOf item Is cls_home_topreceivers
                    Return TopReceiversTemplate
                Case TypeOf item Is cls_home_receivers
                    Return ReceiversTemplate
                ' Reached by any item outside the twelve tested cls_home_ types.
                Case Else
                    Return StandardTemplate
            End Select
        End Function
    End Class

End Namespace
