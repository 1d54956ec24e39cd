' Models one booking as a data-bound entity. Stored properties map to columns and navigation links
' (accounts, type, status, receiver, person, journal entry) and raise change notifications, while
' read-only properties derive display strings, signed amounts and link status from them. The total
' is the sum of the category split lines in nv_trans_t2k, recomputed by TotAmountCalc; one shared
' handler re-announces the derived properties whenever the split, document or tag collections
' change. ErrorItem validates per column, and IsValid validates the whole object, adding a
' target-account check for transfer bookings. A second constructor builds a booking from a
' repeating booking's fields, split lines and tags.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity
Imports System.Text
Imports System.Windows.Data
Imports GeneralHelpersVb


Partial Public Class transactions_v01
    Inherits model_base

#Region "Properties stored"
    <Key>
    Public Property trans_id As Integer
        Get
            Return v_trans_id
        End Get
        Set(value As Integer)
            If v_trans_id = value Then Return
            v_trans_id = value
            NotifyPropertyChanged("trans_id")
        End Set
    End Property
    Public Property totamount As Decimal
        Get
            Return v_totamount
        End Get
        Set(value As Decimal)
            If v_totamount = value Then Return
            v_totamount = value
            NotifyPropertyChanged("totamount")
            ' real_totamount is totamount times the type multiplier, so it is re-announced along
            ' with totamount.
            NotifyPropertyChanged("real_totamount")
        End Set
    End Property

    Public Property journal_id As Integer?
        Get
            Return v_journal_id
        End Get
        Set(value As Integer?)
            If Not Nullable.Equals(v_journal_id, value) Then
                v_journal_id = value
                NotifyPropertyChanged("journal_id")
                ' The journal link drives both the link icon and whether the account may still be
                ' changed, so both bound properties are refreshed here.
                NotifyPropertyChanged("link_status_image")
                NotifyPropertyChanged("konto_change_allowed")
            End If
        End Set
    End Property
    Public Property comment As String
        Get
            Return v_comment
        End Get
        Set(value As String)
            If v_comment = value Then Return
            v_comment = value
            NotifyPropertyChanged("comment")
            ' short_comment is derived from comment and must refresh with it.
            NotifyPropertyChanged("short_comment")
        End Set
    End Property

    ''' <summary>
    ''' The default Date value (year 1) lies below 1900-01-01, so an unset date fails with the "not
    ''' chosen or invalid" message.
    ''' </summary>
    <Required>
    <Range(GetType(DateTime), "1900-01-01", "9999-12-31", ErrorMessage:="Datum ist nicht gewählt oder ungültig")>
    Public Property datum As Date
        Get
            Return v_datum
        End Get
        Set(value As Date)
            If v_datum = value Then Return
            v_datum = value
            NotifyPropertyChanged("datum")
        End Set
    End Property

    ''' <summary>
    ''' The range starts at 1, so the default 0 counts as no account chosen.
    ''' </summary>
    <Required>
    <Range(1, Decimal.MaxValue, ErrorMessage:="Konto muss angegeben sein")>
    Public Property konto_id As Integer
        Get
            Return v_konto_id
        End Get
        Set(value As Integer)
            If v_konto_id = value Then Return
            v_konto_id = value
            NotifyPropertyChanged("konto_id")
        End Set
    End Property
    Public Property to_konto_id As Integer?
        Get
            Return v_to_konto_id
        End Get
        Set(value As Integer?)
            ' Unlike the other setters, this one assigns and notifies on every call, even when the
            ' value is unchanged.
            v_to_konto_id = value
            NotifyPropertyChanged("to_konto_id")
        End Set
    End Property

    <Required>
    <Range(1, Integer.MaxValue, ErrorMessage:="Typ muss angegeben sein")>
    Public Property transtyp_id As Integer
        Get
            Return v_transtyp_id
        End Get
        Set(value As Integer)
            If v_transtyp_id = value Then Return
            v_transtyp_id = value
            NotifyPropertyChanged("transtyp_id")
        End Set
    End Property
    Public Property transstatus_id As Integer?
        Get
            Return v_transstatus_id
        End Get
        Set(value As Integer?)
            ' Passes when the value differs or when the current value is Nothing, so setting
            ' Nothing over Nothing still notifies. A value of 0 is stored as Nothing; e.g. setting
            ' 0 after 4 leaves no status.
            If Not Nullable.Equals(v_transstatus_id, value) Or v_transstatus_id Is Nothing Then
                If value = 0 Then
                    v_transstatus_id = Nothing
                Else
                    v_transstatus_id = value
                End If
                NotifyPropertyChanged("transstatus_id")
            End If
        End Set
    End Property
    Public Property receiver_id As Integer?
        Get
            Return v_receiver_id
        End Get
        Set(value As Integer?)
            ' Same rule as transstatus_id: 0 is stored as Nothing, and a Nothing current value
            ' always lets the set through.
            If Not Nullable.Equals(v_receiver_id, value) Or v_receiver_id Is Nothing Then
                If value = 0 Then
                    v_receiver_id = Nothing
                Else
                    v_receiver_id = value
                End If
                NotifyPropertyChanged("receiver_id")
            End If
        End Set
    End Property
    Public Property person_id As Integer?
        Get
            Return v_person_id
        End Get
        Set(value As Integer?)
            ' Same rule as transstatus_id: 0 becomes Nothing.
            If Not Nullable.Equals(v_person_id, value) Or v_person_id Is Nothing Then
                If value = 0 Then
                    v_person_id = Nothing
                Else
                    v_person_id = value
                End If
                NotifyPropertyChanged("person_id")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Loaded account for konto_id; the setter compares by reference, so it notifies only when a
    ''' different instance is assigned.
    ''' </summary>
    <ForeignKey("konto_id")>
    Public Property nv_kto_2_trans_back As konto_v01
        Get
            Return v_nv_kto_2_trans_back
        End Get
        Set(value As konto_v01)
            If v_nv_kto_2_trans_back Is value Then Return
            v_nv_kto_2_trans_back = value
            NotifyPropertyChanged("nv_kto_2_trans_back")
        End Set
    End Property
    <ForeignKey("to_konto_id")>
    Public Property nv_kto_2_trans_transfer_back As konto_v01
        Get
            Return v_nv_kto_2_trans_transfer_back
        End Get
        Set(value As konto_v01)
            If v_nv_kto_2_trans_transfer_back Is value Then Return
            v_nv_kto_2_trans_transfer_back = value
            NotifyPropertyChanged("nv_kto_2_trans_transfer_back")
        End Set
    End Property
    <ForeignKey("transtyp_id")>
    Public Property nv_transtyp_trans_back As trans_typ_v01
        Get
            Return v_nv_transtyp_trans_back
        End Get
        Set(value As trans_typ_v01)
            If v_nv_transtyp_trans_back Is value Then Return
            v_nv_transtyp_trans_back = value
            NotifyPropertyChanged("nv_transtyp_trans_back")
        End Set
    End Property
    <ForeignKey("transstatus_id")>
    Public Property nv_transstatus_trans_back As trans_status_v01
        Get
            Return v_nv_transstatus_trans_back
        End Get
        Set(value As trans_status_v01)
            If v_nv_transstatus_trans_back Is value Then Return
            v_nv_transstatus_trans_back = value
            NotifyPropertyChanged("nv_transstatus_trans_back")
        End Set
    End Property

    ''' <summary>
    ''' Category split lines; TotAmountCalc sums their amounts into totamount.
    ''' </summary>
    Public Overridable Property nv_trans_t2k As ObservableCollection(Of trans_2_kat) = New ObservableCollection(Of trans_2_kat)()
    <ForeignKey("receiver_id")>
    Public Property nv_receiver_trans_back As receiver_v01
        Get
            Return v_nv_receiver_trans_back
        End Get
        Set(value As receiver_v01)
            If v_nv_receiver_trans_back Is value Then Return
            v_nv_receiver_trans_back = value
            NotifyPropertyChanged("nv_receiver_trans_back")
        End Set
    End Property
    <ForeignKey("person_id")>
    Public Property nv_person_trans_back As person_v01
        Get
            Return v_nv_person_trans_back
        End Get
        Set(value As person_v01)
            If v_nv_person_trans_back Is value Then Return
            v_nv_person_trans_back = value
            NotifyPropertyChanged("nv_person_trans_back")
        End Set
    End Property

    Public Overridable Property nv_trans_2_doc As ObservableCollection(Of documents_v01) = New ObservableCollection(Of documents_v01)()

    Public Overridable Property nv_trans_transtag As ObservableCollection(Of trans_tag_v01) = New ObservableCollection(Of trans_tag_v01)()
    Public Overridable Property nv_journal As bookjournal_entry_v01
        Get
            Return v_nv_journal
        End Get
        Set(value As bookjournal_entry_v01)
            If v_nv_journal Is value Then Return
            v_nv_journal = value
            NotifyPropertyChanged("nv_journal")
            NotifyPropertyChanged("link_status_image")
            NotifyPropertyChanged("konto_change_allowed")
        End Set
    End Property

