' Keeps a transaction template as a bindable entity: scalar columns, foreign-key ids with their
' navigation references, and two child collections of category and tag links. Every setter raises
' a property-change notification, and the constructor hooks both child collections so that adding
' or removing items refreshes the computed totals and category summaries. Validation runs per
' column through the indexer that WPF queries, and stores the outcome in a shared error flag. The
' view-helper properties derive display values such as the signed total, brush, tooltip and
' shortened texts from the stored fields and loaded navigation objects.
Imports GalaSoft.MvvmLight
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Windows.Data

Public Class transactions_template_v01
    Inherits model_base
    Sub New()
        ' The property initializers have already run, so the category collection exists here; the
        ' view wraps that same instance, so a context menu bound to it sees its items directly.
        Kategorien = New ListCollectionView(nv_transtemp_2_kat) 'für ContextMenu in Transaction Template Item Control
        'always do handlers in constructor
        Dim _Collections As INotifyCollectionChanged() = {nv_transtemp_2_kat, nv_transtemp_2_tag}
        ' Only the two collection instances present now are hooked; adding, removing or replacing
        ' items raises the event, but changing an amount inside an existing item does not.
        CollectionX.ForEach(Of INotifyCollectionChanged)(_Collections, Sub(c) AddHandler c.CollectionChanged, AddressOf Collection_CollectionChanged) 'new extension method
    End Sub
    ''' <summary>
    ''' Every derived property that reads the category collection is re-announced, because none of
    ''' them has a setter that could raise its own notification.
    ''' </summary>
    Public Sub Collection_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        NotifyPropertyChanged("real_totamount")
        NotifyPropertyChanged("neutral_totamount")
        NotifyPropertyChanged("real_totamount_str")
        NotifyPropertyChanged("neutral_totamount_str")
        NotifyPropertyChanged("list_categories")
        NotifyPropertyChanged("single_category_marker")
        Debug.Print("notify collection changed")
    End Sub

