' Entity for a transaction status with a name, colour, optional symbol image, flags and a shortcut
' key, plus navigation collections to the transactions, repeat transactions and templates that use
' it. Two read-only properties turn stored data into display values. solid_color parses the colour
' string into a WPF brush, and symbol_ever substitutes a resource image when no symbol is stored.
' The setters of color and symbol also notify these dependent properties. amount is unmapped and
' holds only what is assigned to it.
Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Public Class trans_status_v01
    Inherits model_base
    ''' <summary>
    ''' Raises ValidStatus on every lookup so that property is re-read, then returns the base's
    ''' validation text for the column.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            NotifyPropertyChanged("ValidStatus")
            Return MyBase.GetPropertyValidationError(columnName)
        End Get
    End Property
    Private v_status_id As Integer
    <Key()>
    Public Property status_id() As Integer
        Get
            Return v_status_id
        End Get
        Set(value As Integer)
            If v_status_id = value Then Exit Property
            v_status_id = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private v_bezeichnung As String
    ''' <summary>
    ''' With AllowEmptyStrings set to False, Nothing, an empty string and a whitespace-only string
    ''' all fail validation.
    ''' </summary>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Bezeichnung darf nicht leer sein")>
    Public Property bezeichnung() As String
        Get
            Return v_bezeichnung
        End Get
        Set(value As String)
            ' VB's = operator treats Nothing and an empty string as equal, so switching between
            ' them neither stores the value nor notifies.
            If v_bezeichnung = value Then Exit Property
            v_bezeichnung = value
            NotifyPropertyChanged()
        End Set
    End Property
    ''' <summary>
    ''' Defaults to black in #RRGGBB form. Any string that ColorTranslator.FromHtml accepts,
    ''' including named colours, produces a brush.
    ''' </summary>
    Private v_color As String = "#000000"
    Public Property color() As String
        Get
            Return v_color
        End Get
        Set(value As String)
            If v_color = value Then Exit Property
            v_color = value
            NotifyPropertyChanged()
            ' solid_color is computed from color, so bindings to it need their own notification.
            NotifyPropertyChanged(NameOf(solid_color))
        End Set
    End Property
    Private v_symbol As Byte()
    ''' <summary>
    ''' MaxLength without a length asks for the largest column size the database allows.
    ''' </summary>
    <MaxLength()>
    Public Property symbol() As Byte()
        Get
            Return v_symbol
        End Get
        Set(value As Byte())
            ' The comparison is by reference, so assigning a new array with identical bytes still
            ' notifies.
            If v_symbol Is value Then Exit Property
            v_symbol = value
            NotifyPropertyChanged()
            NotifyPropertyChanged(NameOf(symbol_ever))
        End Set
    End Property

    Private v_aktiv As Boolean? = True
    Public Property aktiv() As Boolean?
        Get
            Return v_aktiv
        End Get
        Set(value As Boolean?)
            ' Equals on a Nullable compares values: Nothing to Nothing counts as no change, while
            ' Nothing to False counts as a change.
            If v_aktiv.Equals(value) Then Exit Property
            v_aktiv = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private v_predefined As Boolean? = False
    Public Property predefined() As Boolean?
        Get
            Return v_predefined
        End Get
        Set(value As Boolean?)
            If v_predefined.Equals(value) Then Exit Property
            v_predefined = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private v_shortcut_key As String
    Public Property shortcut_key() As String
        Get
            Return v_shortcut_key
        End Get
        Set(value As String)
            If v_shortcut_key = value Then Exit Property
            v_shortcut_key = value
            NotifyPropertyChanged()
        End Set
    End Property


    ''' <summary>
    ''' The setter swaps the collection without raising any notification.
    ''' </summary>
    Private _nv_transstatus_trans As New ObservableCollection(Of transactions_v01)
    Public Overridable Property nv_transstatus_trans() As ObservableCollection(Of transactions_v01)
        Get
            Return _nv_transstatus_trans
        End Get
        Set(value As ObservableCollection(Of transactions_v01))
            _nv_transstatus_trans = value
        End Set
    End Property
    Private _trans_reps As New ObservableCollection(Of transactions_repeat_v01)
    Public Overridable Property trans_reps() As ObservableCollection(Of transactions_repeat_v01)
        Get
            Return _trans_reps
        End Get
        Set(value As ObservableCollection(Of transactions_repeat_v01))
            _trans_reps = value
        End Set
    End Property
    Private _nv_transstatus_2_transtemp As New ObservableCollection(Of transactions_template_v01)
    Public Overridable Property nv_transstatus_2_transtemp() As ObservableCollection(Of transactions_template_v01)
        Get
            Return _nv_transstatus_2_transtemp
        End Get
        Set(value As ObservableCollection(Of transactions_template_v01))
            _nv_transstatus_2_transtemp = value
        End Set
    End Property


    Public ReadOnly Property solid_color() As System.Windows.Media.SolidColorBrush
        Get
            ' A colour of Nothing falls back to the theme's foreground brush, and an unparsable
            ' string reaches the same fallback through the catch.
            If color Is Nothing Then
                Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")
            End If
            Try
                ' System.Drawing and WPF use different colour types, so the ARGB channels are
                ' copied across; for example, #FF0000 gives A=255, R=255, G=0, B=0.
                Dim col As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(color)
                Dim colw As System.Windows.Media.Color = System.Windows.Media.Color.FromArgb(col.A, col.R, col.G, col.B)
                Return New System.Windows.Media.SolidColorBrush(colw)
            Catch ex As Exception
                Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")
            End Try
        End Get
    End Property
    Public ReadOnly Property symbol_ever() As Byte()
        Get
            ' A missing symbol is replaced by the image resource named Status, so callers get a
            ' byte array in place of Nothing.
            If symbol Is Nothing Then
                Return mod_help.ResourceDictionaryImagetoByte("Status")
            End If
            Return symbol
        End Get
    End Property

    Private v_amount As Decimal = 0
    <NotMapped>
    Public Property amount() As Decimal
        Get
            Return v_amount
        End Get
        Set(value As Decimal)
            If v_amount = value Then Exit Property
            v_amount = value
            NotifyPropertyChanged()
        End Set
    End Property


End Class
