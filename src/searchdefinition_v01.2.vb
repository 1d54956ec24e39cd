' Describes one saved search: a name, colour and symbol, a row of aktiv_* Boolean switches, and
' nullable search_* criteria for category, accounts, person, receiver, status, time range, type,
' value range, note and tag. The criterion setters only store values and raise change
' notifications. Callers fill SearchResults, SQLQuery, is_busy and the Stat_* figures. Those
' members exist only at runtime and carry NotMapped so they stay out of the mapped columns.
' SearchResults_Value and the display members are computed on each read, so the setters they
' depend on raise their names too. Close, CanClose and IsClosed back the cmdClose command for a
' view that watches IsClosed.
Imports System.CodeDom
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Windows.Data
Imports System.Windows.Media
Imports GalaSoft.MvvmLight.CommandWpf


''' <summary>
''' Inherits model_base for NotifyPropertyChanged, the v_haserrors flag, the overridable ErrorItem
''' and the _Collections field assigned in the constructor.
''' </summary>
Public Class searchdefinition_v01
    Inherits model_base

#Region "IDataInfo"
    'Erlaubt die Eingabevalidierung

    Public Overrides ReadOnly Property ErrorItem(ByVal columnName As String) As String

        Get

            ' Only search_bezeichnung is checked, and the default "Neue Suche" passes. hasErrors
            ' stays set while the name is empty, whichever column is queried.
            Dim result As String = String.Empty
            Select Case columnName
                Case "search_bezeichnung"
                    ' A name of only spaces is not empty to IsNullOrEmpty and passes.
                    If String.IsNullOrEmpty(search_bezeichnung) Then
                        result = "Bezeichnung darf nicht leer sein"
                    End If

            End Select


            If String.IsNullOrEmpty(result) AndAlso Not String.IsNullOrEmpty(search_bezeichnung) Then
                v_haserrors = False
            Else
                v_haserrors = True
            End If

            ' Raised on every query, so a binding on hasErrors re-reads even when the flag stayed
            ' the same.
            Me.NotifyPropertyChanged("hasErrors")
            Return result
        End Get
    End Property
#End Region

