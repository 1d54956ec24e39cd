' Holds one transaction template record that is mapped through DataAnnotations attributes and
' bound to WPF views through model_base change notification. Scalar ids pair with ForeignKey
' navigation properties to konto_v01, trans_typ_v01, trans_status_v01, receiver_v01 and
' person_v01, while two ObservableCollections hold transtemp_2_kat lines and transtemp_tag_v01
' entries. The constructor subscribes to both collections so that any add, remove or reset
' re-announces the derived totals and category texts. ErrorItem adds one cross-field rule for
' to_konto_id on top of GetPropertyValidationError. The read-only properties compute brushes,
' tooltip, amounts and shortened texts from the stored fields on every read and cache nothing.
Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Data

Public Class transactions_template_v01
    Inherits model_base

    Public Sub New()
        MyBase.New()

        ' VB runs field initializers after MyBase.New and before this line, so both collections
        ' already exist here and neither entry is Nothing.
        Dim _Collections() As System.Collections.Specialized.INotifyCollectionChanged = {nv_transtemp_2_kat, nv_transtemp_2_tag}
        ' The lambda attaches Collection_CollectionChanged to one collection and is passed to
        ' CollectionX.ForEach with the array, so a later change in either collection reaches the
        ' same handler.
        System.Collections.Generic.CollectionX.ForEach(_Collections, Sub(c) AddHandler c.CollectionChanged, AddressOf Collection_CollectionChanged)

    End Sub

    ''' <summary>
    ''' CollectionChanged fires only when items are added, removed, replaced, moved or reset, so
    ''' editing the amount inside an existing transtemp_2_kat item does not reach this handler.
    ''' </summary>
    Public Sub Collection_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)

        ' real_totamount is announced with neutral_totamount because it is computed as
        ' neutral_totamount times the type multiplier, and the two _str properties format these
        ' values.
        NotifyPropertyChanged("real_totamount")
        NotifyPropertyChanged("neutral_totamount")
        NotifyPropertyChanged("real_totamount_str")
        NotifyPropertyChanged("neutral_totamount_str")
        NotifyPropertyChanged("list_categories")
        NotifyPropertyChanged("single_category_marker")

    End Sub
