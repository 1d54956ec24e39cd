' Budget entity that pairs change-notifying stored fields with derived values for display: input
' checks, a period count for the chosen scope, should/is totals over its category links, chart
' data and a report document. Setters raise PropertyChanged for their own name and also for
' derived members that read them, such as scope_based_value_amount and symbol_ever. The totals and
' chart properties refresh only when notify_changes is called. The constructor builds two views
' over the same link collection, one grouped and one sorted, and the CollectionChanged handler
' re-sorts after each change. Close marks the object closed and drops the report, and
' budget_report_clone returns fresh copies of that report.
Imports HHHB3.mod_help
Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Windows
Imports System.Windows.Media
Imports System.IO
Imports System.Windows.Controls
Imports LiveCharts
Imports LiveCharts.Wpf
Imports System.Windows.Data
Imports System.Xml
Imports System.Windows.Markup
Imports System.Windows.Documents

Partial Public Class budget_v01
    Inherits model_base

#Region "Properties"
    ''' <summary>
    ''' Per-column validation that returns a message for the column asked about, or an empty string.
    ''' Only three columns are checked, and every other name falls to Case Else and counts as valid.
    ''' v_haserrors is overwritten on each call, so it reflects only the column queried last.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            Dim result As String = String.Empty
            Select Case columnName
                Case "bezeichnung"

                    If String.IsNullOrEmpty(bezeichnung) Then
                        result = "Bezeichnung darf nicht leer sein"
                    End If

                Case "start_date"

                    ' A Date compared with Nothing is compared with Date.MinValue, so an unset
                    ' date counts as empty.
                    If start_date = Nothing Then
                        result = "Startdatum darf nicht leer sein"
                    End If
                Case "end_date"

                    If end_date = Nothing Then
                        result = "Enddatum darf nicht leer sein"
                    End If
                Case Else
            End Select
            ' hasErrors is raised on every query, even when the flag does not change.
            If String.IsNullOrEmpty(result) Then
                v_haserrors = False
            Else
                v_haserrors = True
            End If
            NotifyPropertyChanged("hasErrors")
            Return result
        End Get
    End Property

    <Key()>
    Public Property bud_id As Integer
        Get
            Return v_bud_id
        End Get
        Set(ByVal value As Integer)
            If v_bud_id = value Then Exit Property
            v_bud_id = value
            NotifyPropertyChanged("bud_id")
        End Set
    End Property
    Public Property bezeichnung As String
        Get
            Return v_bezeichnung
        End Get
        Set(value As String)
            ' VB string equality treats Nothing and "" as equal, so switching between them raises
            ' no notification.
            If v_bezeichnung = value Then Exit Property
            v_bezeichnung = value
            NotifyPropertyChanged("bezeichnung")
        End Set
    End Property
    Public Property color As String
        Get
            Return v_color
        End Get
        Set(value As String)
            If v_color = value Then Exit Property
            v_color = value
            NotifyPropertyChanged("color")
        End Set
    End Property
    <MaxLength()>
    Public Property symbol As Byte()
        Get
            Return v_symbol
        End Get
        Set(value As Byte())
            ' This compares references, so assigning a new array with identical bytes still
            ' notifies. symbol_ever is raised too because it falls back to a default image only
            ' while symbol is Nothing.
            If v_symbol Is value Then Exit Property
            v_symbol = value
            NotifyPropertyChanged("symbol")
            NotifyPropertyChanged("symbol_ever")

        End Set
    End Property
    Public Property start_date As Date
        Get
            Return v_start_date
        End Get
        Set(value As Date)
            ' Both date setters also notify scope_based_value_amount, which is computed from the
            ' two dates.
            If v_start_date = value Then Exit Property
            v_start_date = value
            NotifyPropertyChanged("start_date")
            NotifyPropertyChanged("scope_based_value_amount")

        End Set
    End Property
    Public Property end_date As Date
        Get
            Return v_end_date
        End Get
        Set(value As Date)
            If v_end_date = value Then Exit Property
            v_end_date = value
            NotifyPropertyChanged("end_date")
            NotifyPropertyChanged("scope_based_value_amount")

        End Set
    End Property
    Public Property comment As String
        Get
            Return v_comment
        End Get
        Set(value As String)
            If v_comment = value Then Exit Property
            v_comment = value
            NotifyPropertyChanged("comment")
        End Set
    End Property
    Public Property aktiv As Nullable(Of Boolean)
        Get
            Return v_aktiv
        End Get
        Set(value As Nullable(Of Boolean))
            ' Equals on the Nullable handles the case where either side has no value, which the =
            ' operator would not resolve to a plain Boolean.
            If v_aktiv.Equals(value) Then Exit Property
            v_aktiv = value
            NotifyPropertyChanged("aktiv")
        End Set
    End Property

    Public Property budget_scope As String
        Get
            Return v_budget_scope
        End Get
        Set(value As String)
            If v_budget_scope = value Then Exit Property
            v_budget_scope = value
            NotifyPropertyChanged("budget_scope")
            ' The scope selects the counting rule in scope_based_value_amount, so that value is
            ' re-announced here.
            NotifyPropertyChanged("scope_based_value_amount")

        End Set
    End Property


    '"Collections"

    Public Overridable Property nv_budget_2_budcat As ObservableCollection(Of budget_2_cat_v01)

    ''' <summary>
    ''' Sorted view over nv_budget_2_budcat that is built in the constructor and re-sorted in
    ''' budget_v01_CollectionChanged.
    ''' </summary>
    <NotMapped()>
    Public Property BudgetCategories As ListCollectionView

    ''' <summary>
    ''' Predicate that keeps income links only. DirectCast throws if an item is not a
    ''' budget_2_cat_v01.
    ''' </summary>
    Private Function FilterIncomeCats(obj_item As Object) As Boolean
        If DirectCast(obj_item, budget_2_cat_v01).income = False Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Mirror of FilterIncomeCats that keeps the links whose income is False.
    ''' </summary>
    Private Function FilterExpendCats(obj_item As Object) As Boolean
        If DirectCast(obj_item, budget_2_cat_v01).income = False Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Becomes False as soon as at least one category link exists.
    ''' </summary>
    Public ReadOnly Property changes_allowed As Boolean
        Get
            If nv_budget_2_budcat.Count > 0 Then
                Return False
            Else
                Return True
            End If
        End Get

    End Property


    ''' <summary>
    ''' Counts how many scope periods the start to end range covers, or returns 0 when an input is
    ''' missing, the range is reversed, or the scope is unknown. A Nothing scope equals String.Empty
    ''' under VB comparison, so it also yields 0.
    ''' </summary>
    Public ReadOnly Property scope_based_value_amount As Long
        Get
            If budget_scope <> String.Empty AndAlso start_date <> Nothing AndAlso end_date <> Nothing Then
                If end_date < start_date Then Return 0
                Select Case budget_scope
                    Case "week"
                        ' Counts crossed week boundaries with no +1, unlike the month case.
                        Return DateDiff(DateInterval.WeekOfYear, start_date, end_date)
                    Case "month"
                        ' DateDiff counts month boundaries crossed, so January through December of
                        ' the same year gives 11 + 1 = 12.
                        Return DateDiff(DateInterval.Month, start_date, end_date) + 1
                    Case "quarteryear"
                        ' The year-based cases turn a year-boundary count n into n + 1 years. The
                        ' same year gives 0, then 1, then 4 quarters. Consecutive years give 1,
                        ' then 2, then 8 quarters.
                        Dim num_of_years As Long = DateDiff(DateInterval.Year, start_date, end_date)

                        If num_of_years = 0 Then
                            num_of_years = 1
                        Else
                            num_of_years += 1
                        End If
                        Return num_of_years * 4
                    Case "halfyear"
                        ' Same year count as the quarter case, times 2. A range over two calendar
                        ' years gives 4.
                        Dim num_of_years As Long = DateDiff(DateInterval.Year, start_date, end_date)

                        If num_of_years = 0 Then
                            num_of_years = 1
                        Else
                            num_of_years += 1
                        End If
                        Return num_of_years * 2
                    Case "year"
                        ' Same year count with no multiplier, so a range inside one calendar year
                        ' gives 1.
                        Dim num_of_years As Long = DateDiff(DateInterval.Year, start_date, end_date)

                        If num_of_years = 0 Then
                            num_of_years = 1
                        Else
                            num_of_years += 1
                        End If

                        Return num_of_years
                    Case Else
                        Return 0

                End Select
            Else
                Return 0
            End If
        End Get
    End Property

    Private v_tooltiptext_budget As String
    Public ReadOnly Property tooltip_budget As String
        Get
            ' Rebuilt on every read from the current dates in dd.MM.yyyy form, one per line, so it
            ' never goes stale.
            v_tooltiptext_budget = "Startzeit: " & start_date.ToString("dd.MM.yyyy") & System.Environment.NewLine &
                  "Endzeit: " & end_date.ToString("dd.MM.yyyy")
            Return v_tooltiptext_budget
        End Get
    End Property

    Public ReadOnly Property symbol_ever() As Byte()
        Get
            If IsNothing(symbol) Then
                ' Supplies the "Budget" resource image as bytes when no custom symbol is stored.
                Return mod_help.ResourceDictionaryImagetoByte("Budget")
            Else
                Return symbol
            End If
        End Get
    End Property

    ''' <summary>
    ''' Sets the defaults: black color, the whole current calendar year, active, and empty link and
    ''' chart collections.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        v_color = "#000000"
        v_start_date = New Date(Date.Now.Year, 1, 1)
        v_end_date = New Date(Date.Now.Year, 12, 31)
        v_aktiv = True
        nv_budget_2_budcat = New ObservableCollection(Of budget_2_cat_v01)
        v_busy = False
        ' The predicate reads CanClose lazily, so it sees the value assigned below.
        cmdClose = New GalaSoft.MvvmLight.CommandWpf.RelayCommand(AddressOf Close, Function() CanClose, False)
        ' The backing field is set first, so the later CanClose = True assignment exits early and
        ' raises no event.
        _CanClose = True
        Chart_Series_in = New LiveCharts.SeriesCollection()
        Chart_Labels_in = New List(Of String)
        ' The "N" format prints each axis value as a number with group separators in the current
        ' culture.
        Chart_Formatter_in = Function(value) value.ToString("N")
        Chart_Series_out = New LiveCharts.SeriesCollection()
        Chart_Labels_out = New List(Of String)
        Chart_Formatter_out = Function(value) value.ToString("N")
        CanClose = True
        IsClosed = False

        ' The grouped view and BudgetCategories both wrap the same link collection, so adding or
        ' removing a link shows in both.
        nv_budget_2_budcat_sorted = New ListCollectionView(nv_budget_2_budcat)
        _Collections = New System.Collections.Specialized.INotifyCollectionChanged() {nv_budget_2_budcat}

        With nv_budget_2_budcat_sorted
            .GroupDescriptions.Add(New PropertyGroupDescription("maincatname"))
        End With


        BudgetCategories = New ListCollectionView(nv_budget_2_budcat)
        ' Descending on a Boolean puts income links (True) before expenditure links. Within each
        ' group, links are ordered by the linked category's fullname, also descending.
        BudgetCategories.SortDescriptions.Add(New System.ComponentModel.SortDescription("income", System.ComponentModel.ListSortDirection.Descending))
        BudgetCategories.SortDescriptions.Add(New System.ComponentModel.SortDescription("nv_category_2_budcat_back.fullname", System.ComponentModel.ListSortDirection.Descending))


    End Sub

    <NotMapped()>
    Public Property nv_budget_2_budcat_sorted As ListCollectionView


    'It is needed so the object model should use the standard default color from mahapps.metro resources 
    ' and not the the color set in the view
    Public ReadOnly Property solid_color() As SolidColorBrush
        Get

            ' Both a missing color and one that fails to parse fall back to the theme's
            ' IdealForegroundColorBrush.
            If color Is Nothing Then
                Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")
            Else
                Try
                    ' FromHtml accepts hex strings such as the default "#000000" as well as named
                    ' colors, and the channels are then copied into a WPF color. "#000000" gives
                    ' opaque black.
                    Dim c As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(color)
                    Dim c2 As System.Windows.Media.Color
                    c2 = System.Windows.Media.Color.FromArgb(c.A, c.R, c.G, c.B)
                    Return New SolidColorBrush(c2)
                Catch ex As Exception
                    Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")
                End Try
            End If
        End Get
    End Property

    <NotMapped()>
    Public Property is_busy As Boolean
        Get
            Return v_busy
        End Get
        Set(value As Boolean)
            If v_busy = value Then Exit Property
            v_busy = value
            NotifyPropertyChanged("is_busy")
        End Set
    End Property


    <NotMapped()>
    Public Property cmdClose As GalaSoft.MvvmLight.CommandWpf.RelayCommand
    <NotMapped()>
    Public Property IsClosed As Boolean
        Get
            Return _isclosed
        End Get
        Set(value As Boolean)
            If _isclosed = value Then Exit Property
            _isclosed = value
            NotifyPropertyChanged("IsClosed")
        End Set
    End Property
    <NotMapped()>
    Public Property CanClose As Boolean
        Get
            Return _CanClose
        End Get
        Set(value As Boolean)
            If _CanClose = value Then Exit Property
            _CanClose = value
            NotifyPropertyChanged("CanClose")
        End Set
    End Property

    ''' <summary>
    ''' Clearing budget_report releases the report document. IsClosed is raised again explicitly, so
    ''' listeners are told even when the object was already closed.
    ''' </summary>
    Public Sub Close()
        IsClosed = True
        budget_report = Nothing
        NotifyPropertyChanged("IsClosed")
    End Sub