#End Region
#Region "Properties temporary"
    ''' <summary>
    ''' Not persisted; a view over the split-line collection instance that exists when the field
    ''' initializers run.
    ''' </summary>
    <NotMapped>
    Public Property Kategorien As ListCollectionView = New ListCollectionView(nv_trans_t2k)
#End Region
    Sub New()
        ' Attaches the collection-change handler so later edits to the collections refresh the
        ' derived properties.
        Constructor_Helper()
    End Sub
    Sub New(transaction_repeat As transactions_repeat_v01)

        ' Each assignment goes through the property setter, so the usual notifications and the
        ' 0-to-Nothing rule apply; datum takes the repeat's faelligkeit.
        With transaction_repeat
            comment = .comment
            datum = .faelligkeit
            konto_id = .konto_id
            to_konto_id = .to_konto_id
            transtyp_id = .transtyp_id
            transstatus_id = .transstatus_id
            receiver_id = .receiver_id
            person_id = .person_id

            ' Each category amount becomes a new split line. The handlers are attached only
            ' afterwards, so these adds raise no collection notifications.
            For Each trc In .categories_amount
                nv_trans_t2k.Add(New trans_2_kat With {.amount = trc.amount, .category_id = trc.category_id})

            Next
            ' Sets the total from the copied lines; e.g. lines of 10.00 and 5.50 give totamount
            ' 15.50.
            TotAmountCalc()
            For Each tag In .tags
                nv_trans_transtag.Add(New trans_tag_v01() With {.tagid = tag.tagid})
            Next
        End With
        ' Runs after copying, so the handler is attached only to the filled collections.
        Constructor_Helper
    End Sub
    Private Sub Constructor_Helper()
        ' _Collections holds the three observed collections so that one handler serves them all.
        _Collections = New INotifyCollectionChanged() {nv_trans_t2k, nv_trans_2_doc, nv_trans_transtag}
        _Collections.ForEach(Sub(c As INotifyCollectionChanged)
                                 AddHandler c.CollectionChanged, AddressOf Collection_CollectionChanged

                             End Sub)
    End Sub
    ''' <summary>
    ''' Runs on any add, remove or reset in the split, document or tag collection. It only
    ''' re-announces the amount, category and tag displays; totamount keeps its last TotAmountCalc
    ''' result.
    ''' </summary>
    Sub Collection_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        NotifyPropertyChanged("real_totamount")
        NotifyPropertyChanged("totamount")
        NotifyPropertyChanged("real_totamount_str")
        NotifyPropertyChanged("neutral_totamount_str")
        NotifyPropertyChanged("list_categories")
        NotifyPropertyChanged("single_category_marker")
        NotifyPropertyChanged("tags_str")
    End Sub

#Region "Methods and Functions"
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            If columnName = "to_konto_id" Then
                ' Type id 3 gets the target-account rule; any other type has no error on this
                ' column.
                If transtyp_id = 3 Then
                    If to_konto_id Is Nothing Then
                        ' ValidStatus is re-announced on every lookup, whatever the outcome.
                        NotifyPropertyChanged("ValidStatus")
                        Return "Bei einer Transferbuchung muss ein Zielkonto angegeben werden"
                    ElseIf konto_id = to_konto_id Then
                        NotifyPropertyChanged("ValidStatus")
                        Return "Konto darf nicht gleich Zielkonto sein"
                    Else
                        NotifyPropertyChanged("ValidStatus")
                        Return String.Empty
                    End If
                Else
                    NotifyPropertyChanged("ValidStatus")
                    Return String.Empty
                End If
            Else
                NotifyPropertyChanged("ValidStatus")
                ' All other columns are checked against their data-annotation attributes.
                Return GetPropertyValidationError(columnName)
            End If
        End Get
    End Property
    Public ReadOnly Property tags_str As String
        Get
            ' Joins the names of the loaded tags with "; ", skipping links whose tag is not
            ' loaded; e.g. tags A and B give "A; B".
            If nv_trans_transtag Is Nothing OrElse nv_trans_transtag.Count = 0 Then
                Return String.Empty
            End If
            Dim sb As StringBuilder = New StringBuilder()
            For Each t In nv_trans_transtag
                If t.nv_tag_tt_back IsNot Nothing Then
                    sb.Append(t.nv_tag_tt_back.bezeichnung & "; ")
                End If
            Next
            Dim res = sb.ToString()
            ' Drops the separator left after the last name.
            If res.EndsWith("; ") Then
                res = res.Substring(0, res.Length - 2)
            End If
            Return res
        End Get
    End Property
    Public ReadOnly Property link_status_image As Byte()

        Get
            ' Returns the image bytes for the resource key, chosen by whether a journal entry is
            ' attached.
            If nv_journal Is Nothing Then
                Return mod_help.ResourceDictionaryImagetoByte("link_nok")
            Else
                Return mod_help.ResourceDictionaryImagetoByte("link_ok")
            End If

        End Get
    End Property
    Public ReadOnly Property link_status_str As String

        Get
            If nv_journal Is Nothing Then
                Return "not linked"
            Else
                Return "linked"
            End If

        End Get
    End Property
    Public ReadOnly Property konto_change_allowed As Boolean

        Get
            ' The account may only be changed while no journal entry is linked.
            If nv_journal Is Nothing Then
                Return True
            Else
                Return False
            End If

        End Get
    End Property

    Public ReadOnly Property real_totamount As Decimal
        Get
            ' Without a loaded type there is no multiplier, so the signed amount is 0.
            If nv_transtyp_trans_back Is Nothing Then
                Return 0
            Else
                ' E.g. totamount 20 with multiplier -1 gives -20.
                Return totamount * CType(nv_transtyp_trans_back.multiplier, Decimal)
            End If

        End Get
    End Property
    Public ReadOnly Property real_totamount_str As String
        Get
            ' Two decimals with digit grouping; the symbol and other formatting follow the current
            ' culture defaults.
            Return FormatCurrency(real_totamount, 2, TriState.UseDefault, TriState.UseDefault, TriState.True)
        End Get
    End Property

    Public Function TotAmountCalc() As Boolean
        ' An empty split collection sums to 0.
        totamount = nv_trans_t2k.Sum(Function(p) p.amount)
        ' Notifies explicitly because the setter stays silent when the new sum equals the old one.
        NotifyPropertyChanged("totamount")
        notify_value_changed()
        Return True
    End Function
    Public ReadOnly Property neutral_totamount_str As String
        Get
            ' Unsigned counterpart of real_totamount_str, formatted the same way.
            Return FormatCurrency(totamount, 2, TriState.UseDefault, TriState.UseDefault, TriState.True)
        End Get
    End Property
    Public Sub notify_value_changed()
        NotifyPropertyChanged("real_totamount")
        NotifyPropertyChanged("real_totamount_str")
        NotifyPropertyChanged("neutral_totamount_str")
    End Sub

    ''' <summary>
    ''' Signed amount as seen from the given account; an account id of 0 always yields 0.
    ''' </summary>
    Public Function get_transfer_totamount(v_check_kto_id As Integer) As Decimal
        If v_check_kto_id = 0 Then
            Return 0
        End If
        Try
            ' A multiplier of 0 is handled as a transfer, where the sign depends on the viewpoint.
            ' E.g. with totamount 100 and to_konto_id 7, account 7 sees 100 and any other account
            ' sees -100.
            If nv_transtyp_trans_back.multiplier = 0 Then
                If to_konto_id IsNot Nothing AndAlso to_konto_id = v_check_kto_id Then
                    Return totamount
                Else
                    Return totamount * -1
                End If
            Else
                Return real_totamount
            End If
        Catch e As Exception
            System.Windows.MessageBox.Show("Fehler bei geT_transfer_totamount " & e.Message)
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' The signed amount as seen from the account (see get_transfer_totamount), or Nothing when
    ''' the booking neither comes from nor goes to that account.
    ''' </summary>
    Public Function EffectiveAmountForKonto(v_konto As konto_v01) As Decimal?
        If v_konto Is Nothing Then Return Nothing
        ' E.g. with konto_id 5 and to_konto_id 7, asking for account 9 gives Nothing. A Nothing
        ' to_konto_id never matches.
        If konto_id <> v_konto.kto_id AndAlso Not Nullable.Equals(to_konto_id, v_konto.kto_id) Then Return Nothing
        Return get_transfer_totamount(v_konto.kto_id)
    End Function

    Public ReadOnly Property short_comment As String
        Get
            ' In Visual Basic, Nothing compares equal to "", so a missing comment also yields "".
            If comment = "" Then
                Return ""
            Else
                Dim c = comment.Replace(Environment.NewLine, " ")
                ' Line breaks become spaces. Comments of 40 characters or more keep their first 39
                ' plus "..."; e.g. a 45-character comment becomes 42 characters.
                If c.Length < 40 Then Return c
                Return c.Substring(0, 39) & "..."
            End If
        End Get
    End Property
    Public ReadOnly Property comment_to_copy As String
        Get
            ' Nothing also takes this branch, because of Visual Basic string comparison.
            If comment = String.Empty Then Return String.Empty
            Return comment.Replace(Environment.NewLine, " ")
        End Get
    End Property

    Public ReadOnly Property list_categories As String
        Get
            If nv_trans_t2k.Count = 0 Then
                Return ""
            Else
                Dim sb As StringBuilder = New StringBuilder()
                ' One category name per line, each followed by a line break; split lines without a
                ' loaded category are skipped.
                For Each c In nv_trans_t2k
                    If c.nv_cat_trans2kat_back Is Nothing Then Continue For
                    sb.AppendLine(c.nv_cat_trans2kat_back.bezeichnung)
                Next
                Return sb.ToString()
            End If
        End Get
    End Property
    Public ReadOnly Property single_category_marker As String
        Get
            ' E.g. one line shows its category's full name, and three lines show "Mehrfach - 3".
            If nv_trans_t2k.Count = 0 Then
                Return ""
            ElseIf nv_trans_t2k.Count = 1 Then
                Dim firstitem = nv_trans_t2k.First()
                If firstitem.nv_cat_trans2kat_back Is Nothing Then
                    Return String.Empty
                Else
                    Return firstitem.nv_cat_trans2kat_back.fullname
                End If
            Else
                Return "Mehrfach - " & nv_trans_t2k.Count.ToString()
            End If
        End Get
    End Property
    Public Overrides Function IsValid() As Boolean
        ' The annotation rules must pass before the transfer check runs.
        Dim errors = Validate()

        If errors.Count = 0 Then
            ' Resolves the main view model from the MVVM Light default container to look up the
            ' type name.
            Dim vm_m = GalaSoft.MvvmLight.Ioc.SimpleIoc.Default.GetInstance(Of Global.HHHB3.HHHB3.ViewModel.MainViewModel)()
            If vm_m Is Nothing Then Return False
            If transtyp_id = 0 Then Return False

            ' Here the transfer type is found by its name rather than by id, and it needs a target
            ' account different from the source.
            If vm_m.GetTypeBezeichnungById(transtyp_id, True) = "transfer" Then
                If to_konto_id Is Nothing OrElse to_konto_id = konto_id Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return True
            End If

        Else
            Return False
        End If

    End Function

#End Region

End Class