#Region "validation"
    ''' <summary>
    ''' The hasErrors flag is overwritten on every call from the one column checked. It therefore
    ''' reflects the last column WPF queried that has a rule; columns without a rule leave it as it was.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(ByVal columnName As String) As String
        Get
            'private error storage/dictionary doesn't work on WPF -> therefore using ErrorItem
            Dim result As String = String.Empty
            ' Only the four listed columns have rules; any other name leaves the error flag
            ' untouched and raises no notification.
            Select Case columnName
                Case "bezeichnung"
                    If String.IsNullOrEmpty(Me.bezeichnung) Then
                        result = "Bezeichnung darf nicht leer sein"
                    End If
                Case "konto_id"
                    If Me.konto_id = 0 Then
                        result = "Konto darf nicht leer sein"
                    End If
                Case "to_konto_id"
                    ' The target-account rule applies only once the type reference is loaded and
                    ' its internal name is "transfer"; with no type loaded, a missing target
                    ' passes.
                    If Not nv_transtyp_2_transtemp_back Is Nothing AndAlso nv_transtyp_2_transtemp_back.internal_name = "transfer" Then
                        If Not Me.to_konto_id.HasValue Then
                            result = "Bei einer Transferbuchung muss ein Zielkonto angegeben werden"
                        End If
                    End If
                Case "transtyp_id"
                    If Me.transtyp_id = 0 Then
                        result = "Typ darf nicht leer sein"
                    End If
                Case Else
                    Return result

            End Select
            If String.IsNullOrEmpty(result) Then
                Me.v_haserrors = False
            Else
                Me.v_haserrors = True
            End If
            'inform WPF that has errors changed
            NotifyPropertyChanged("hasErrors")
            'return result
            Return result
        End Get
    End Property
#End Region


    ''' <summary>
    ''' Marks the primary key for the entity mapping.
    ''' </summary>
    <Key>
    Public Property transtemp_id As Integer
        Get
            Return v_transtemp_id
        End Get
        Set(value As Integer)
            ' The equality guard suppresses notifications when the same value is assigned again;
            ' most scalar setters below follow this pattern.
            If v_transtemp_id = value Then Exit Property
            v_transtemp_id = value
            NotifyPropertyChanged("transtemp_id")
        End Set
    End Property
    Private v_transtemp_id As Integer

    Public Property totamount As Decimal
        Get
            Return v_totamount
        End Get
        Set(value As Decimal)
            If v_totamount = value Then Exit Property
            v_totamount = value
            NotifyPropertyChanged("totamount")
        End Set
    End Property
    Private v_totamount As Decimal = 0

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
    Private v_comment As String

    Public Property bezeichnung As String
        Get
            Return v_bezeichnung
        End Get
        Set(value As String)
            If v_bezeichnung = value Then Exit Property
            v_bezeichnung = value
            NotifyPropertyChanged("bezeichnung")
            ' The shortened gallery label depends on this value, so it is announced as well.
            NotifyPropertyChanged("bezeichnung_gal")
        End Set
    End Property
    Private v_bezeichnung As String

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
    ''' <summary>
    ''' Defaults to opaque black, which solid_color turns into a brush without reaching its
    ''' fallback.
    ''' </summary>
    Private v_color As String = "#000000"

    ''' <summary>
    ''' MaxLength without a number lets the byte array map to the largest column size the store
    ''' allows.
    ''' </summary>
    <MaxLength>
    Public Property symbol As Byte()
        Get
            Return v_symbol
        End Get
        Set(value As Byte())
            ' Compares references, so assigning a new array with identical bytes still notifies.
            If v_symbol Is value Then Exit Property
            v_symbol = value
            NotifyPropertyChanged("symbol")
            ' symbol_ever falls back to a resource image when symbol is Nothing, so it changes
            ' whenever symbol does.
            NotifyPropertyChanged("symbol_ever")
        End Set
    End Property
    Private v_symbol As Byte()

    Public Property konto_id As Integer
        Get
            Return v_konto_id
        End Get
        Set(value As Integer)
            If v_konto_id = value Then Exit Property
            v_konto_id = value
            NotifyPropertyChanged("konto_id")
        End Set
    End Property
    Private v_konto_id As Integer

    Public Property to_konto_id As Integer?
        Get
            Return v_to_konto_id
        End Get
        Set(value As Integer?)
            ' Unlike the other setters, this one has no equality check and notifies on every
            ' assignment.
            v_to_konto_id = value
            NotifyPropertyChanged("to_konto_id")
        End Set
    End Property
    Private v_to_konto_id As Integer?

    Public Property transtyp_id As Integer
        Get
            Return v_transtyp_id
        End Get
        Set(value As Integer)
            If v_transtyp_id = value Then Exit Property
            v_transtyp_id = value
            NotifyPropertyChanged("transtyp_id")
        End Set
    End Property
    Private v_transtyp_id As Integer

    Public Property transstatus_id As Integer?
        Get
            Return v_transstatus_id
        End Get
        Set(value As Integer?)
            ' When the stored value is Nothing the block always runs, even for another Nothing, so
            ' the notification is raised again.
            If Not Nullable.Equals(v_transstatus_id, value) OrElse v_transstatus_id Is Nothing Then
                ' Zero is treated as "no status": assigning 0 stores Nothing. Assigning Nothing
                ' also stores Nothing, because the comparison yields Nothing and VB takes the Else
                ' branch with that same value.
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

    Public Property receiver_id As Integer?
        Get
            Return v_receiver_id
        End Get
        Set(value As Integer?)
            If Not Nullable.Equals(v_receiver_id, value) OrElse v_receiver_id Is Nothing Then
                ' Same zero-to-Nothing rule as the status id: 0 clears the receiver link.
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

    Public Property person_id As Integer?
        Get
            Return v_person_id
        End Get
        Set(value As Integer?)
            If Not Nullable.Equals(v_person_id, value) OrElse v_person_id Is Nothing Then
                ' Same zero-to-Nothing rule: 0 clears the person link.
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

