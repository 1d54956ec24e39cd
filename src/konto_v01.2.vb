' Account entity that also serves as a WPF view model. Its persisted properties raise change
' notifications, the indexer validates the name and the folder, and two navigation collections
' hold the account's own transactions and the transfers booked into it. Totalamount_Calculate and
' TotalamountTimeFrame derive balances from those two collections, and each transaction type's
' multiplier decides the sign. MixedChildren mirrors both lists as one sequence, own transactions
' first and transfers after, and Collection_CollectionChanged keeps that layout in step in both
' directions using index offsets. The remaining unmapped properties carry UI state for statistics,
' filtering, shown dates and closing through cmdClose.
Imports System.Collections.ObjectModel
Imports GalaSoft.MvvmLight.CommandWpf
Imports System.Runtime.CompilerServices
Imports GalaSoft.MvvmLight
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Linq
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Collections.Specialized
Imports System.Windows.Data
Partial Public Class konto_v01
    Inherits model_base


    ''' <summary>
    ''' Validation indexer queried per column name. Only bezeichnung and parent_folder_id are
    ''' checked; any other name returns an empty string at once without touching v_haserrors. For
    ''' the two checked columns, v_haserrors is overwritten from this column alone. Validating a
    ''' valid bezeichnung and then parent_folder_id 0 leaves the flag True, while the reverse order
    ''' leaves it False.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            Dim result As String = String.Empty
            Select Case columnName
                Case NameOf(bezeichnung)
                    ' IsNullOrEmpty rejects both Nothing and an empty string, but a name of only
                    ' spaces passes.
                    If String.IsNullOrEmpty(bezeichnung) Then
                        result = "Bezeichnung darf nicht leer sein"
                    End If
                Case NameOf(parent_folder_id)
                    ' Zero is treated as no folder chosen; any non-zero id passes this check.
                    If parent_folder_id = 0 Then
                        result = "Ordner muss ausgewählt sein"
                    End If
                Case Else

                    Return result
            End Select

            If String.IsNullOrEmpty(result) Then
                ' all ok
                v_haserrors = False
            Else
                v_haserrors = True
            End If

            ' Raised with the literal name "hasErrors" for every checked column, whether or not
            ' the flag changed.
            NotifyPropertyChanged("hasErrors")
            System.Diagnostics.Debug.Print("KontoErrorItem hasErrors " + v_haserrors.ToString)
            Return result

        End Get
    End Property

    ''' <summary>
    ''' The Key attribute marks this as the Entity Framework primary key. The setter notifies only
    ''' on a real change, the pattern every scalar setter below follows.
    ''' </summary>
    <Key()> _
    Public Property kto_id As Integer
        Get
            Return v_kto_id
        End Get
        Set(ByVal value As Integer)
            If v_kto_id <> value Then
                v_kto_id = value
                NotifyPropertyChanged(NameOf(kto_id))
            End If
        End Set
    End Property
    Public Property bezeichnung As String
        Get
            Return v_bezeichnung
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and "" as equal, so replacing an empty name with
            ' Nothing, or the reverse, stores nothing and raises no notification. The same holds
            ' for every String setter in this class.
            If v_bezeichnung <> value Then
                v_bezeichnung = value
                NotifyPropertyChanged(NameOf(bezeichnung))
                ' bezeichnung_gal is derived from this value, so its bindings are refreshed here
                ' too.
                NotifyPropertyChanged(NameOf(bezeichnung_gal))
            End If
        End Set
    End Property
    Public Property color As String
        Get
            Return v_color
        End Get
        Set(ByVal value As String)
            If v_color <> value Then
                v_color = value
                NotifyPropertyChanged(NameOf(color))
            End If
        End Set
    End Property
    ''' <summary>
    ''' MaxLength without a length lets Entity Framework map the image bytes to a maximum-length
    ''' column.
    ''' </summary>
    <MaxLength>
    Public Property symbol As Byte()
        Get
            Return v_symbol
        End Get
        Set(ByVal value As Byte())
            ' Compared by reference, so assigning a different array with identical bytes still
            ' counts as a change and also refreshes symbol_ever.
            If v_symbol IsNot value Then
                v_symbol = value
                NotifyPropertyChanged(NameOf(symbol))
                NotifyPropertyChanged(NameOf(symbol_ever))
            End If
        End Set
    End Property
    Public Property start_value As Decimal
        Get
            Return v_start_value
        End Get
        Set(ByVal value As Decimal)
            If v_start_value <> value Then
                v_start_value = value
                NotifyPropertyChanged(NameOf(start_value))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored balance; within this class only Totalamount_Calculate recomputes it from the
    ''' transactions.
    ''' </summary>
    Public Property Totalamount As Decimal
        Get
            Return v_totalamount
        End Get
        Set(ByVal value As Decimal)
            If v_totalamount <> value Then
                v_totalamount = value
                NotifyPropertyChanged(NameOf(Totalamount))
            End If
        End Set
    End Property
    Public Property in_vermoegen As Boolean?
        Get
            Return v_in_vermoegen
        End Get
        Set(ByVal value As Boolean?)
            ' Nullable Equals is used because VB's <> on Boolean? yields Nothing when either side
            ' is Nothing, and If treats that as False. Equals returns True for Nothing against
            ' Nothing and False for Nothing against a value, so every transition is detected.
            If v_in_vermoegen.Equals(value) = False Then
                v_in_vermoegen = value
                NotifyPropertyChanged(NameOf(in_vermoegen))
            End If
        End Set
    End Property
    Public Property aktiv As Boolean?
        Get
            Return v_aktiv
        End Get
        Set(ByVal value As Boolean?)
            If v_aktiv.Equals(value) = False Then
                v_aktiv = value
                NotifyPropertyChanged(NameOf(aktiv))
            End If
        End Set
    End Property
    Public Property comment As String
        Get
            Return v_comment
        End Get
        Set(ByVal value As String)
            If v_comment <> value Then
                v_comment = value
                NotifyPropertyChanged(NameOf(comment))
            End If
        End Set
    End Property
    Public Property inhaber As String
        Get
            Return v_inhaber
        End Get
        Set(ByVal value As String)
            If v_inhaber <> value Then
                v_inhaber = value
                NotifyPropertyChanged(NameOf(inhaber))
            End If
        End Set
    End Property
    Public Property ktonr As String
        Get
            Return v_ktonr
        End Get
        Set(ByVal value As String)
            If v_ktonr <> value Then
                v_ktonr = value
                NotifyPropertyChanged(NameOf(ktonr))
            End If
        End Set
    End Property
    Public Property blz As String
        Get
            Return v_blz
        End Get
        Set(ByVal value As String)
            If v_blz <> value Then
                v_blz = value
                NotifyPropertyChanged(NameOf(blz))
            End If
        End Set
    End Property
    Public Property bic As String
        Get
            Return v_bic
        End Get
        Set(ByVal value As String)
            If v_bic <> value Then
                v_bic = value
                NotifyPropertyChanged(NameOf(bic))
            End If
        End Set
    End Property
    Public Property iban As String
        Get
            Return v_iban
        End Get
        Set(ByVal value As String)
            If v_iban <> value Then
                v_iban = value
                NotifyPropertyChanged(NameOf(iban))
            End If
        End Set
    End Property
    Public Property bankname As String
        Get
            Return v_bankname
        End Get
        Set(ByVal value As String)
            If v_bankname <> value Then
                v_bankname = value
                NotifyPropertyChanged(NameOf(bankname))
            End If
        End Set
    End Property
    Public Property bankhp As String
        Get
            Return v_bankhp
        End Get
        Set(ByVal value As String)
            If v_bankhp <> value Then
                v_bankhp = value
                NotifyPropertyChanged(NameOf(bankhp))
            End If
        End Set
    End Property
    Public Property bank_web As String
        Get
            Return v_bank_web
        End Get
        Set(ByVal value As String)
            If v_bank_web <> value Then
                v_bank_web = value
                NotifyPropertyChanged(NameOf(bank_web))
            End If
        End Set
    End Property
    Public Property parent_folder_id As Integer
        Get
            Return v_parent_folder_id
        End Get
        Set(ByVal value As Integer)
            If v_parent_folder_id <> value Then
                v_parent_folder_id = value
                NotifyPropertyChanged(NameOf(parent_folder_id))
            End If
        End Set
    End Property
    Public Property favorite As Boolean?
        Get
            Return v_favorite
        End Get
        Set(ByVal value As Boolean?)
            If v_favorite.Equals(value) = False Then
                v_favorite = value
                NotifyPropertyChanged(NameOf(favorite))
            End If
        End Set
    End Property



    ''' <summary>
    ''' Folder navigation tied to parent_folder_id through the ForeignKey attribute;
    ''' bezeichnung_full dereferences it.
    ''' </summary>
    <ForeignKey("parent_folder_id")>
    Public Property nv_folder_2_konto_back As folder_v01
        Get
            Return v_nv_folder_2_konto_back
        End Get
        Set(ByVal value As folder_v01)
            If v_nv_folder_2_konto_back IsNot value Then
                v_nv_folder_2_konto_back = value
                NotifyPropertyChanged(NameOf(nv_folder_2_konto_back))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Transactions whose konto_id points at this account. Each one needs nv_transtyp_trans_back
    ''' loaded for the balance methods.
    ''' </summary>
    <ForeignKey("konto_id")>
    Public Overridable Property nv_kto_2_trans As New System.Collections.ObjectModel.ObservableCollection(Of transactions_v01)
    ''' <summary>
    ''' Transactions whose to_konto_id points at this account; the balance methods add their
    ''' totamount whatever their type.
    ''' </summary>
    <ForeignKey("to_konto_id")>
    Public Overridable Property nv_kto_2_trans_transfer As New System.Collections.ObjectModel.ObservableCollection(Of transactions_v01)
    Public Overridable Property nv_kto_2_bookjournal As bookjournal_v01
    Public Overridable Property nv_kto_2_savingtargets As New System.Collections.ObjectModel.ObservableCollection(Of savingtargets_v01)

    Public ReadOnly Property solid_color As System.Windows.Media.SolidColorBrush
        Get
            ' A missing colour, or one ColorTranslator cannot parse, falls back to the theme brush
            ' named IdealForegroundColorBrush.
            If color Is Nothing Then
                Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")
            Else
                Try
                    ' FromHtml accepts forms such as "#FF0000", giving A=255, R=255, G=0, B=0, and
                    ' these channels are copied into a WPF colour.
                    With System.Drawing.ColorTranslator.FromHtml(color)
                        Return New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(.A, .R, .G, .B))
                    End With
                Catch ex As Exception
                    Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")
                End Try
            End If
        End Get
    End Property
    Public ReadOnly Property symbol_ever As Byte()
        Get
            ' Without a stored symbol, the image resource named Konto is returned as bytes
            ' instead.
            If symbol Is Nothing Then
                Return mod_help.ResourceDictionaryImagetoByte("Konto")
            End If
            Return symbol
        End Get
    End Property
    Public ReadOnly Property ToolTipText As String
        Get
            ' {0:C} formats the balance with the current culture's currency settings, and this
            ' first line is always present.
            Dim _tt As String = "Kontostand: " & String.Format("{0:C}", Totalamount) & Environment.NewLine
            ' Nothing compares equal to "" in VB, so missing fields are skipped as well as empty
            ' ones.
            If Me.inhaber <> "" Then _tt &= "Inhaber: " & inhaber & Environment.NewLine
            If Me.ktonr <> "" Then _tt &= "Kontonummer: " & ktonr & Environment.NewLine
            ' The bank line has no line break of its own. The newline after it is appended
            ' unconditionally, followed by the comment, which & turns into nothing when it is
            ' Nothing.
            If Me.bankname <> "" Then _tt &= "Bank: " & bankname
            _tt &= Environment.NewLine
            _tt &= comment
            Return _tt
        End Get
    End Property


    ''' <summary>
    ''' Recomputes the full balance as start_value plus income (multiplier 1, using real_totamount)
    ''' plus incoming transfers, minus items of multiplier -1 and 0 (using totamount). Example:
    ''' start 100, income 50, incoming transfer 30, expense 20 and a multiplier-0 item of 10 give
    ''' 100 + 80 - 30 = 150. Items with any other multiplier are ignored, and an item without a
    ''' loaded nv_transtyp_trans_back throws.
    ''' </summary>
    Public Sub Totalamount_Calculate()
        Dim _tot_plus As Decimal
        Dim _tot_minus As Decimal

        _tot_plus = nv_kto_2_trans.Where(Function(x) x.nv_transtyp_trans_back.multiplier = 1).Sum(Function(x) x.real_totamount)
        _tot_minus = nv_kto_2_trans.Where(Function(x) x.nv_transtyp_trans_back.multiplier = -1).Sum(Function(x) x.totamount)
        ' Transfers into this account are added whatever their type, since this list holds only
        ' items whose to_konto_id is this account.
        _tot_plus += nv_kto_2_trans_transfer.Sum(Function(x) x.totamount)

        ' Multiplier-0 items booked on this account are subtracted just like expenses.
        _tot_minus += nv_kto_2_trans.Where(Function(x) x.nv_transtyp_trans_back.multiplier = 0).Sum(Function(x) x.totamount)
        Totalamount = start_value + _tot_plus - _tot_minus
        ' The Totalamount setter has already notified on a change. This call also refreshes
        ' ToolTipText, and it fires even when the balance is unchanged.
        notify_kontovaluechange()
    End Sub

    ''' <summary>
    ''' Same sign rules as Totalamount_Calculate, restricted to items whose datum lies between
    ''' v_begin and v_end, both bounds inclusive. with_startvalue adds start_value regardless of the
    ''' range: start 100 with 40 in and 15 out gives 125, or 25 without the start value.
    ''' </summary>
    Public Function TotalamountTimeFrame(ByVal v_begin As Date,
                                         ByVal v_end As Date,
                                         with_startvalue As Boolean) As Decimal
        Dim _tot_plus As Decimal
        Dim _tot_minus As Decimal


        ' Comparing a Date to Nothing tests for the default date, so an unset bound makes the
        ' method return Nothing, which converts to 0 as a Decimal.
        If v_begin = Nothing OrElse v_end = Nothing Then
            Return Nothing
        End If

        _tot_plus = nv_kto_2_trans.Where(Function(x) x.nv_transtyp_trans_back.multiplier = 1 AndAlso
                                                      x.datum >= v_begin AndAlso
                                                      x.datum <= v_end).Sum(Function(x) x.real_totamount)
        _tot_minus = nv_kto_2_trans.Where(Function(x) x.nv_transtyp_trans_back.multiplier = -1 AndAlso
                                                       x.datum >= v_begin AndAlso
                                                       x.datum <= v_end).Sum(Function(x) x.totamount)
        _tot_plus += nv_kto_2_trans_transfer.Where(Function(x) x.datum >= v_begin AndAlso
                                                   x.datum <= v_end).Sum(Function(x) x.totamount)
        _tot_minus += nv_kto_2_trans.Where(Function(x) x.nv_transtyp_trans_back.multiplier = 0 AndAlso
                                                   x.datum >= v_begin AndAlso
                                                   x.datum <= v_end).Sum(Function(x) x.totamount)

        If with_startvalue Then
            Return Decimal.Subtract(Decimal.Add(start_value, _tot_plus), _tot_minus)
        Else
            Return Decimal.Subtract(_tot_plus, _tot_minus)
        End If

    End Function


    ''' <summary>
    ''' Plain concatenation with no separator, so "Giro" gives "GiroBefehle".
    ''' </summary>
    Public ReadOnly Property ContextBezeichnung As String
        Get
            Return bezeichnung & "Befehle"
        End Get
    End Property

#Region "mixed children"

    ''' <summary>
    ''' Flat mirror of nv_kto_2_trans followed by nv_kto_2_trans_transfer, and the offsets in
    ''' Collection_CollectionChanged depend on that order. It is declared before cvMixedChildren
    ''' because field initialisers run in declaration order and the view wraps this instance.
    ''' </summary>
    <NonSerialized()>
    Private WithEvents MixedChildren As New ObservableCollection(Of Object)
    ''' <summary>
    ''' Not mapped to the database; this view exposes MixedChildren with a current position and live
    ''' sorting.
    ''' </summary>
    <NotMapped>
        Public Property cvMixedChildren As New ListCollectionView(MixedChildren)

    ''' <summary>
    ''' Detaches Collection_CollectionChanged from every collection in _Collections when suspend is
    ''' True and attaches it otherwise. Attaching twice registers the handler twice, so calls must
    ''' alternate.
    ''' </summary>
    Private Sub SuspendEvents(suspend As Boolean)

        If suspend Then
            _Collections.ForEach(Sub(c) RemoveHandler c.CollectionChanged, AddressOf Collection_CollectionChanged)
        Else
            _Collections.ForEach(Sub(c) AddHandler c.CollectionChanged, AddressOf Collection_CollectionChanged)
        End If
    End Sub

    ''' <summary>
    ''' Keeps MixedChildren and the two source lists in step. A change on MixedChildren is routed to
    ''' the source list that owns that position, and a change on a source list is copied into
    ''' MixedChildren at the same index shifted by an offset. Only the first item of each event is
    ''' handled. Everything runs inside the scope from _suspender.Enter(), which is disposed when
    ''' the Using block ends.
    ''' </summary>
    Private Sub Collection_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        Using _suspender.Enter()
            If sender Is MixedChildren Then
                Select Case e.Action
                    Case NotifyCollectionChangedAction.Add
                        Dim item = TryCast(e.NewItems(0), transactions_v01)
                        ' A position up to and including nv_kto_2_trans.Count goes into the own
                        ' list, so an insert at the boundary extends it. With 3 own items and 2
                        ' transfers, index 3 inserts own item 3 and index 4 inserts transfer 1.
                        If e.NewStartingIndex <= nv_kto_2_trans.Count Then
                            nv_kto_2_trans.Insert(e.NewStartingIndex, item)
                        Else
                            Dim item2 = DirectCast(e.NewItems(0), transactions_v01)
                            nv_kto_2_trans_transfer.Insert(e.NewStartingIndex - nv_kto_2_trans.Count, item2)
                        End If

                    Case NotifyCollectionChangedAction.Remove
                        Dim item = TryCast(e.OldItems(0), transactions_v01)
                        ' Strictly less than here, because the removed item already occupied a
                        ' slot. With 3 own items, removing index 3 takes transfer 0.
                        If e.OldStartingIndex < nv_kto_2_trans.Count Then
                            nv_kto_2_trans.RemoveAt(e.OldStartingIndex)
                        Else
                            nv_kto_2_trans_transfer.RemoveAt(e.OldStartingIndex - nv_kto_2_trans.Count)
                        End If

                    Case NotifyCollectionChangedAction.Reset
                        ' A reset of the mirror is not routed to the source lists and throws.
                        Throw New NotImplementedException()

                    Case NotifyCollectionChangedAction.Replace
                        Dim item = TryCast(e.NewItems(0), transactions_v01)
                        If item IsNot Nothing Then
                            nv_kto_2_trans(e.NewStartingIndex) = item
                        Else
                            Dim item2 = DirectCast(e.NewItems(0), transactions_v01)
                            nv_kto_2_trans_transfer(e.NewStartingIndex + nv_kto_2_trans.Count) = item2
                        End If
                End Select
            Else

                ' Local or Transfer
                Dim off = If(sender Is nv_kto_2_trans, 0, nv_kto_2_trans.Count)
                ' off is where the sender's block starts in MixedChildren: 0 for own transactions
                ' and nv_kto_2_trans.Count for transfers. With 3 own items, transfer index 1 maps
                ' to mirror index 4.
                Select Case e.Action
                    Case NotifyCollectionChangedAction.Add
                        ' After an add to nv_kto_2_trans its Count already includes the new item,
                        ' which does no harm because off is 0 for that list.
                        Me.MixedChildren.Insert(e.NewStartingIndex + off, e.NewItems(0))

                    Case NotifyCollectionChangedAction.Remove
                        Me.MixedChildren.RemoveAt(e.OldStartingIndex + off)

                    ' The sender's old block is removed from the end downward so the indices stay
                    ' valid. For own items the block ends where the transfers start
                    ' (MixedChildren.Count minus the transfer count), and for transfers it ends at
                    ' MixedChildren.Count. With 3 own items and 2 transfers mirrored and the
                    ' transfer list cleared, i runs 4 then 3, and the sender's new contents are
                    ' then inserted at off.
                    Case NotifyCollectionChangedAction.Reset
                        ' Clear all the items of the sender collection from MixedChildren 
                        For i As Integer = If(sender Is nv_kto_2_trans, MixedChildren.Count - nv_kto_2_trans_transfer.Count, MixedChildren.Count) - 1 To off Step -1
                            Me.MixedChildren.RemoveAt(i)
                        Next

                        ' Add Reset(add new collection) items from proper index of sender collection to MixedChildren
                        MixedChildren.AddRangeAt(DirectCast(sender, System.Collections.IList).Cast(Of Object)(), off)

                    Case NotifyCollectionChangedAction.Replace
                        ' A replacement keeps the mirror's length, so the same offset mapping
                        ' applies.
                        MixedChildren(e.NewStartingIndex + off) = e.NewItems(0)
                End Select
            End If

        End Using
    End Sub

