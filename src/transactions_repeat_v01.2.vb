' Models one repeating booking for data binding: foreign keys and the objects they point to,
' repetition settings, and two observable child collections holding category amounts and tags. The
' scalar and navigation setters call NotifyPropertyChanged so bound views refresh. The constructor
' subscribes to both collections, so any add, remove or reset re-announces the totals and category
' summaries derived from them. Totals start from the categories_amount amounts, are summed into
' neutral_totamount, and are then signed by the multiplier of the loaded booking type. ErrorItem
' validates one column per call and keeps a set of failing columns, from which the error flag is
' derived.
Imports System.Collections.Specialized
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Windows.Data

Public Class transactions_repeat_v01
    Inherits model_base


    Sub New()
        ' Field initializers have already run at this point, so both collections exist. Only these
        ' instances are subscribed; a collection assigned later through the categories_amount or
        ' tags setter raises no recalculation notices.
        _Collections = New INotifyCollectionChanged() {categories_amount, tags}
        _Collections.ForEach(Sub(c)
                                 AddHandler c.CollectionChanged, New NotifyCollectionChangedEventHandler(AddressOf Collection_CollectionChanged)
                             End Sub)
    End Sub

    ''' <summary>
    ''' Ignores sender and e and re-announces every property computed from the collections.
    ''' ObservableCollection raises CollectionChanged only for add, remove, replace, move and reset.
    ''' Editing the amount of an item already in the list does not reach this handler.
    ''' </summary>
    Public Sub Collection_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        ' Execute some tasks
        NotifyPropertyChanged("real_totamount")
        NotifyPropertyChanged("neutral_totamount")
        NotifyPropertyChanged("real_totamount_str")
        NotifyPropertyChanged("neutral_totamount_str")
        NotifyPropertyChanged("list_categories")
        NotifyPropertyChanged("single_category_marker")
        Debug.Print("notify collection changed")
    End Sub

    ''' <summary>
    ''' Column validator, called once per column name. An empty string means valid. Any column not
    ''' listed below yields an empty result, so it is also removed from the failing set.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            Dim result As String = String.Empty

            Select Case columnName
                Case "datum"
                    ' Comparing a Date with Nothing tests for the default Date value, not for a
                    ' missing value.
                    If datum = Nothing Then result = "Datum darf nicht leer sein"
                Case "konto_id"
                    ' For an Integer key, Nothing means 0, so an unassigned account id fails here.
                    If konto_id = Nothing Then result = "Konto darf nicht leer sein"
                Case "to_konto_id"
                    ' A target account is required only when the type object is loaded and its
                    ' internal_name is "transfer". If transtyp is Nothing, this column always
                    ' passes.
                    If Not transtyp Is Nothing Then
                        If transtyp.internal_name = "transfer" Then
                            If Not to_konto_id.HasValue Then result = "Bei einer Transferbuchung muss ein Zielkonto angegeben werden"
                        End If
                    End If
                Case "transtyp_id"
                    If transtyp_id = Nothing Then result = "Typ darf nicht leer sein"

            End Select

            ' v_haserrors stays True while any checked column still fails its validation.
            If String.IsNullOrEmpty(result) Then
                ' HashSet removal of an absent name is a no-op, and adding a name twice stores it
                ' once. Example: if datum and konto_id fail, the set is {datum, konto_id}. Fixing
                ' datum leaves one entry, so the flag stays True.
                v_column_errors.Remove(columnName)
                v_haserrors = v_column_errors.Count > 0
            Else
                v_column_errors.Add(columnName)
                v_haserrors = True
            End If
            ' Raised on every lookup, even when the error state did not change.
            NotifyPropertyChanged("hasErrors")
            Return result
        End Get
    End Property
    ''' <summary>
    ''' Names of the columns whose most recent validation returned an error text.
    ''' </summary>
    Private v_column_errors As New System.Collections.Generic.HashSet(Of String)

    ''' <summary>
    ''' Marks this property as the entity key for the DataAnnotations-based schema mapping.
    ''' </summary>
    <Key()>
    Public Property trans_rep_id As Integer
        Get
            Return v_trans_rep_id
        End Get
        Set(value As Integer)
            If (v_trans_rep_id <> value) Then
                v_trans_rep_id = value
                NotifyPropertyChanged("trans_rep_id")
            End If
        End Set
    End Property
    Private v_trans_rep_id As Integer
    Public Property comment As String
        Get
            Return v_comment
        End Get
        Set(value As String)
            If (v_comment <> value) Then
                v_comment = value
                NotifyPropertyChanged("comment")
                ' short_comment is derived from comment, so its bindings must hear about the
                ' change too.
                NotifyPropertyChanged("short_comment")
            End If
        End Set
    End Property
    Private v_comment As String
    Public Property datum As Date
        Get
            Return v_datum
        End Get
        Set(value As Date)
            If (v_datum <> value) Then
                v_datum = value
                NotifyPropertyChanged("datum")
            End If
        End Set
    End Property
    ''' <summary>
    ''' A new instance is dated at creation time, which already satisfies the datum check in
    ''' ErrorItem.
    ''' </summary>
    Private v_datum As Date = Date.Now
    Public Property faelligkeit As Date
        Get
            Return v_faelligkeit
        End Get
        Set(value As Date)
            If (v_faelligkeit <> value) Then
                v_faelligkeit = value
                NotifyPropertyChanged("faelligkeit")
            End If
        End Set
    End Property
    Private v_faelligkeit As Date = Date.Now
    Public Property auto_book As Boolean
        Get
            Return v_auto_book
        End Get
        Set(value As Boolean)
            If (v_auto_book <> value) Then
                v_auto_book = value
                NotifyPropertyChanged("auto_book")
            End If
        End Set
    End Property
    Private v_auto_book As Boolean = True
    Public Property user_confirm As Boolean
        Get
            Return v_user_confirm
        End Get
        Set(value As Boolean)
            If (v_user_confirm <> value) Then
                v_user_confirm = value
                NotifyPropertyChanged("user_confirm")
            End If
        End Set
    End Property
    Private v_user_confirm As Boolean = False
    Public Property konto_id As Integer
        Get
            Return v_konto_id
        End Get
        Set(value As Integer)
            If (v_konto_id <> value) Then
                v_konto_id = value
                NotifyPropertyChanged("konto_id")
            End If
        End Set
    End Property
    Private v_konto_id As Integer
    Public Property to_konto_id As Integer?
        Get
            Return v_to_konto_id
        End Get
        Set(value As Integer?)
            ' Unlike the other setters, this one notifies even when the value is unchanged.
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
            If (v_transtyp_id <> value) Then
                v_transtyp_id = value
                NotifyPropertyChanged("transtyp_id")
            End If
        End Set
    End Property
    Private v_transtyp_id As Integer
    Public Property transstatus_id As Integer?
        Get
            Return v_transstatus_id
        End Get
        Set(value As Integer?)
            ' A VB comparison of nullables yields Nothing when either side is Nothing, and an If
            ' treats Nothing as False. The two HasValue tests make sure the branch runs whenever
            ' either side is Nothing. Example: current Nothing, new 4 gives a comparison of
            ' Nothing, but Not HasValue is True, so 4 is stored.
            If (v_transstatus_id <> value Or Not v_transstatus_id.HasValue Or Not value.HasValue) Then
                ' A 0 is normalised to Nothing. Example: current 5, new 0: 5 <> 0 is True, so
                ' Nothing is stored and a change is announced. If value is itself Nothing, this
                ' test is Nothing and therefore false, and the Else branch stores Nothing.
                If (value = 0) Then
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
            If (v_receiver_id <> value Or Not v_receiver_id.HasValue Or Not value.HasValue) Then
                If (value = 0) Then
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
            If (v_person_id <> value Or Not v_person_id.HasValue Or Not value.HasValue) Then
                If (value = 0) Then
                    v_person_id = Nothing
                Else
                    v_person_id = value
                End If
                NotifyPropertyChanged("person_id")
            End If
        End Set
    End Property
    Private v_person_id As Integer?
    Public Property rep_timeframe_id As Integer
        Get
            Return v_rep_timeframe_id
        End Get
        Set(value As Integer)
            If (v_rep_timeframe_id <> value) Then
                v_rep_timeframe_id = value
                NotifyPropertyChanged("rep_timeframe_id")
            End If
        End Set
    End Property
    Private v_rep_timeframe_id As Integer
    Public Property rep_timeframe_userdef As Integer
        Get
            Return v_rep_timeframe_userdef
        End Get
        Set(value As Integer)
            If (v_rep_timeframe_userdef <> value) Then
                v_rep_timeframe_userdef = value
                NotifyPropertyChanged("rep_timeframe_userdef")
            End If
        End Set
    End Property
    Private v_rep_timeframe_userdef As Integer = 1
    Public Property rep_max_count As Integer
        Get
            Return v_rep_max_count
        End Get
        Set(value As Integer)
            If (v_rep_max_count <> value) Then
                v_rep_max_count = value
                NotifyPropertyChanged("rep_max_count")
            End If
        End Set
    End Property
    Private v_rep_max_count As Integer = 1
    Public Property rep_act_count As Integer
        Get
            Return v_rep_act_count
        End Get
        Set(value As Integer)
            If (v_rep_act_count <> value) Then
                v_rep_act_count = value
                NotifyPropertyChanged("rep_act_count")
            End If
        End Set
    End Property
    Private v_rep_act_count As Integer = 0
    Public Property rep_count_infinite As Boolean
        Get
            Return v_rep_count_infinite
        End Get
        Set(value As Boolean)
            If (v_rep_count_infinite <> value) Then
                v_rep_count_infinite = value
                NotifyPropertyChanged("rep_count_infinite")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The repetition counters start at 1 allowed and 0 done, and the infinite flag starts True.
    ''' </summary>
    Private v_rep_count_infinite As Boolean = True

    ''' <summary>
    ''' ForeignKey ties this navigation object to konto_id for the schema mapping. Setting one of
    ''' them here does not change the other.
    ''' </summary>
    <ForeignKey("konto_id")>
    Public Property nv_konto As konto_v01
        Get
            Return v_nv_konto
        End Get
        Set
            ' A reference comparison: only a different instance counts as a change, even if it
            ' holds the same data.
            If Not v_nv_konto Is Value Then
                v_nv_konto = Value
                NotifyPropertyChanged("nv_konto")
            End If
        End Set
    End Property
    Private v_nv_konto As konto_v01

    <ForeignKey("to_konto_id")>
    Public Property nv_to_konto As konto_v01
        Get
            Return v_nv_to_konto
        End Get
        Set
            If Not v_nv_to_konto Is Value Then
                v_nv_to_konto = Value
                NotifyPropertyChanged("nv_to_konto")
            End If
        End Set
    End Property
    Private v_nv_to_konto As konto_v01
    <ForeignKey("transstatus_id")>
    Public Property status As trans_status_v01
        Get
            Return v_status
        End Get
        Set
            If Not v_status Is Value Then
                v_status = Value
                NotifyPropertyChanged("status")
            End If
        End Set
    End Property
    Private v_status As trans_status_v01

    <ForeignKey("receiver_id")>
    Public Property receiver As receiver_v01
        Get
            Return v_receiver
        End Get
        Set
            If Not v_receiver Is Value Then
                v_receiver = Value
                NotifyPropertyChanged("receiver")
            End If
        End Set
    End Property
    Private v_receiver As receiver_v01

    <ForeignKey("transtyp_id")>
    Public Property transtyp As trans_typ_v01
        Get
            Return v_transtyp
        End Get
        Set
            If Not v_transtyp Is Value Then
                v_transtyp = Value
                NotifyPropertyChanged("transtyp")
            End If
        End Set
    End Property
    Private v_transtyp As trans_typ_v01
    <ForeignKey("person_id")>
    Public Property person As person_v01
        Get
            Return v_person
        End Get
        Set
            If Not v_person Is Value Then
                v_person = Value
                NotifyPropertyChanged("person")
            End If
        End Set
    End Property
    Private v_person As person_v01

    ''' <summary>
    ''' The setter neither notifies nor moves the CollectionChanged subscription or the Kategorien
    ''' view to the new instance.
    ''' </summary>
    Public Overridable Property categories_amount() As System.Collections.ObjectModel.ObservableCollection(Of transrep_2_kat)
        Get
            Return _categories_amount
        End Get
        Set(ByVal value As System.Collections.ObjectModel.ObservableCollection(Of transrep_2_kat))
            _categories_amount = value
        End Set
    End Property
    Private _categories_amount As System.Collections.ObjectModel.ObservableCollection(Of transrep_2_kat) = New System.Collections.ObjectModel.ObservableCollection(Of transrep_2_kat)
    Public Overridable Property tags() As System.Collections.ObjectModel.ObservableCollection(Of transrep_tag_v01)
        Get
            Return _tags
        End Get
        Set(ByVal value As System.Collections.ObjectModel.ObservableCollection(Of transrep_tag_v01))
            _tags = value
        End Set
    End Property
    Private _tags As System.Collections.ObjectModel.ObservableCollection(Of transrep_tag_v01) = New System.Collections.ObjectModel.ObservableCollection(Of transrep_tag_v01)

    ''' <summary>
    ''' Field initializers run in textual order, so this view wraps the collection created earlier
    ''' in the field list. Moved above that field, it would receive Nothing. It stays bound to that
    ''' first instance.
    ''' </summary>
    Private _Kategorien As New ListCollectionView(categories_amount)
    ''' <summary>
    ''' NotMapped keeps this view out of the persisted schema; it exists only for the UI.
    ''' </summary>
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property Kategorien() As ListCollectionView
        Get
            Return _Kategorien
        End Get
        Set(ByVal value As ListCollectionView)
            _Kategorien = value
        End Set
    End Property


    ''' <summary>
    ''' Returns 0 when the type object is not loaded. Example: category amounts 30 and 20 with
    ''' multiplier -1 give -50.
    ''' </summary>
    Public ReadOnly Property real_totamount As Decimal
        Get
            If transtyp Is Nothing Then
                Return 0
            Else
                Return neutral_totamount * transtyp.multiplier
            End If
        End Get
    End Property
    Public ReadOnly Property real_totamount_str As String
        Get
            ' Uses the current culture's currency format with two decimals. Leading-digit and
            ' negative-number style follow the defaults, and digit grouping is forced on.
            Return FormatCurrency(real_totamount, 2, TriState.UseDefault, TriState.UseDefault, TriState.True)
        End Get
    End Property

    ''' <summary>
    ''' Sum over an empty collection yields 0.
    ''' </summary>
    Public ReadOnly Property neutral_totamount As Decimal
        Get
            ''this does sum up the neutral amounts of the categories_amount collection
            ''in this neutralamount Umbuchungs categories do have their sign
            Return categories_amount.Sum(Function(p) p.amount)
        End Get

    End Property
    Public ReadOnly Property neutral_totamount_str As String
        Get
            Return FormatCurrency(neutral_totamount, 2, TriState.UseDefault, TriState.UseDefault, TriState.True)
        End Get
    End Property

    ''' <summary>
    ''' Example with a neutral total of 50: multiplier 1 gives 50 and -1 gives -50. Multiplier 0
    ''' gives 50, whereas real_totamount would give 0. Any other multiplier gives 0.
    ''' </summary>
    Public ReadOnly Property neutral_state_totamount As Decimal
        Get
            ''in this Function the neutral amount gets a sign corresponding to the Transtype defined in the booking
            If transtyp Is Nothing Then Return 0
            Select Case transtyp.multiplier
                Case 1
                    Return neutral_totamount
                Case -1
                    Return neutral_totamount * transtyp.multiplier
                Case 0
                    Return neutral_totamount
                Case Else
                    ''dont use neutral_totamount because it is not definite that ever happens after here, compiler needs this default
                    Return 0
            End Select

        End Get
    End Property

    Public ReadOnly Property short_comment As String
        Get

            ' In VB, comparing to "" is also True for Nothing, so a null comment returns an empty
            ' string.
            If Me.comment = "" Then
                Return ""
            Else
                ' Only the Environment.NewLine sequence is replaced; any other line-break form
                ' stays in the text.
                Dim calc1 = Me.comment.Replace(Environment.NewLine, " ")
                ' Example: a 39-character text is returned whole. A text of 40 or more characters
                ' becomes its first 39 characters plus "...", 42 in total.
                If calc1.Length < 40 Then
                    Return calc1
                Else
                    Return calc1.Substring(0, 39) & "..."
                End If
            End If

        End Get
    End Property

    Public ReadOnly Property list_categories As String
        Get
            ' Every line ends with a line break. Entries whose category object is not loaded are
            ' skipped, so the result can be empty even when the collection has items.
            If Me.categories_amount.Count = 0 Then
                Return ""
            Else
                'returns multiline
                Dim bu As New System.Text.StringBuilder
                For Each singlecat In categories_amount
                    If Not singlecat.category Is Nothing Then bu.AppendLine(singlecat.category.bezeichnung)
                Next
                Return bu.ToString
            End If
        End Get
    End Property

    ''' <summary>
    ''' es wird die Kategorie angegeben, wenn nur eine einzige Kategorie vorliegt,
    ''' ansonsten wird auf Mehrere Kategorien verwiesen
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property single_category_marker As String
        Get
            ' Example: three entries give "Mehrfach - 3". A single entry whose category is not
            ' loaded gives an empty string, the same as no entries.
            If Me.categories_amount.Count = 0 Then
                Return ""
            ElseIf Me.categories_amount.Count = 1 Then
                Dim acc = Me.categories_amount.First
                If acc.category Is Nothing Then
                    Return String.Empty
                Else
                    ' Uses fullname, while list_categories uses bezeichnung.
                    Return acc.category.fullname
                End If
            Else
                Return "Mehrfach - " & Me.categories_amount.Count.ToString
            End If
        End Get
    End Property
End Class