#Region "Property deklarationen"


    ''' <summary>
    ''' Primary Key
    ''' </summary>
    Private v_search_id As Integer
    ''' <summary>
    ''' Key marks the primary key for the data annotations. Like every scalar setter here, it raises
    ''' only on a real change.
    ''' </summary>
    <Key()> Public Property search_id() As Integer
        Get
            Return Me.v_search_id
        End Get
        Set(value As Integer)
            If Not Me.v_search_id = value Then
                Me.v_search_id = value
                Me.NotifyPropertyChanged("search_id")

            End If

        End Set
    End Property

    ''' <summary>
    ''' Bezeichnung als variales Feld
    ''' </summary>
    Private v_search_bezeichnung As String = "Neue Suche"
    Public Property search_bezeichnung() As String
        Get
            Return Me.v_search_bezeichnung
        End Get
        Set(value As String)
            ' = treats Nothing and "" as equal for strings, so switching between them raises
            ' nothing.
            If Not Me.v_search_bezeichnung = value Then
                Me.v_search_bezeichnung = value
                Me.NotifyPropertyChanged("search_bezeichnung")
                ' search_bezeichnung_gal is cut from this field on each read, so it is raised
                ' alongside.
                Me.NotifyPropertyChanged("search_bezeichnung_gal")
            End If
        End Set
    End Property

    Private v_color As String = "#000000"
    Public Property color() As String
        Get
            Return Me.v_color
        End Get
        Set(value As String)
            If Not Me.v_color = value Then
                Me.v_color = value
                ' Only color is raised. solid_color parses color afresh each time it is read.
                Me.NotifyPropertyChanged("color")
            End If
        End Set
    End Property

    Private v_symbol As Byte()
    ''' <summary>
    ''' Symbol der Suche
    ''' </summary>
    <MaxLength()>
    Public Property symbol() As Byte()
        Get
            Return Me.v_symbol
        End Get
        Set(value As Byte())
            ' Is compares array references. A new array with the same bytes still notifies, while
            ' edits inside the current array raise nothing.
            If Not Me.v_symbol Is value Then
                Me.v_symbol = value

                Me.NotifyPropertyChanged("symbol")
                ' symbol_ever substitutes the "Search" image while symbol is Nothing, so it
                ' follows symbol.
                NotifyPropertyChanged("symbol_ever")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Zeitpunkt der Erstellung
    ''' </summary>
    Private v_created_at As Date = Date.Now
    ''' <summary>
    ''' The backing field takes Date.Now when the instance is constructed, so a fresh definition is
    ''' stamped with its creation moment down to the time of day.
    ''' </summary>
    Public Property created_at() As Date
        Get
            Return Me.v_created_at
        End Get
        Set(value As Date)
            If Not Me.v_created_at.Equals(value) Then
                Me.v_created_at = value
                Me.NotifyPropertyChanged("created_at")
            End If
        End Set
    End Property

    Private v_aktiv_category As Boolean = False
    ''' <summary>
    ''' Every aktiv_* switch defaults to False and compares with Boolean.Equals, so a notification
    ''' fires only when the switch flips.
    ''' </summary>
    Public Property aktiv_category() As Boolean
        Get
            Return Me.v_aktiv_category
        End Get
        Set(value As Boolean)
            If Not Me.v_aktiv_category.Equals(value) Then
                Me.v_aktiv_category = value
                Me.NotifyPropertyChanged("aktiv_category")
            End If
        End Set
    End Property

    Private v_aktiv_konto As Boolean = False
    Public Property aktiv_konto() As Boolean
        Get
            Return Me.v_aktiv_konto
        End Get
        Set(value As Boolean)
            If Not Me.v_aktiv_konto.Equals(value) Then
                Me.v_aktiv_konto = value
                Me.NotifyPropertyChanged("aktiv_konto")
            End If
        End Set
    End Property

    Private v_aktiv_tokonto As Boolean = False
    Public Property aktiv_tokonto() As Boolean
        Get
            Return Me.v_aktiv_tokonto
        End Get
        Set(value As Boolean)
            If Not Me.v_aktiv_tokonto.Equals(value) Then
                Me.v_aktiv_tokonto = value
                Me.NotifyPropertyChanged("aktiv_tokonto")
            End If
        End Set
    End Property

    Private v_aktiv_person As Boolean = False
    Public Property aktiv_person() As Boolean
        Get
            Return Me.v_aktiv_person
        End Get
        Set(value As Boolean)
            If Not Me.v_aktiv_person.Equals(value) Then
                Me.v_aktiv_person = value
                Me.NotifyPropertyChanged("aktiv_person")
            End If
        End Set
    End Property

    Private v_aktiv_receiver As Boolean = False
    Public Property aktiv_receiver() As Boolean
        Get
            Return Me.v_aktiv_receiver
        End Get
        Set(value As Boolean)
            If Not Me.v_aktiv_receiver.Equals(value) Then
                Me.v_aktiv_receiver = value
                Me.NotifyPropertyChanged("aktiv_receiver")
            End If
        End Set
    End Property

    Private v_aktiv_status As Boolean = False
    Public Property aktiv_status() As Boolean
        Get
            Return Me.v_aktiv_status
        End Get
        Set(value As Boolean)
            If Not Me.v_aktiv_status.Equals(value) Then
                Me.v_aktiv_status = value
                Me.NotifyPropertyChanged("aktiv_status")
            End If
        End Set
    End Property
    Private v_aktiv_time As Boolean = False
    Public Property aktiv_time() As Boolean
        Get
            Return Me.v_aktiv_time
        End Get
        Set(value As Boolean)
            If Not Me.v_aktiv_time.Equals(value) Then
                Me.v_aktiv_time = value
                Me.NotifyPropertyChanged("aktiv_time")
            End If
        End Set
    End Property

    Private v_aktiv_typ As Boolean = False
    Public Property aktiv_typ() As Boolean
        Get
            Return Me.v_aktiv_typ
        End Get
        Set(value As Boolean)
            If Not Me.v_aktiv_typ.Equals(value) Then
                Me.v_aktiv_typ = value
                Me.NotifyPropertyChanged("aktiv_typ")
            End If
        End Set
    End Property

    Private v_aktiv_value As Boolean = False
    Public Property aktiv_value() As Boolean
        Get
            Return Me.v_aktiv_value
        End Get
        Set(value As Boolean)
            If Not Me.v_aktiv_value.Equals(value) Then
                Me.v_aktiv_value = value
                Me.NotifyPropertyChanged("aktiv_value")
            End If
        End Set
    End Property


    Private v_aktiv_note As Boolean = False
    Public Property aktiv_note() As Boolean
        Get
            Return Me.v_aktiv_note
        End Get
        Set(value As Boolean)
            If Not Me.v_aktiv_note.Equals(value) Then
                Me.v_aktiv_note = value
                Me.NotifyPropertyChanged("aktiv_note")
            End If
        End Set
    End Property

    Private v_search_category As Nullable(Of Integer)
    ''' <summary>
    ''' Every search_* integer criterion starts without a value. Nullable Equals treats two empty
    ''' values as equal, so clearing a criterion that is already empty raises nothing.
    ''' </summary>
    Public Property search_category() As Nullable(Of Integer)
        Get
            Return Me.v_search_category
        End Get
        Set(value As Nullable(Of Integer))
            If Not Me.v_search_category.Equals(value) Then
                Me.v_search_category = value
                Me.NotifyPropertyChanged("search_category")
            End If
        End Set
    End Property

    Private v_search_category_subcats As Boolean = False
    Public Property search_category_subcats() As Boolean
        Get
            Return Me.v_search_category_subcats
        End Get
        Set(value As Boolean)
            ' A plain flag stored next to search_category. It defaults to False and, like the
            ' others, is only stored and raised here.
            If Not Me.v_search_category_subcats.Equals(value) Then
                Me.v_search_category_subcats = value
                Me.NotifyPropertyChanged("search_category_subcats")
            End If
        End Set
    End Property

    Private v_search_konto As Nullable(Of Integer)
    Public Property search_konto() As Nullable(Of Integer)
        Get
            Return Me.v_search_konto
        End Get
        Set(value As Nullable(Of Integer))
            If Not Me.v_search_konto.Equals(value) Then
                Me.v_search_konto = value
                Me.NotifyPropertyChanged("search_konto")
            End If
        End Set
    End Property

    Private v_search_tokonto As Nullable(Of Integer)
    Public Property search_tokonto() As Nullable(Of Integer)
        Get
            Return Me.v_search_tokonto
        End Get
        Set(value As Nullable(Of Integer))
            If Not Me.v_search_tokonto.Equals(value) Then
                Me.v_search_tokonto = value
                Me.NotifyPropertyChanged("search_tokonto")
            End If
        End Set
    End Property

    Private v_search_person As Nullable(Of Integer)
    Public Property search_person() As Nullable(Of Integer)
        Get
            Return Me.v_search_person
        End Get
        Set(value As Nullable(Of Integer))
            If Not Me.v_search_person.Equals(value) Then
                Me.v_search_person = value
                Me.NotifyPropertyChanged("search_person")
            End If
        End Set
    End Property

    Private v_search_receiver As Nullable(Of Integer)
    Public Property search_receiver() As Nullable(Of Integer)
        Get
            Return Me.v_search_receiver
        End Get
        Set(value As Nullable(Of Integer))
            If Not Me.v_search_receiver.Equals(value) Then
                Me.v_search_receiver = value
                Me.NotifyPropertyChanged("search_receiver")
            End If
        End Set
    End Property

    Private v_search_status As Nullable(Of Integer)
    Public Property search_status() As Nullable(Of Integer)
        Get
            Return Me.v_search_status
        End Get
        Set(value As Nullable(Of Integer))
            If Not Me.v_search_status.Equals(value) Then
                Me.v_search_status = value
                Me.NotifyPropertyChanged("search_status")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both time bounds take their defaults at construction. For an object created at noon,
    ''' search_time_from is noon seven days earlier, and search_time_to is that same noon, giving a
    ''' one-week window that includes the time of day.
    ''' </summary>
    Private v_search_time_from As Nullable(Of Date) = Date.Now.AddDays(-7)
    Public Property search_time_from() As Nullable(Of Date)
        Get
            Return Me.v_search_time_from
        End Get
        Set(value As Nullable(Of Date))
            If Not Me.v_search_time_from.Equals(value) Then
                Me.v_search_time_from = value
                Me.NotifyPropertyChanged("search_time_from")
            End If
        End Set
    End Property

    Private v_search_time_to As Nullable(Of Date) = Date.Now
    Public Property search_time_to() As Nullable(Of Date)
        Get
            Return Me.v_search_time_to
        End Get
        Set(value As Nullable(Of Date))
            If Not Me.v_search_time_to.Equals(value) Then
                Me.v_search_time_to = value
                Me.NotifyPropertyChanged("search_time_to")
            End If
        End Set
    End Property

    Private v_search_typ As Nullable(Of Integer)
    Public Property search_typ() As Nullable(Of Integer)
        Get
            Return Me.v_search_typ
        End Get
        Set(value As Nullable(Of Integer))
            If Not Me.v_search_typ.Equals(value) Then
                Me.v_search_typ = value
                Me.NotifyPropertyChanged("search_typ")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Both value bounds start at 0 rather than empty. An empty bound set later is a distinct state
    ''' from zero for any caller that reads it.
    ''' </summary>
    Private v_search_value_from As Nullable(Of Decimal) = Decimal.Zero
    Public Property search_value_from() As Nullable(Of Decimal)
        Get
            Return Me.v_search_value_from
        End Get
        Set(value As Nullable(Of Decimal))
            If Not Me.v_search_value_from.Equals(value) Then
                Me.v_search_value_from = value
                Me.NotifyPropertyChanged("search_value_from")
            End If
        End Set
    End Property


    Private v_search_value_to As Nullable(Of Decimal) = Decimal.Zero
    Public Property search_value_to() As Nullable(Of Decimal)
        Get
            Return Me.v_search_value_to
        End Get
        Set(value As Nullable(Of Decimal))
            If Not Me.v_search_value_to.Equals(value) Then
                Me.v_search_value_to = value
                Me.NotifyPropertyChanged("search_value_to")
            End If
        End Set
    End Property

    Private v_search_note As String
    Public Property search_note() As String
        Get
            Return Me.v_search_note
        End Get
        Set(value As String)
            ' search_note starts as Nothing. Setting "" then counts as no change, because = treats
            ' the two alike.
            If Not Me.v_search_note = value Then
                Me.v_search_note = value
                Me.NotifyPropertyChanged("search_note")
            End If
        End Set
    End Property
    Private v_search_note_exact As Boolean = False

    Public Property search_note_exact() As Boolean
        Get
            Return Me.v_search_note_exact
        End Get
        Set(value As Boolean)
            ' Stored beside search_note and raised only when it flips.
            If Not Me.v_search_note_exact.Equals(value) Then
                Me.v_search_note_exact = value
                Me.NotifyPropertyChanged("search_note_exact")
            End If
        End Set
    End Property
    Private v_aktiv_tag As Boolean = False
    Public Property aktiv_tag() As Boolean
        Get
            Return Me.v_aktiv_tag
        End Get
        Set(value As Boolean)
            If Not Me.v_aktiv_tag.Equals(value) Then
                Me.v_aktiv_tag = value
                Me.NotifyPropertyChanged("aktiv_tag")
            End If
        End Set
    End Property

    Private v_search_tag As Nullable(Of Integer)
    Public Property search_tag() As Nullable(Of Integer)
        Get
            Return Me.v_search_tag
        End Get
        Set(value As Nullable(Of Integer))
            ' Same pattern as the other nullable criteria: empty until set, and no notification
            ' when an empty value is set again.
            If Not Me.v_search_tag.Equals(value) Then
                Me.v_search_tag = value
                Me.NotifyPropertyChanged("search_tag")

            End If
        End Set
    End Property


#End Region

#Region "NVs"
    ''' <summary>
    ''' nv Property für Unterelemente der Suchdefinition
    ''' </summary>
    Private _nv_search_2_searchitem As New ObservableCollection(Of searchitem_v01)
    ''' <summary>
    ''' Overridable, so a derived class can replace the accessors. It starts as an empty collection,
    ''' so a new instance never returns Nothing here. Replacing the collection raises no
    ''' notification.
    ''' </summary>
    Public Overridable Property nv_search_2_searchitem() As ObservableCollection(Of searchitem_v01)
        Get
            Return Me._nv_search_2_searchitem
        End Get
        Set(value As ObservableCollection(Of searchitem_v01))
            Me._nv_search_2_searchitem = value
        End Set
    End Property
#End Region

#Region "Commands"
    ''' <summary>
    ''' The can-execute function is a lambda that reads CanClose each time the command asks. A
    ''' property initializer runs before the constructor body, so the command exists before CanClose
    ''' is set there.
    ''' </summary>
    <NotMapped()> Public Property cmdClose As RelayCommand = New RelayCommand(AddressOf Close, Function() CanClose)

    ''' <summary>
    ''' Set by Close. A view can watch it through the change notification to know the definition was
    ''' closed.
    ''' </summary>
    <NotMapped()> Public Property IsClosed As Boolean
        Get
            Return _isclosed
        End Get
        Set(value As Boolean)
            If Not _isclosed = value Then
                _isclosed = value
                NotifyPropertyChanged("IsClosed")
            End If
        End Set
    End Property
    Private _isclosed As Boolean
    <NotMapped()> Public Property CanClose As Boolean
        Get
            Return _CanClose
        End Get
        Set(value As Boolean)
            ' Raises only on change. Callers that set it False keep cmdClose from executing
            ' whenever the command re-queries.
            If Not _CanClose = value Then
                _CanClose = value
                NotifyPropertyChanged("CanClose")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Defaults to True, so a new definition can be closed straight away.
    ''' </summary>
    Dim _CanClose As Boolean = True
    Public Sub Close()
        ' The setter raises IsClosed only when it moves from False to True. The explicit call
        ' below raises it again, so a repeated Close still produces a notification.
        Me.IsClosed = True
        'Wir invoken bewusst das Event nicht, da die Schließung irgendwie von selbst erfolgt
        NotifyPropertyChanged("IsClosed")
    End Sub


#End Region

#Region "search ergebnisse"
    Public Sub New()
        ' Both values already equal the field defaults, so these setters raise nothing here.
        CanClose = True
        IsClosed = False
        ' The array captures the value SearchResults has at this moment, which is Nothing because
        ' v_searchresults has not been assigned yet.
        _Collections = {SearchResults}

    End Sub
    <NotMapped()> Public Property is_busy As Boolean
        Get
            Return v_busy
        End Get
        Set(value As Boolean)
            ' Unlike the other setters, this one raises on every assignment, even when the value
            ' is unchanged.
            v_busy = value
            Me.NotifyPropertyChanged("is_busy")
        End Set
    End Property
    Private v_busy As Boolean = False
    Private v_searchresults As ListCollectionView
    <NotMapped()> Public Property SearchResults() As ListCollectionView
        Get
            Return Me.v_searchresults

        End Get
        Set(value As ListCollectionView)
            ' SearchResults_Value is summed from this view on each read, so replacing the view
            ' also raises it. Adding or filtering items inside the same view raises neither name.
            Me.v_searchresults = value
            Me.NotifyPropertyChanged("SearchResults")
            Me.NotifyPropertyChanged("SearchResults_Value")
        End Set
    End Property


    Public ReadOnly Property SearchResults_Value() As Decimal
        Get
            ' A Nothing or empty view returns Nothing, which is 0 for a Decimal.
            If Not IsNothing(SearchResults) AndAlso SearchResults.Count > 0 Then

                Dim totamount_temp As Decimal = 0
                ' Enumerating a ListCollectionView and its Count both follow the view's current
                ' filter, so items filtered out are not summed.
                For Each it In SearchResults
                    ' DirectCast needs every item to be a transactions_v01. Any other item type
                    ' throws InvalidCastException. Example: real_totamount values 12.50, -4.00 and
                    ' 1.25 sum to 9.75.
                    totamount_temp += DirectCast(it, transactions_v01).real_totamount

                Next
                Return totamount_temp


            Else
                Return Nothing
            End If
        End Get



    End Property
    Public ReadOnly Property solid_color As SolidColorBrush
        Get
            ' A Nothing color falls back to the brush from the application resources.
            If IsNothing(color) Then
                Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")
            Else
                Try
                    ' Strings such as "#RRGGBB" parse. Unparsable text throws, and the Catch
                    ' returns the same resource brush.
                    Dim col = System.Drawing.ColorTranslator.FromHtml(color)
                    ' Copies the four channels into the WPF colour type that SolidColorBrush
                    ' needs.
                    Dim col_med = System.Windows.Media.Color.FromArgb(col.A, col.R, col.G, col.B)
                    Dim soli As New SolidColorBrush(col_med)
                    Return soli
                Catch ex As System.Exception
                    Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")
                End Try

            End If
        End Get
    End Property
    Public ReadOnly Property symbol_ever As Byte()
        Get
            If symbol Is Nothing Then
                ' Loads the "Search" image from the resources whenever no symbol is stored.
                Return mod_help.ResourceDictionaryImagetoByte("Search")
            Else
                Return symbol
            End If
        End Get
    End Property
    <NotMapped()> Public Property SQLQuery() As String
        Get
            Return v_sql
        End Get
        Set(value As String)
            ' Starts as "". Setting Nothing counts as no change, because = treats the two alike
            ' for strings.
            If Not v_sql = value Then
                v_sql = value
                NotifyPropertyChanged("SQLQuery")
            End If
        End Set
    End Property
    Private v_sql As String = ""
    ''' <summary>
    ''' Aus irgend einem Grund gibt es da Probleme mit der Bindung
    ''' </summary>
    <NotMapped()> Public Property SelectedObject As IList(Of transactions_v01)
        Get
            Return m_SelectedObject
        End Get
        Set(value As IList(Of transactions_v01))
            ' The setter raises no notification. Readers get whatever list was assigned last.
            m_SelectedObject = value
        End Set
    End Property
    Dim m_SelectedObject As IList(Of transactions_v01)
