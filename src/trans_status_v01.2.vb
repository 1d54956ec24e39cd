' Models a transaction status as a persisted entity with a key, a name, a colour string, an
' optional image, active and predefined flags and a shortcut. Its navigation collections link it
' to transactions, repeat rules and templates. The colour and symbol setters also notify their
' derived display properties, solid_color and symbol_ever, so bindings on those refresh too.
' solid_color and symbol_ever fall back to resource values when the stored data is missing or
' unusable. amount is marked NotMapped, so it lives only in memory, and ErrorItem provides
' per-column validation for bezeichnung.
Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Windows.Media

Public Class trans_status_v01
    Inherits model_base

#Region "Properties"

    Public Sub New()
        MyBase.New
    End Sub

    Dim v_status_id As Integer
    <Key>
    Public Property status_id As Integer
        Get
            Return v_status_id
        End Get
        Set(value As Integer)
            If v_status_id <> value Then
                v_status_id = value
                NotifyPropertyChanged("status_id")
            End If
        End Set
    End Property

    Dim v_bezeichnung As String
    Public Property bezeichnung As String
        Get
            Return v_bezeichnung
        End Get
        Set(value As String)
            If v_bezeichnung <> value Then
                v_bezeichnung = value
                NotifyPropertyChanged("bezeichnung")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The default "#000000" parses in solid_color to opaque black, so a new status has a usable
    ''' colour before one is chosen.
    ''' </summary>
    Dim v_color As String = "#000000"
    Public Property color As String
        Get
            Return v_color
        End Get
        Set(value As String)
            If v_color <> value Then
                v_color = value
                NotifyPropertyChanged("color")
                ' solid_color is computed from color, so its binding is told to refresh as well.
                NotifyPropertyChanged("solid_color")
            End If
        End Set
    End Property

    Dim v_symbol As Byte()
    ''' <summary>
    ''' MaxLength without a length lets the image bytes use the largest size the store supports.
    ''' </summary>
    <MaxLength>
    Public Property symbol As Byte()
        Get
            Return v_symbol
        End Get
        Set(value As Byte())
            ' The comparison is by reference, so assigning a new array with identical bytes still
            ' counts as a change and raises notifications.
            If Not v_symbol Is value Then
                v_symbol = value
                NotifyPropertyChanged("symbol")
                ' symbol_ever depends on symbol, so it is refreshed here as well.
                NotifyPropertyChanged("symbol_ever")
            End If
        End Set
    End Property

    Dim v_aktiv As Boolean? = True
    Public Property aktiv As Boolean?
        Get
            Return v_aktiv
        End Get
        Set(value As Boolean?)
            ' Nullable Equals treats two Nothing values as equal and Nothing as different from
            ' True or False. This makes switching between unset and a value count as a change.
            If Not v_aktiv.Equals(value) Then
                v_aktiv = value
                NotifyPropertyChanged("aktiv")
            End If
        End Set
    End Property

    Dim v_predefined As Boolean? = False
    Public Property predefined As Boolean?
        Get
            Return v_predefined
        End Get
        Set(value As Boolean?)
            If Not v_predefined.Equals(value) Then
                v_predefined = value
                NotifyPropertyChanged("predefined")
            End If
        End Set
    End Property

    Dim v_shortcut_key As String
    Public Property shortcut_key As String
        Get
            Return v_shortcut_key
        End Get
        Set(value As String)
            If v_shortcut_key <> value Then
                v_shortcut_key = value
                NotifyPropertyChanged("shortcut_key")
            End If
        End Set
    End Property


    Public Overridable Property nv_transstatus_trans As ObservableCollection(Of transactions_v01) = New ObservableCollection(Of transactions_v01)
    Public Overridable Property trans_reps As ObservableCollection(Of transactions_repeat_v01) = New ObservableCollection(Of transactions_repeat_v01)
    Public Overridable Property nv_transstatus_2_transtemp As ObservableCollection(Of transactions_template_v01) = New ObservableCollection(Of transactions_template_v01)

    Dim v_amount As Decimal = 0
    ''' <summary>
    ''' NotMapped keeps this value out of the database, so it is lost when the entity is reloaded.
    ''' </summary>
    <NotMapped>
    Public Property amount As Decimal
        Get
            Return v_amount
        End Get
        Set(value As Decimal)
            If v_amount <> value Then
                v_amount = value
                NotifyPropertyChanged("amount")
                Debug.Print("trans_status_v01 amount changed to: " & v_amount.ToString)
            End If
        End Set
    End Property

    Public ReadOnly Property solid_color As SolidColorBrush
        Get
            ' A missing colour uses the themed foreground brush instead of attempting a parse.
            If color Is Nothing Then Return ColorBrushFromResources("IdealForegroundColorBrush")
            Try
                ' FromHtml accepts hex strings such as "#FF0000" as well as colour names. Text it
                ' cannot parse throws, and the Catch below turns that into the themed brush.
                Dim oSDrawingcolor = System.Drawing.ColorTranslator.FromHtml(color)
                ' The channels are copied across because System.Drawing and WPF use different
                ' Color types.
                Dim oSolidColor = System.Windows.Media.Color.FromArgb(oSDrawingcolor.A, oSDrawingcolor.R, oSDrawingcolor.G, oSDrawingcolor.B)
                Dim brush = New SolidColorBrush(oSolidColor)
                Return brush
            Catch ex As Exception
                Return ColorBrushFromResources("IdealForegroundColorBrush")
            End Try
        End Get
    End Property

    Public ReadOnly Property symbol_ever As Byte()
        Get
            If symbol Is Nothing Then
                ' Without its own image, the status shows the shared "Status" resource image.
                Return ResourceDictionaryImagetoByte("Status")
            Else
                Return symbol
            End If
        End Get
    End Property


    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            Dim result As String = String.Empty
            ' Only bezeichnung is checked; every other column name yields an empty message.
            Select Case columnName
                Case "bezeichnung"
                    If (String.IsNullOrEmpty(bezeichnung)) Then
                        result = "Bezeichnung darf nicht leer sein"
                    End If
            End Select
            ' v_haserrors follows only the column just queried. Querying any column other than
            ' bezeichnung sets it to False, even when bezeichnung is empty.
            If String.IsNullOrEmpty(result) Then
                Me.v_haserrors = False
            Else
                Me.v_haserrors = True
            End If
            NotifyPropertyChanged("hasErrors")
            Return result
        End Get
    End Property

#End Region

End Class