#Region "Error-Handling"

    ''' <summary>
    ''' Bindings query this indexer per property name, so for each column it returns either one
    ''' message or an empty string.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String

        Get
            ' Only to_konto_id gets the custom rule, and every other name falls through to the
            ' base validation in the final Else.
            If columnName = "to_konto_id" Then
                If Not transtyp_id = 0 Then
                    ' The target account is required only when transtyp_id is 3, so for any other
                    ' type, or while the type is still 0, a Nothing to_konto_id passes.
                    If transtyp_id = 3 Then
                        If to_konto_id Is Nothing Then
                            ' On this error path ValidStatus is not raised, unlike the three
                            ' success paths below.
                            Return "Bei einer Transferbuchung muss ein Zielkonto angegeben werden"
                        Else
                            Me.NotifyPropertyChanged("ValidStatus")
                            Return String.Empty
                        End If
                    Else
                        Me.NotifyPropertyChanged("ValidStatus")
                        Return String.Empty
                    End If
                Else
                    Me.NotifyPropertyChanged("ValidStatus")
                    Return String.Empty
                End If
            Else
                Me.NotifyPropertyChanged("ValidStatus")
                ' The base check receives the attribute rules declared on the properties below,
                ' such as Required and Range.
                Return GetPropertyValidationError(columnName)
            End If

        End Get
    End Property
#End Region
#Region "Normale Properties"

    ''' <summary>
    ''' transtemp_id is marked as the key; the setter only notifies when the value really changes.
    ''' </summary>
    <Key>
    Public Property transtemp_id() As Integer
        Get
            Return v_transtemp_id
        End Get
        Set(value As Integer)
            If Not v_transtemp_id = value Then
                v_transtemp_id = value
                NotifyPropertyChanged("transtemp_id")
            End If

        End Set
    End Property
    Private v_transtemp_id As Integer

    Public Property totamount() As Decimal
        Get
            Return v_totamount
        End Get
        Set(value As Decimal)
            If Not v_totamount = value Then
                v_totamount = value
                NotifyPropertyChanged("totamount")
            End If

        End Set
    End Property
    Private v_totamount As Decimal = 0


    Public Property comment() As String
        Get
            Return v_comment
        End Get
        Set(value As String)
            ' VB string equality treats Nothing and "" as equal, so switching between them neither
            ' stores the new value nor raises a notification.
            If Not v_comment = value Then
                v_comment = value
                NotifyPropertyChanged("comment")
            End If

        End Set
    End Property
    Private v_comment As String

    ''' <summary>
    ''' With AllowEmptyStrings False, an empty bezeichnung fails just like a missing one.
    ''' </summary>
    <Required(AllowEmptyStrings:=False, ErrorMessage:="Bezeichnung darf nicht leer sein")>
    Public Property bezeichnung() As String
        Get
            Return v_bezeichnung
        End Get
        Set(value As String)
            If Not v_bezeichnung = value Then
                v_bezeichnung = value
                NotifyPropertyChanged("bezeichnung")
                ' bezeichnung_gal is derived from this value, so it is re-announced here.
                NotifyPropertyChanged("bezeichnung_gal")
            End If

        End Set
    End Property
    Private v_bezeichnung As String


    Public Property color() As String
        Get
            Return v_color
        End Get
        Set(value As String)
            If Not (v_color = value) Then
                v_color = value
                NotifyPropertyChanged("color")
            End If

        End Set
    End Property
    ''' <summary>
    ''' New templates start with this colour string, which solid_color turns into an opaque black
    ''' brush.
    ''' </summary>
    Private v_color As String = "#000000"


    <MaxLength>
    Public Property symbol() As Byte()
        Get
            Return v_symbol
        End Get

        Set(value As Byte())
            ' The check compares references, so assigning a new array with identical bytes still
            ' raises both notifications, and symbol_ever follows because it falls back when symbol
            ' is Nothing.
            If Not v_symbol Is value Then
                v_symbol = value
                NotifyPropertyChanged("symbol")
                NotifyPropertyChanged("symbol_ever")
            End If


        End Set
    End Property
    Private v_symbol As Byte()


    ''' <summary>
    ''' The Range of 1 to Integer.MaxValue makes the default 0 count as not set.
    ''' </summary>
    <Required(), Range(1, Integer.MaxValue, ErrorMessage:="Konto muss angegeben sein")>
    Public Property konto_id() As Integer
        Get
            Return v_konto_id
        End Get
        Set(value As Integer)
            If Not v_konto_id = value Then
                v_konto_id = value
                NotifyPropertyChanged("konto_id")
            End If

        End Set
    End Property
    Private v_konto_id As Integer

    Public Property to_konto_id() As Integer?
        Get
            Return v_to_konto_id
        End Get
        Set(value As Integer?)
            ' Unlike the other setters this one has no equality check, so each assignment raises
            ' to_konto_id even when the value is unchanged.
            v_to_konto_id = value
            NotifyPropertyChanged("to_konto_id")
        End Set
    End Property
    Private v_to_konto_id As Integer?

    ''' <summary>
    ''' As with konto_id, 0 fails the Range check, and ErrorItem also treats 0 as no type chosen.
    ''' </summary>
    <Required(), Range(1, Integer.MaxValue, ErrorMessage:="Typ muss angegeben sein")>
    Public Property transtyp_id() As Integer
        Get
            Return v_transtyp_id
        End Get
        Set(value As Integer)
            If Not v_transtyp_id = value Then
                v_transtyp_id = value
                NotifyPropertyChanged("transtyp_id")
            End If
        End Set
    End Property
    Private v_transtyp_id As Integer

    Public Property transstatus_id() As Integer?
        Get
            Return v_transstatus_id
        End Get
        Set(value As Integer?)
            ' The OrElse branch lets an assignment run while the stored value is Nothing, so
            ' setting Nothing over Nothing still raises a notification.
            If Not Nullable.Equals(v_transstatus_id, value) OrElse v_transstatus_id Is Nothing Then
                ' 0 is stored as Nothing, so 0 and an empty selection end up the same; for a
                ' Nothing value the comparison yields Nothing, the Else runs and Nothing is
                ' stored.
                If value = 0 Then
                    v_transstatus_id = Nothing
                Else
                    v_transstatus_id = value
                End If

                NotifyPropertyChanged("transstatus_id")
            End If

        End Set
    End Property
    Private v_transstatus_id As Integer?

    Public Property receiver_id() As Integer?
        Get
            Return v_receiver_id
        End Get
        Set(value As Integer?)
            ' Same rules as transstatus_id: 0 becomes Nothing, and an assignment over a stored
            ' Nothing always notifies.
            If Not Nullable.Equals(v_receiver_id, value) OrElse v_receiver_id Is Nothing Then
                If value = 0 Then
                    v_receiver_id = Nothing
                Else
                    v_receiver_id = value
                End If

                NotifyPropertyChanged("receiver_id")
            End If


        End Set
    End Property
    Private v_receiver_id As Integer?
    Public Property person_id() As Integer?
        Get
            Return v_person_id
        End Get
        Set(value As Integer?)
            If Not Nullable.Equals(v_person_id, value) OrElse v_person_id Is Nothing Then
                If value = 0 Then
                    v_person_id = Nothing
                Else
                    v_person_id = value
                End If

                NotifyPropertyChanged("person_id")
            End If
        End Set
    End Property
    Private v_person_id As Integer?

#End Region
#Region "Virtual Properties"
    ''' <summary>
    ''' Replacing this collection through the setter raises no notification, and the handler
    ''' attached in the constructor stays on the instance created by the field initializer.
    ''' </summary>
    Public Overridable Property nv_transtemp_2_kat() As ObservableCollection(Of transtemp_2_kat)
        Get
            Return _nv_transtemp_2_kat
        End Get
        Set(value As ObservableCollection(Of transtemp_2_kat))
            _nv_transtemp_2_kat = value
        End Set
    End Property

    Private _nv_transtemp_2_kat As New ObservableCollection(Of transtemp_2_kat)

    Public Overridable Property nv_transtemp_2_tag() As ObservableCollection(Of transtemp_tag_v01)
        Get
            Return _nv_transtemp_2_tag
        End Get
        Set(value As ObservableCollection(Of transtemp_tag_v01))
            _nv_transtemp_2_tag = value
        End Set
    End Property

    Private _nv_transtemp_2_tag As New ObservableCollection(Of transtemp_tag_v01)


    ''' <summary>
    ''' Each ForeignKey attribute ties a navigation property to the scalar id with that name, so
    ''' konto_id and to_konto_id each get their own konto_v01 reference.
    ''' </summary>
    <ForeignKey("konto_id")>
    Public Property nv_kto_2_transtemp_back() As konto_v01
        Get
            Return v_nv_kto_2_transtemp_back
        End Get
        Set(value As konto_v01)
            If Not v_nv_kto_2_transtemp_back Is value Then
                v_nv_kto_2_transtemp_back = value
                NotifyPropertyChanged("nv_kto_2_transtemp_back")
            End If
        End Set
    End Property
    Private v_nv_kto_2_transtemp_back As konto_v01

    <ForeignKey("to_konto_id")>
    Public Property nv_kto_2_transtemp_transfer_back() As konto_v01
        Get
            Return v_nv_kto_2_transtemp_transfer_back
        End Get
        Set(value As konto_v01)
            If Not v_nv_kto_2_transtemp_transfer_back Is value Then
                v_nv_kto_2_transtemp_transfer_back = value
                NotifyPropertyChanged("nv_kto_2_transtemp_transfer_back")
            End If
        End Set
    End Property
    Private v_nv_kto_2_transtemp_transfer_back As konto_v01

    <ForeignKey("transstatus_id")>
    Public Property nv_transstatus_2_transtemp_back() As trans_status_v01
        Get
            Return v_nv_transstatus_2_transtemp_back
        End Get
        Set(value As trans_status_v01)
            If Not v_nv_transstatus_2_transtemp_back Is value Then
                v_nv_transstatus_2_transtemp_back = value
                NotifyPropertyChanged("nv_transstatus_2_transtemp_back")
            End If
        End Set
    End Property
    Private v_nv_transstatus_2_transtemp_back As trans_status_v01

    <ForeignKey("receiver_id")>
    Public Property nv_receiver_2_transtemp_back() As receiver_v01
        Get
            Return v_nv_receiver_2_transtemp_back
        End Get
        Set(value As receiver_v01)
            If Not v_nv_receiver_2_transtemp_back Is value Then
                v_nv_receiver_2_transtemp_back = value
                NotifyPropertyChanged("nv_receiver_2_transtemp_back")
            End If
        End Set
    End Property
    Private v_nv_receiver_2_transtemp_back As receiver_v01

    <ForeignKey("person_id")>
    Public Property nv_person_2_transtemp_back() As person_v01
        Get
            Return v_nv_person_2_transtemp_back
        End Get
        Set(value As person_v01)
            If Not v_nv_person_2_transtemp_back Is value Then
                v_nv_person_2_transtemp_back = value
                NotifyPropertyChanged("nv_person_2_transtemp_back")
            End If
        End Set
    End Property
    Private v_nv_person_2_transtemp_back As person_v01

    <ForeignKey("transtyp_id")>
    Public Property nv_transtyp_2_transtemp_back() As trans_typ_v01
        Get
            Return v_nv_transtyp_2_transtemp_back
        End Get
        Set(value As trans_typ_v01)
            If Not v_nv_transtyp_2_transtemp_back Is value Then
                v_nv_transtyp_2_transtemp_back = value
                NotifyPropertyChanged("nv_transtyp_2_transtemp_back")
            End If
        End Set
    End Property
    Private v_nv_transtyp_2_transtemp_back As trans_typ_v01

#End Region
#Region "Non-Mapped Properties"
    ''' <summary>
    ''' NotMapped keeps this view out of the mapping, and it is built once over the category
    ''' collection instance that exists at construction.
    ''' </summary>
    <NotMapped>
    Public Property Kategorien As New ListCollectionView(nv_transtemp_2_kat)
#End Region
#Region "ReadOnly Properties"
    Public ReadOnly Property solid_color() As System.Windows.Media.SolidColorBrush
        Get
            ' A Nothing colour and an unparsable colour string both fall back to the same resource
            ' brush, so the getter never throws.
            If color Is Nothing Then
                Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")
            Else
                Try
                    ' ColorTranslator.FromHtml accepts hex forms such as "#000000" and known
                    ' colour names, and its channels are copied one by one into a WPF colour.
                    Dim col As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(color)
                    Dim mediacol As System.Windows.Media.Color = System.Windows.Media.Color.FromArgb(col.A, col.R, col.G, col.B)
                    Return New System.Windows.Media.SolidColorBrush(mediacol)
                Catch ex As Exception
                    Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")
                End Try
            End If
        End Get
    End Property

    ''' <summary>
    ''' The amount shown is the stored totamount formatted with the current culture's currency
    ''' pattern, not neutral_totamount or real_totamount.
    ''' </summary>
    Public ReadOnly Property ToolTipRibbon() As String
        Get
            ' A type or account navigation that is not loaded yet, and a Nothing comment, append nothing.
            Return "Typ: " + nv_transtyp_2_transtemp_back?.bezeichnung + Environment.NewLine + "für Konto: " + nv_kto_2_transtemp_back?.bezeichnung + Environment.NewLine + "Betrag: " + String.Format("{0:C}", totamount) + Environment.NewLine + "Bemerkung:" + Environment.NewLine + comment
        End Get
    End Property

    ' Wenn Buchungsvorlage kein Symbol gegeben hat -> nimm Symbol aus ResourceDic

    Public ReadOnly Property symbol_ever() As Byte()
        Get
            ' The fallback image is looked up on each read while symbol is Nothing, and the symbol
            ' field itself stays Nothing.
            If symbol Is Nothing Then
                Return mod_help.ResourceDictionaryImagetoByte("TransTemplate")
            Else
                Return symbol
            End If

        End Get
    End Property

    Public ReadOnly Property real_totamount() As Decimal
        Get
            ' This reads the backing field, so the result stays 0 until the type navigation has
            ' been assigned, even when category lines exist.
            If v_nv_transtyp_2_transtemp_back Is Nothing Then
                Return 0
            Else
                ' Example: lines of 10.00 and 5.50 give 15.50, and a multiplier of -1 would give
                ' -15.50.
                Return neutral_totamount * CDec(v_nv_transtyp_2_transtemp_back.multiplier)

            End If


        End Get
    End Property

    Public ReadOnly Property real_totamount_str() As String
        Get
            ' Two decimals, digit grouping on, and the leading digit and negative style left to
            ' the system settings.
            Return FormatCurrency(real_totamount, 2, TriState.UseDefault, TriState.UseDefault, TriState.True)
        End Get

    End Property

    Public ReadOnly Property neutral_totamount() As Decimal
        Get
            ' Adds up the amount of every category line; an empty collection gives 0.
            Return nv_transtemp_2_kat.Sum(Function(p) p.amount)
        End Get

    End Property

    Public ReadOnly Property neutral_totamount_str() As String
        Get
            Return FormatCurrency(neutral_totamount, 2, TriState.UseDefault, TriState.UseDefault, TriState.True)

        End Get

    End Property

    ' Liefert die ersten 40 Zeichen der Bemerkung, geht in die Gallery
    Public ReadOnly Property short_comment() As String
        Get
            ' A Nothing comment also equals "" in VB, so it returns "" before Replace could be
            ' called on Nothing.
            If comment = "" Then Return ""

            ' Line breaks are turned into spaces first, so the length check counts the single-line
            ' text.
            Dim s As String = comment.Replace(Environment.NewLine, " ")

            ' Texts shorter than 40 characters are returned whole; a 39-character text comes back
            ' unchanged.
            If s.Length < 40 Then
                Return s
            Else
                ' From 40 characters on, 39 are kept and three dots appended, so a 40-character
                ' text becomes 42 characters long.
                Return s.Substring(0, 39) + "..."

            End If

        End Get
    End Property
    ' Liefert die Liste der Kategorien
    Public ReadOnly Property list_categories() As String
        Get
            ' Lines whose category navigation is still Nothing are skipped, so a non-empty
            ' collection can still yield "".
            If nv_transtemp_2_kat.Count = 0 Then
                Return ""
            Else
                Dim SB As New System.Text.StringBuilder
                Dim element As transtemp_2_kat
                For Each element In nv_transtemp_2_kat
                    If Not element.nv_cat_2_transtemp_back Is Nothing Then
                        SB.AppendLine(element.nv_cat_2_transtemp_back.bezeichnung)
                    End If
                Next

                ' AppendLine ends every name with a line break, the last one included.
                Return SB.ToString

            End If
        End Get

    End Property

    ' liefert den direkten bezug zu einer Kategorie, falls exakt eine ausgewählt ist, oder einen Marker der aussagt, dass verschiedene Kateogrien ausgewählt sind
    Public ReadOnly Property single_category_marker() As String
        Get
            ' The marker depends only on the number of lines, not on whether those lines point to
            ' different categories.
            If nv_transtemp_2_kat.Count = 0 Then
                Return ""
            ElseIf nv_transtemp_2_kat.Count = 1 Then
                Dim single_kat As transtemp_2_kat
                single_kat = nv_transtemp_2_kat.First
                If single_kat.nv_cat_2_transtemp_back Is Nothing Then
                    Return String.Empty
                Else
                    ' A single line whose category navigation is not loaded gives String.Empty
                    ' instead of a name.
                    Return single_kat.nv_cat_2_transtemp_back.fullname
                End If
            Else
                ' Example: three category lines give "Mehrfach - 3".
                Return "Mehrfach - " + nv_transtemp_2_kat.Count.ToString

            End If
        End Get
    End Property

    Public ReadOnly Property bezeichnung_gal() As String
        Get
            ' Longer names are cut to 10 characters with no ellipsis.
            If bezeichnung IsNot Nothing AndAlso bezeichnung.Length > 10 Then
                ' A 12-character name keeps its first 10 characters, while Nothing and names of up
                ' to 10 characters pass through unchanged.
                Return bezeichnung.Substring(0, 10)
            Else
                Return bezeichnung
            End If

        End Get
    End Property

#End Region
End Class
