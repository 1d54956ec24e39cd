' A category entity, annotated for Entity Framework mapping and built for WPF binding. Each
' settable property keeps its value in a backing field and raises change notifications through
' model_base, often also for read-only properties that depend on it, such as solid_color and
' symbol_ever. Categories form a tree through parent_cat_id and nv_subcats_back, and fullname
' joins the parent's name with the category's own name. Amounts are summed from the linked
' trans_2_kat rows, with "ein" rows added and "aus" rows subtracted. totamount_timespan only holds
' the result of the last totamount_timespan_caluclator call, so that method must run before a
' bound view reads a current figure.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports GalaSoft.MvvmLight
Imports System.Data.Entity
Imports System.ComponentModel
Imports GalaSoft.MvvmLight.Threading
Imports System.Collections.ObjectModel


Public Class category_v01
    Inherits model_base

    ''' <summary>
    ''' Per-column validation indexer. Every read also raises ValidStatus, so anything bound to it
    ''' refreshes each time a column is validated.
    ''' </summary>
    Default Public ReadOnly Property ErrorItem(columnName As String) As String
        Get
            NotifyPropertyChanged("ValidStatus")
            Return GetPropertyValidationError(columnName)
        End Get
    End Property

    <Key>
    Public Property cat_id As Integer
        Get
            Return v_cat_id
        End Get
        Set(ByVal value As Integer)
            If v_cat_id <> value Then
                v_cat_id = value
                NotifyPropertyChanged("cat_id")
            End If
        End Set
    End Property
    Dim v_cat_id As Integer

    <Required(AllowEmptyStrings:=False, ErrorMessage:="Bezeichnung darf nicht leer sein")>
    Public Property bezeichnung As String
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
    Dim v_bezeichnung As String


    Public Property color As String
        Get
            ' When color_use is false, the getter ignores v_color and returns the theme's
            ' TextBrush as text. The stored colour therefore survives turning the flag off and on
            ' again.
            If color_use Then
                Return v_color
            Else
                Return mod_help.ColorBrushFromResources("TextBrush").ToString
            End If
        End Get
        Set(value As String)
            ' The comparison is against v_color, not the getter, so a change is detected even
            ' while color_use is false.
            If v_color <> value Then
                v_color = value
                NotifyPropertyChanged("color")
                NotifyPropertyChanged("solid_color")
            End If
        End Set
    End Property
    Dim v_color As String = "#000000"


    Public Property color_use As Boolean
        Get
            Return v_color_use
        End Get
        Set(ByVal value As Boolean)
            ' Toggling also raises color and solid_color, because both getters depend on this
            ' flag.
            If v_color_use <> value Then
                v_color_use = value
                NotifyPropertyChanged("color_use")
                NotifyPropertyChanged("color")
                NotifyPropertyChanged("solid_color")
            End If
        End Set
    End Property
    Dim v_color_use As Boolean = False

    <MaxLength()>
    Public Property symbol As Byte()
        Get
            Return v_symbol
        End Get
        Set(ByVal value As Byte())
            ' This is a reference comparison. A new array with the same bytes still counts as a
            ' change, but editing the current array in place raises nothing.
            If v_symbol IsNot value Then
                v_symbol = value
                NotifyPropertyChanged("symbol")
                NotifyPropertyChanged("symbol_ever")
            End If
        End Set
    End Property
    Dim v_symbol As Byte()

    Public Property aktiv As Nullable(Of Boolean)
        Get
            Return v_aktiv
        End Get
        Set(value As Nullable(Of Boolean))
            ' Nullable Equals treats two Nothing values as equal, so repeated assignments of
            ' Nothing notify only once.
            If Not v_aktiv.Equals(value) Then
                v_aktiv = value
                NotifyPropertyChanged("aktiv")
            End If
        End Set
    End Property
    Dim v_aktiv As Nullable(Of Boolean) = True

    Public Property parent_cat_id As Nullable(Of Integer)
        Get
            Return v_parent_cat_id
        End Get
        Set(value As Nullable(Of Integer))
            ' Unlike the other setters, this one notifies even when the value is unchanged.
            v_parent_cat_id = value
            NotifyPropertyChanged("parent_cat_id")
        End Set
    End Property
    Dim v_parent_cat_id As Nullable(Of Integer)

    Public Overridable Property nv_subcats As ObservableCollection(Of category_v01) = New ObservableCollection(Of category_v01)

    <ForeignKey("parent_cat_id")>
    Public Property nv_subcats_back As category_v01
        Get
            Return v_nv_subcats_back
        End Get
        Set(ByVal value As category_v01)
            If v_nv_subcats_back IsNot value Then
                v_nv_subcats_back = value
                NotifyPropertyChanged("nv_subcats_back")
            End If
        End Set
    End Property
    Dim v_nv_subcats_back As category_v01
    Public Overridable Property nv_cat_trans2kat As ObservableCollection(Of trans_2_kat) = New ObservableCollection(Of trans_2_kat)
    Public Overridable Property transrep_2_kat2 As ObservableCollection(Of transrep_2_kat) = New ObservableCollection(Of transrep_2_kat)
    Public Overridable Property nv_category_2_budcat As ObservableCollection(Of budget_2_cat_v01) = New ObservableCollection(Of budget_2_cat_v01)
    Public Overridable Property nv_cat_2_transtemp As ObservableCollection(Of transtemp_2_kat) = New ObservableCollection(Of transtemp_2_kat)

    Public ReadOnly Property solid_color As System.Windows.Media.SolidColorBrush
        Get
            ' Falls back to the theme's foreground brush when color is Nothing or when FromHtml
            ' cannot parse the text. For example, "#000000" becomes A=255, R=G=B=0, an opaque
            ' black brush.
            If color Is Nothing Then Return (mod_help.ColorBrushFromResources("IdealForegroundColorBrush"))
            Try
                Dim drawingColor As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(color)
                Dim MediaColor As System.Windows.Media.Color = System.Windows.Media.Color.FromArgb(drawingColor.A, drawingColor.R, drawingColor.G, drawingColor.B)
                Return New System.Windows.Media.SolidColorBrush(MediaColor)
            Catch ex As Exception
                Return (mod_help.ColorBrushFromResources("IdealForegroundColorBrush"))
            End Try
        End Get
    End Property


    Public ReadOnly Property symbol_ever As Byte()
        Get
            ' Falls back to the "Category" resource image when no symbol is stored.
            If symbol Is Nothing Then Return mod_help.ResourceDictionaryImagetoByte("Category")
            Return symbol
        End Get
    End Property

    Public ReadOnly Property fullname As String
        Get
            ' A top-level category shows only its own name; a child shows "Parent - Child". When
            ' parent_cat_id is set, nv_subcats_back must already be loaded.
            If parent_cat_id Is Nothing Then Return bezeichnung
            Return nv_subcats_back.bezeichnung & " - " & bezeichnung
        End Get
    End Property


    Public ReadOnly Property totamount As Decimal
        Get
            If (nv_cat_trans2kat Is Nothing) OrElse (nv_cat_trans2kat.Count = 0) Then Return 0

            ' Rows whose type is neither "ein" nor "aus" are ignored. For example, "ein" amounts
            ' 100 and 50 with an "aus" amount of 30 give 120.
            Dim v_sum1 = nv_cat_trans2kat.Where(Function(x) x.nv_trans_t2k_back.nv_transtyp_trans_back.internal_name = "ein").Sum(Function(x) x.amount)
            Dim v_sum2 = nv_cat_trans2kat.Where(Function(x) x.nv_trans_t2k_back.nv_transtyp_trans_back.internal_name = "aus").Sum(Function(x) x.amount)

            Return v_sum1 - v_sum2

        End Get
    End Property

    Function totamount_timespan_caluclator(v_begin As DateTime, v_end As DateTime) As Decimal
        ' The cached value is reset to 0 before the checks. Any early return therefore leaves
        ' totamount_timespan at 0 without raising a notification.
        v_totamount_timespan = 0
        ' Nothing for a DateTime is DateTime.MinValue, so an unset begin or end date returns 0.
        If v_begin = Nothing Then
            Return 0
        End If
        If v_end = Nothing Then
            Return 0
        End If

        If (nv_cat_trans2kat Is Nothing) OrElse (nv_cat_trans2kat.Count = 0) Then Return 0

        ' Both ends of the date range are inclusive.
        Dim v_sum1 = nv_cat_trans2kat.Where(Function(x) x.nv_trans_t2k_back.nv_transtyp_trans_back.internal_name = "ein" AndAlso (x.nv_trans_t2k_back.datum >= v_begin AndAlso x.nv_trans_t2k_back.datum <= v_end)).Sum(Function(x) x.amount)
        Dim v_sum2 = nv_cat_trans2kat.Where(Function(x) x.nv_trans_t2k_back.nv_transtyp_trans_back.internal_name = "aus" AndAlso (x.nv_trans_t2k_back.datum >= v_begin AndAlso x.nv_trans_t2k_back.datum <= v_end)).Sum(Function(x) x.amount)

        v_totamount_timespan = v_sum1 - v_sum2
        NotifyPropertyChanged("totamount_timespan")
        Return (v_sum1 - v_sum2)

    End Function

    Public ReadOnly Property totamount_timespan As Decimal
        Get
            Return v_totamount_timespan
        End Get
    End Property
    ''' <summary>
    ''' Nothing for a Decimal is 0.
    ''' </summary>
    Dim v_totamount_timespan As Decimal = Nothing

End Class
