' Defines three data models that derive from model_base, raise change notifications and check
' DataAnnotations rules: a report definition, a saving target and a document record. In the report
' model, the parameter setters feed clear_report, which empties every result collection, the chart
' series and the print document, so results never outlive the inputs that produced them. Result,
' chart and command members carry NotMapped, so only the parameters and keys are part of the
' mapped entity. The saving target keeps the sign of target_value tied to track_income, and
' derives a progress ratio from current_value. The document record links to a transaction through
' a nullable foreign key.
Imports System.Windows.Xps.Packaging
Imports System.Windows.Documents
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Xml.Serialization
Imports LiveCharts
Imports LiveCharts.Wpf
Imports GalaSoft.MvvmLight
Imports System.Windows.Input
Imports System.Collections.ObjectModel

#Region "report_v1"
''' <summary>
''' report_base_v01 the report model which contains all parameter and methods to run a report
''' </summary>
''' <remarks>version 1</remarks>
Public Class report_base_v01
    Inherits model_base

    ''' <summary>
    ''' The constructor writes backing fields directly instead of going through the properties. The
    ''' date_start and date_end setters call clear_report, which clears ResultCapital and the other
    ''' collections, and those do not exist until the lines further down have run.
    ''' </summary>
    Public Sub New()
        'default Values
        v_date_start = New Date(Date.Now.Year, Date.Now.Month, 1)
        ' Start is day 1 of the current month. End is day 1 of the next month minus one day, so it
        ' is always the last day of the current month, whether that month has 28, 29, 30 or 31
        ' days.
        v_date_end = (New Date(Date.Now.Year, Date.Now.Month, 1)).AddMonths(1).AddDays(-1)
        v_positive = False
        v_print_diagram = True

        'initialize Collections
        v_result_capital = New ObservableCollection(Of Tuple(Of String, String, Decimal))
        v_result_capital_endsum = 0
        v_result_foldertrans = New ObservableCollection(Of Tuple(Of String, Decimal))
        v_periods_pos_cats = New ObservableCollection(Of cls_RepPeriodsCategory)
        v_periods_neg_cats = New ObservableCollection(Of cls_RepPeriodsCategory)
        ResultPeriodsHeader = New ObservableCollection(Of cls_RepPeriodsHeaderItem)
        v_resultperiodsposamount = 0
        v_resultperiodsnegamount = 0

        'LiveCharts Definitions
        Chart_Series = New SeriesCollection
        Chart_Labels = New List(Of String)
        ' The "N" format uses the current culture's group separator and two decimals, so 1234.5
        ' becomes "1,234.50" under an English culture.
        Chart_Formatter = Function(value As Double) value.ToString("N")
        ' PieChart_Series and Chart_Series must be non-null for clear_report's Clear calls to do
        ' anything, although clear_report guards both against Nothing.
        PieChart_Series = New SeriesCollection

        'Documents
        v_print_document =
        New FlowDocument() With {
         .PageWidth = 768.0,
         .ColumnGap = 0.0,
         .IsColumnWidthFlexible = True,
         .PageHeight = 1104.0,
         .ColumnWidth = 768.0
}

        'command definitions close
        cmdClose = New GalaSoft.MvvmLight.CommandWpf.RelayCommand(AddressOf Close, Function() CanClose)

    End Sub

#Region "properties"
    Private v_id As Integer
    ''' <summary>
    ''' Marks Id as the entity key. The setter raises a notification only when the value actually
    ''' changes.
    ''' </summary>
    <Key>
    Public Property Id() As Integer
        Get
            Return v_id
        End Get
        Set(ByVal value As Integer)
            If v_id <> value Then
                v_id = value
                NotifyPropertyChanged("Id")
            End If
        End Set
    End Property

    Private v_rep_bezeichnung As String
    ''' <summary>
    ''' An empty or Nothing name fails validation with this message. IsValid reports the failure
    ''' through Validate.
    ''' </summary>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Bezeichnung darf nicht leer sein")>
    Public Property rep_bezeichnung() As String
        Get
            Return v_rep_bezeichnung
        End Get
        Set(ByVal value As String)
            If v_rep_bezeichnung <> value Then
                v_rep_bezeichnung = value
                NotifyPropertyChanged("rep_bezeichnung")
            End If
        End Set
    End Property

    Private v_date_start As Date
    Public Property date_start() As Date
        Get
            Return v_date_start
        End Get
        Set(ByVal value As Date)
            ' Only a real change clears results, so assigning the same date again keeps an already
            ' computed report.
            If v_date_start <> value Then
                v_date_start = value
                NotifyPropertyChanged("date_start")
                'set report not ready
                clear_report()
            End If
        End Set
    End Property

    Private v_date_end As Date
    Public Property date_end() As Date
        Get
            Return v_date_end
        End Get
        Set(ByVal value As Date)
            If v_date_end <> value Then
                v_date_end = value
                NotifyPropertyChanged("date_end")
                'set report not ready
                clear_report()
            End If
        End Set
    End Property

    Private v_type As String
    ''' <summary>
    ''' The report kind is an unrestricted string. Its exact values drive the has_* visibility
    ''' helpers and the IsValid checks, so a misspelled value silently falls into their Else
    ''' branches.
    ''' </summary>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Bezeichnung darf nicht leer sein")>
    Public Property type() As String
        Get
            Return v_type
        End Get
        Set(ByVal value As String)
            If v_type <> value Then
                v_type = value
                NotifyPropertyChanged("type")
            End If
        End Set
    End Property

    Private v_positive As Boolean
    ''' <summary>
    ''' Changing positive does not call clear_report, unlike the date, count and selection setters,
    ''' so existing results stay in place.
    ''' </summary>
    Public Property positive() As Boolean
        Get
            Return v_positive
        End Get
        Set(ByVal value As Boolean)
            If v_positive <> value Then
                v_positive = value
                NotifyPropertyChanged("positive")
            End If
        End Set
    End Property

    Private v_count As Integer
    Public Property count() As Integer
        Get
            Return v_count
        End Get
        Set(ByVal value As Integer)
            ' A changed count discards existing results through clear_report, the same way the
            ' date and id-selection setters do.
            If v_count <> value Then
                v_count = value
                NotifyPropertyChanged("count")
                'set report not ready
                clear_report()
            End If
        End Set
    End Property

    'special properties
    Private v_selected_folder_ids As String
    ''' <summary>
    ''' The selected ids are held as a single string, and IsValid only tests whether it is empty.
    ''' The first setter call with a new value clears the report.
    ''' </summary>
    Public Property selected_folder_ids() As String
        Get
            Return v_selected_folder_ids
        End Get
        Set(ByVal value As String)
            If v_selected_folder_ids <> value Then
                v_selected_folder_ids = value
                NotifyPropertyChanged("selected_folder_ids")
                'set report not ready
                clear_report()
            End If
        End Set
    End Property

    Private v_selected_konto_ids As String
    Public Property selected_konto_ids() As String
        Get
            Return v_selected_konto_ids
        End Get
        Set(ByVal value As String)
            If v_selected_konto_ids <> value Then
                v_selected_konto_ids = value
                NotifyPropertyChanged("selected_konto_ids")
                'set report not ready
                clear_report()
            End If
        End Set
    End Property

    Private v_selected_category_ids As String
    Public Property selected_category_ids() As String
        Get
            Return v_selected_category_ids
        End Get
        Set(ByVal value As String)
            If v_selected_category_ids <> value Then
                v_selected_category_ids = value
                NotifyPropertyChanged("selected_category_ids")
                'set report not ready
                clear_report()
            End If
        End Set
    End Property

    Private v_selected_period_negative_category_ids As String
    Public Property selected_period_negative_category_ids() As String
        Get
            Return v_selected_period_negative_category_ids
        End Get
        Set(ByVal value As String)
            If v_selected_period_negative_category_ids <> value Then
                v_selected_period_negative_category_ids = value
                NotifyPropertyChanged("selected_period_negative_category_ids")
                'set report not ready
                clear_report()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other selection setters, this one does not call clear_report, so changing the
    ''' period keeps current results.
    ''' </summary>
    Private v_selected_period_period As Integer
    Public Property selected_period_period() As Integer
        Get
            Return v_selected_period_period
        End Get
        Set(ByVal value As Integer)
            If v_selected_period_period <> value Then
                v_selected_period_period = value
                NotifyPropertyChanged("selected_period_period")
            End If
        End Set
    End Property

    Private v_selected_receiver_ids As String
    Public Property selected_receiver_ids() As String
        Get
            Return v_selected_receiver_ids
        End Get
        Set(ByVal value As String)
            If v_selected_receiver_ids <> value Then
                v_selected_receiver_ids = value
                NotifyPropertyChanged("selected_receiver_ids")
                'set report not ready
                clear_report()
            End If
        End Set
    End Property

    Private v_selected_person_ids As String
    Public Property selected_person_ids() As String
        Get
            Return v_selected_person_ids
        End Get
        Set(ByVal value As String)
            If v_selected_person_ids <> value Then
                v_selected_person_ids = value
                NotifyPropertyChanged("selected_person_ids")
                'set report not ready
                clear_report()
            End If
        End Set
    End Property

    Private v_print_diagram As Boolean
    ''' <summary>
    ''' Only a flag with no side effect: toggling it neither clears nor rebuilds the report.
    ''' </summary>
    Public Property print_diagram() As Boolean
        Get
            Return v_print_diagram
        End Get
        Set(ByVal value As Boolean)
            If v_print_diagram <> value Then
                v_print_diagram = value
                NotifyPropertyChanged("print_diagram")
            End If
        End Set
    End Property

#End Region

#Region "visibility helper"
    ''' <summary>
    ''' Visible when type contains "top" anywhere, or equals "rep_periods" exactly. Every other
    ''' type, including Nothing or empty, gives Collapsed.
    ''' </summary>
    Public ReadOnly Property has_amount() As Windows.Visibility
        Get
            ' String.IsNullOrEmpty already covers Nothing, so this test returns Collapsed before
            ' the Contains call below can run on a null type.
            If type Is Nothing Or String.IsNullOrEmpty(type) Then
                Return Windows.Visibility.Collapsed
            End If
            If type.Contains("top") OrElse type = "rep_periods" Then
                Return Windows.Visibility.Visible
            Else
                Return Windows.Visibility.Collapsed
            End If
        End Get
    End Property

    Public ReadOnly Property has_positive() As Windows.Visibility
        Get
            If type Is Nothing Or String.IsNullOrEmpty(type) Then
                Return Windows.Visibility.Collapsed
            End If
            ' Substring tests, so a type of "rep_person" or "rep_receiver" shows the positive
            ' option. The same type also shows its own selection through has_person_selection or
            ' has_receiver_selection, while has_amount stays Collapsed for it.
            If type.Contains("top") OrElse type.Contains("person") OrElse type.Contains("receiver") Then
                Return Windows.Visibility.Visible
            Else
                Return Windows.Visibility.Collapsed
            End If
        End Get
    End Property

    Public ReadOnly Property has_konto_selection() As Windows.Visibility
        Get
            If type Is Nothing Or String.IsNullOrEmpty(type) Then
                Return Windows.Visibility.Collapsed
            End If
            ' The account selection is shown for exactly four types, compared case-sensitively by
            ' Select Case.
            Select Case type
                Case "rep_capital", "rep_eeinaus", "rep_ein", "rep_aus"
                    Return Windows.Visibility.Visible
                Case Else
                    Return Windows.Visibility.Collapsed
            End Select
        End Get
    End Property

    Public ReadOnly Property has_folder_selection() As Windows.Visibility
        Get
            If type Is Nothing Or String.IsNullOrEmpty(type) Then
                Return Windows.Visibility.Collapsed
            End If
            Select Case type
                Case "rep_foldertrans"
                    Return Windows.Visibility.Visible
                Case Else
                    Return Windows.Visibility.Collapsed
            End Select
        End Get
    End Property

    Public ReadOnly Property has_category_selection() As Windows.Visibility
        Get
            If type Is Nothing Or String.IsNullOrEmpty(type) Then
                Return Windows.Visibility.Collapsed
            End If
            Select Case type
                Case "rep_cats"
                    Return Windows.Visibility.Visible
                Case Else
                    Return Windows.Visibility.Collapsed
            End Select
        End Get
    End Property

    Public ReadOnly Property has_period_selections() As Windows.Visibility
        Get
            If type Is Nothing Or String.IsNullOrEmpty(type) Then
                Return Windows.Visibility.Collapsed
            End If
            Select Case type
                Case "rep_periods"
                    Return Windows.Visibility.Visible
                Case Else
                    Return Windows.Visibility.Collapsed
            End Select
        End Get
    End Property

    ''' <summary>
    ''' The exact mirror of has_period_selections, except for a Nothing or empty type. There this
    ''' helper returns Visible, while has_period_selections returns Collapsed, so controls bound to
    ''' it show up before any type is chosen.
    ''' </summary>
    Public ReadOnly Property has_period_selections_invert() As Windows.Visibility
        Get
            If type Is Nothing Or String.IsNullOrEmpty(type) Then
                Return Windows.Visibility.Visible
            End If
            Select Case type
                Case "rep_periods"
                    Return Windows.Visibility.Collapsed
                Case Else
                    Return Windows.Visibility.Visible

            End Select
        End Get
    End Property

    Public ReadOnly Property has_receiver_selection() As Windows.Visibility
        Get
            If type Is Nothing Or String.IsNullOrEmpty(type) Then
                Return Windows.Visibility.Collapsed
            End If
            Select Case type
                Case "rep_receiver"
                    Return Windows.Visibility.Visible
                Case Else
                    Return Windows.Visibility.Collapsed
            End Select
        End Get
    End Property

    Public ReadOnly Property has_person_selection() As Windows.Visibility
        Get
            If type Is Nothing Or String.IsNullOrEmpty(type) Then
                Return Windows.Visibility.Collapsed
            End If
            Select Case type
                Case "rep_person"
                    Return Windows.Visibility.Visible
                Case Else
                    Return Windows.Visibility.Collapsed
            End Select
        End Get
    End Property

    Public ReadOnly Property has_capital_selection() As Windows.Visibility
        Get
            If type Is Nothing Or String.IsNullOrEmpty(type) Then
                Return Windows.Visibility.Collapsed
            End If
            Select Case type
                Case "rep_capital"
                    Return Windows.Visibility.Visible
                Case Else
                    Return Windows.Visibility.Collapsed
            End Select
        End Get
    End Property

