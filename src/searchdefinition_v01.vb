' Holds one saved search definition as a bindable model, with entity-mapped filter fields and
' unmapped view state such as the close command, the busy flag, the result view, the SQL text and
' the statistics. Each filter criterion is a value (for example search_konto or the time and value
' ranges) next to an independent aktiv_ Boolean. Nearly every setter raises change notification
' only when the value really changes, and some also notify dependent read-only properties so
' bindings refresh them. Results and statistics are assigned from outside. The class only derives
' display values from them: the summed amount, the brush from color and the fallback symbol.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Windows.Data
Imports GalaSoft.MvvmLight.CommandWpf
Imports GeneralHelpersVb.ImageFormatConversion


Public Class searchdefinition_v01
    Inherits model_base


    ''' <summary>
    ''' Raises ValidStatus on every lookup, so anything bound to ValidStatus re-reads after each
    ''' column check. The error text itself comes from the base class's GetPropertyValidationError
    ''' for the requested column.
    ''' </summary>
    Public Overrides Default ReadOnly Property ErrorItem(columnName As String) As String
        Get
            NotifyPropertyChanged("ValidStatus")
            Return GetPropertyValidationError(columnName)
        End Get
    End Property


    ''' <summary>
    ''' The Key attribute makes search_id the entity key for the DataAnnotations-based mapping.
    ''' </summary>
    <Key()>
    Public Property search_id As Integer
        Get
            Return v_search_id
        End Get
        Set(value As Integer)
            If v_search_id <> value Then
                v_search_id = value
                NotifyPropertyChanged("search_id")
            End If
        End Set
    End Property
    Private v_search_id As Integer

    ''' <summary>
    ''' Null or empty names fail validation with the attribute's message. New instances start with
    ''' the default text "Neue Suche", so they pass until the user clears the field.
    ''' </summary>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Bezeichnung darf nicht leer sein")>
    Public Property search_bezeichnung As String
        Get
            Return v_search_bezeichnung
        End Get
        Set(value As String)
            ' In VB, a String <> comparison treats Nothing and "" as equal, so switching between
            ' them raises nothing. search_bezeichnung_gal is notified too, because it is derived
            ' from this value.
            If v_search_bezeichnung <> value Then
                v_search_bezeichnung = value
                NotifyPropertyChanged("search_bezeichnung")
                NotifyPropertyChanged("search_bezeichnung_gal")
            End If
        End Set
    End Property
    Private v_search_bezeichnung As String = "Neue Suche"

    ''' <summary>
    ''' Holds an HTML-style colour string (default "#000000") that solid_color turns into a WPF
    ''' brush.
    ''' </summary>
    Public Property color As String
        Get
            Return v_color
        End Get
        Set(value As String)
            If v_color <> value Then
                v_color = value
                NotifyPropertyChanged("color")
            End If
        End Set
    End Property
    Private v_color As String = "#000000"

    ''' <summary>
    ''' MaxLength without an argument asks the mapping for the largest allowed length for the image
    ''' bytes.
    ''' </summary>
    <MaxLength()>
    Public Property symbol As Byte()
        Get
            Return v_symbol
        End Get
        Set(value As Byte())
            ' This is a reference comparison. A new array with identical bytes still notifies, but
            ' editing the current array in place does not. symbol_ever depends on this value, so
            ' it is notified as well.
            If v_symbol IsNot value Then
                v_symbol = value
                NotifyPropertyChanged("symbol")
                NotifyPropertyChanged("symbol_ever")
            End If
        End Set
    End Property
    Private v_symbol As Byte()


    Public Property created_at As Date
        Get
            Return v_created_at
        End Get
        Set(value As Date)
            If v_created_at <> value Then
                v_created_at = value
                NotifyPropertyChanged("created_at")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Set once to the moment the instance is constructed, so a loaded entity carries whatever
    ''' value the mapping assigns over it.
    ''' </summary>
    Private v_created_at As Date = Date.Now

    ''' <summary>
    ''' Like the other aktiv_ flags, this is a plain Boolean that defaults to False. Setting it
    ''' never touches the matching search_ value.
    ''' </summary>
    Public Property aktiv_category As Boolean
        Get
            Return v_aktiv_category
        End Get
        Set(value As Boolean)
            If v_aktiv_category <> value Then
                v_aktiv_category = value
                NotifyPropertyChanged("aktiv_category")
            End If
        End Set
    End Property
    Private v_aktiv_category As Boolean = False

    Public Property aktiv_konto As Boolean
        Get
            Return v_aktiv_konto
        End Get
        Set(value As Boolean)
            If v_aktiv_konto <> value Then
                v_aktiv_konto = value
                NotifyPropertyChanged("aktiv_konto")
            End If
        End Set
    End Property
    Private v_aktiv_konto As Boolean = False

    Public Property aktiv_tokonto As Boolean
        Get
            Return v_aktiv_tokonto
        End Get
        Set(value As Boolean)
            If v_aktiv_tokonto <> value Then
                v_aktiv_tokonto = value
                NotifyPropertyChanged("aktiv_tokonto")
            End If
        End Set
    End Property
    Private v_aktiv_tokonto As Boolean = False

    Public Property aktiv_person As Boolean
        Get
            Return v_aktiv_person
        End Get
        Set(value As Boolean)
            If v_aktiv_person <> value Then
                v_aktiv_person = value
                NotifyPropertyChanged("aktiv_person")
            End If
        End Set
    End Property
    Private v_aktiv_person As Boolean = False

    Public Property aktiv_receiver As Boolean
        Get
            Return v_aktiv_receiver
        End Get
        Set(value As Boolean)
            If v_aktiv_receiver <> value Then
                v_aktiv_receiver = value
                NotifyPropertyChanged("aktiv_receiver")
            End If
        End Set
    End Property
    Private v_aktiv_receiver As Boolean = False

    Public Property aktiv_status As Boolean
        Get
            Return v_aktiv_status
        End Get
        Set(value As Boolean)
            If v_aktiv_status <> value Then
                v_aktiv_status = value
                NotifyPropertyChanged("aktiv_status")
            End If
        End Set
    End Property
    Private v_aktiv_status As Boolean = False

    Public Property aktiv_time As Boolean
        Get
            Return v_aktiv_time
        End Get
        Set(value As Boolean)
            If v_aktiv_time <> value Then
                v_aktiv_time = value
                NotifyPropertyChanged("aktiv_time")
            End If
        End Set
    End Property
    Private v_aktiv_time As Boolean = False

    Public Property aktiv_typ As Boolean
        Get
            Return v_aktiv_typ
        End Get
        Set(value As Boolean)
            If v_aktiv_typ <> value Then
                v_aktiv_typ = value
                NotifyPropertyChanged("aktiv_typ")
            End If
        End Set
    End Property
    Private v_aktiv_typ As Boolean = False


    Public Property aktiv_value As Boolean
        Get
            Return v_aktiv_value
        End Get
        Set(value As Boolean)
            If v_aktiv_value <> value Then
                v_aktiv_value = value
                NotifyPropertyChanged("aktiv_value")
            End If
        End Set
    End Property
    Private v_aktiv_value As Boolean = False


    Public Property aktiv_note As Boolean
        Get
            Return v_aktiv_note
        End Get
        Set(value As Boolean)
            If v_aktiv_note <> value Then
                v_aktiv_note = value
                NotifyPropertyChanged("aktiv_note")
            End If
        End Set
    End Property
    Private v_aktiv_note As Boolean = False

    Public Property search_category As Integer?
        Get
            Return v_search_category
        End Get
        Set(value As Integer?)
            ' Uses Equals rather than <>. With a nullable, <> yields Nothing when either side is
            ' Nothing, and If treats that as False, so a change to or from Nothing would be
            ' skipped. Equals handles that case: Nothing.Equals(5) is False, so the change goes
            ' through.
            If Not v_search_category.Equals(value) Then
                v_search_category = value
                NotifyPropertyChanged("search_category")
            End If
        End Set
    End Property
    Private v_search_category As Integer?

    Public Property search_category_subcats As Boolean
        Get
            Return v_search_category_subcats
        End Get
        Set(value As Boolean)
            ' For a plain Boolean, Equals behaves the same as <>. It is kept here in the same
            ' style as the nullable criteria.
            If Not v_search_category_subcats.Equals(value) Then
                v_search_category_subcats = value
                NotifyPropertyChanged("search_category_subcats")
            End If
        End Set
    End Property
    Private v_search_category_subcats As Boolean = False


    Public Property search_konto As Integer?
        Get
            Return v_search_konto
        End Get
        Set(value As Integer?)
            If Not v_search_konto.Equals(value) Then
                v_search_konto = value
                NotifyPropertyChanged("search_konto")
            End If
        End Set
    End Property
    Private v_search_konto As Integer?


    Public Property search_tokonto As Integer?
        Get
            Return v_search_tokonto
        End Get
        Set(value As Integer?)
            If Not v_search_tokonto.Equals(value) Then
                v_search_tokonto = value
                NotifyPropertyChanged("search_tokonto")
            End If
        End Set
    End Property
    Private v_search_tokonto As Integer?


    Public Property search_person As Integer?
        Get
            Return v_search_person
        End Get
        Set(value As Integer?)
            If Not v_search_person.Equals(value) Then
                v_search_person = value
                NotifyPropertyChanged("search_person")
            End If
        End Set
    End Property
    Private v_search_person As Integer?


    Public Property search_receiver As Integer?
        Get
            Return v_search_receiver
        End Get
        Set(value As Integer?)
            If Not v_search_receiver.Equals(value) Then
                v_search_receiver = value
                NotifyPropertyChanged("search_receiver")
            End If
        End Set
    End Property
    Private v_search_receiver As Integer?


    Public Property search_status As Integer?
        Get
            Return v_search_status
        End Get
        Set(value As Integer?)
            If Not v_search_status.Equals(value) Then
                v_search_status = value
                NotifyPropertyChanged("search_status")
            End If
        End Set
    End Property
    Private v_search_status As Integer?


    Public Property search_time_from As Date?
        Get
            Return v_search_time_from
        End Get
        Set(value As Date?)
            If Not v_search_time_from.Equals(value) Then
                v_search_time_from = value
                NotifyPropertyChanged("search_time_from")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The default window covers the seven days before construction. An instance created at noon on
    ''' some day starts with from = noon seven days earlier and to = noon that day. Both are fixed
    ''' once per instance and do not follow the clock.
    ''' </summary>
    Private v_search_time_from As Date? = Date.Now.AddDays(-7)


    Public Property search_time_to As Date?
        Get
            Return v_search_time_to
        End Get
        Set(value As Date?)
            If Not v_search_time_to.Equals(value) Then
                v_search_time_to = value
                NotifyPropertyChanged("search_time_to")
            End If
        End Set
    End Property
    Private v_search_time_to As Date? = Date.Now

    Public Property search_typ As Integer?
        Get
            Return v_search_typ
        End Get
        Set(value As Integer?)
            If Not v_search_typ.Equals(value) Then
                v_search_typ = value
                NotifyPropertyChanged("search_typ")
            End If
        End Set
    End Property
    Private v_search_typ As Integer?


    Public Property search_value_from As Decimal?
        Get
            Return v_search_value_from
        End Get
        Set(value As Decimal?)
            If Not v_search_value_from.Equals(value) Then
                v_search_value_from = value
                NotifyPropertyChanged("search_value_from")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The value range starts as 0 to 0, not Nothing, so a new definition already has concrete
    ''' bounds.
    ''' </summary>
    Private v_search_value_from As Decimal? = 0


    Public Property search_value_to As Decimal?
        Get
            Return v_search_value_to
        End Get
        Set(value As Decimal?)
            If Not v_search_value_to.Equals(value) Then
                v_search_value_to = value
                NotifyPropertyChanged("search_value_to")
            End If
        End Set
    End Property
    Private v_search_value_to As Decimal? = 0


    Public Property search_note As String
        Get
            Return v_search_note
        End Get
        Set(value As String)
            ' As with the name, Nothing and "" compare equal here, so clearing between them raises
            ' no notification.
            If v_search_note <> value Then
                v_search_note = value
                NotifyPropertyChanged("search_note")
            End If
        End Set
    End Property
    Private v_search_note As String

    Public Property search_note_exact As Boolean
        Get
            Return v_search_note_exact
        End Get
        Set(value As Boolean)
            If Not v_search_note_exact.Equals(value) Then
                v_search_note_exact = value
                NotifyPropertyChanged("search_note_exact")
            End If
        End Set
    End Property
    Private v_search_note_exact As Boolean = False


    Public Property aktiv_tag As Boolean
        Get
            Return v_aktiv_tag
        End Get
        Set(value As Boolean)
            If v_aktiv_tag <> value Then
                v_aktiv_tag = value
                NotifyPropertyChanged("aktiv_tag")
            End If
        End Set
    End Property
    Private v_aktiv_tag As Boolean = False

    Public Property search_tag As Integer?
        Get
            Return v_search_tag
        End Get
        Set(value As Integer?)
            If Not v_search_tag.Equals(value) Then
                v_search_tag = value
                NotifyPropertyChanged("search_tag")
            End If
        End Set
    End Property
    Private v_search_tag As Integer?


    ''' <summary>
    ''' Overridable allows the mapping layer to override the navigation collection. The initializer
    ''' gives each instance its own empty collection, so it is never Nothing unless something
    ''' replaces it.
    ''' </summary>
    Public Overridable Property nv_search_2_searchitem As New System.Collections.ObjectModel.ObservableCollection(Of searchitem_v01)


    ''' <summary>
    ''' The canExecute lambda reads CanClose each time the command is queried, so changing CanClose
    ''' affects the command. NotMapped keeps the command out of persistence.
    ''' </summary>
    <NotMapped()>
    Public Property cmdClose As New RelayCommand(AddressOf Close, Function() CanClose, False) ' Has to be A Public Property!
    <NotMapped()>
    Public Property IsClosed As Boolean
        Get
            Return _isclosed
        End Get
        Set(value As Boolean)
            If _isclosed <> value Then
                _isclosed = value
                NotifyPropertyChanged("IsClosed")
            End If
        End Set
    End Property
    Private _isclosed As Boolean
    <NotMapped()>
    Public Property CanClose As Boolean
        Get
            Return _CanClose
        End Get
        Set(value As Boolean)
            If _CanClose <> value Then
                _CanClose = value
                NotifyPropertyChanged("CanClose")
            End If
        End Set
    End Property
    Private _CanClose As Boolean = True
    ''' <summary>
    ''' Marks the definition as closed so a view bound to IsClosed can react. The setter already
    ''' notifies on a real change. The extra call raises the event again, so listeners hear it even
    ''' when IsClosed was already True.
    ''' </summary>
    Public Sub Close()
        ' Code to close Window....
        IsClosed = True
        NotifyPropertyChanged("IsClosed")
    End Sub


    ''' <summary>
    ''' Unlike most fields here, is_busy notifies on every assignment, even when the value is
    ''' unchanged.
    ''' </summary>
    Private v_busy As Boolean = False
    <NotMapped()>
    Public Property is_busy As Boolean
        Get
            Return v_busy
        End Get
        Set(value As Boolean)
            v_busy = value
            NotifyPropertyChanged("is_busy")
        End Set
    End Property

    ''' <summary>
    ''' Every assignment raises SearchResults_Value as well, so the total recomputes when the view
    ''' is replaced. Adding, removing or editing items inside the same view raises neither name.
    ''' </summary>
    <NotMapped()>
    Public Property SearchResults As ListCollectionView
        Get
            Return v_searchresults
        End Get
        Set(value As ListCollectionView)
            v_searchresults = value
            NotifyPropertyChanged("SearchResults")
            NotifyPropertyChanged("SearchResults_Value")
        End Set
    End Property
    Private v_searchresults As ListCollectionView

    ''' <summary>
    ''' CanClose and IsClosed already hold these values from their initializers, so their setters
    ''' raise no events here.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        CanClose = True
        IsClosed = False
        ' The array captures SearchResults as it is when the constructor runs, and that is Nothing
        ' at this point. Assigning SearchResults later does not change this element.
        _Collections = {SearchResults}
    End Sub

    ''' <summary>
    ''' Enumerates the view, so only items that pass its current filter are counted.
    ''' </summary>
    Public ReadOnly Property SearchResults_Value As Decimal
        Get
            ' Returns 0 when there is no view or the view is empty.
            If SearchResults Is Nothing Then Return 0
            If SearchResults.Count = 0 Then Return 0
            Dim loc_value As Decimal = 0
            ' Each item is cast to transactions_v01, so an item of any other type throws during
            ' the loop. For example, items of 10.50 and -3.25 give 7.25.
            For Each s As transactions_v01 In SearchResults
                loc_value += s.real_totamount
            Next
            Return loc_value
        End Get
    End Property


    'SearchResults_Value (system.decimal)


    Public ReadOnly Property solid_color As System.Windows.Media.SolidColorBrush
        Get
            ' A missing colour falls back to the resource brush, as does any string that
            ' ColorTranslator cannot parse.
            If color Is Nothing Then Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")
            Try
                ' FromHtml accepts "#RRGGBB" hex and named colours. For example, "#000000" gives
                ' A=255, R=G=B=0, which is opaque black once copied into the WPF colour.
                Dim drawingColor = System.Drawing.ColorTranslator.FromHtml(color)
                Dim mediaColor = System.Windows.Media.Color.FromArgb(drawingColor.A, drawingColor.R, drawingColor.G, drawingColor.B)
                ' Creates a new brush on every read. Nothing is cached, so a change to color shows
                ' on the next read.
                Return New System.Windows.Media.SolidColorBrush(mediaColor)
            Catch ex As Exception
                Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")

            End Try
        End Get
    End Property


    ''' <summary>
    ''' Returns the stored image or, when none is set, the image bytes for the "Search" resource
    ''' entry. The symbol setter notifies this property so bindings swap between them.
    ''' </summary>
    Public ReadOnly Property symbol_ever As Byte()
        Get
            If symbol Is Nothing Then
                Return mod_help.ResourceDictionaryImagetoByte("Search")
            Else
                Return symbol
            End If
        End Get
    End Property

    ''' <summary>
    ''' Raw query text kept only in memory. It starts as "" and follows the same Nothing/"" equality
    ''' as the other string setters.
    ''' </summary>
    <NotMapped()>
    Public Property SQLQuery As String
        Get
            Return v_sql
        End Get
        Set(value As String)
            If v_sql <> value Then
                v_sql = value
                NotifyPropertyChanged("SQLQuery")
            End If
        End Set
    End Property
    Private v_sql As String = ""

    ''' <summary>
    ''' The selection list is stored as given, with no change notification, so bindings do not see
    ''' reassignments.
    ''' </summary>
    <NotMapped()>
    Public Property SelectedObject As Global.System.Collections.Generic.IList(Of transactions_v01)
        Get
            Return Me.m_SelectedObject
        End Get
        Set
            Me.m_SelectedObject = Value
        End Set
    End Property
    Private m_SelectedObject As Global.System.Collections.Generic.IList(Of transactions_v01)

    ''' <summary>
    ''' None of the Stat_ values is computed in this class. Callers set them after a search, and
    ''' each starts at 0.
    ''' </summary>
    <NotMapped()>
    Public Property Stat_Min As Decimal
        Get
            Return v_stat_min
        End Get
        Set(value As Decimal)
            If v_stat_min <> value Then
                v_stat_min = value
                NotifyPropertyChanged("Stat_Min")
            End If
        End Set
    End Property
    Private v_stat_min As Decimal = 0
    <NotMapped()>
    Public Property Stat_Max As Decimal
        Get
            Return v_stat_max
        End Get
        Set(value As Decimal)
            If v_stat_max <> value Then
                v_stat_max = value
                NotifyPropertyChanged("Stat_Max")
            End If
        End Set
    End Property
    Private v_stat_max As Decimal = 0
    <NotMapped()>
    Public Property Stat_Sum As Decimal
        Get
            Return v_stat_sum
        End Get
        Set(value As Decimal)
            If v_stat_sum <> value Then
                v_stat_sum = value
                NotifyPropertyChanged("Stat_Sum")
            End If
        End Set
    End Property
    Private v_stat_sum As Decimal = 0

    <NotMapped()>
    Public Property Stat_Avg As Decimal
        Get
            ' Rounds only when read, and the stored value keeps full precision. Decimal.Round uses
            ' banker's rounding, so 2.345 reads as 2.34 and 3.14159 as 3.14. The setter compares
            ' unrounded values, so 2.341 and 2.344 count as a change even though both read as
            ' 2.34.
            Return Decimal.Round(v_stat_avg, 2)
        End Get
        Set(value As Decimal)
            If v_stat_avg <> value Then
                v_stat_avg = value
                NotifyPropertyChanged("Stat_Avg")
            End If
        End Set
    End Property
    Private v_stat_avg As Decimal = 0

    <NotMapped()>
    Public Property Stat_StdDev As Decimal
        Get
            ' Same as Stat_Avg: rounded to two places on read, stored and compared unrounded.
            Return Decimal.Round(v_stat_stddev, 2)
        End Get
        Set(value As Decimal)
            If v_stat_stddev <> value Then
                v_stat_stddev = value
                NotifyPropertyChanged("Stat_StdDev")
            End If
        End Set
    End Property
    Private v_stat_stddev As Decimal = 0

    ''' <summary>
    ''' Stat_Count is an Integer, so it is compared and notified as exact counts without rounding.
    ''' </summary>
    <NotMapped()>
    Public Property Stat_Count As Integer
        Get
            Return v_stat_count
        End Get
        Set(value As Integer)
            If v_stat_count <> value Then
                v_stat_count = value
                NotifyPropertyChanged("Stat_Count")
            End If
        End Set
    End Property
    Private v_stat_count As Integer = 0

    Public ReadOnly Property search_bezeichnung_gal As String
        Get
            ' Keeps at most the first 10 characters, e.g. "Lebensmittel" becomes "Lebensmitt".
            If search_bezeichnung IsNot Nothing AndAlso search_bezeichnung.Length > 10 Then Return search_bezeichnung.Substring(0, 10)
            ' Names of ten characters or fewer, and Nothing, pass through unchanged.
            Return search_bezeichnung
        End Get
    End Property


End Class
