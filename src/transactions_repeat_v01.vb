' Models one booking record with account, target account, type, status, receiver and person ids,
' the navigation objects tied to those ids by ForeignKey attributes, a group of repetition
' counters and flags, and two child collections of category amount lines and tags. Each scalar
' setter stores the value and raises a change notification, and most do so only when the value
' actually differs. The constructor creates both collections and subscribes to their change
' events, so adding or removing lines re-announces the derived totals and category texts. Those
' totals are the sum of the line amounts, scaled by the loaded type's multiplier. Validation runs
' through the indexer: one hand-written rule for to_konto_id, and every other column goes to the
' base class.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Windows.Data

''' <summary>
''' NotifyPropertyChanged, GetPropertyValidationError and the _Collections member assigned in the
''' constructor all come from model_base.
''' </summary>
Public Class transactions_repeat_v01
    Inherits model_base

    ''' <summary>
    ''' Sets the defaults for a new record: date and due date are the current time, the user-defined
    ''' timeframe and the maximum count are 1, the actual count is 0, infinite repetition and
    ''' automatic booking are on, and user confirmation is off.
    ''' </summary>
    Public Sub New()
        v_datum = DateTime.Now
        v_rep_timeframe_userdef = 1
        v_rep_max_count = 1
        v_rep_act_count = 0
        v_rep_count_infinite = True
        v_faelligkeit = DateTime.Now
        v_auto_book = True
        v_user_confirm = False

        ' Both collections must exist before the view and the event hooks below are created,
        ' because each of those captures these exact instances.
        categories_amount = New ObservableCollection(Of transrep_2_kat)()
        tags = New ObservableCollection(Of transrep_tag_v01)()

        ' The view wraps the same instance as categories_amount, so lines added to the collection
        ' appear in Kategorien without any copying.
        Kategorien = New ListCollectionView(categories_amount)

        ' Both collections share one handler, so a change to tags also re-announces the
        ' category-based totals, even though tags do not affect them.
        _Collections = {categories_amount, tags}
        _Collections.ForEach(Sub(c)
                                 AddHandler c.CollectionChanged, AddressOf Collection_CollectionChanged
                             End Sub)

    End Sub

    ''' <summary>
    ''' Fires only for add, remove, replace, move or reset on the collections; editing the amount of
    ''' a line that is already in the list raises no CollectionChanged event, so these notifications
    ''' are not sent for such edits.
    ''' </summary>
    Public Sub Collection_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        NotifyPropertyChanged("real_totamount")
        NotifyPropertyChanged("neutral_totamount")
        NotifyPropertyChanged("real_totamount_str")
        NotifyPropertyChanged("neutral_totamount_str")
        NotifyPropertyChanged("list_categories")
        NotifyPropertyChanged("single_category_marker")

    End Sub


    ''' <summary>
    ''' Indexer used for per-column validation: an empty string means the column is valid, and any
    ''' other text is the error message to display.
    ''' </summary>
    Default Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get

            ' For to_konto_id the rule is hand-coded: with transtyp_id 3 and no target account,
            ' the transfer message is returned; for example, type 3 with to_konto_id 5 returns
            ' empty, and type 1 returns empty whatever the target is.
            If columnName = "to_konto_id" Then
                If transtyp_id <> Nothing AndAlso transtyp_id = 3 Then
                    If to_konto_id Is Nothing Then
                        Return "Bei einer Transferbuchung muss ein Zielkonto angegeben werden"
                    Else
                        ' ValidStatus is re-announced only on the paths that return no error of
                        ' their own; the error branch above returns without raising it.
                        NotifyPropertyChanged("ValidStatus")
                        Return String.Empty
                    End If
                Else
                    NotifyPropertyChanged("ValidStatus")
                    Return String.Empty
                End If
            Else
                ' Every other column, including the attribute-checked ones such as datum, konto_id
                ' and transtyp_id, is validated by the base class.
                NotifyPropertyChanged("ValidStatus")
                Return GetPropertyValidationError(columnName)
            End If

        End Get
    End Property


    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  PROPERTIES
    '''''''''''''''''''''''''''''''''''''''''''''''


    <Key()>
    Public Property trans_rep_id() As Integer
        Get
            Return v_trans_rep_id
        End Get
        Set(value As Integer)
            ' Setters in this class follow one pattern: compare with the stored value, and store
            ' and notify only on a real change, so assigning the same value again stays silent.
            If Not v_trans_rep_id = value Then
                v_trans_rep_id = value
                NotifyPropertyChanged("trans_rep_id")
            End If
        End Set
    End Property
    Dim v_trans_rep_id As Integer

    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  COMMENT
    '''''''''''''''''''''''''''''''''''''''''''''''

    Public Property comment As String
        Get
            Return v_comment
        End Get
        Set(ByVal value As String)
            If Not v_comment = value Then
                v_comment = value
                NotifyPropertyChanged("comment")
                ' short_comment is derived from comment, so it has to be announced here; nothing
                ' else would tell a bound view that it changed.
                NotifyPropertyChanged("short_comment")
            End If
        End Set
    End Property
    Dim v_comment As String


    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  DATUM
    '''''''''''''''''''''''''''''''''''''''''''''''


    <Required()>
    <Range(GetType(DateTime), "1900-01-01", "9999-12-31", ErrorMessage:="Datum ist nicht gewählt oder ungültig")>
    Public Property datum As Date
        Get
            Return v_datum
        End Get
        Set(ByVal value As Date)
            If Not v_datum = value Then
                v_datum = value
                NotifyPropertyChanged("datum")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Range attribute checks this value against the span 1900-01-01 to 9999-12-31, and the
    ''' constructor sets the current time, so a new record starts inside that span.
    ''' </summary>
    Dim v_datum As Date

    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  FÄLLIGKEIT
    '''''''''''''''''''''''''''''''''''''''''''''''


    Public Property faelligkeit As Date
        Get
            Return v_faelligkeit
        End Get
        Set(ByVal value As Date)
            If Not v_faelligkeit = value Then
                v_faelligkeit = value
                NotifyPropertyChanged("faelligkeit")
            End If
        End Set
    End Property
    Dim v_faelligkeit As Date

    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  auto_book
    '''''''''''''''''''''''''''''''''''''''''''''''

    Public Property auto_book As Boolean
        Get
            Return v_auto_book
        End Get
        Set(ByVal value As Boolean)
            If Not v_auto_book = value Then
                v_auto_book = value
                NotifyPropertyChanged("auto_book")
            End If
        End Set
    End Property
    Dim v_auto_book As Boolean


    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  user_confirm
    '''''''''''''''''''''''''''''''''''''''''''''''

    Public Property user_confirm As Boolean
        Get
            Return v_user_confirm
        End Get
        Set(ByVal value As Boolean)
            If Not v_user_confirm = value Then
                v_user_confirm = value
                NotifyPropertyChanged("user_confirm")
            End If
        End Set
    End Property
    Dim v_user_confirm As Boolean

    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  KONTO
    '''''''''''''''''''''''''''''''''''''''''''''''

    <Required()>
    <Range(1, Decimal.MaxValue, ErrorMessage:="Konto muss angegeben sein")>
    Public Property konto_id() As Integer
        Get
            Return v_konto_id
        End Get
        Set(ByVal value As Integer)

            If Not v_konto_id = value Then
                v_konto_id = value
                NotifyPropertyChanged("konto_id")
            End If

        End Set
    End Property
    ''' <summary>
    ''' The Range attribute requires at least 1, so the default 0 of a new record fails validation
    ''' with the account message until an account is set.
    ''' </summary>
    Dim v_konto_id As Integer


    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  to_KONTO
    '''''''''''''''''''''''''''''''''''''''''''''''

    Public Property to_konto_id() As Integer?
        Get
            Return v_to_konto_id
        End Get
        Set(ByVal value? As Integer)
            ' Unlike the other setters, this one skips the equality check and always notifies, so
            ' assigning an unchanged target account still refreshes bindings and re-runs the
            ' indexer check for to_konto_id.
            v_to_konto_id = value
            NotifyPropertyChanged("to_konto_id")
        End Set
    End Property
    Dim v_to_konto_id As Integer?

    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  TRANSAKTION TYP
    '''''''''''''''''''''''''''''''''''''''''''''''

    <Required()>
    <Range(1, Decimal.MaxValue, ErrorMessage:="Typ muss angegeben sein")>
    Public Property transtyp_id() As Integer
        Get
            Return v_transtyp_id
        End Get
        Set(ByVal value As Integer)

            If Not v_transtyp_id = value Then
                v_transtyp_id = value
                NotifyPropertyChanged("transtyp_id")
            End If

        End Set
    End Property
    ''' <summary>
    ''' Also range-checked from 1 upward, so a new record with type 0 fails validation until a type
    ''' is chosen.
    ''' </summary>
    Dim v_transtyp_id As Integer

    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  TRANSAKTION STATUS
    '''''''''''''''''''''''''''''''''''''''''''''''

    Public Property transstatus_id() As Integer?
        Get
            Return v_transstatus_id
        End Get
        Set(ByVal value? As Integer)

            ' Notifies when the value differs, and also whenever the stored value is Nothing; for
            ' example, Nothing to Nothing raises the event, while 2 to 2 does not.
            If Not Nullable.Equals(v_transstatus_id, value) Or v_transstatus_id Is Nothing Then
                If value = Nothing Then
                    v_transstatus_id = Nothing
                Else
                    v_transstatus_id = value
                End If
                NotifyPropertyChanged("transstatus_id")
            End If

        End Set
    End Property
    Dim v_transstatus_id As Integer?

    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  PAYEE TYP
    '''''''''''''''''''''''''''''''''''''''''''''''

    Public Property receiver_id() As Integer?
        Get
            Return v_receiver_id
        End Get
        Set(ByVal value? As Integer)

            ' The same change test as transstatus_id: an empty stored receiver always leads to a
            ' notification.
            If Not Nullable.Equals(v_receiver_id, value) Or v_receiver_id Is Nothing Then
                If value = Nothing Then
                    v_receiver_id = Nothing
                Else
                    v_receiver_id = value
                End If
                NotifyPropertyChanged("receiver_id")
            End If

        End Set
    End Property
    Dim v_receiver_id As Integer?

    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  Person
    '''''''''''''''''''''''''''''''''''''''''''''''

    Public Property person_id() As Integer?
        Get
            Return v_person_id
        End Get
        Set(ByVal value? As Integer)

            ' Same pattern as receiver_id, applied to the person reference.
            If Not Nullable.Equals(v_person_id, value) Or v_person_id Is Nothing Then
                If value = Nothing Then
                    v_person_id = Nothing
                Else
                    v_person_id = value
                End If

                NotifyPropertyChanged("person_id")

            End If

        End Set
    End Property
    Dim v_person_id As Integer?


    '''''''''''''''''''''''''''''''''''''''''''''
    ''    repeatable
    '''''''''''''''''''''''''''''''''''''''''''''

    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  rep_timeframe
    '''''''''''''''''''''''''''''''''''''''''''''''

    Public Property rep_timeframe_id() As Integer
        Get
            Return v_rep_timeframe_id
        End Get
        Set(ByVal value As Integer)
            If Not v_rep_timeframe_id = value Then
                v_rep_timeframe_id = value
                NotifyPropertyChanged("rep_timeframe_id")
            End If
        End Set
    End Property
    Dim v_rep_timeframe_id As Integer

    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  rep_timeframe_userdef
    '''''''''''''''''''''''''''''''''''''''''''''''

    Public Property rep_timeframe_userdef() As Integer
        Get
            Return v_rep_timeframe_userdef
        End Get
        Set(ByVal value As Integer)
            If Not v_rep_timeframe_userdef = value Then
                v_rep_timeframe_userdef = value
                NotifyPropertyChanged("rep_timeframe_userdef")
            End If
        End Set
    End Property
    Dim v_rep_timeframe_userdef As Integer

    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  rep_max_count
    '''''''''''''''''''''''''''''''''''''''''''''''

    Public Property rep_max_count() As Integer
        Get
            Return v_rep_max_count
        End Get
        Set(ByVal value As Integer)
            If Not v_rep_max_count = value Then
                v_rep_max_count = value
                NotifyPropertyChanged("rep_max_count")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The repetition fields are only stored and announced here: nothing in this class compares
    ''' rep_act_count with rep_max_count or reads rep_count_infinite.
    ''' </summary>
    Dim v_rep_max_count As Integer


    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  rep_act_count
    '''''''''''''''''''''''''''''''''''''''''''''''

    Public Property rep_act_count() As Integer
        Get
            Return v_rep_act_count
        End Get
        Set(ByVal value As Integer)
            If Not v_rep_act_count = value Then
                v_rep_act_count = value
                NotifyPropertyChanged("rep_act_count")
            End If
        End Set
    End Property
    Dim v_rep_act_count As Integer

    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  rep_count_infinite
    '''''''''''''''''''''''''''''''''''''''''''''''

    Public Property rep_count_infinite() As Boolean
        Get
            Return v_rep_count_infinite
        End Get
        Set(ByVal value As Boolean)
            If Not v_rep_count_infinite = value Then
                v_rep_count_infinite = value
                NotifyPropertyChanged("rep_count_infinite")
            End If
        End Set
    End Property
    Dim v_rep_count_infinite As Boolean

    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  Navigation
    '''''''''''''''''''''''''''''''''''''''''''''''
    <ForeignKey("konto_id")>
    Public Property nv_konto As konto_v01
        Get
            Return v_nv_konto
        End Get
        Set(value As konto_v01)
            'Implemented to assure the initialize in constructor is not causing an property change event.
            If v_nv_konto IsNot value Then
                ' Equality here is by reference, and setting the navigation object does not update
                ' konto_id; the ForeignKey attribute is what ties the two.
                v_nv_konto = value
                NotifyPropertyChanged("nv_konto")
            End If
        End Set
    End Property
    Dim v_nv_konto As konto_v01

    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  Navigation
    '''''''''''''''''''''''''''''''''''''''''''''''
    <ForeignKey("to_konto_id")>
    Public Property nv_to_konto As konto_v01
        Get
            Return v_nv_to_konto
        End Get
        Set(value As konto_v01)
            'Implemented to assure the initialize in constructor is not causing an property change event.
            If v_nv_to_konto IsNot value Then
                ' Like nv_konto, assigning the account object leaves to_konto_id untouched.
                v_nv_to_konto = value
                NotifyPropertyChanged("nv_to_konto")
            End If
        End Set
    End Property
    Dim v_nv_to_konto As konto_v01


    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  Navigation
    '''''''''''''''''''''''''''''''''''''''''''''''
    <ForeignKey("transstatus_id")>
    Public Property status As trans_status_v01
        Get
            Return v_status
        End Get
        Set(value As trans_status_v01)
            'Implemented to assure the initialize in constructor is not causing an property change event.
            If v_status IsNot value Then
                ' Replacing the status object does not change transstatus_id, and the reverse is
                ' also true.
                v_status = value
                NotifyPropertyChanged("status")
            End If
        End Set
    End Property
    Dim v_status As trans_status_v01

    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  Navigation
    '''''''''''''''''''''''''''''''''''''''''''''''
    <ForeignKey("receiver_id")>
    Public Property receiver As receiver_v01
        Get
            Return v_receiver
        End Get
        Set(value As receiver_v01)
            'Implemented to assure the initialize in constructor is not causing an property change event.
            If v_receiver IsNot value Then
                v_receiver = value
                NotifyPropertyChanged("receiver")
            End If
        End Set
    End Property
    Dim v_receiver As receiver_v01

    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  Navigation
    '''''''''''''''''''''''''''''''''''''''''''''''

    <ForeignKey("transtyp_id")>
    Public Property transtyp As trans_typ_v01
        Get
            Return v_transtyp
        End Get
        Set(value As trans_typ_v01)
            'Implemented to assure the initialize in constructor is not causing an property change event.
            If v_transtyp IsNot value Then
                ' Setting transtyp changes real_totamount and neutral_state_totamount, but only
                ' this property is announced here, not those totals.
                v_transtyp = value
                NotifyPropertyChanged("transtyp")
            End If
        End Set
    End Property
    Dim v_transtyp As trans_typ_v01

    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  Navigation
    '''''''''''''''''''''''''''''''''''''''''''''''

    <ForeignKey("person_id")>
    Public Property person As person_v01
        Get
            Return v_person
        End Get
        Set(value As person_v01)
            'Implemented to assure the initialize in constructor is not causing an property change event.
            If v_person IsNot value Then
                v_person = value
                NotifyPropertyChanged("person")
            End If
        End Set
    End Property
    Dim v_person As person_v01

    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  Navigation Collection
    '''''''''''''''''''''''''''''''''''''''''''''''


    Public Overridable Property categories_amount As ObservableCollection(Of transrep_2_kat)
        Get
            Return _categories_amount
        End Get
        Set
            ' Assigning a new collection raises no notification and does not move the
            ' constructor's handlers or Kategorien to the new instance.
            _categories_amount = Value
        End Set
    End Property
    Private _categories_amount As ObservableCollection(Of transrep_2_kat)

    Public Overridable Property tags As ObservableCollection(Of transrep_tag_v01)
        Get
            Return _tags
        End Get
        Set
            ' As with categories_amount, a replaced tags collection is not hooked to
            ' Collection_CollectionChanged.
            _tags = Value
        End Set
    End Property
    Private _tags As ObservableCollection(Of transrep_tag_v01)

    <NotMapped()> 'anders als bei der transaktion stößt das LCV für die Kategorien hier an
    Public Property Kategorien As ListCollectionView

    '''''''''''''''''''''''''''''''''''''''''''''''
    '''  Calculated Field REAL TOTAMOUNT
    '''''''''''''''''''''''''''''''''''''''''''''''


    Public ReadOnly Property real_totamount As Decimal
        Get

            ' Without a loaded type there is no multiplier, so the signed total falls back to 0
            ' instead of failing on Nothing.
            If transtyp Is Nothing Then
                Return 0
            End If

            ' Example: lines of 30 and 20 give 50, and a multiplier of -1 turns that into -50.
            Return neutral_totamount * transtyp.multiplier
        End Get


    End Property

    Public ReadOnly Property real_totamount_str As String
        Get

            ' The third argument, TriState.True, fills the GroupDigits slot, so the output has
            ' thousands grouping and two decimals in the current culture's currency format.
            Return FormatCurrency(real_totamount, 2, , , TriState.True)

        End Get
    End Property

    Public ReadOnly Property neutral_totamount As Decimal
        Get

            ' Sum over an empty collection is 0, so a record with no category lines totals 0.
            Return categories_amount.Sum(Function(p) p.amount)


        End Get
    End Property

    Public ReadOnly Property neutral_totamount_str As String
        Get

            Return FormatCurrency(neutral_totamount, 2, , , TriState.True)

        End Get
    End Property

    ''' <summary>
    ''' Without a loaded transtyp this gives 0.
    ''' </summary>
    Public ReadOnly Property neutral_state_totamount As Decimal
        Get
            If transtyp Is Nothing Then Return 0

            ' Multipliers 1 and 0 return the unsigned sum, and -1 returns the sum negated; any
            ' other multiplier leaves the Select without a Return, so the property yields 0.
            Select Case transtyp.multiplier

                Case 1
                    Return neutral_totamount

                Case -1
                    Return neutral_totamount * transtyp.multiplier

                Case 0
                    Return neutral_totamount

            End Select

        End Get
    End Property

    Public ReadOnly Property short_comment As String
        Get
            ' In VB a comparison of Nothing with "" is true, so a record with no comment also
            ' returns the empty string.
            If comment = "" Then
                Return ""
            Else

                ' Only the Environment.NewLine sequence is replaced; a bare line feed or carriage
                ' return stays in the text.
                Dim s As String = comment.Replace(Environment.NewLine, " ")

                ' Texts up to 39 characters pass unchanged; a 40-character text becomes its first
                ' 39 characters plus "...", 42 characters in all.
                If s.Length < 40 Then
                    Return s
                Else
                    Return s.Substring(0, 39) & "..."
                End If
            End If


        End Get
    End Property

    Public ReadOnly Property list_categories() As String
        Get

            If categories_amount.Count = 0 Then
                Return ""
            Else

                Dim sb As New Text.StringBuilder

                For Each ctam In categories_amount

                    ' Lines whose category is not loaded are skipped; each name ends with a line
                    ' break, including the last, so the result carries a trailing newline.
                    If Not ctam.category Is Nothing Then sb.AppendLine(ctam.category.bezeichnung)

                Next

                Return sb.ToString
            End If

        End Get
    End Property

    Public ReadOnly Property single_category_marker() As String
        Get

            If categories_amount.Count = 0 Then
                Return ""
            ElseIf categories_amount.Count = 1 Then

                ' A single line shows its category's fullname, while list_categories uses
                ' bezeichnung for the same category.
                Dim tr_cat = categories_amount.First

                If tr_cat.category Is Nothing Then
                    Return String.Empty
                Else
                    Return tr_cat.category.fullname
                End If

            Else
                ' For more than one line, only the count is shown; for example, three lines give
                ' "Mehrfach - 3".
                Return "Mehrfach - " & categories_amount.Count.ToString

            End If

        End Get


    End Property


End Class
