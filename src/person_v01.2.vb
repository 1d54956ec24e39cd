' Holds one person record for data binding: scalar fields with private backing variables whose
' setters raise a change notification only when the value really changes, and three collections of
' related transaction records. solid_color, symbol_ever and bezeichnung_gal are computed on every
' read. For that reason the setters of color, symbol and bezeichnung also raise the names of the
' members built from them. totamount_timespan is a cached sum instead. It keeps its value until
' totamount_timespan_caluclator is called, which writes it and raises its change. ErrorItem
' records each validation outcome in the v_haserrors flag it shares with the base class.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.SqlClient
Imports System.Windows.Media
Imports GalaSoft.MvvmLight.Command

''' <summary>
''' Inherits model_base, which supplies NotifyPropertyChanged, the v_haserrors field and the
''' overridable ErrorItem used below.
''' </summary>
Public Class person_v01
    Inherits model_base


    ''' <summary>
    ''' Only the column name "bezeichnung" is checked, and the check tests bezeichnung. Every other column
    ''' returns an empty string. hasErrors is overwritten on each call, so it reflects only the
    ''' column queried last.
    ''' </summary>
    Public Overrides ReadOnly Property ErrorItem(ByVal columnName As String) As String
        Get
            Dim result As String = String.Empty
            Select Case columnName
                Case "bezeichnung"
                    ' IsNullOrEmpty rejects Nothing and "", but a name made only of spaces passes.
                    If String.IsNullOrEmpty(bezeichnung) Then
                        result = "Name darf nicht leer sein"
                    End If

            End Select


            If String.IsNullOrEmpty(result) Then
                v_haserrors = False
            Else
                v_haserrors = True
            End If

            ' hasErrors is raised on every call, changed or not, so a binding on it re-reads after
            ' each validation query.
            Me.NotifyPropertyChanged("hasErrors")
            Return result
        End Get
    End Property

#Region "Properties"
    Private v_pers_id As Integer
    <Key()> Public Property pers_id() As Integer
        Get
            Return Me.v_pers_id
        End Get
        Set(value As Integer)
            ' The key setter raises pers_id only when the number actually differs.
            If Not Me.v_pers_id = value Then
                Me.v_pers_id = value
                Me.NotifyPropertyChanged("pers_id")

            End If

        End Set
    End Property

    Private v_bezeichnung As String
    ''' <summary>
    ''' Name der Person
    ''' </summary>
    Public Property bezeichnung() As String
        Get
            Return Me.v_bezeichnung
        End Get
        Set(value As String)
            ' Visual Basic's = on strings treats Nothing and "" as equal, so switching between
            ' those two values raises nothing.
            If Not Me.v_bezeichnung = value Then
                Me.v_bezeichnung = value
                Me.NotifyPropertyChanged("bezeichnung")
                ' bezeichnung_gal is cut from this field on each read, so its binding must be told
                ' as well.
                Me.NotifyPropertyChanged("bezeichnung_gal")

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
                Me.NotifyPropertyChanged("color")
                ' solid_color is parsed from color on each read, so it is raised together with
                ' color.
                Me.NotifyPropertyChanged("solid_color")

            End If
        End Set
    End Property

    Private v_symbol As Byte()
    ''' <summary>
    ''' Symbol der Person
    ''' </summary>
    <MaxLength()>
    Public Property symbol() As Byte()
        Get
            Return Me.v_symbol
        End Get
        Set(value As Byte())
            ' Is compares references. Assigning a new array with identical bytes still notifies,
            ' while changing bytes inside the current array raises nothing.
            If Not Me.v_symbol Is value Then
                Me.v_symbol = value

                Me.NotifyPropertyChanged("symbol")
                ' symbol_ever substitutes a default image while symbol is Nothing, so it changes
                ' whenever symbol does.
                NotifyPropertyChanged("symbol_ever")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Can hold True (the default for a new object), False or Nothing.
    ''' </summary>
    Private v_aktiv As Nullable(Of Boolean) = True

    ''' <summary>
    ''' Gibt an, ob eine Person aktiv ist.
    ''' </summary>
    ''' <value>Boolean, default = True</value>
    Public Property aktiv() As Nullable(Of Boolean)
        Get
            Return Me.v_aktiv
        End Get
        Set(value As Nullable(Of Boolean))
            ' Nullable Equals treats two empty values as equal, so setting Nothing again when it
            ' is already Nothing raises nothing.
            If Not Me.v_aktiv.Equals(value) Then
                Me.v_aktiv = value

                Me.NotifyPropertyChanged("aktiv")

            End If
        End Set
    End Property


    Private v_predefined As Nullable(Of Boolean) = False
    Public Property predefined As Nullable(Of Boolean)
        Get
            Return v_predefined
        End Get

        Set(value As Nullable(Of Boolean))
            If v_predefined.Equals(value) Then Return
            v_predefined = value
            Me.NotifyPropertyChanged("predefined")

        End Set
    End Property


    Private _nv_person_trans As New ObservableCollection(Of transactions_v01)
    ''' <summary>
    ''' Virtuelle Navigationsproperty zu main_transaktionen. Dient auch als flag zu prüfen, ob diese eager geladen wurden
    ''' </summary>
    Public Overridable Property nv_person_trans() As ObservableCollection(Of transactions_v01)
        Get
            Return Me._nv_person_trans
        End Get
        Set(value As ObservableCollection(Of transactions_v01))
            Me._nv_person_trans = value
        End Set
    End Property

    ''' <summary>
    ''' nv Property für Transaktionen, die der Person zugeordnet sind
    ''' </summary>
    Private _trans_rep As New ObservableCollection(Of transactions_repeat_v01)
    Public Overridable Property trans_rep() As ObservableCollection(Of transactions_repeat_v01)
        Get
            Return Me._trans_rep
        End Get
        Set(value As ObservableCollection(Of transactions_repeat_v01))
            Me._trans_rep = value

        End Set
    End Property


    Private _nv_person_2_transtemp As New ObservableCollection(Of transactions_template_v01)
    ''' <summary>
    ''' nv Property für Transaktionen, die der Person zugeordnet sind
    ''' </summary>
    Public Overridable Property nv_person_2_transtemp() As ObservableCollection(Of transactions_template_v01)
        Get
            Return Me._nv_person_2_transtemp
        End Get
        Set(value As ObservableCollection(Of transactions_template_v01))
            Me._nv_person_2_transtemp = value

        End Set
    End Property

#End Region
    Public ReadOnly Property solid_color As SolidColorBrush
        Get
            ' A Nothing color falls back to the brush stored in the application resources.
            If IsNothing(color) Then
                Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")
            Else
                Try
                    ' FromHtml reads strings such as "#RRGGBB". The default "#000000" gives A=255,
                    ' R=G=B=0, which is opaque black. Text it cannot parse throws and lands in the
                    ' Catch, which returns the resource brush.
                    Dim col = System.Drawing.ColorTranslator.FromHtml(color)
                    ' Copies the channels from the System.Drawing colour into the WPF colour type,
                    ' because SolidColorBrush takes the latter.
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
                Return mod_help.ResourceDictionaryImagetoByte("User")
            Else
                Return symbol
            End If
        End Get
    End Property
    Public Function totamount_timespan_caluclator(v_begin As Date, v_end As Date, v_selected_multiplier As Int16) As Decimal
        ' Comparing a Date with Nothing compares it with Date.MinValue, so passing that value for
        ' either bound takes the early return. An empty or Nothing collection takes it too.
        If v_begin = Nothing OrElse v_end = Nothing OrElse nv_person_trans Is Nothing OrElse nv_person_trans.Count = 0 Then
            v_totamount_timespan = 0
            NotifyPropertyChanged("totamount_timespan")
            ' In a function returning Decimal, Nothing comes back as 0.
            Return Nothing
        End If
        ' Example with both bounds inclusive, selected multiplier 1, and begin and end a month
        ' apart: 20.00 on the begin date (type multiplier 1), 5.00 mid-month (multiplier -1) and
        ' 10.00 on the end date (multiplier 1) sum to 30.00. datum is compared with its time of
        ' day, so if v_end is midnight a transaction later that day is left out.
        ' nv_transtyp_trans_back must be loaded for every transaction inside the range.
        Dim sum = (From x In nv_person_trans Where x.datum >= v_begin AndAlso x.datum <= v_end AndAlso x.nv_transtyp_trans_back.multiplier = v_selected_multiplier Select x.real_totamount).Sum()
        ' Only this function updates totamount_timespan. The early return above resets it
        ' to 0.
        v_totamount_timespan = sum
        NotifyPropertyChanged("totamount_timespan")
        Return sum
    End Function
    Private v_totamount_timespan As Decimal = 0
    Public ReadOnly Property totamount_timespan As Decimal
        Get
            Return v_totamount_timespan
        End Get

    End Property
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Copies values from another person through the setters, which raise notifications while the
    ''' object is being built. The collections and the symbol array are assigned by reference, so
    ''' both instances then share the same objects. predefined is not copied and keeps its default
    ''' False, and totamount_timespan starts at 0.
    ''' </summary>
    Public Sub New(ByVal v_person As person_v01)
        With v_person
            Me.aktiv = .aktiv
            Me.color = .color
            Me.bezeichnung = .bezeichnung
            Me.nv_person_2_transtemp = .nv_person_2_transtemp
            Me.nv_person_trans = .nv_person_trans
            Me.pers_id = .pers_id
            Me.symbol = .symbol
            Me.trans_rep = .trans_rep
        End With
    End Sub
    Public ReadOnly Property bezeichnung_gal As String
        Get
            ' Example: "Familienkasse" (13 characters) yields "Familienka". Names of 10 characters
            ' or fewer, and Nothing, come back unchanged.
            If bezeichnung IsNot Nothing AndAlso bezeichnung.Length > 10 Then
                Return bezeichnung.Substring(0, 10)
            Else
                Return bezeichnung
            End If

        End Get
    End Property
End Class