#End Region

#Region "Properties für Search Ergebnisse"
    <NotMapped()> Public Property Stat_Min() As Decimal
        Get
            Return v_stat_min
        End Get
        Set(value As Decimal)
            ' Like the other Stat_* members, it stores a figure supplied by a caller and raises
            ' only when the figure changes.
            If Not v_stat_min = value Then
                v_stat_min = value
                NotifyPropertyChanged("Stat_Min")
            End If
        End Set
    End Property

    Private v_stat_min As Decimal = 0.0
    <NotMapped()> Public Property Stat_Max() As Decimal
        Get
            Return v_stat_max
        End Get
        Set(value As Decimal)
            If Not v_stat_max = value Then
                v_stat_max = value
                NotifyPropertyChanged("Stat_Max")
            End If
        End Set
    End Property

    Private v_stat_max As Decimal = 0.0
    <NotMapped()> Public Property Stat_Sum() As Decimal
        Get
            Return v_stat_sum
        End Get
        Set(value As Decimal)
            If Not v_stat_sum = value Then
                v_stat_sum = value
                NotifyPropertyChanged("Stat_Sum")
            End If
        End Set
    End Property

    Private v_stat_sum As Decimal = 0.0
    <NotMapped()> Public Property Stat_Avg() As Decimal
        Get
            ' The value is stored unrounded and returned rounded to 2 places using Decimal.Round's
            ' default round-half-to-even rule: 2.345 reads as 2.34, and 2.355 reads as 2.36.
            Return Decimal.Round(v_stat_avg, 2)
        End Get
        Set(value As Decimal)
            ' The comparison uses the unrounded stored value. Changing it from 2.341 to 2.342
            ' therefore raises Stat_Avg, although the value read stays 2.34.
            If Not v_stat_avg = value Then
                v_stat_avg = value
                Me.NotifyPropertyChanged("Stat_Avg")
            End If
        End Set
    End Property

    Private v_stat_avg As Decimal = 0.0
    <NotMapped()> Public Property Stat_StdDev() As Decimal
        Get
            ' Rounded on read in the same way as Stat_Avg. The setter below also compares the
            ' unrounded value.
            Return Decimal.Round(v_stat_stddev, 2)
        End Get
        Set(value As Decimal)
            If Not v_stat_stddev = value Then
                v_stat_stddev = value
                Me.NotifyPropertyChanged("Stat_StdDev")
            End If
        End Set
    End Property

    Private v_stat_stddev As Decimal = 0.0
    <NotMapped()> Public Property Stat_Count() As Integer
        Get
            Return v_stat_count
        End Get
        Set(value As Integer)
            ' An Integer count stored as given. Nothing here keeps it in step with
            ' SearchResults.Count.
            If Not v_stat_count = value Then
                v_stat_count = value
                NotifyPropertyChanged("Stat_Count")
            End If
        End Set
    End Property

    Private v_stat_count As Integer = 0

#End Region

    Public ReadOnly Property search_bezeichnung_gal As String
        Get
            ' Example: the default "Neue Suche" is exactly 10 characters and comes back whole,
            ' while "Monatsausgaben" (14) yields "Monatsausg". Nothing comes back as Nothing.
            If search_bezeichnung IsNot Nothing AndAlso search_bezeichnung.Length > 10 Then
                Return search_bezeichnung.Substring(0, 10)
            Else
                Return search_bezeichnung
            End If

        End Get
    End Property

End Class