#End Region

#Region "Reset report"

    ''' <summary>
    ''' set the report to "not ready"- Report date changed or must be reported againg
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function clear_report() As Boolean
        ' Every result holder is reset here, including the period totals, which raise change
        ' notifications for ResultPeriodsDeltaAmount through their setters. The method always
        ' returns True.
        Me.ResultCapital.Clear()
        Me.ResultFolderTrans.Clear()
        Me.ResultCapitalEndsum = 0
        ' Removing the blocks keeps the same FlowDocument instance with its page settings, so
        ' anything bound to PrintDocument keeps its reference.
        Me.PrintDocument.Blocks.Clear()
        Me.ResultPeriodsPosCats.Clear()
        Me.ResultPeriodsNegCats.Clear()
        Me.ResultPeriodsHeader.Clear()
        Me.ResultPeriodsPosAmount = 0
        Me.ResultPeriodsNegAmount = 0

        ' Any exception from clearing a series is swallowed, so the pie series and label resets
        ' below still run.
        Try
            If Not Me.Chart_Series Is Nothing Then Me.Chart_Series.Clear()
        Catch ex As Exception

        End Try

        Try
            If Not Me.PieChart_Series Is Nothing Then Me.PieChart_Series.Clear()
        Catch ex As Exception

        End Try
        ' Chart_Labels is cleared without a Nothing check, so this line expects the list created
        ' in the constructor still to be assigned.
        Me.Chart_Labels.Clear()
        Return True
    End Function