#End Region


    <NotMapped()>
    Public ReadOnly Property object_type As String
        Get
            Return "Budget"
        End Get
    End Property

    <NotMapped()>
    Public Property budget_report() As FlowDocument
        Get
            Return v_budget_report
        End Get
        Set(value As FlowDocument)
            ' There is no equality check, so each assignment notifies, even with the same
            ' document.
            v_budget_report = value
            NotifyPropertyChanged("budget_report")
        End Set
    End Property

    ''' <summary>
    ''' Serializes the report to XAML and parses it back, so every read returns a new, independent
    ''' FlowDocument instead of the shared instance. Returns Nothing while no report is set.
    ''' </summary>
    Public ReadOnly Property budget_report_clone As FlowDocument
        Get
            If budget_report Is Nothing Then
                Return Nothing
            Else
                Dim str_doc_current As String
                Dim doc_to_return As FlowDocument
                str_doc_current = XamlWriter.Save(budget_report)
                Dim sr As StringReader
                sr = New StringReader(str_doc_current)
                Dim xamlReader As XmlReader = XmlReader.Create(sr)
                doc_to_return = System.Windows.Markup.XamlReader.Load(xamlReader)
                Return doc_to_return
            End If
        End Get
    End Property

    ''' <summary>
    ''' Must be called after link values or chart data change, because the sums, chart properties
    ''' and report clone do not raise their own notifications.
    ''' </summary>
    Public Sub notify_changes()
        NotifyPropertyChanged("budget_report_clone")

        NotifyPropertyChanged("Chart_Series_in")
        NotifyPropertyChanged("Chart_Labels_in")
        NotifyPropertyChanged("Chart_Formatter_in")
        NotifyPropertyChanged("Chart_Series_out")
        NotifyPropertyChanged("Chart_Labels_out")
        NotifyPropertyChanged("Chart_Formatter_out")

        NotifyPropertyChanged("sum_should")
        NotifyPropertyChanged("sum_is")
        NotifyPropertyChanged("sum_delta")

        NotifyPropertyChanged("sum_should_income")
        NotifyPropertyChanged("sum_is_income")
        NotifyPropertyChanged("sum_delta_income")
        NotifyPropertyChanged("sum_should_expend")
        NotifyPropertyChanged("sum_is_expend")
        NotifyPropertyChanged("sum_delta_expend")
    End Sub

    ''' <summary>
    ''' Builds a range over the whole source document, writes it into a memory stream, and loads
    ''' that stream into an empty range at the end of the target.
    ''' </summary>
    Public Shared Sub AddDocument(ByVal from As FlowDocument, ByVal [to] As FlowDocument)
        '... duplicate selected document, and add to end of current document
        Dim r As TextRange = New TextRange(from.ContentStart, from.ContentEnd)
        Dim m As New MemoryStream()
        XamlWriter.Save(r, m)
        r.Save(m, DataFormats.XamlPackage)
        Dim r2 As TextRange = New TextRange([to].ContentEnd, [to].ContentEnd)
        r2.Load(m, DataFormats.XamlPackage)
    End Sub

    Public Shared Sub AddBlock(ByVal from As System.Windows.Documents.Block, ByVal [to] As FlowDocument)
        ' Same copy as AddDocument for a single block. A Nothing block is ignored.
        If from IsNot Nothing Then
            '... duplicate selected document, and add to end of current document
            Dim r As TextRange = New TextRange(from.ContentStart, from.ContentEnd)
            Dim m As New MemoryStream()
            XamlWriter.Save(r, m)
            r.Save(m, DataFormats.XamlPackage)
            Dim r2 As TextRange = New TextRange([to].ContentEnd, [to].ContentEnd)
            r2.Load(m, DataFormats.XamlPackage)
        End If
    End Sub

    ''' <summary>
    ''' Keeps the sorted view usable after the link collection changes: it moves the current item
    ''' forward, or back when already at the end, and then rebuilds the sort descriptions so the
    ''' view re-sorts.
    ''' </summary>
    Private Sub budget_v01_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs) Handles Me.CollectionChanged
        If IsNothing(BudgetCategories) = False Then
            If BudgetCategories.MoveCurrentToNext = False Then BudgetCategories.MoveCurrentToPrevious()
            BudgetCategories.SortDescriptions.Clear()
            BudgetCategories.SortDescriptions.Add(New System.ComponentModel.SortDescription("income", System.ComponentModel.ListSortDirection.Descending))
            BudgetCategories.SortDescriptions.Add(New System.ComponentModel.SortDescription("nv_category_2_budcat_back.fullname", System.ComponentModel.ListSortDirection.Descending))
        End If
    End Sub

    '"Sums"
    Public ReadOnly Property sum_should As Decimal
        Get
            ' Nested sum: each link's should_amount values are added up, then the link totals are
            ' added. An empty collection gives 0.
            Return nv_budget_2_budcat.Sum(Function(x) x.nv_budget2cat_2_value.Sum(Function(z) z.should_amount))
        End Get
    End Property
    Public ReadOnly Property sum_is As Decimal
        Get
            Return nv_budget_2_budcat.Sum(Function(x) x.nv_budget2cat_2_value.Sum(Function(z) z.is_amount))
        End Get
    End Property
    Public ReadOnly Property sum_delta As Decimal
        Get
            ' Positive when less was spent or received than planned. For example, should 500 and
            ' is 320 give 180.
            Return sum_should - sum_is
        End Get
    End Property

    'For Income/expend
    Public ReadOnly Property sum_should_income As Decimal
        Get
            ' Same nested sum restricted to links whose income is True. The expenditure variants
            ' below use income = False.
            Return nv_budget_2_budcat.Where(Function(x) x.income = True).Sum(Function(y) y.nv_budget2cat_2_value.Sum(Function(z) z.should_amount))
        End Get
    End Property
    Public ReadOnly Property sum_is_income As Decimal
        Get
            Return nv_budget_2_budcat.Where(Function(x) x.income = True).Sum(Function(y) y.nv_budget2cat_2_value.Sum(Function(z) z.is_amount))
        End Get
    End Property
    Public ReadOnly Property sum_delta_income As Decimal
        Get
            Return sum_should_income - sum_is_income
        End Get
    End Property
    Public ReadOnly Property sum_should_expend As Decimal
        Get
            Return nv_budget_2_budcat.Where(Function(x) x.income = False).Sum(Function(y) y.nv_budget2cat_2_value.Sum(Function(z) z.should_amount))
        End Get
    End Property
    Public ReadOnly Property sum_is_expend As Decimal
        Get
            Return nv_budget_2_budcat.Where(Function(x) x.income = False).Sum(Function(y) y.nv_budget2cat_2_value.Sum(Function(z) z.is_amount))
        End Get
    End Property
    Public ReadOnly Property sum_delta_expend As Decimal
        Get
            Return sum_should_expend - sum_is_expend
        End Get
    End Property


    ''' <summary>
    ''' Plain auto-properties that are filled from outside this class. They raise nothing when
    ''' replaced, so their refresh depends on notify_changes.
    ''' </summary>
    Public Property Chart_Series_in As LiveCharts.SeriesCollection
    Public Property Chart_Labels_in As List(Of String)
    Public Property Chart_Formatter_in As Func(Of Double, String)


    Public Property Chart_Series_out As LiveCharts.SeriesCollection
    Public Property Chart_Labels_out As List(Of String)
    Public Property Chart_Formatter_out As Func(Of Double, String)

#Region "Fields"
    ''' <summary>
    ''' Backing fields for the properties above. Each setter compares against the field first and
    ''' returns early when the value is unchanged.
    ''' </summary>
    Private v_bud_id As Integer
    Private v_bezeichnung As String
    Private v_color As String
    Private v_comment As String
    Private v_budget_scope As String
    Private v_symbol As Byte()
    Private v_start_date As Date
    Private v_end_date As Date
    Private v_aktiv As Nullable(Of Boolean)
    Private v_busy As Boolean
    Private v_budget_report As FlowDocument
    Private _CanClose As Boolean
    Private _isclosed As Boolean
#End Region

End Class
