' Models a bindable category record: an id, a label, a colour string, an optional symbol image, an
' active flag and an optional link to a parent category. Setters raise change notifications
' through the base class, and derived values (brush, fallback image, full name) are notified along
' with the fields they depend on. The read-only totals sum the linked transaction rows as "ein"
' amounts minus "aus" amounts. totamount_timespan only holds the value stored by the last call to
' totamount_timespan_caluclator, so that method must run with a date range before bindings show a
' range total.
Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Windows.Media

Public Class category_v01
    Inherits model_base

    Private v_cat_id As Int32
    Private v_bezeichnung As String
    ''' <summary>
    ''' Default is a hex string that solid_color parses, so new categories draw black.
    ''' </summary>
    Private v_color As String = "#000000"
    Private v_symbol As Byte()
    Private v_aktiv As Nullable(Of Boolean)
    Private v_parent_cat_id As Nullable(Of Int32)
    Private v_nv_subcats_back As category_v01

    Sub New()
        ' New categories start active; aktiv is nullable only so stored rows can hold no value.
        v_aktiv = True
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Only "bezeichnung" is validated. Every call overwrites v_haserrors, so the flag reflects
    ''' just the most recently queried column.
    ''' </summary>
    Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            Dim v_Result = String.Empty
            Select Case columnName
                Case "bezeichnung"
                    If String.IsNullOrEmpty(bezeichnung) Then v_Result = "Bezeichnung darf nicht leer sein"
            End Select

            If String.IsNullOrEmpty(v_Result) Then
                v_haserrors = False
            Else
                v_haserrors = True
            End If
            NotifyPropertyChanged("hasErrors")
            Return v_Result
        End Get
    End Property

    <Key()>
    Public Property cat_id As Int32
        Get
            Return v_cat_id
        End Get
        Set(ByVal value As Int32)
            ' The early exit keeps bindings from getting notifications when nothing changed.
            If v_cat_id = value Then Exit Property
            v_cat_id = value
            NotifyPropertyChanged("cat_id")
        End Set
    End Property
    Public Property bezeichnung As String
        Get
            Return v_bezeichnung
        End Get
        Set(ByVal value As String)
            If v_bezeichnung = value Then Exit Property
            v_bezeichnung = value
            NotifyPropertyChanged("bezeichnung")
        End Set
    End Property
    Public Property color As String
        Get
            Return v_color
        End Get
        Set(ByVal value As String)
            If v_color = value Then Exit Property
            v_color = value
            NotifyPropertyChanged("color")
            ' solid_color is computed from color, so its bindings must refresh too.
            NotifyPropertyChanged("solid_color")
        End Set
    End Property
    <MaxLength()>
    Public Property symbol As Byte()
        Get
            Return v_symbol
        End Get
        Set(ByVal value As Byte())
            ' This compares references, so assigning a new array with identical bytes still
            ' notifies. symbol_ever depends on symbol, so it is notified as well.
            If v_symbol Is value Then Exit Property
            v_symbol = value
            NotifyPropertyChanged("symbol")
            NotifyPropertyChanged("symbol_ever")
        End Set
    End Property

    Public Property aktiv As Nullable(Of Boolean)
        Get
            Return v_aktiv
        End Get
        Set(ByVal value As Nullable(Of Boolean))
            ' Nullable Equals treats Nothing and Nothing as equal, so clearing an already empty
            ' value does not notify.
            If v_aktiv.Equals(value) Then Exit Property
            v_aktiv = value
            NotifyPropertyChanged("aktiv")
        End Set
    End Property
    Public Property parent_cat_id As Nullable(Of Int32)
        Get
            Return v_parent_cat_id
        End Get
        Set(ByVal value As Nullable(Of Int32))
            ' Unlike the other setters, this always notifies, even when the value is unchanged.
            v_parent_cat_id = value
            NotifyPropertyChanged("parent_cat_id")
        End Set
    End Property

    Public Overridable Property nv_subcats As ObservableCollection(Of category_v01) = New ObservableCollection(Of category_v01)
    ''' <summary>
    ''' The ForeignKey attribute binds this parent navigation to parent_cat_id; nv_subcats holds the
    ''' other side of that link.
    ''' </summary>
    <ForeignKey("parent_cat_id")>
    Public Property nv_subcats_back As category_v01
        Get
            Return v_nv_subcats_back
        End Get
        Set(ByVal value As category_v01)
            If v_nv_subcats_back Is value Then Exit Property
            v_nv_subcats_back = value
            NotifyPropertyChanged("nv_subcats_back")
        End Set
    End Property
    Public Overridable Property nv_cat_trans2kat As ObservableCollection(Of trans_2_kat) = New ObservableCollection(Of trans_2_kat)
    Public Overridable Property transrep_2_kat2 As ObservableCollection(Of transrep_2_kat) = New ObservableCollection(Of transrep_2_kat)
    Public Overridable Property nv_category_2_budcat As ObservableCollection(Of budget_2_cat_v01) = New ObservableCollection(Of budget_2_cat_v01)
    Public Overridable Property nv_cat_2_transtemp As ObservableCollection(Of transtemp_2_kat) = New ObservableCollection(Of transtemp_2_kat)
    Public ReadOnly Property solid_color As SolidColorBrush
        Get
            If color Is Nothing Then
                ' A missing colour falls back to the theme foreground brush.
                Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")
            Else
                Try
                    ' FromHtml turns "#FF0000" into A=255, R=255, G=0, B=0, which is copied into a
                    ' WPF colour. Unparseable strings throw and land in the Catch fallback.
                    Dim v_color = System.Drawing.ColorTranslator.FromHtml(color)
                    Dim color_new = System.Windows.Media.Color.FromArgb(v_color.A, v_color.R, v_color.G, v_color.B)
                    Return New SolidColorBrush(color_new)
                Catch ex As Exception
                    Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")
                End Try
            End If
        End Get
    End Property
    Public ReadOnly Property symbol_ever As Byte()
        Get
            If symbol Is Nothing Then
                ' Categories without their own image show the shared resource image, so bindings
                ' never get Nothing.
                Return mod_help.ResourceDictionaryImagetoByte("Category")
            Else
                Return symbol
            End If
        End Get
    End Property

    Public ReadOnly Property fullname As String
        Get
            If parent_cat_id Is Nothing Then
                Return bezeichnung
            Else
                ' For example, parent "Auto" and child "Tanken" give "Auto - Tanken".
                ' nv_subcats_back must be loaded whenever parent_cat_id is set.
                Return String.Concat(nv_subcats_back.bezeichnung, " - ", bezeichnung)
            End If
        End Get
    End Property

    Public ReadOnly Property totamount As Decimal
        Get

            'meine rückgabe von allen transaktionen dieser kategorie
            If nv_cat_trans2kat Is Nothing OrElse nv_cat_trans2kat.Count = 0 Then
                ' Without linked rows the total is zero rather than an empty sum.
                Return 0
            Else
                'ausgabe des betrages die ein und ausgaben werden beachtet. ausgab -rückgabe -> gesamtbetrag
                Dim rback = nv_cat_trans2kat.Where(Function(x) x.nv_trans_t2k_back.nv_transtyp_trans_back.internal_name = "ein").Sum(Function(x) x.amount) - _
                    nv_cat_trans2kat.Where(Function(x) x.nv_trans_t2k_back.nv_transtyp_trans_back.internal_name = "aus").Sum(Function(x) x.amount)

                ' With links of "ein" 100 and "aus" 30, the result is 70. Rows whose type has any
                ' other internal_name are ignored.
                Return rback
            End If
        End Get
    End Property

    ''' <summary>
    ''' Both bounds are inclusive. The stored value is reset first, so a call with no linked rows
    ''' leaves it at 0 without raising a notification.
    ''' </summary>
    Public Function totamount_timespan_caluclator(v_begin As Date, v_end As Date) As Decimal

        v_totamount_timespan = Nothing
        ' Date's default value means "unset". Nothing becomes 0 as the Decimal result, but no
        ' notification is raised.
        If v_begin = Nothing OrElse v_end = Nothing Then Return Nothing
        'meine rückgabe von allen transaktionen dieser kategorie
        If nv_cat_trans2kat Is Nothing OrElse nv_cat_trans2kat.Count = 0 Then
            Return 0
        Else
            'ausgabe des betrages die ein und ausgaben werden beachtet. ausgab -rückgabe -> gesamtbetrag
            Dim rback = nv_cat_trans2kat.Where(Function(x) x.nv_trans_t2k_back.nv_transtyp_trans_back.internal_name = "ein" AndAlso x.nv_trans_t2k_back.datum >= v_begin AndAlso x.nv_trans_t2k_back.datum <= v_end).Sum(Function(x) x.amount) - _
                nv_cat_trans2kat.Where(Function(x) x.nv_trans_t2k_back.nv_transtyp_trans_back.internal_name = "aus" AndAlso x.nv_trans_t2k_back.datum >= v_begin AndAlso x.nv_trans_t2k_back.datum <= v_end).Sum(Function(x) x.amount)
            ' The stored value and notification let bindings to totamount_timespan show this
            ' result.
            v_totamount_timespan = rback
            NotifyPropertyChanged("totamount_timespan")

            Return rback
        End If
    End Function

    ''' <summary>
    ''' Holds the result of the last totamount_timespan_caluclator call. It starts at 0.
    ''' </summary>
    Dim v_totamount_timespan As Decimal = 0
    Public ReadOnly Property totamount_timespan As Decimal
        Get
            Return v_totamount_timespan
        End Get
    End Property

#End Region


End Class