#End Region

#Region "Reporting Properties"

    ''' <summary>
    ''' Each tuple holds two strings and an amount. The setter replaces the instance and notifies
    ''' without an equality check.
    ''' </summary>
    Private v_result_capital As ObservableCollection(Of Tuple(Of String, String, Decimal))
    <NotMapped>
    Public Property ResultCapital() As ObservableCollection(Of Tuple(Of String, String, Decimal))
        Get
            Return v_result_capital
        End Get
        Set(ByVal value As ObservableCollection(Of Tuple(Of String, String, Decimal)))
            v_result_capital = value
            NotifyPropertyChanged("ResultCapital")
        End Set
    End Property

    Private v_result_capital_endsum As Decimal
    <NotMapped>
    Public Property ResultCapitalEndsum() As Decimal
        Get
            Return v_result_capital_endsum
        End Get
        Set(ByVal value As Decimal)
            ' clear_report sets this to 0. The guard then suppresses a notification if it was
            ' already 0.
            If v_result_capital_endsum <> value Then
                v_result_capital_endsum = value
                NotifyPropertyChanged("ResultCapitalEndsum")
            End If
        End Set
    End Property

    Private v_result_foldertrans As ObservableCollection(Of Tuple(Of String, Decimal))
    <NotMapped>
    Public Property ResultFolderTrans() As ObservableCollection(Of Tuple(Of String, Decimal))
        Get
            Return v_result_foldertrans
        End Get
        Set(ByVal value As ObservableCollection(Of Tuple(Of String, Decimal)))
            v_result_foldertrans = value
            NotifyPropertyChanged("ResultFolderTrans")
        End Set
    End Property

    Private v_periods_pos_cats As ObservableCollection(Of cls_RepPeriodsCategory)
    <NotMapped>
    Public Property ResultPeriodsPosCats() As ObservableCollection(Of cls_RepPeriodsCategory)
        Get
            Return v_periods_pos_cats
        End Get
        Set(ByVal value As ObservableCollection(Of cls_RepPeriodsCategory))
            v_periods_pos_cats = value
            NotifyPropertyChanged("ResultPeriodsPosCats")
        End Set
    End Property

    Private v_periods_neg_cats As ObservableCollection(Of cls_RepPeriodsCategory)
    <NotMapped>
    Public Property ResultPeriodsNegCats() As ObservableCollection(Of cls_RepPeriodsCategory)
        Get
            Return v_periods_neg_cats
        End Get
        Set(ByVal value As ObservableCollection(Of cls_RepPeriodsCategory))
            v_periods_neg_cats = value
            NotifyPropertyChanged("ResultPeriodsNegCats")
        End Set
    End Property

    Private _ResultPeriodsHeader As ObservableCollection(Of cls_RepPeriodsHeaderItem)
    <NotMapped>
    Public Property ResultPeriodsHeader() As ObservableCollection(Of cls_RepPeriodsHeaderItem)
        Get
            Return _ResultPeriodsHeader
        End Get
        Set(ByVal value As ObservableCollection(Of cls_RepPeriodsHeaderItem))
            _ResultPeriodsHeader = value
        End Set
    End Property

    Private v_resultperiodsposamount As Decimal
    <NotMapped>
    Public Property ResultPeriodsPosAmount() As Decimal
        Get
            Return v_resultperiodsposamount
        End Get
        Set(ByVal value As Decimal)
            ' Raises the notification for ResultPeriodsDeltaAmount as well, because that property
            ' is computed from this value and has no setter of its own.
            If v_resultperiodsposamount <> value Then
                v_resultperiodsposamount = value
                NotifyPropertyChanged("ResultPeriodsPosAmount")
                NotifyPropertyChanged("ResultPeriodsDeltaAmount")
            End If
        End Set
    End Property

    Private v_resultperiodsnegamount As Decimal
    <NotMapped>
    Public Property ResultPeriodsNegAmount() As Decimal
        Get
            Return v_resultperiodsnegamount
        End Get
        Set(ByVal value As Decimal)
            If v_resultperiodsnegamount <> value Then
                v_resultperiodsnegamount = value
                NotifyPropertyChanged("ResultPeriodsNegAmount")
                NotifyPropertyChanged("ResultPeriodsDeltaAmount")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The delta is a plain sum, so the negative total counts with its stored sign. For example,
    ''' 1200 and -800 give 400, while 1200 and 800 would give 2000.
    ''' </summary>
    Public ReadOnly Property ResultPeriodsDeltaAmount() As Decimal
        Get
            Return ResultPeriodsPosAmount + ResultPeriodsNegAmount
        End Get
    End Property

    ''' <summary>
    ''' Chart_Series, Chart_Labels, Chart_Formatter and PieChart_Series use setters that raise no
    ''' notification. Bindings therefore see changes through the collections' own events, not
    ''' through replacement of the instances.
    ''' </summary>
    Private _Chart_Series As SeriesCollection
    <NotMapped>
    Public Property Chart_Series() As SeriesCollection
        Get
            Return Me._Chart_Series
        End Get
        Set(ByVal value As SeriesCollection)
            Me._Chart_Series = value
        End Set
    End Property

    Private _Chart_Labels As List(Of String)
    <NotMapped>
    Public Property Chart_Labels() As List(Of String)
        Get
            Return Me._Chart_Labels
        End Get
        Set(ByVal value As List(Of String))
            Me._Chart_Labels = value
        End Set
    End Property

    Private _Chart_Formatter As Func(Of Double, String)
    <NotMapped>
    Public Property Chart_Formatter() As Func(Of Double, String)
        Get
            Return Me._Chart_Formatter
        End Get
        Set(ByVal value As Func(Of Double, String))
            Me._Chart_Formatter = value
        End Set
    End Property

    Private _PieChart_Series As SeriesCollection
    <NotMapped>
    Public Property PieChart_Series() As SeriesCollection
        Get
            Return Me._PieChart_Series
        End Get
        Set(ByVal value As SeriesCollection)
            Me._PieChart_Series = value
        End Set
    End Property

    Private v_print_document As FlowDocument
    <NotMapped>
    Public Property PrintDocument() As FlowDocument
        Get
            Return v_print_document
        End Get
        Set(ByVal value As FlowDocument)
            v_print_document = value
            NotifyPropertyChanged("PrintDocument")
        End Set
    End Property

#End Region

#Region "errorhandling"
    ''' <summary>
    ''' Each per-column error lookup also raises ValidStatus, so anything bound to the overall
    ''' validity refreshes whenever WPF asks a column for its error.
    ''' </summary>
    Default Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            NotifyPropertyChanged("ValidStatus")
            Return GetPropertyValidationError(columnName)
        End Get
    End Property

    ''' <summary>
    ''' Annotation errors are checked first. After that, a category, receiver or person report
    ''' needs at least one selected entry, because its run reads the selected ids.
    ''' </summary>
    Public Overrides Function IsValid() As Boolean
        If Validate.Count > 0 Then Return False
        ' A Nothing type matches none of the cases and reaches Case Else, so such a report counts
        ' as valid once annotation checks pass. The Required attribute on type is what catches it
        ' in Validate.
        Select Case type
            Case "rep_cats"
                Return Not String.IsNullOrEmpty(selected_category_ids)
            Case "rep_receiver"
                Return Not String.IsNullOrEmpty(selected_receiver_ids)
            Case "rep_person"
                Return Not String.IsNullOrEmpty(selected_person_ids)
            Case Else
                Return True
        End Select
    End Function
#End Region

#Region "Commands"
    Private _cmdClose As GalaSoft.MvvmLight.CommandWpf.RelayCommand
    <NotMapped>
    Public Property cmdClose() As GalaSoft.MvvmLight.CommandWpf.RelayCommand
        Get
            Return Me._cmdClose
        End Get
        Set(ByVal value As GalaSoft.MvvmLight.CommandWpf.RelayCommand)
            Me._cmdClose = value
        End Set
    End Property

    Private _isclosed As Boolean
    <NotMapped>
    Public Property IsClosed() As Boolean
        Get
            Return Me._isclosed
        End Get
        Set(ByVal value As Boolean)
            If Me._isclosed <> value Then
                Me._isclosed = value
                NotifyPropertyChanged("IsClosed")
            End If
        End Set
    End Property

    Private _CanClose As Boolean = True
    <NotMapped>
    Public Property CanClose() As Boolean
        Get
            Return Me._CanClose
        End Get
        Set(ByVal value As Boolean)
            If Me._CanClose <> value Then
                Me._CanClose = value
                NotifyPropertyChanged("CanClose")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets IsClosed to True. The view can watch that property through the change notifications
    ''' raised here.
    ''' </summary>
    Public Sub Close()
        Me.IsClosed = True
        NotifyPropertyChanged("IsClosed")
    End Sub

#End Region

End Class

#End Region

#Region "saving target model"

''' <summary>
''' A saving target tied to one account through kto_id. Its target_value sign follows track_income,
''' and current_value is a calculated, unmapped figure compared against the target.
''' </summary>
Public Class savingtargets_v01
    Inherits model_base

    ''' <summary>
    ''' With the default target of 0, current_value_perc returns 0 until a target is set. The free
    ''' scope starts at creation time and ends one day later.
    ''' </summary>
    Public Sub New()

        'default Values
        v_creation_date = Date.Now
        v_scope_free_start = Date.Now
        v_scope_free_end = Date.Now.AddDays(1)
        v_track_income = True
        v_target_value = 0
        v_notify_progress = True
        v_current_value = 0
    End Sub

#Region "errorhandling"
    ''' <summary>
    ''' Works the same way as the report model's indexer: every lookup raises ValidStatus before
    ''' returning the annotation error for the column.
    ''' </summary>
    Default Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            NotifyPropertyChanged("ValidStatus")
            Return GetPropertyValidationError(columnName)
        End Get
    End Property
#End Region

#Region "properties model"

    Private v_id As Integer
    <Key>
    Public Property Id() As Integer
        Get
            Return v_id
        End Get
        Set(ByVal value As Integer)
            If v_id <> value Then
                v_id = value
                NotifyPropertyChanged("Id")
            End If
        End Set
    End Property

    Private v_kto_id As Integer
    ''' <summary>
    ''' The default 0 falls outside the range 1 to Integer.MaxValue, so a new target is invalid
    ''' until an account id is assigned.
    ''' </summary>
    <Required>
    <Range(1, Integer.MaxValue, ErrorMessage:="Konto muss ausgewählt sein")>
    Public Property kto_id() As Integer
        Get
            Return Me.v_kto_id
        End Get
        Set(ByVal value As Integer)
            ' This setter has no equality guard, so it notifies on every assignment, even of the
            ' same id.
            Me.v_kto_id = value
            NotifyPropertyChanged("kto_id")
        End Set
    End Property

    Private v_bezeichnung As String
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Bezeichnung darf nicht leer sein")>
    Public Property bezeichnung() As String
        Get
            Return v_bezeichnung
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and "" as equal, so changing between them raises
            ' no notification.
            If v_bezeichnung <> value Then
                v_bezeichnung = value
                NotifyPropertyChanged("bezeichnung")
            End If
        End Set
    End Property

    Private v_comment As String
    Public Property comment() As String
        Get
            Return v_comment
        End Get
        Set(ByVal value As String)
            ' Notifies short_comment as well, since that read-only value is derived from comment.
            If v_comment <> value Then
                v_comment = value
                NotifyPropertyChanged("comment")
                NotifyPropertyChanged("short_comment")
            End If
        End Set
    End Property

    Private v_creation_date As Date
    Public Property creation_datum() As Date
        Get
            Return v_creation_date
        End Get
        Set(ByVal value As Date)
            If v_creation_date <> value Then
                v_creation_date = value
                NotifyPropertyChanged("creation_datum")
            End If
        End Set
    End Property

    Private v_scope As Integer
    ''' <summary>
    ''' As with kto_id, the default 0 fails the range, so a scope must be chosen before validation
    ''' passes.
    ''' </summary>
    <Required>
    <Range(1, Integer.MaxValue, ErrorMessage:="Zeitraum muss angegeben sein")>
    Public Property scope() As Integer
        Get
            Return v_scope
        End Get
        Set(ByVal value As Integer)
            If v_scope <> value Then
                v_scope = value
                NotifyPropertyChanged("scope")
            End If
        End Set
    End Property

    Private v_scope_free_start As Date
    Public Property scope_free_start() As Date
        Get
            Return v_scope_free_start
        End Get
        Set(ByVal value As Date)
            If v_scope_free_start <> value Then
                v_scope_free_start = value
                NotifyPropertyChanged("scope_free_start")
            End If
        End Set
    End Property

    Private v_scope_free_end As Date
    Public Property scope_free_end() As Date
        Get
            Return v_scope_free_end
        End Get
        Set(ByVal value As Date)
            If v_scope_free_end <> value Then
                v_scope_free_end = value
                NotifyPropertyChanged("scope_free_end")
            End If
        End Set
    End Property

    Private v_track_income As Boolean
    Public Property track_income() As Boolean
        Get
            Return v_track_income
        End Get
        Set(ByVal value As Boolean)
            ' Only a real change re-signs the target. For example, a target of 500 with
            ' track_income set to False becomes -500, and turning it back to True restores 500.
            If v_track_income <> value Then
                v_track_income = value
                NotifyPropertyChanged("track_income")
                ' Setting target_value again re-signs the stored target by the new rule.
                target_value = v_target_value
            End If
        End Set
    End Property

    ' Ausgabenziele (track_income False) werden negativ gespeichert, darum reicht der Bereich unter 0.
    Private v_target_value As Decimal
    <Required>
    <Range(-7.922816251426434E+28, 7.922816251426434E+28, ErrorMessage:="Zielbetrag muss angegeben sein")>
    Public Property target_value() As Decimal
        Get
            Return v_target_value
        End Get
        Set(ByVal value As Decimal)
            'first, set original value (if allowed)
            v_target_value = value

            'check sign to be plausible to track_income Setting
            If Me.track_income = True Then
                ' An income target is forced non-negative: setting -200 while track_income is True
                ' stores 200.
                If value < 0 Then
                    'track_income=true but value negative- correct this
                    v_target_value = value * -1
                End If
            Else
                ' A spending target is forced non-positive: setting 300 while track_income is
                ' False stores -300. Zero passes both branches unchanged.
                If value > 0 Then
                    'track_income=false but value positive- correct this
                    v_target_value = value * -1
                End If
            End If

            'then, set all properties
            NotifyPropertyChanged("target_value")
            NotifyPropertyChanged("current_value_perc")
        End Set
    End Property

    Private v_notify_progress As Boolean
    Public Property notify_progress() As Boolean
        Get
            Return v_notify_progress
        End Get
        Set(ByVal value As Boolean)
            If v_notify_progress <> value Then
                v_notify_progress = value
                NotifyPropertyChanged("notify_progress")
            End If
        End Set
    End Property

    Private v_nv_target_2_konto As konto_v01
    ''' <summary>
    ''' Ties this navigation property to kto_id, so the loaded account matches the id that the range
    ''' rule requires. The setter compares by reference.
    ''' </summary>
    <ForeignKey("kto_id")>
    Public Property nv_target_2_konto() As konto_v01
        Get
            Return v_nv_target_2_konto
        End Get
        Set(ByVal value As konto_v01)
            If v_nv_target_2_konto IsNot value Then
                v_nv_target_2_konto = value
                NotifyPropertyChanged("nv_target_2_konto")
            End If
        End Set
    End Property

#End Region

#Region "special property values"

    ''' <summary>
    ''' Line breaks become spaces before the length check. A text of up to 39 characters is returned
    ''' whole, and a longer one is cut to 39 characters plus "...", so 45 characters become 42. A
    ''' Nothing comment equals "" in VB and returns "".
    ''' </summary>
    Public ReadOnly Property short_comment() As String
        Get
            If comment = "" Then Return ""
            Dim [short] = comment.Replace(Environment.NewLine, " ")
            If [short].Length < 40 Then Return [short]
            Return [short].Substring(0, 39) & "..."
        End Get
    End Property

    Private v_current_value As Decimal
    ''' <summary>
    ''' Not mapped, so it is filled at run time and starts at 0 from the constructor. Changing it
    ''' also notifies current_value_perc.
    ''' </summary>
    <NotMapped>
    Public Property current_value() As Decimal
        Get
            Return v_current_value
        End Get
        Set(ByVal value As Decimal)
            If v_current_value <> value Then
                v_current_value = value
                NotifyPropertyChanged("current_value")
                NotifyPropertyChanged("current_value_perc")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns a ratio, not a percentage. A current value of 250 against a target of 1000 gives
    ''' 0.25, and -300 against -1200 also gives 0.25, because the signs cancel.
    ''' </summary>
    Public ReadOnly Property current_value_perc() As Decimal
        Get
            ' A zero target returns 0 here instead of dividing by zero. A zero current value takes
            ' the same shortcut.
            If Me.current_value = 0 OrElse Me.target_value = 0 Then
                Return 0
            End If
            Return Me.current_value / Me.target_value
        End Get
    End Property

    Private v_realstartdate As Date
    <NotMapped>
    Public Property RealStartDate() As Date
        Get
            Return v_realstartdate
        End Get
        Set(ByVal value As Date)
            If v_realstartdate <> value Then
                v_realstartdate = value
                NotifyPropertyChanged("RealStartDate")
            End If
        End Set
    End Property

    Private v_realenddate As Date
    <NotMapped>
    Public Property RealEndDate() As Date
        Get
            Return v_realenddate
        End Get
        Set(ByVal value As Date)
            If v_realenddate <> value Then
                v_realenddate = value
                NotifyPropertyChanged("RealEndDate")
            End If
        End Set
    End Property

