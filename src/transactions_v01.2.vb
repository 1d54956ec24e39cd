Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity
Imports System.Text
Imports System.Windows
Imports System.Windows.Data

''' <summary>
''' A booked transaction. Its total is the sum of its category splits in nv_trans_t2k. For display
''' and balances that total is signed by the transaction type's multiplier.
''' </summary>
Public Class transactions_v01
    Inherits model_base

    Public Sub New()

        Constructor_Helper()
    End Sub

    ''' <summary>
    ''' Builds a booking from a recurring one. The due date (faelligkeit) becomes datum. Each split
    ''' is copied as a new row with only amount and category_id, and each tag with only tagid, so
    ''' their Id and transaction_id stay 0 until saved.
    ''' </summary>
    Public Sub New(transaction_repeat As transactions_repeat_v01)

        With transaction_repeat
            Me.comment = .comment
            Me.datum = .faelligkeit
            Me.konto_id = .konto_id
            Me.to_konto_id = .to_konto_id
            Me.transtyp_id = .transtyp_id
            Me.transstatus_id = .transstatus_id
            Me.receiver_id = .receiver_id
            Me.person_id = .person_id

            For Each Kat As transrep_2_kat In .categories_amount
                Me.nv_trans_t2k.Add(New trans_2_kat With {.amount = Kat.amount, .category_id = Kat.category_id})
            Next

            ' The change handlers are not attached yet, so the total is computed here explicitly.
            ' It must run after the splits are copied.
            Me.TotAmountCalc()

            For Each Tag As transrep_tag_v01 In .tags
                Me.nv_trans_transtag.Add(New trans_tag_v01 With {.tagid = Tag.tagid})
            Next
        End With

        ' Runs last, so filling the collections above raises no change notifications.
        Constructor_Helper()
    End Sub

    ''' <summary>
    ''' Handlers attach to the collection instances present at this point. A collection assigned to
    ''' these properties later raises no notifications here.
    ''' </summary>
    Private Sub Constructor_Helper()

        _Collections = New System.Collections.Specialized.INotifyCollectionChanged() {nv_trans_t2k, nv_trans_2_doc, nv_trans_transtag}

        _Collections.ForEach(
            Sub(c As Collections.Specialized.INotifyCollectionChanged)
                AddHandler c.CollectionChanged, AddressOf Collection_CollectionChanged
            End Sub)

    End Sub

    ''' <summary>
    ''' Fires on add, remove or reset in splits, documents or tags. It only notifies and does not
    ''' recompute totamount. Editing an amount inside an existing split does not fire this, so call
    ''' TotAmountCalc after split changes.
    ''' </summary>
    Public Sub Collection_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)

        NotifyPropertyChanged("real_totamount")
        NotifyPropertyChanged("totamount")
        NotifyPropertyChanged("real_totamount_str")
        NotifyPropertyChanged("neutral_totamount_str")
        NotifyPropertyChanged("list_categories")
        NotifyPropertyChanged("single_category_marker")
        NotifyPropertyChanged("tags_str")

    End Sub

    ''' <summary>
    ''' Per-column validation for the UI. Each call overwrites v_haserrors, so it reflects only the
    ''' column checked last.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            Dim errortext As String = String.Empty

            Select Case columnName

                Case NameOf(Me.datum)
                    ' A Date compared to Nothing tests for Date.MinValue. New instances start at
                    ' Date.Now and pass.
                    If Me.datum = Nothing Then
                        errortext = "Datum darf nicht leer sein"
                    End If

                Case NameOf(Me.konto_id)
                    ' An Integer compared to Nothing tests for 0.
                    If Me.konto_id = Nothing Then
                        errortext = "Konto darf nicht leer sein"
                    End If

                Case NameOf(Me.to_konto_id)
                    ' Only checked when the type navigation is loaded and is the transfer type.
                    ' With no loaded type, a missing target account is not reported.
                    If Me.nv_transtyp_trans_back IsNot Nothing Then
                        If Me.nv_transtyp_trans_back.internal_name = "transfer" Then
                            If Me.to_konto_id Is Nothing Then
                                errortext = "Bei einer Transferbuchung muss ein Zielkonto angegeben werden"
                            End If
                        End If
                    End If

                Case NameOf(Me.transtyp_id)
                    If Me.transtyp_id = Nothing Then
                        errortext = "Typ darf nicht leer sein"
                    End If


            End Select

            If String.IsNullOrEmpty(errortext) Then
                Me.v_haserrors = False
            Else
                Me.v_haserrors = True
            End If

            NotifyPropertyChanged("hasErrors")

            Return errortext
        End Get
    End Property

    <Key>
    Public Property trans_id() As Integer
        Get
            Return v_trans_id
        End Get
        Set(value As Integer)
            If v_trans_id <> value Then
                v_trans_id = value
                NotifyPropertyChanged("trans_id")
            End If
        End Set
    End Property
    Public Property totamount() As Decimal
        Get
            Return v_totamount
        End Get
        Set(ByVal value As Decimal)
            ' real_totamount_str and neutral_totamount_str are not raised here; TotAmountCalc
            ' raises them.
            If v_totamount <> value Then
                v_totamount = value
                NotifyPropertyChanged("totamount")
                NotifyPropertyChanged("real_totamount")
            End If
        End Set
    End Property
    Public Property journal_id() As Integer?
        Get
            Return v_journal_id
        End Get
        Set(ByVal value As Integer?)
            If v_journal_id <> value Then
                v_journal_id = value
                NotifyPropertyChanged("journal_id")
                NotifyPropertyChanged("link_status_image")
                NotifyPropertyChanged("konto_change_allowed")
            End If
        End Set
    End Property
    Public Property comment() As String
        Get
            Return v_comment
        End Get
        Set(ByVal value As String)
            If v_comment <> value Then
                v_comment = value
                NotifyPropertyChanged("comment")
                NotifyPropertyChanged("short_comment")
            End If
        End Set
    End Property
    Public Property datum() As Date
        Get
            Return v_datum
        End Get
        Set(ByVal value As Date)
            If v_datum <> value Then
                v_datum = value
                NotifyPropertyChanged("datum")
            End If
        End Set
    End Property
    Public Property konto_id() As Integer
        Get
            Return v_konto_id
        End Get
        Set(ByVal value As Integer)
            If v_konto_id <> value Then
                v_konto_id = value
                NotifyPropertyChanged("konto_id")
            End If
        End Set
    End Property
    Public Property to_konto_id() As Integer?
        Get
            Return v_to_konto_id
        End Get
        Set(ByVal value As Integer?)
            v_to_konto_id = value
            NotifyPropertyChanged("to_konto_id")
        End Set
    End Property
    Public Property transtyp_id() As Integer
        Get
            Return v_transtyp_id
        End Get
        Set(ByVal value As Integer)
            If v_transtyp_id <> value Then
                v_transtyp_id = value
                NotifyPropertyChanged("transtyp_id")
            End If
        End Set
    End Property
    Public Property transstatus_id() As Integer?
        Get
            Return v_transstatus_id
        End Get
        Set(ByVal value As Integer?)
            ' With a Nothing operand, <> yields Nothing, which If treats as False. The Is Nothing
            ' test lets a value be set when none is held.
            If v_transstatus_id <> value OrElse v_transstatus_id Is Nothing Then
                ' 0 is stored as Nothing, so the optional foreign key stays empty instead of
                ' referring to id 0.
                If value = 0 Then
                    v_transstatus_id = Nothing
                Else
                    v_transstatus_id = value
                End If
                NotifyPropertyChanged("transstatus_id")
            End If
        End Set
    End Property
    Public Property receiver_id() As Integer?
        Get
            Return v_receiver_id
        End Get
        Set(ByVal value As Integer?)
            ' Same rules as transstatus_id: 0 becomes Nothing.
            If v_receiver_id <> value OrElse v_receiver_id Is Nothing Then
                If value = 0 Then
                    v_receiver_id = Nothing
                Else
                    v_receiver_id = value
                End If
                NotifyPropertyChanged("receiver_id")
            End If
        End Set
    End Property
    Public Property person_id() As Integer?
        Get
            Return v_person_id
        End Get
        Set(ByVal value As Integer?)
            ' Same rules as transstatus_id: 0 becomes Nothing.
            If v_person_id <> value OrElse v_person_id Is Nothing Then
                If value = 0 Then
                    v_person_id = Nothing
                Else
                    v_person_id = value
                End If

                NotifyPropertyChanged("person_id")
            End If

        End Set
    End Property

    <ForeignKey("konto_id")>
    Public Property nv_kto_2_trans_back() As konto_v01
        Get
            Return v_nv_kto_2_trans_back
        End Get
        Set(ByVal value As konto_v01)
            If v_nv_kto_2_trans_back IsNot value Then
                v_nv_kto_2_trans_back = value
                NotifyPropertyChanged("nv_kto_2_trans_back")
            End If
        End Set
    End Property

    <ForeignKey("to_konto_id")>
    Public Property nv_kto_2_trans_transfer_back() As konto_v01
        Get
            Return v_nv_kto_2_trans_transfer_back
        End Get
        Set(ByVal value As konto_v01)
            If v_nv_kto_2_trans_transfer_back IsNot value Then
                v_nv_kto_2_trans_transfer_back = value
                NotifyPropertyChanged("nv_kto_2_trans_transfer_back")
            End If
        End Set
    End Property

    <ForeignKey("transtyp_id")>
    Public Property nv_transtyp_trans_back() As trans_typ_v01
        Get
            Return v_nv_transtyp_trans_back
        End Get
        Set(ByVal value As trans_typ_v01)
            If v_nv_transtyp_trans_back IsNot value Then
                v_nv_transtyp_trans_back = value
                NotifyPropertyChanged("nv_transtyp_trans_back")
            End If
        End Set
    End Property

    <ForeignKey("transstatus_id")>
    Public Property nv_transstatus_trans_back() As trans_status_v01
        Get
            Return v_nv_transstatus_trans_back
        End Get
        Set(ByVal value As trans_status_v01)
            If v_nv_transstatus_trans_back IsNot value Then
                v_nv_transstatus_trans_back = value
                NotifyPropertyChanged("nv_transstatus_trans_back")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Overridable so Entity Framework can lazy-load it through a proxy. The initializer gives new
    ''' instances an empty collection, which the constructors and Kategorien rely on.
    ''' </summary>
    Public Overridable Property nv_trans_t2k() As ObservableCollection(Of trans_2_kat) = New ObservableCollection(Of trans_2_kat)
    <ForeignKey("receiver_id")>
    Public Property nv_receiver_trans_back() As receiver_v01
        Get
            Return v_nv_receiver_trans_back
        End Get
        Set(ByVal value As receiver_v01)
            If v_nv_receiver_trans_back IsNot value Then
                v_nv_receiver_trans_back = value
                NotifyPropertyChanged("nv_receiver_trans_back")
            End If
        End Set
    End Property
    <ForeignKey("person_id")>
    Public Property nv_person_trans_back() As person_v01
        Get
            Return v_nv_person_trans_back
        End Get
        Set(ByVal value As person_v01)
            If v_nv_person_trans_back IsNot value Then
                v_nv_person_trans_back = value
                NotifyPropertyChanged("nv_person_trans_back")
            End If
        End Set
    End Property

    Public Overridable Property nv_trans_2_doc() As ObservableCollection(Of documents_v01) = New ObservableCollection(Of documents_v01)

    Public Overridable Property nv_trans_transtag() As ObservableCollection(Of trans_tag_v01) = New ObservableCollection(Of trans_tag_v01)

    Public Overridable Property nv_journal() As bookjournal_entry_v01
        Get
            Return v_nv_journal
        End Get
        Set(ByVal value As bookjournal_entry_v01)
            ' Also raises link_status_image and konto_change_allowed, which are derived from it.
            If v_nv_journal IsNot value Then
                v_nv_journal = value
                NotifyPropertyChanged("nv_journal")
                NotifyPropertyChanged("link_status_image")
                NotifyPropertyChanged("konto_change_allowed")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Joins the loaded tag names with "; ", e.g. "A; B". Tags whose tag navigation is Nothing are
    ''' skipped, and the result is empty when there are none.
    ''' </summary>
    Public ReadOnly Property tags_str() As String
        Get
            If nv_trans_transtag Is Nothing OrElse nv_trans_transtag.Count = 0 Then Return String.Empty

            Dim _actual_tags As New StringBuilder

            For Each tag As trans_tag_v01 In nv_trans_transtag
                If tag.nv_tag_tt_back IsNot Nothing Then
                    _actual_tags.Append(String.Concat(tag.nv_tag_tt_back.bezeichnung, "; "))
                End If
            Next

            Dim _result As String = _actual_tags.ToString

            ' Removes the separator after the last name.
            If _result.EndsWith("; ") Then
                _result = _result.Substring(0, _result.Length - 2)
            End If

            Return _result

        End Get

    End Property

    Public ReadOnly Property link_status_image() As Byte()
        Get
            ' Depends on nv_journal, not on journal_id.
            If nv_journal Is Nothing Then
                Return ResourceDictionaryImagetoByte("link_nok")
            Else
                Return ResourceDictionaryImagetoByte("link_ok")
            End If
        End Get
    End Property

    Public ReadOnly Property link_status_str() As String
        Get
            If nv_journal Is Nothing Then
                Return "not linked"
            Else
                Return "linked"
            End If
        End Get
    End Property

    ''' <summary>
    ''' The account is locked once the booking is linked to a journal entry.
    ''' </summary>
    Public ReadOnly Property konto_change_allowed() As Boolean
        Get
            If nv_journal Is Nothing Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Must stay declared after nv_trans_t2k. Initializers run in declaration order, and the view
    ''' is built over the instance present at that point.
    ''' </summary>
    <NotMapped>
    Public Property Kategorien() As ListCollectionView = New ListCollectionView(nv_trans_t2k)

    Public ReadOnly Property real_totamount() As Decimal
        Get

            ' Returns 0 while the type is not loaded. Example: totamount 50 with multiplier -1
            ' gives -50.
            If nv_transtyp_trans_back Is Nothing Then
                Return 0
            Else
                Return Me.totamount * nv_transtyp_trans_back.multiplier
            End If

        End Get
    End Property

    Public ReadOnly Property real_totamount_str() As String
        Get
            ' Two decimals with digit grouping (the fifth argument), in the current culture's
            ' currency format.
            Return FormatCurrency(Me.real_totamount, 2, , , TriState.True)
        End Get
    End Property

    ''' <summary>
    ''' Recomputes totamount from the splits; with no splits it is 0. It raises totamount again even
    ''' if unchanged, then the formatted totals. Always returns True.
    ''' </summary>
    Public Function TotAmountCalc() As Boolean

        Me.totamount = Me.nv_trans_t2k.Sum(Function(p) p.amount)

        NotifyPropertyChanged("totamount")
        Me.notify_value_changed()

        Return True

    End Function
    Public ReadOnly Property neutral_totamount_str() As String
        Get
            Return FormatCurrency(Me.totamount, 2, , , TriState.True)
        End Get
    End Property


    Public Sub notify_value_changed()

        NotifyPropertyChanged("real_totamount")
        NotifyPropertyChanged("real_totamount_str")
        NotifyPropertyChanged("neutral_totamount_str")

    End Sub

    ''' <summary>
    ''' Signed amount of this booking for account v_check_kto_id. An id of 0 gives 0.
    ''' </summary>
    Public Function get_transfer_totamount(ByVal v_check_kto_id As Integer) As Decimal
        If v_check_kto_id = Nothing Then
            Return 0
        End If

        Debug.Print("Transid: " & Me.trans_id.ToString & " Totamount: " & totamount.ToString & " and real_totamount: " & Me.real_totamount.ToString)

        Try
            ' A multiplier of 0 is treated as a transfer here. The target account gets +totamount,
            ' and any other account gets -totamount, including when to_konto_id is Nothing.
            ' Example: 100 from account 1 to account 2 gives 100 for 2 and -100 for 1.
            If Me.nv_transtyp_trans_back.multiplier = 0 Then
                If Me.to_konto_id = v_check_kto_id Then
                    Return Me.totamount
                Else
                    Return Me.totamount * (-1)
                End If
            Else
                Return Me.real_totamount
            End If
        Catch ex As Exception
            Debug.Print(ex.Message)
            MessageBox.Show("Fehler bei geT_transfer_totamount " & ex.Message)
            Return 0
        End Try
    End Function

    'Short-Comment
    Public ReadOnly Property short_comment As String
        Get
            ' = "" is also true for Nothing under Visual Basic string comparison.
            If Me.comment = "" Then
                Return ""
            Else
                ' Only Environment.NewLine sequences are replaced; a lone line feed stays.
                Dim _comment = Me.comment.Replace(Environment.NewLine, " ")

                ' Example: a 45-character comment returns its first 39 characters plus "...", 42
                ' in all. A comment under 40 characters is returned whole.
                If _comment.Length < 40 Then
                    Return _comment
                Else
                    Return _comment.Substring(0, 39) & "..."
                End If

            End If

        End Get
    End Property

    Public ReadOnly Property comment_to_copy As String
        Get
            If Me.comment = String.Empty Then
                Return String.Empty
            Else
                Return Me.comment.Replace(Environment.NewLine, " ")
            End If
        End Get
    End Property


    ''' <summary>
    ''' One category name per line, so the result ends with a line break. Splits whose category is
    ''' not loaded are skipped.
    ''' </summary>
    Public ReadOnly Property list_categories As String
        Get
            If nv_trans_t2k.Count = 0 Then
                Return ""
            Else
                Dim _text As New System.Text.StringBuilder

                For Each trans2kat As trans_2_kat In nv_trans_t2k
                    If trans2kat.nv_cat_trans2kat_back IsNot Nothing Then
                        _text.AppendLine(trans2kat.nv_cat_trans2kat_back.bezeichnung)
                    End If
                Next

                Return _text.ToString

            End If
        End Get
    End Property
    ''' <summary>
    ''' Full category name for a single split, otherwise a count, e.g. "Mehrfach - 3" for three
    ''' splits.
    ''' </summary>
    Public ReadOnly Property single_category_marker As String
        Get
            If nv_trans_t2k.Count = 0 Then
                Return ""
            ElseIf nv_trans_t2k.Count = 1 Then
                Dim trans2kat As trans_2_kat = nv_trans_t2k.First
                If trans2kat.nv_cat_trans2kat_back IsNot Nothing Then
                    Return trans2kat.nv_cat_trans2kat_back.fullname
                Else
                    Return String.Empty
                End If
            Else
                Return "Mehrfach - " & nv_trans_t2k.Count.ToString
            End If
        End Get
    End Property

    Private v_nv_journal As bookjournal_entry_v01
    Private v_trans_id As Integer
    Private v_totamount As Decimal = 0
    Private v_journal_id As Integer?
    Private v_comment As String
    ''' <summary>
    ''' New bookings default to the creation time, so the datum check passes unless a value is
    ''' cleared.
    ''' </summary>
    Private v_datum As Date = Date.Now
    Private v_konto_id As Integer
    Private v_to_konto_id As Integer?
    Private v_transtyp_id As Integer
    Private v_transstatus_id As Integer?
    Private v_receiver_id As Integer?
    Private v_person_id As Integer?

    Private v_nv_kto_2_trans_back As konto_v01
    Private v_nv_kto_2_trans_transfer_back As konto_v01
    Private v_nv_transtyp_trans_back As trans_typ_v01
    Private v_nv_transstatus_trans_back As trans_status_v01
    Private v_nv_receiver_trans_back As receiver_v01
    Private v_nv_person_trans_back As person_v01


End Class