#Region "navigation properties"
    Public Overridable Property nv_transtemp_2_kat As New ObservableCollection(Of transtemp_2_kat)
    Public Overridable Property nv_transtemp_2_tag As New ObservableCollection(Of transtemp_tag_v01)

    ''' <summary>
    ''' Ties this reference to konto_id; the target account below uses to_konto_id against the same
    ''' account type.
    ''' </summary>
    <ForeignKey("konto_id")>
    Public Property nv_kto_2_transtemp_back As konto_v01
        Get
            Return v_nv_kto_2_transtemp_back
        End Get
        Set(value As konto_v01)
            If v_nv_kto_2_transtemp_back Is value Then Exit Property
            v_nv_kto_2_transtemp_back = value
            NotifyPropertyChanged("nv_kto_2_transtemp_back")
        End Set
    End Property
    Private v_nv_kto_2_transtemp_back As konto_v01
    <ForeignKey("to_konto_id")>
    Public Property nv_kto_2_transtemp_transfer_back As konto_v01
        Get
            Return v_nv_kto_2_transtemp_transfer_back
        End Get
        Set(value As konto_v01)
            If v_nv_kto_2_transtemp_transfer_back Is value Then Exit Property
            v_nv_kto_2_transtemp_transfer_back = value
            NotifyPropertyChanged("nv_kto_2_transtemp_transfer_back")
        End Set
    End Property
    Private v_nv_kto_2_transtemp_transfer_back As konto_v01

    <ForeignKey("transstatus_id")>
    Public Property nv_transstatus_2_transtemp_back As trans_status_v01
        Get
            Return v_nv_transstatus_2_transtemp_back
        End Get
        Set(value As trans_status_v01)
            If v_nv_transstatus_2_transtemp_back Is value Then Exit Property
            v_nv_transstatus_2_transtemp_back = value
            NotifyPropertyChanged("nv_transstatus_2_transtemp_back")
        End Set
    End Property
    Private v_nv_transstatus_2_transtemp_back As trans_status_v01

    <ForeignKey("receiver_id")>
    Public Property nv_receiver_2_transtemp_back As receiver_v01
        Get
            Return v_nv_receiver_2_transtemp_back
        End Get
        Set(value As receiver_v01)
            If v_nv_receiver_2_transtemp_back Is value Then Exit Property
            v_nv_receiver_2_transtemp_back = value
            NotifyPropertyChanged("nv_receiver_2_transtemp_back")
        End Set
    End Property
    Private v_nv_receiver_2_transtemp_back As receiver_v01

    <ForeignKey("person_id")>
    Public Property nv_person_2_transtemp_back As person_v01
        Get
            Return v_nv_person_2_transtemp_back
        End Get
        Set(value As person_v01)
            If v_nv_person_2_transtemp_back Is value Then Exit Property
            v_nv_person_2_transtemp_back = value
            NotifyPropertyChanged("nv_person_2_transtemp_back")
        End Set
    End Property
    Private v_nv_person_2_transtemp_back As person_v01

    <ForeignKey("transtyp_id")>
    Public Property nv_transtyp_2_transtemp_back As trans_typ_v01
        Get
            Return v_nv_transtyp_2_transtemp_back
        End Get
        Set(value As trans_typ_v01)
            If v_nv_transtyp_2_transtemp_back Is value Then Exit Property
            v_nv_transtyp_2_transtemp_back = value
            NotifyPropertyChanged("nv_transtyp_2_transtemp_back")
        End Set
    End Property
    Private v_nv_transtyp_2_transtemp_back As trans_typ_v01
#End Region

