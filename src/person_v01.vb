' Models a person entity for data binding and persistence, adding display helpers on top of the
' model_base edit and validation support. Setters raise PropertyChanged for their own name and for
' the computed properties that depend on them (bezeichnung_gal, color, solid_color, symbol_ever),
' so bound views refresh derived values. Three ObservableCollection properties hold related
' transactions, repeat entries and templates. totamount_timespan_caluclator sums matching
' transactions over a date range and caches the sum in totamount_timespan. The copy constructor
' fills a new instance from an existing one through the public setters.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Runtime.CompilerServices
Imports System.Windows.Media

Public Class person_v01 : Inherits model_base

    Default Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            ' Every column error lookup also signals ValidStatus, so a view bound to it queries
            ' IsValid again after each check.
            NotifyPropertyChanged("ValidStatus")
            Return GetPropertyValidationError(columnName)
        End Get
    End Property
    ''' <summary>
    ''' Key marks pers_id as the entity key.
    ''' </summary>
    <Key>
    Public Property pers_id As Integer
        Get
            Return v_pers_id
        End Get
        Set(value As Integer)
            If v_pers_id <> value Then
                v_pers_id = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_pers_id As Integer
    ''' <summary>
    ''' With AllowEmptyStrings False, Nothing, an empty string and a whitespace-only string all fail
    ''' validation with this message.
    ''' </summary>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Bezeichnung darf nicht leer sein")>
    Public Property bezeichnung() As String
        Get
            Return Me.v_bezeichnung
        End Get
        Set(ByVal value As String)
            ' Visual Basic's string <> treats Nothing and the empty string as equal, so switching
            ' between them raises no notification.
            If Me.v_bezeichnung <> value Then
                v_bezeichnung = value
                NotifyPropertyChanged()
                NotifyPropertyChanged("bezeichnung_gal")
            End If
        End Set
    End Property
    Private v_bezeichnung As String

    Public Property color() As String

        Get
            ' When color_use is False, the getter ignores the stored value and returns the text of
            ' the brush mod_help gives for "TextBrush". v_color is kept for when color_use is
            ' switched back on.
            If color_use = True Then
                Return v_color
            Else
                Return mod_help.ColorBrushFromResources("TextBrush").ToString
            End If
        End Get
        Set(ByVal value As String)
            ' Compares against the stored field, not the getter, so a value set while color_use is
            ' False is kept and appears only once color_use becomes True.
            If v_color <> value Then
                v_color = value
                NotifyPropertyChanged()
                NotifyPropertyChanged("solid_color")
            End If
        End Set
    End Property
    ''' <summary>
    ''' New instances start with black stored, but the getter shows it only while color_use is True.
    ''' </summary>
    Dim v_color As String = "#000000"

    Public Property color_use() As Boolean
        Get
            Return Me.v_color_use
        End Get
        Set(ByVal value As Boolean)
            If Me.v_color_use <> value Then
                v_color_use = value
                NotifyPropertyChanged()
                ' The color getter's output depends on this flag, so both color and solid_color
                ' are signalled.
                NotifyPropertyChanged("color")
                NotifyPropertyChanged("solid_color")
            End If
        End Set
    End Property
    Private v_color_use As Boolean = False

    ''' <summary>
    ''' MaxLength without an argument asks for the largest length the store allows.
    ''' </summary>
    <MaxLength()>
    Public Property symbol() As Byte()
        Get
            Return Me.v_symbol
        End Get
        Set(ByVal value As Byte())
            ' Compares references, so assigning a new array with identical bytes still raises
            ' notifications.
            If Me.v_symbol IsNot value Then
                v_symbol = value
                NotifyPropertyChanged()
                NotifyPropertyChanged("symbol_ever")
            End If
        End Set
    End Property
    Private v_symbol As Byte()
    Public Property aktiv() As System.Nullable(Of Boolean)
        Get
            Return Me.v_aktiv
        End Get
        Set(ByVal value As System.Nullable(Of Boolean))
            ' Nullable Equals treats two Nothing values as equal and otherwise compares values.
            ' Nothing to False notifies; True to True does not.
            If Me.v_aktiv.Equals(value) = False Then
                v_aktiv = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    ''' <summary>
    ''' New persons start active (True); predefined starts False.
    ''' </summary>
    Dim v_aktiv As New Nullable(Of Boolean)(True)
    Public Property predefined() As System.Nullable(Of Boolean)
        Get
            Return Me.v_predefined
        End Get
        Set(ByVal value As System.Nullable(Of Boolean))
            If Me.v_predefined.Equals(value) = False Then
                v_predefined = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_predefined As New Nullable(Of Boolean)(False)
    ''' <summary>
    ''' The collection setters raise no notification, so replacing a whole collection is not seen by
    ''' bindings to the property itself.
    ''' </summary>
    Public Overridable Property nv_person_trans() As ObservableCollection(Of transactions_v01)
        Get
            Return Me._nv_person_trans
        End Get
        Set(ByVal value As ObservableCollection(Of transactions_v01))
            Me._nv_person_trans = value
        End Set
    End Property
    Private _nv_person_trans As New ObservableCollection(Of transactions_v01)
    Public Overridable Property trans_rep() As ObservableCollection(Of transactions_repeat_v01)
        Get
            Return Me._trans_rep
        End Get
        Set(ByVal value As ObservableCollection(Of transactions_repeat_v01))
            Me._trans_rep = value
        End Set
    End Property
    Private _trans_rep As New ObservableCollection(Of transactions_repeat_v01)

    Public Overridable Property nv_person_2_transtemp() As ObservableCollection(Of transactions_template_v01)
        Get
            Return Me._nv_person_2_transtemp
        End Get
        Set(ByVal value As ObservableCollection(Of transactions_template_v01))
            Me._nv_person_2_transtemp = value
        End Set
    End Property
    Private _nv_person_2_transtemp As New ObservableCollection(Of transactions_template_v01)

    Public ReadOnly Property solid_color As SolidColorBrush
        Get
            ' A Nothing color falls back to the IdealForegroundColorBrush resource.
            If color Is Nothing Then
                Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")
            Else
                Try
                    ' For "#FF0000", FromHtml yields A 255, R 255, G 0, B 0, which are copied
                    ' channel by channel into a WPF Color. Any exception from parsing falls back
                    ' to the same resource brush.
                    Dim drawing_color = System.Drawing.ColorTranslator.FromHtml(color)
                    Dim VisualColor = System.Windows.Media.Color.FromArgb(drawing_color.A, drawing_color.R, drawing_color.G, drawing_color.B)

                    Return New System.Windows.Media.SolidColorBrush(VisualColor)
                Catch ex As Exception
                    Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")

                End Try
            End If
        End Get
    End Property

    Public ReadOnly Property symbol_ever As Byte()
        Get
            ' Without a stored symbol, the bytes of the "User" resource image are returned, so
            ' views always get image data.
            If symbol Is Nothing Then
                Return mod_help.ResourceDictionaryImagetoByte("User")
            Else
                Return symbol
            End If
        End Get
    End Property

    Public Function totamount_timespan_caluclator(v_begin As DateTime, v_end As DateTime, v_selected_multiplier As Int16) As Decimal

        ' A DateTime equal to Nothing is DateTime.MinValue. These early returns give 0 and
        ' totamount_timespan is reset to 0.
        v_totamount_timespan = 0
        If v_begin = Nothing Then Return Nothing
        If v_end = Nothing Then Return Nothing
        If nv_person_trans Is Nothing OrElse nv_person_trans.Count = 0 Then Return Nothing

        ' Sums real_totamount over transactions whose datum lies between v_begin and v_end
        ' inclusive and whose transaction type multiplier equals v_selected_multiplier. For
        ' example, two matching entries of 10 and 20 plus one outside the range give 30, and no
        ' match gives 0.
        Dim caluclated_amount = Aggregate x In nv_person_trans Where x.datum >= v_begin AndAlso x.datum <= v_end AndAlso x.nv_transtyp_trans_back.multiplier = v_selected_multiplier Into Sum(x.real_totamount)

        v_totamount_timespan = caluclated_amount
        ' Only this path signals the change; the early returns reset the cached value without
        ' notification.
        NotifyPropertyChanged("totamount_timespan")

        Return caluclated_amount
    End Function
    ''' <summary>
    ''' Holds the result of the last totamount_timespan_caluclator call.
    ''' </summary>
    Public ReadOnly Property totamount_timespan As Decimal
        Get
            Return v_totamount_timespan
        End Get

    End Property

    Dim v_totamount_timespan As Decimal = 0.0
    ''' <summary>
    ''' Leaves the field defaults: aktiv True, predefined False, color black and empty collections.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(v_person As person_v01)
        ' The collections are shared by reference, not copied. predefined is not
        ' copied. color takes the getter result, so with color_use False the theme colour becomes
        ' the stored value.
        Dim true_person As person_v01 = v_person

        Me.aktiv = true_person.aktiv
        Me.color_use = true_person.color_use
        Me.color = true_person.color
        Me.bezeichnung = true_person.bezeichnung
        Me.nv_person_2_transtemp = true_person.nv_person_2_transtemp
        Me.nv_person_trans = true_person.nv_person_trans
        ' The copy gets the same key value as the source.
        Me.pers_id = true_person.pers_id
        Me.symbol = true_person.symbol
        Me.trans_rep = true_person.trans_rep
    End Sub

    Public ReadOnly Property bezeichnung_gal As String
        Get

            ' Caps the display name at 10 characters, so "Haushaltskasse" becomes "Haushaltsk".
            ' Nothing and shorter names pass through unchanged.
            If Me.bezeichnung IsNot Nothing AndAlso Me.bezeichnung.Length > 10 Then
                Return Me.bezeichnung.Substring(0, 10)
            Else
                Return Me.bezeichnung
            End If


        End Get
    End Property

End Class