#End Region

End Class

#End Region

#Region "document model"

''' <summary>
''' Describes a stored document with a name and a path. It can optionally point to a transaction
''' through transaction_id, which also drives the nv_trans_2_doc_back navigation.
''' </summary>
Public Class documents_v01
    Inherits model_base

#Region "errorhandling"
    ''' <summary>
    ''' Same validation indexer as the other models: it raises ValidStatus and then returns the
    ''' annotation error for the requested column.
    ''' </summary>
    Default Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            NotifyPropertyChanged("ValidStatus")
            Return GetPropertyValidationError(columnName)
        End Get
    End Property
#End Region


#Region "properties model"

    ''' <summary>
    ''' Property doc_id: propery configured as DB Identifier
    ''' </summary>
    ''' <remarks>Key</remarks>
    Private v_doc_id As Integer
    <Key>
    Public Property doc_id() As Integer
        Get
            Return v_doc_id
        End Get
        Set(ByVal value As Integer)
            If v_doc_id <> value Then
                v_doc_id = value
                NotifyPropertyChanged("doc_id")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Property bezeichnung
    ''' </summary>
    Private v_bezeichnung As String
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Bezeichnung darf nicht leer sein")>
    Public Property bezeichnung() As String
        Get
            Return v_bezeichnung
        End Get
        Set(ByVal value As String)
            If v_bezeichnung <> value Then
                v_bezeichnung = value
                NotifyPropertyChanged("bezeichnung")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Property path
    ''' </summary>
    Private v_path As String
    ''' <summary>
    ''' The path is required and must not be empty. It fails with the same message text as
    ''' bezeichnung.
    ''' </summary>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Bezeichnung darf nicht leer sein")>
    Public Property path() As String
        Get
            Return v_path
        End Get
        Set(ByVal value As String)
            If v_path <> value Then
                v_path = value
                NotifyPropertyChanged("path")
            End If
        End Set
    End Property

    Private v_transaction_id As Nullable(Of Integer)
    ''' <summary>
    ''' Nothing means the document is attached to no transaction. The setter notifies on every
    ''' assignment, even when the value is unchanged.
    ''' </summary>
    Public Property transaction_id() As Nullable(Of Integer)
        Get
            Return v_transaction_id
        End Get
        Set(ByVal value As Nullable(Of Integer))
            v_transaction_id = value
            NotifyPropertyChanged("transaction_id")
        End Set
    End Property

    Private v_transaction_rep_id As Nullable(Of Integer)
    ''' <summary>
    ''' A second nullable id with no navigation property or foreign-key attribute in this class. The
    ''' setter notifies on every assignment.
    ''' </summary>
    Public Property transaction_rep_id() As Nullable(Of Integer)
        Get
            Return v_transaction_rep_id
        End Get
        Set(ByVal value As Nullable(Of Integer))
            v_transaction_rep_id = value
            NotifyPropertyChanged("transaction_rep_id")
        End Set
    End Property


    Private v_nv_trans_2_doc_back As transactions_v01
    ''' <summary>
    ''' Binds this navigation property to the nullable transaction_id, so a document without a
    ''' transaction has no linked transactions_v01. The setter compares by reference before
    ''' notifying.
    ''' </summary>
    <ForeignKey("transaction_id")>
    Public Property nv_trans_2_doc_back() As transactions_v01
        Get
            Return v_nv_trans_2_doc_back
        End Get
        Set(ByVal value As transactions_v01)
            If Not v_nv_trans_2_doc_back Is value Then
                v_nv_trans_2_doc_back = value
                NotifyPropertyChanged("nv_trans_2_doc_back")
            End If
        End Set
    End Property

#End Region

End Class
#End Region