#End Region


    ''' <summary>
    ''' Raises Totalamount and ToolTipText unconditionally, so bindings re-read the balance and the
    ''' tooltip built from it.
    ''' </summary>
    Public Sub notify_kontovaluechange()
        NotifyPropertyChanged("Totalamount")
        NotifyPropertyChanged("ToolTipText")
    End Sub


    ''' <summary>
    ''' There is no equality check, so every assignment, even of the same list, raises a
    ''' notification.
    ''' </summary>
    <NotMapped()>
    Public Property SelectedObject As IList(Of transactions_v01)
        Get
            Return Me.m_SelectedObject
        End Get
        Set(value As IList(Of transactions_v01))
            Me.m_SelectedObject = value
            NotifyPropertyChanged(NameOf(SelectedObject))
        End Set
    End Property
    <NotMapped()>
        Public Property StatusAmounts As ObservableCollection(Of cls_statusamount)
        Get
            Return v_statusamounts
        End Get
        Set(value As ObservableCollection(Of cls_statusamount))
            If v_statusamounts IsNot value Then
                v_statusamounts = value
                NotifyPropertyChanged("StatusAmounts")
            End If
        End Set
    End Property

    <NotMapped()>
    Public Property Stat_Min As Decimal
        Get
            Return v_stat_min
        End Get
        Set(ByVal value As Decimal)
            If v_stat_min <> value Then
                v_stat_min = value
                NotifyPropertyChanged("Stat_Min")
            End If
        End Set
    End Property
    <NotMapped()>
    Public Property Stat_Max As Decimal
        Get
            Return v_stat_max
        End Get
        Set(ByVal value As Decimal)
            If v_stat_max <> value Then
                v_stat_max = value
                NotifyPropertyChanged("Stat_Max")
            End If
        End Set
    End Property
    <NotMapped()>
    Public Property Stat_Sum As Decimal
        Get
            Return v_stat_sum
        End Get
        Set(ByVal value As Decimal)
            If v_stat_sum <> value Then
                v_stat_sum = value
                NotifyPropertyChanged("Stat_Sum")
            End If
        End Set
    End Property
    <NotMapped()>
    Public Property Stat_Avg As Decimal
        Get
            ' The getter rounds with Decimal.Round's default round-half-to-even rule, so 2.345
            ' reads 2.34 and 2.355 reads 2.36. The setter compares the unrounded stored value.
            Return Decimal.Round(v_stat_avg, 2)
        End Get
        Set(ByVal value As Decimal)
            If v_stat_avg <> value Then
                v_stat_avg = value
                NotifyPropertyChanged("Stat_Avg")
            End If
        End Set
    End Property
    <NotMapped()>
    Public Property Stat_StdDev As Decimal
        Get
            Return Decimal.Round(v_stat_stddev, 2)
        End Get
        Set(ByVal value As Decimal)
            If v_stat_stddev <> value Then
                v_stat_stddev = value
                NotifyPropertyChanged("Stat_StdDev")
            End If
        End Set
    End Property
    <NotMapped()>
    Public Property Stat_Count As Integer
        Get
            Return v_stat_count
        End Get
        Set(ByVal value As Integer)
            If v_stat_count <> value Then
                v_stat_count = value
                NotifyPropertyChanged("Stat_Count")
            End If
        End Set
    End Property


    <NotMapped()>
    Public Property FilterExtendedUse As Boolean
        Get
            Return v_filterextendeduse
        End Get
        Set(ByVal value As Boolean)
            If v_filterextendeduse <> value Then
                v_filterextendeduse = value
                NotifyPropertyChanged("FilterExtendedUse")
            End If
            ' This sits outside the equality check, so every assignment of True clears
            ' ChangeFilterNecessary, even when the extended filter was already on.
            If value Then
                ChangeFilterNecessary = False
            End If
        End Set
    End Property


    <NotMapped()>
    Public Property filter_ext_definition As cls_filter_extended
        Get
            Return v_filter_ext_definition
        End Get
        Set(ByVal value As cls_filter_extended)
            If v_filter_ext_definition IsNot value Then
                v_filter_ext_definition = value
                NotifyPropertyChanged(NameOf(filter_ext_definition))
            End If
        End Set
    End Property


    <NotMapped()>
    Public Property isBusy As Boolean
        Get
            Return Me.v_isbusy
        End Get
        Set(value As Boolean)
            If v_isbusy <> value Then
                v_isbusy = value
                NotifyPropertyChanged("isBusy")
            End If
        End Set
    End Property



    <NotMapped()>
    Public Property TimeFrameCurrent As Integer
        Get
            Return Me.m_TimeFrameCurrent
        End Get
        Set(value As Integer)
            ' A new time frame flags that the filter must be reapplied, while assigning the
            ' current frame again clears the flag.
            If m_TimeFrameCurrent <> value Then
                m_TimeFrameCurrent = value
                ChangeFilterNecessary = True
                NotifyPropertyChanged("TimeFrameCurrent")
            Else
                ChangeFilterNecessary = False
            End If
        End Set
    End Property

    <NotMapped()>
    Public Property ChangeFilterNecessary As Boolean
        Get
            Return Me.m_ChangeFilterNecessary
        End Get
        Set(ByVal value As Boolean)
            If Me.m_ChangeFilterNecessary <> value Then
                Me.m_ChangeFilterNecessary = value
                NotifyPropertyChanged("ChangeFilterNecessary")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Empty or Nothing bounds, which are equal to "" under VB comparison, are shown as "-".
    ''' </summary>
    Public Sub SetShowDates(v_start As String, v_end As String)
        If v_start = "" Then v_start = "-"
        If v_end = "" Then v_end = "-"
        Me.ShowFrom = v_start
        Me.ShowTo = v_end
    End Sub
    <NotMapped()>
    Public Property ShowFrom As String
        Get
            Return m_showfrom
        End Get
        Set(value As String)
            If m_showfrom <> value Then
                m_showfrom = value
                NotifyPropertyChanged("ShowFrom")
            End If
        End Set
    End Property
    <NotMapped()>
    Public Property ShowTo As String
        Get
            Return m_showto
        End Get
        Set(value As String)
            If m_showto <> value Then
                m_showto = value
                NotifyPropertyChanged("ShowTo")
            End If
        End Set
    End Property

    <NotMapped()>
    Public ReadOnly Property object_type As String
        Get
            Return "Konto"
        End Get
    End Property

    Public ReadOnly Property bezeichnung_gal As String
        Get
            ' Short label of at most 10 characters, so "Haushaltskasse" becomes "Haushaltsk";
            ' Nothing passes through unchanged.
            If bezeichnung IsNot Nothing AndAlso bezeichnung.Length > 10 Then
                Return bezeichnung.Substring(0, 10)
            Else
                Return bezeichnung
            End If
        End Get
    End Property
    Public ReadOnly Property bezeichnung_full As String
        Get
            ' Needs the folder navigation loaded; if nv_folder_2_konto_back is Nothing, this
            ' throws.
            Return nv_folder_2_konto_back.bezeichnung & " - " & bezeichnung
        End Get
    End Property


#Region "cmdClose Closing ViewModel Status"
    ''' <summary>
    ''' Sets up the close command state, registers the three collections in _Collections, and fills
    ''' MixedChildren in the layout the change handler expects.
    ''' </summary>
    Public Sub New()
        ' The command's CanExecute reads CanClose on each query.
        cmdClose = New RelayCommand(AddressOf Close, Function() CanClose)
        CanClose = True
        IsClosed = False
        _Collections = {nv_kto_2_trans, nv_kto_2_trans_transfer, MixedChildren}
        Using _suspender.Enter()
            ' Concat keeps own transactions first, the order every offset calculation relies on.
            MixedChildren.AddRangeAt(nv_kto_2_trans.Cast(Of Object)().Concat(nv_kto_2_trans_transfer), Integer.MaxValue)
            With cvMixedChildren
                .MoveCurrentToFirst()
                ' The view gets live sorting with datum as the watched property, while
                ' MixedChildren itself keeps the concatenated order.
                .LiveSortingProperties.Add("datum")
                .IsLiveSorting = True
            End With
        End Using
    End Sub


    ''' <summary>
    ''' Marks the instance closed. The setter raises "isClosed" on a change, and the next line
    ''' raises "IsClosed" again unconditionally.
    ''' </summary>
    Public Sub Close()
        Debug.Print("Close execute")
        Me.IsClosed = True
        NotifyPropertyChanged(NameOf(IsClosed))
        Debug.Print("Close executed")
    End Sub
    <NotMapped()>
    Public Property cmdClose As RelayCommand

    <NotMapped()>
    Public Property IsClosed As Boolean
        Get
            Return _isclosed
        End Get
        Set(value As Boolean)
            If _isclosed <> value Then
                _isclosed = value
                NotifyPropertyChanged("isClosed")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Read by the CanExecute of cmdClose.
    ''' </summary>
    <NotMapped()>
    Public Property CanClose As Boolean
        Get
            Return _CanClose

        End Get
        Set(value As Boolean)
            If _CanClose <> value Then
                _CanClose = value
                NotifyPropertyChanged("CanClose")
            End If
        End Set
    End Property

#End Region
End Class