#Region "ViewHelpers"
    ''' <summary>
    ''' Excluded from the mapping; it only serves the UI and is filled in the constructor.
    ''' </summary>
    <NotMapped>
    Public Property Kategorien As ListCollectionView
    Public ReadOnly Property solid_color As System.Windows.Media.SolidColorBrush
        Get
            ' A missing colour uses the application's foreground brush from resources.
            If color Is Nothing Then
                Return ColorBrushFromResources("IdealForegroundColorBrush")
            End If
            Try
                ' Accepts HTML notation such as "#RRGGBB"; a string it cannot parse throws and
                ' lands in the fallback below.
                Dim dc As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(color)
                Dim mc As System.Windows.Media.Color = System.Windows.Media.Color.FromArgb(dc.A, dc.R, dc.G, dc.B)
                Return New System.Windows.Media.SolidColorBrush(mc)
            Catch ex As Exception
                Return ColorBrushFromResources("IdealForegroundColorBrush")
            End Try
        End Get
    End Property
    Public ReadOnly Property ToolTipRibbon As String
        Get
            Dim _tip As String = ""

            ' The null-conditional reads turn an unloaded type or account into empty text, so the
            ' tooltip still builds.
            _tip = "Typ: " & nv_transtyp_2_transtemp_back?.bezeichnung & Environment.NewLine
            _tip &= "für Konto: " & nv_kto_2_transtemp_back?.bezeichnung & Environment.NewLine
            ' "{0:C}" formats the stored total as currency in the current culture.
            _tip &= "Betrag: " & String.Format("{0:C}", totamount) & Environment.NewLine
            _tip &= "Bemerkung:" & Environment.NewLine
            _tip &= comment
            Return _tip
        End Get
    End Property
    Public ReadOnly Property symbol_ever As Byte()
        Get
            If Me.symbol Is Nothing Then
                Return ResourceDictionaryImagetoByte("TransTemplate")
            End If
            Return Me.symbol
        End Get
    End Property
    ''' <summary>
    ''' Turns the unsigned category sum into a signed amount through the type's multiplier; for
    ''' example a sum of 50 with a multiplier of -1 gives -50. With no type loaded the result is 0,
    ''' whatever the categories hold.
    ''' </summary>
    Public ReadOnly Property real_totamount As Decimal
        Get
            If v_nv_transtyp_2_transtemp_back Is Nothing Then
                Return 0
            End If
            Return Me.neutral_totamount * v_nv_transtyp_2_transtemp_back.multiplier
        End Get
    End Property
    Public ReadOnly Property real_totamount_str As String
        Get
            ' Two decimals with digit grouping forced on; the leading-digit and negative-number
            ' styles come from the regional settings.
            Return FormatCurrency(Me.real_totamount, 2, TriState.UseDefault, TriState.UseDefault, TriState.True)
        End Get
    End Property
    Public ReadOnly Property neutral_totamount As Decimal
        Get
            ' Computed from the category links, not from the stored totamount field; an empty
            ' collection sums to 0.
            Return Me.nv_transtemp_2_kat.Sum(Function(p) p.amount)
        End Get
    End Property

    Public ReadOnly Property neutral_totamount_str As String
        Get
            Return FormatCurrency(Me.neutral_totamount, 2, TriState.UseDefault, TriState.UseDefault, TriState.True)
        End Get
    End Property
    Public ReadOnly Property short_comment As String
        Get
            ' In VB a Nothing string compares equal to "", so a missing comment also returns empty
            ' here.
            If Me.comment = "" Then
                Return ""
            End If
            ' Line breaks become spaces so the preview stays on one line.
            Dim _new As String = Me.comment.Replace(Environment.NewLine, " ")
            If _new.Length < 40 Then
                Return _new
            End If
            ' A comment of 40 or more characters keeps its first 39 followed by "...": a
            ' 45-character comment becomes 42 characters.
            Return _new.Substring(0, 39) & "..."

        End Get
    End Property
    Public ReadOnly Property list_categories As String
        Get
            If nv_transtemp_2_kat.Count = 0 Then
                Return ""
            End If
            Dim _list As New System.Text.StringBuilder
            ' Links whose category reference is not loaded are skipped; AppendLine leaves a line
            ' break after every name, including the last.
            For Each item In nv_transtemp_2_kat
                If Not item.nv_cat_2_transtemp_back Is Nothing Then
                    _list.AppendLine(item.nv_cat_2_transtemp_back.bezeichnung)
                End If

            Next
            Return _list.ToString

        End Get
    End Property
    Public ReadOnly Property single_category_marker As String
        Get
            If nv_transtemp_2_kat.Count = 0 Then
                Return ""
            End If
            ' A single link shows that category's full name, or empty text if its category is not
            ' loaded.
            If nv_transtemp_2_kat.Count = 1 Then
                Dim _trans2kat As transtemp_2_kat = nv_transtemp_2_kat.First
                If _trans2kat.nv_cat_2_transtemp_back Is Nothing Then
                    Return String.Empty
                End If
                Return _trans2kat.nv_cat_2_transtemp_back.fullname
            End If

            ' Several links are summarised by their count, for example three links give "Mehrfach
            ' - 3".
            Return "Mehrfach - " & nv_transtemp_2_kat.Count.ToString

        End Get
    End Property
    Public ReadOnly Property bezeichnung_gal() As String
        Get
            ' Longer names are cut to their first 10 characters; Nothing or shorter names pass
            ' through unchanged.
            If bezeichnung IsNot Nothing AndAlso bezeichnung.Length > 10 Then
                Return bezeichnung.Substring(0, 10)
            Else
                Return bezeichnung
            End If
        End Get
    End Property
#End Region

End Class
