Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Windows
Imports System.Windows.Documents
Imports LiveCharts

''' <summary>
''' Saved report definition. The date, count and id filter setters clear earlier results, and the
''' NotMapped members hold computed output that is not stored.
''' </summary>
Public Class report_base_v01
    Inherits model_base

    '#######################BASE##############################################################
    Sub New()
        ' Backing fields are assigned directly because the date_start and date_end setters call
        ' clear_report, and that needs the result collections and PrintDocument, which are created
        ' further down. The first of next month minus one day gives the last day of the current
        ' month, so months of 28 to 31 days need no table.
        v_date_start = New Date(Date.Now.Year, Date.Now.Month, 1)
        ' Both bounds carry a time of midnight, so date_end names the last day itself rather than
        ' its final moment.
        v_date_end = New Date(Date.Now.Year, Date.Now.Month, 1).AddMonths(1).AddDays(-1)
        ' A new report starts with positive off and print_diagram on. Neither value clears results
        ' when it changes later.
        v_positive = False
        v_print_diagram = True
        ' The result fields are created here, before any setter can run clear_report. They must
        ' exist because clear_report calls Clear on them without a Nothing check.
        v_result_capital = New ObservableCollection(Of Tuple(Of String, String, Decimal))
        ' The literal ends up as Decimal zero, the same value clear_report writes back through
        ' ResultCapitalEndsum.
        v_result_capital_endsum = 0.0

        ' ResultFolderTrans holds pairs of a text and a decimal, one fewer item per row than
        ' ResultCapital.
        v_result_foldertrans = New ObservableCollection(Of Tuple(Of String, Decimal))

        ' The positive and negative period categories are kept in separate collections.
        ' ResultPeriodsPosAmount and ResultPeriodsNegAmount carry their totals.
        v_periods_pos_cats = New ObservableCollection(Of cls_RepPeriodsCategory)
        v_periods_neg_cats = New ObservableCollection(Of cls_RepPeriodsCategory)
        'eindeutige periodennamen aller ergebnislisten
        ResultPeriodsHeader = New ObservableCollection(Of cls_RepPeriodsHeaderItem)
        ' Both period amounts start at zero, so ResultPeriodsDeltaAmount is 0 + 0 = 0 until
        ' results are filled in.
        v_resultperiodsposamount = 0.0
        v_resultperiodsnegamount = 0.0

        ' clear_report checks Chart_Series and PieChart_Series for Nothing but not Chart_Labels,
        ' so the list created on the next line is the one that must never be replaced by Nothing.
        Chart_Series = New LiveCharts.SeriesCollection
        Chart_Labels = New List(Of String)
        ' "N" formats with the current culture's group separator and number of decimal digits.
        Chart_Formatter = Function(value As Double) value.ToString("N")
        ' The print document set up next has one column, because ColumnWidth equals PageWidth and
        ' ColumnGap is 0. In WPF units of 1/96 inch, 768 x 1104 is 8 x 11.5 inches.
        PieChart_Series = New LiveCharts.SeriesCollection

        'eigenschaft des ausdrucks
        v_print_document = New FlowDocument With {
        .PageWidth = 768,
        .ColumnGap = 0,
        .IsColumnWidthFlexible = True,
        .PageHeight = 1104,
        .ColumnWidth = 768}
    End Sub

    '#######################PROPERTIES##############################################################
    <Key()>
    Public Property Id As Int32
        Get
            Return v_id
        End Get
        Set(ByVal value As Int32)
            ' The equality guard makes a repeated assignment of the same value raise no
            ' PropertyChanged. Every guarded setter in this class uses the same pattern.
            If v_id = value Then Exit Property
            v_id = value
            NotifyPropertyChanged("Id")
        End Set
    End Property
    ''' <summary>
    ''' This field backs Id, which the Key attribute marks as the entity key for the persistence
    ''' layer.
    ''' </summary>
    Private v_id As Int32
    ''' <summary>
    ''' ErrorItem treats this name as required and reports an error while it is Nothing or empty.
    ''' </summary>
    Public Property rep_bezeichnung As String
        Get
            Return v_rep_bezeichnung
        End Get
        Set(ByVal value As String)
            ' The VB string "=" treats Nothing and "" as equal, so switching between them is
            ' ignored. The same holds for every string setter in this class.
            If v_rep_bezeichnung = value Then Exit Property
            v_rep_bezeichnung = value
            NotifyPropertyChanged("rep_bezeichnung")
        End Set
    End Property
    Private v_rep_bezeichnung As String
    ''' <summary>
    ''' Nothing here keeps date_start on or before date_end. Each bound is set on its own, and each
    ''' change clears the results.
    ''' </summary>
    Public Property date_start As Date

        Get
            Return v_date_start
        End Get
        Set(ByVal value As Date)
            ' Date equality compares the full value including time of day. A change of only the
            ' time therefore still passes the guard and clears the report.
            If v_date_start = value Then Exit Property
            v_date_start = value
            NotifyPropertyChanged("date_start")
            ' Any change to the range discards the computed output, so results never outlive a
            ' changed date. The count and the selected id filters behave the same way.
            clear_report()
        End Set
    End Property
    Private v_date_start As Date
    Public Property date_end As Date
        Get
            Return v_date_end
        End Get
        Set(ByVal value As Date)
            If v_date_end = value Then Exit Property
            v_date_end = value
            NotifyPropertyChanged("date_end")
            ' The same clearing rule as date_start applies here: any real change to the end of the
            ' range discards the computed output.
            clear_report()
        End Set
    End Property
    Private v_date_end As Date
    ''' <summary>
    ''' type selects which option panels show. Changing it keeps existing results, because this
    ''' setter never calls clear_report.
    ''' </summary>
    Public Property type As String
        Get
            Return v_type
        End Get
        Set(ByVal value As String)
            If v_type = value Then Exit Property
            v_type = value
            NotifyPropertyChanged("type")
            ' The ten has_ properties are computed from type and have no setters of their own.
            ' Their only change notifications come from this setter, so each must be raised here.
            NotifyPropertyChanged("has_amount")
            NotifyPropertyChanged("has_positive")
            NotifyPropertyChanged("has_konto_selection")
            NotifyPropertyChanged("has_folder_selection")
            NotifyPropertyChanged("has_category_selection")
            NotifyPropertyChanged("has_period_selections")
            NotifyPropertyChanged("has_period_selections_invert")
            NotifyPropertyChanged("has_receiver_selection")
            NotifyPropertyChanged("has_person_selection")
            ' A new has_ property that reads type would also need a NotifyPropertyChanged line in
            ' this list, or bound views would keep its old value.
            NotifyPropertyChanged("has_capital_selection")
        End Set
    End Property
    Private v_type As String
    ''' <summary>
    ''' positive is shown to the user only when has_positive is Visible, that is for types
    ''' containing "top", "person" or "receiver".
    ''' </summary>
    Public Property positive As Boolean
        Get
            Return v_positive
        End Get
        Set(ByVal value As Boolean)
            If v_positive = value Then Exit Property
            v_positive = value
            NotifyPropertyChanged("positive")
        End Set
    End Property
    Private v_positive As Boolean
    ''' <summary>
    ''' count is an Integer with no range check here, and any change to it clears the results.
    ''' </summary>
    Public Property count As Integer
        Get
            Return v_count
        End Get
        Set(ByVal value As Integer)
            If v_count = value Then Exit Property
            v_count = value
            NotifyPropertyChanged("count")
            clear_report()
        End Set
    End Property
    Private v_count As Integer
    '----suchkriterien------------------
    Public Property selected_folder_ids As String
        Get
            Return v_selected_folder_ids
        End Get
        Set(ByVal value As String)
            ' Each id filter is held as one string. Replacing it with an equal string, or
            ' switching between Nothing and "", leaves the results in place.
            If v_selected_folder_ids = value Then Exit Property
            v_selected_folder_ids = value
            NotifyPropertyChanged("selected_folder_ids")
            clear_report()
        End Set
    End Property
    Private v_selected_folder_ids As String

    Public Property selected_konto_ids As String
        Get
            Return v_selected_konto_ids
        End Get
        Set(ByVal value As String)
            If v_selected_konto_ids = value Then Exit Property
            v_selected_konto_ids = value
            NotifyPropertyChanged("selected_konto_ids")
            clear_report()
        End Set
    End Property
    Private v_selected_konto_ids As String

    Public Property selected_category_ids As String
        Get
            Return v_selected_category_ids
        End Get
        Set(ByVal value As String)
            If v_selected_category_ids = value Then Exit Property
            v_selected_category_ids = value
            NotifyPropertyChanged("selected_category_ids")
            clear_report()
        End Set
    End Property
    Private v_selected_category_ids As String

    ''' <summary>
    ''' This filter clears results like the others. Only selected_period_period among the period
    ''' settings keeps them.
    ''' </summary>
    Public Property selected_period_negative_category_ids As String
        Get
            Return v_selected_period_negative_category_ids
        End Get
        Set(ByVal value As String)
            If v_selected_period_negative_category_ids = value Then Exit Property
            v_selected_period_negative_category_ids = value
            NotifyPropertyChanged("selected_period_negative_category_ids")
            clear_report()
        End Set
    End Property
    Private v_selected_period_negative_category_ids As String
    ''' <summary>
    ''' selected_period_period is an Integer. Its meaning is decided by whatever computes the period
    ''' results, not in this class.
    ''' </summary>
    Public Property selected_period_period As Integer
        Get
            Return v_selected_period_period
        End Get
        Set(ByVal value As Integer)
            ' Unlike the other filter setters, this one leaves computed results in place. type,
            ' positive and print_diagram do the same.
            If v_selected_period_period = value Then Exit Property
            v_selected_period_period = value
            NotifyPropertyChanged("selected_period_period")
        End Set
    End Property
    Private v_selected_period_period As Integer

    Public Property selected_receiver_ids As String
        Get
            Return v_selected_receiver_ids
        End Get
        Set(ByVal value As String)
            If v_selected_receiver_ids = value Then Exit Property
            v_selected_receiver_ids = value
            NotifyPropertyChanged("selected_receiver_ids")
            clear_report()
        End Set
    End Property
    Private v_selected_receiver_ids As String
    Public Property selected_person_ids As String
        Get
            Return v_selected_person_ids
        End Get
        Set(ByVal value As String)
            If v_selected_person_ids = value Then Exit Property
            v_selected_person_ids = value
            NotifyPropertyChanged("selected_person_ids")
            clear_report()
        End Set
    End Property
    Private v_selected_person_ids As String
    '---weitere einstellungen---------------
    Public Property print_diagram As Boolean
        Get
            Return v_print_diagram
        End Get
        Set(ByVal value As Boolean)
            If v_print_diagram = value Then Exit Property
            v_print_diagram = value
            NotifyPropertyChanged("print_diagram")
        End Set
    End Property
    ''' <summary>
    ''' print_diagram only holds a flag. Nothing in this class reads it when PrintDocument is built.
    ''' </summary>
    Private v_print_diagram As Boolean

    '-----------abschaltung der einstellunge---------
    Public ReadOnly Property has_amount As Visibility
        Get
            ' A missing or empty type hides every option. Only has_period_selections_invert shows
            ' instead.
            If type Is Nothing Or String.IsNullOrEmpty(type) Then Return Visibility.Collapsed
            ' Matches any type containing "top" as a substring, plus exactly "rep_periods".
            If type.Contains("top") OrElse type = "rep_periods" Then
                ' "rep_periods" shows both this option and has_period_selections. A type
                ' containing "top" shows this option and has_positive together.
                Return Visibility.Visible
            End If
            Return Visibility.Collapsed
        End Get
    End Property

    ''' <summary>
    ''' Tracing the condition: "rep_person" and "rep_receiver" give Visible, while "rep_periods" and
    ''' "rep_capital" give Collapsed.
    ''' </summary>
    Public ReadOnly Property has_positive As Visibility
        Get
            If type Is Nothing Or String.IsNullOrEmpty(type) Then Return Visibility.Collapsed
            ' Read as: type contains "top", "person" or "receiver".
            If Not (type.Contains("top") = False AndAlso type.Contains("person") = False) OrElse type.Contains("receiver") Then
                Return Visibility.Visible
            End If
            Return Visibility.Collapsed
        End Get
    End Property
    Public ReadOnly Property has_konto_selection As Visibility
        Get
            If type Is Nothing Or String.IsNullOrEmpty(type) Then Return Visibility.Collapsed
            ' Select Case matches whole strings, so a type that merely contains one of these names
            ' does not match. This differs from the Contains tests above.
            Select Case type
                ' "rep_capital" appears here and in has_capital_selection, so that type shows both
                ' the konto and the capital options.
                Case "rep_capital", "rep_eeinaus", "rep_ein", "rep_aus"
                    Return Visibility.Visible
            End Select
            Return Visibility.Collapsed
        End Get
    End Property

    Public ReadOnly Property has_folder_selection As Visibility
        Get
            If type Is Nothing Or String.IsNullOrEmpty(type) Then Return Visibility.Collapsed
            Select Case type
                ' Each remaining selection property is visible for exactly one type value and
                ' collapsed for every other one, including an empty type.
                Case "rep_foldertrans"
                    Return Visibility.Visible
            End Select
            Return Visibility.Collapsed
        End Get
    End Property

    Public ReadOnly Property has_category_selection As Visibility
        Get
            If type Is Nothing Or String.IsNullOrEmpty(type) Then Return Visibility.Collapsed
            Select Case type
                Case "rep_cats"
                    Return Visibility.Visible
            End Select
            Return Visibility.Collapsed
        End Get
    End Property
    Public ReadOnly Property has_period_selections As Visibility
        Get
            If type Is Nothing Or String.IsNullOrEmpty(type) Then Return Visibility.Collapsed
            Select Case type
                Case "rep_periods"
                    Return Visibility.Visible
            End Select
            Return Visibility.Collapsed
        End Get
    End Property
    Public ReadOnly Property has_period_selections_invert As Visibility
        Get
            ' Inverse of has_period_selections, including for a missing type, so exactly one of
            ' the two is visible.
            If type Is Nothing Or String.IsNullOrEmpty(type) Then Return Visibility.Visible
            ' For any type other than "rep_periods", including unknown ones, this returns Visible
            ' while has_period_selections returns Collapsed.
            Select Case type
                Case "rep_periods"
                    Return Visibility.Collapsed
            End Select
            Return Visibility.Visible
        End Get
    End Property
    Public ReadOnly Property has_receiver_selection As Visibility
        Get
            If type Is Nothing Or String.IsNullOrEmpty(type) Then Return Visibility.Collapsed
            Select Case type
                Case "rep_receiver"
                    Return Visibility.Visible
            End Select
            Return Visibility.Collapsed
        End Get
    End Property
    Public ReadOnly Property has_person_selection As Visibility
        Get
            If type Is Nothing Or String.IsNullOrEmpty(type) Then Return Visibility.Collapsed
            Select Case type
                Case "rep_person"
                    Return Visibility.Visible
            End Select
            Return Visibility.Collapsed
        End Get
    End Property
    Public ReadOnly Property has_capital_selection As Visibility
        Get
            If type Is Nothing Or String.IsNullOrEmpty(type) Then Return Visibility.Collapsed
            Select Case type
                Case "rep_capital"
                    Return Visibility.Visible
            End Select
            Return Visibility.Collapsed
        End Get
    End Property

    '#######################FUNKTIONEN##############################################################
    Public Function clear_report() As Boolean
        ' Empties all computed output in place rather than replacing the collections, so existing
        ' bindings keep their references. Every result collection, PrintDocument and Chart_Labels
        ' must be non-Nothing at this point, even though their setters accept Nothing. Always
        ' returns True.
        ResultCapital.Clear()
        ' The order of these calls does not matter for the result. Each collection is emptied
        ' independently and each amount is reset through its setter.
        ResultFolderTrans.Clear()
        ' Going through the setter means a change notification is raised only if the end sum was
        ' not already zero.
        ResultCapitalEndsum = Decimal.Zero
        ' Removing all blocks empties the print content. The page size and column settings from
        ' the constructor stay on the same document.
        PrintDocument.Blocks.Clear()
        ResultPeriodsPosCats.Clear()
        ResultPeriodsNegCats.Clear()
        ResultPeriodsHeader.Clear()
        ' Each amount setter also raises ResultPeriodsDeltaAmount, so a delta of 180 drops to 0 in
        ' two notifications.
        ResultPeriodsPosAmount = Decimal.Zero
        ResultPeriodsNegAmount = Decimal.Zero
        Try
            ' Exceptions from clearing a chart series are swallowed so that the remaining steps
            ' still run.
            If Chart_Series IsNot Nothing Then Chart_Series.Clear()
        Catch ex As Exception

        End Try
        Try
            ' Pie chart clearing is wrapped separately, so an exception from Chart_Series does not
            ' stop this one.
            If PieChart_Series IsNot Nothing Then PieChart_Series.Clear()
        Catch ex As Exception

        End Try
        ' Chart_Labels is a plain List(Of String) and raises no collection-change events. Views
        ' bound to it learn of the clearing only when they reread the property.
        Chart_Labels.Clear()
        ' Callers cannot tell from the return value whether anything was cleared, because it is
        ' the same in every case.
        Return True
    End Function

    'Keine Datenbankfelder über listen oder sonstige 
    <NotMapped>
    Public Property ResultCapital As ObservableCollection(Of Tuple(Of String, String, Decimal))
        Get
            Return v_result_capital
        End Get
        Set(ByVal value As ObservableCollection(Of Tuple(Of String, String, Decimal)))
            ' Collection setters have no equality guard, so assigning the same instance again
            ' still raises PropertyChanged.
            v_result_capital = value
            NotifyPropertyChanged("ResultCapital")
        End Set
    End Property
    ''' <summary>
    ''' A class-level Dim is private, the same as the Private fields above.
    ''' </summary>
    Dim v_result_capital As ObservableCollection(Of Tuple(Of String, String, Decimal))
    <NotMapped>
    Public Property ResultCapitalEndsum As Decimal
        Get
            Return v_result_capital_endsum
        End Get
        Set(ByVal value As Decimal)
            If v_result_capital_endsum = value Then Exit Property
            v_result_capital_endsum = value
            NotifyPropertyChanged("ResultCapitalEndsum")
        End Set
    End Property
    Dim v_result_capital_endsum As Decimal
    <NotMapped>
    Public Property ResultFolderTrans As ObservableCollection(Of Tuple(Of String, Decimal))
        Get
            Return v_result_foldertrans
        End Get
        Set(ByVal value As ObservableCollection(Of Tuple(Of String, Decimal)))
            v_result_foldertrans = value
            NotifyPropertyChanged("ResultFolderTrans")
        End Set
    End Property
    Dim v_result_foldertrans As ObservableCollection(Of Tuple(Of String, Decimal))

    ''' <summary>
    ''' The NotMapped attribute keeps each of these result properties out of the stored columns, so
    ''' a loaded report starts with the empty collections from the constructor.
    ''' </summary>
    <NotMapped>
    Public Property ResultPeriodsPosCats As ObservableCollection(Of cls_RepPeriodsCategory)
        Get
            Return v_periods_pos_cats
        End Get
        Set(ByVal value As ObservableCollection(Of cls_RepPeriodsCategory))
            v_periods_pos_cats = value
            NotifyPropertyChanged("ResultPeriodsPosCats")
        End Set
    End Property
    Dim v_periods_pos_cats As ObservableCollection(Of cls_RepPeriodsCategory)

    <NotMapped>
    Public Property ResultPeriodsNegCats As ObservableCollection(Of cls_RepPeriodsCategory)
        Get
            Return v_periods_neg_cats
        End Get
        Set(ByVal value As ObservableCollection(Of cls_RepPeriodsCategory))
            v_periods_neg_cats = value
            NotifyPropertyChanged("ResultPeriodsNegCats")
        End Set
    End Property
    Dim v_periods_neg_cats As ObservableCollection(Of cls_RepPeriodsCategory)

    '###################################################################
    '###################################################################
    '#######hierüber laufen sie gleichlang
    '###################################################################
    '###################################################################

    <NotMapped>
    Public Property ResultPeriodsHeader As ObservableCollection(Of cls_RepPeriodsHeaderItem)
    ''' <summary>
    ''' ResultPeriodsHeader is an auto-property and raises no PropertyChanged. Views see header
    ''' changes only through the collection's own events.
    ''' </summary>
    <NotMapped>
    Public Property ResultPeriodsPosAmount As Decimal
        Get
            Return v_resultperiodsposamount
        End Get
        Set(ByVal value As Decimal)
            ' Setting the positive amount from 500 to 600 while the negative amount is -320 raises
            ' both notifications, and the delta reads 280.
            If v_resultperiodsposamount = value Then Exit Property
            v_resultperiodsposamount = value
            NotifyPropertyChanged("ResultPeriodsPosAmount")
            ' The delta is derived from both amounts, so each setter also announces it.
            NotifyPropertyChanged("ResultPeriodsDeltaAmount")
        End Set
    End Property
    Dim v_resultperiodsposamount As Decimal
    <NotMapped>
    Public Property ResultPeriodsNegAmount As Decimal
        Get
            Return v_resultperiodsnegamount
        End Get
        Set(ByVal value As Decimal)
            ' The guard skips both notifications when the value is unchanged, so the delta is
            ' announced only on a real change.
            If v_resultperiodsnegamount = value Then Exit Property
            v_resultperiodsnegamount = value
            NotifyPropertyChanged("ResultPeriodsNegAmount")
            NotifyPropertyChanged("ResultPeriodsDeltaAmount")
        End Set
    End Property
    Dim v_resultperiodsnegamount As Decimal

    ''' <summary>
    ''' The delta has no backing field. It is recomputed on every read, so it cannot fall out of
    ''' step with the two amounts.
    ''' </summary>
    Public ReadOnly Property ResultPeriodsDeltaAmount As Decimal
        Get
            ' A sum, not a difference, so ResultPeriodsNegAmount has to carry its minus sign. For
            ' example, 500 + (-320) = 180.
            Return ResultPeriodsPosAmount + ResultPeriodsNegAmount
        End Get
    End Property

    '###################################################################
    '###################################################################
    '###################################################################
    '###################################################################
    '###################################################################

    <NotMapped>
    Public Property Chart_Series As LiveCharts.SeriesCollection
    <NotMapped>
    Public Property Chart_Labels As List(Of String)
    ''' <summary>
    ''' Chart_Formatter turns axis values into text. With "N" and a culture using comma grouping and
    ''' two decimals, 1234.5 becomes "1,234.50".
    ''' </summary>
    <NotMapped>
    Public Property Chart_Formatter As Func(Of Double, String)

    <NotMapped>
    Public Property PieChart_Series As LiveCharts.SeriesCollection

    <NotMapped>
    Public Property PrintDocument As FlowDocument
        Get
            Return v_print_document
        End Get
        Set(ByVal value As FlowDocument)
            v_print_document = value
            NotifyPropertyChanged("PrintDocument")
        End Set
    End Property
    Dim v_print_document As FlowDocument

    '-------------------------------------------------------------------------------------------------------------------
    '#######fehlerprüfung--------------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------------------------------------
    Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            ' An empty string means the asked column has no error. A message text means it does.
            Dim v_Result = String.Empty
            Select Case columnName
                Case "rep_bezeichnung"
                    ' IsNullOrEmpty does not trim, so a name of only spaces passes this check.
                    If rep_bezeichnung Is Nothing OrElse String.IsNullOrEmpty(rep_bezeichnung) Then v_Result = "Bezeichnung darf nicht leer sein"
                Case "type"
                    If type Is Nothing OrElse String.IsNullOrEmpty(type) Then v_Result = "Report Typ muss ausgewählt sein"
                Case Else
                    ' Other columns return at once and leave v_haserrors as the previous check set
                    ' it.
                    Return v_Result
            End Select

            ' The flag is computed from both fields regardless of which column was asked. With a
            ' name set but type Nothing, asking for "rep_bezeichnung" returns "" yet sets
            ' v_haserrors to True.
            If Not String.IsNullOrEmpty(rep_bezeichnung) AndAlso Not String.IsNullOrEmpty(type) Then
                v_haserrors = False
            Else
                v_haserrors = True
            End If
            ' v_haserrors reflects both validated columns, whichever of them was checked last.
            NotifyPropertyChanged("hasErrors")
            ' Only the message for the asked column is returned. Errors in the other column show
            ' only through hasErrors.
            Return v_Result
        End Get
    End Property

    '#######################commands##############################################################
    <NotMapped>
    Public Property cmdClose As GalaSoft.MvvmLight.CommandWpf.RelayCommand = New GalaSoft.MvvmLight.CommandWpf.RelayCommand(AddressOf Close, Function() CanClose)
    ''' <summary>
    ''' IsClosed is the only effect of cmdClose, which runs Close and can execute while CanClose is
    ''' True.
    ''' </summary>
    <NotMapped>
    Public Property IsClosed As Boolean
        Get
            Return _isclosed
        End Get
        Set(ByVal value As Boolean)
            If _isclosed = value Then Exit Property
            _isclosed = value
            NotifyPropertyChanged("isClosed")
        End Set
    End Property
    Dim _isclosed As Boolean
    ''' <summary>
    ''' _CanClose starts True, so cmdClose can run on a new report until something sets CanClose to
    ''' False.
    ''' </summary>
    Dim _CanClose As Boolean = True
    <NotMapped>
    Public Property CanClose As Boolean
        Get
            Return _CanClose
        End Get
        Set(ByVal value As Boolean)
            If _CanClose = value Then Exit Property
            _CanClose = value
            NotifyPropertyChanged("CanClose")
        End Set
    End Property
    ''' <summary>
    ''' Only ever sets IsClosed to True; nothing here reopens the report. CanClose is the CanExecute
    ''' condition of cmdClose.
    ''' </summary>
    Public Sub Close()
        ' On a second call the setter's guard raises nothing, but the line below still raises
        ' "IsClosed" every time Close runs.
        IsClosed = True
        ' The setter raises "isClosed" in lower case. This call raises the name spelled exactly as
        ' the property.
        NotifyPropertyChanged("IsClosed")
    End Sub


End Class
