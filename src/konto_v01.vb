' Defines an account entity whose persisted properties raise change notifications on every real
' change, together with display-only properties, balance arithmetic over its transaction
' collections, and view state kept out of the database through NotMapped. The constructor copies
' the account's own transactions and its incoming transfers into one MixedChildren list, which a
' live-sorted ListCollectionView exposes to the UI. From then on, Collection_CollectionChanged
' mirrors single-item edits in either direction. It does each mirrored edit inside
' _suspender.Enter, whose callback SuspendEvents detaches and reattaches that handler, so a
' mirrored edit does not bounce back. _Collections must be filled before the first Enter, because
' SuspendEvents walks it.
Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations
Imports System.Collections.Specialized
Imports GalaSoft.MvvmLight.CommandWpf
Imports GalaSoft.MvvmLight
Imports System.Windows.Data
Imports System.Windows.Media


Public Class konto_v01
    Inherits model_base

    ''' <summary>
    ''' Raises ValidStatus on every lookup before returning the column's validation message, so a
    ''' binding to ValidStatus re-reads after any single field is validated.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            NotifyPropertyChanged("ValidStatus")
            Return GetPropertyValidationError(columnName)
        End Get
    End Property

#Region "db-properties"
    ''' <summary>
    ''' Primary key of the account; the setter, like the other scalar setters here, raises its
    ''' notification only when the value actually differs.
    ''' </summary>
    <Key()>
    Public Property kto_id As Integer
        Get
            Return v_kto_id
        End Get
        Set(value As Integer)
            If v_kto_id <> value Then
                v_kto_id = value
                NotifyPropertyChanged("kto_id")
            End If
        End Set
    End Property
    Private v_kto_id As Integer

    <Required(AllowEmptyStrings:=False, ErrorMessage:="Bezeichnung darf nicht leer sein")>
    Public Property bezeichnung As String
        Get
            Return v_bezeichnung
        End Get
        Set(value As String)
            ' The setter also announces bezeichnung_gal, because that property is cut from this
            ' value; ContextBezeichnung and bezeichnung_full are not announced here.
            If v_bezeichnung <> value Then
                v_bezeichnung = value
                NotifyPropertyChanged("bezeichnung")
                NotifyPropertyChanged("bezeichnung_gal")
            End If
        End Set
    End Property
    Private v_bezeichnung As String

    Public Property color As String
        Get
            Return v_color
        End Get
        Set(value As String)
            If v_color <> value Then
                v_color = value
                NotifyPropertyChanged("color")
            End If
        End Set
    End Property
    ''' <summary>
    ''' The default is a valid HTML color, so solid_color can parse it without falling back to the
    ''' resource brush.
    ''' </summary>
    Private v_color As String = "#000000"

    <MaxLength()>
    Public Property symbol As Byte()
        Get
            Return v_symbol
        End Get
        Set(value As Byte())
            ' IsNot compares array references, so assigning a new array with identical bytes still
            ' notifies, while editing bytes inside the current array does not. symbol_ever is
            ' announced too, because it returns this array whenever it is set.
            If v_symbol IsNot value Then
                v_symbol = value
                NotifyPropertyChanged("symbol")
                NotifyPropertyChanged("symbol_ever")
            End If
        End Set
    End Property
    Private v_symbol As Byte()

    Public Property start_value As Decimal
        Get
            Return v_start_value
        End Get
        Set(value As Decimal)
            If v_start_value <> value Then
                v_start_value = value
                NotifyPropertyChanged("start_value")
            End If
        End Set
    End Property
    Private v_start_value As Decimal = 0

    ''' <summary>
    ''' Holds the computed balance; Totalamount_Calculate writes it rather than the database columns
    ''' being summed on read.
    ''' </summary>
    Public Property Totalamount As Decimal
        Get
            Return v_totalamount
        End Get
        Set(value As Decimal)
            If v_totalamount <> value Then

                v_totalamount = value
                NotifyPropertyChanged("Totalamount")
            End If
        End Set
    End Property
    Private v_totalamount As Decimal = 0

    Public Property in_vermoegen As Nullable(Of Boolean)
        Get
            Return v_in_vermoegen
        End Get
        Set(value As Nullable(Of Boolean))
            ' Nullable values go through Equals because <> on a Nullable that holds Nothing yields
            ' Nothing instead of True, so a change from Nothing to True would be missed; Equals
            ' treats Nothing and True as different.
            If Not v_in_vermoegen.Equals(value) Then
                v_in_vermoegen = value
                NotifyPropertyChanged("in_vermoegen")
            End If
        End Set
    End Property
    ''' <summary>
    ''' New accounts start with in_vermoegen and aktiv set to True, while favorite stays Nothing.
    ''' </summary>
    Private v_in_vermoegen As Nullable(Of Boolean) = True

    Public Property aktiv As Nullable(Of Boolean)
        Get
            Return v_aktiv
        End Get
        Set(value As Nullable(Of Boolean))
            If Not v_aktiv.Equals(value) Then
                v_aktiv = value
                NotifyPropertyChanged("aktiv")
            End If
        End Set
    End Property
    Private v_aktiv As Nullable(Of Boolean) = True

    Public Property comment As String
        Get
            Return v_comment
        End Get
        Set(value As String)
            If v_comment <> value Then
                v_comment = value
                NotifyPropertyChanged("comment")
            End If
        End Set
    End Property
    Private v_comment As String

#Region "Kontodaten"
    Public Property inhaber As String
        Get
            Return v_inhaber
        End Get
        Set(value As String)
            If v_inhaber <> value Then
                v_inhaber = value
                NotifyPropertyChanged("inhaber")
            End If
        End Set
    End Property
    Private v_inhaber As String

    Public Property ktonr As String
        Get
            Return v_ktonr
        End Get
        Set(value As String)
            If v_ktonr <> value Then
                v_ktonr = value
                NotifyPropertyChanged("ktonr")
            End If
        End Set
    End Property
    Private v_ktonr As String

    Public Property blz As String
        Get
            Return v_blz
        End Get
        Set(value As String)
            If v_blz <> value Then
                v_blz = value
                NotifyPropertyChanged("blz")
            End If
        End Set
    End Property
    Private v_blz As String

    Public Property bic As String
        Get
            Return v_bic
        End Get
        Set(value As String)
            If v_bic <> value Then
                v_bic = value
                NotifyPropertyChanged("bic")
            End If
        End Set
    End Property
    Private v_bic As String

    Public Property iban As String
        Get
            Return v_iban
        End Get
        Set(value As String)
            If v_iban <> value Then
                v_iban = value
                NotifyPropertyChanged("iban")
            End If
        End Set
    End Property
    Private v_iban As String

    Public Property bankname As String
        Get
            Return v_bankname
        End Get
        Set(value As String)
            If v_bankname <> value Then
                v_bankname = value
                NotifyPropertyChanged("bankname")
            End If
        End Set
    End Property
    Private v_bankname As String

    Public Property bankhp As String
        Get
            Return v_bankhp
        End Get
        Set(value As String)
            If v_bankhp <> value Then
                v_bankhp = value
                NotifyPropertyChanged("bankhp")
            End If
        End Set
    End Property
    Private v_bankhp As String

    Public Property bank_web As String
        Get
            Return v_bank_web
        End Get
        Set(value As String)
            If v_bank_web <> value Then
                v_bank_web = value
                NotifyPropertyChanged("bank_web")
            End If
        End Set
    End Property
    Private v_bank_web As String
#End Region 'Kontoinformationen

    ''' <summary>
    ''' Because the integer defaults to 0, the Range lower bound of 1 makes a new account fail
    ''' validation until a folder id is assigned; Required alone can never fail on a non-nullable
    ''' Integer.
    ''' </summary>
    <Required()>
    <Range(1, Integer.MaxValue, ErrorMessage:="Ordner muss angegeben sein")>
    Public Property parent_folder_id As Integer
        Get
            Return v_parent_folder_id
        End Get
        Set(value As Integer)
            If v_parent_folder_id <> value Then
                v_parent_folder_id = value
                NotifyPropertyChanged("parent_folder_id")
            End If
        End Set
    End Property
    Private v_parent_folder_id As Integer

    Public Property favorite As Nullable(Of Boolean)
        Get
            Return v_favorite
        End Get
        Set(value As Nullable(Of Boolean))
            If Not v_favorite.Equals(value) Then
                v_favorite = value
                NotifyPropertyChanged("favorite")
            End If
        End Set
    End Property
    Private v_favorite As Nullable(Of Boolean)

#Region "navigation_property"
    ''' <summary>
    ''' Ties this navigation to parent_folder_id, so the folder object and the id describe the same
    ''' relation.
    ''' </summary>
    <ForeignKey("parent_folder_id")>
    Public Property nv_folder_2_konto_back As folder_v01
        Get
            Return v_nv_folder_2_konto_back
        End Get
        Set(value As folder_v01)
            If v_nv_folder_2_konto_back IsNot value Then
                v_nv_folder_2_konto_back = value
                NotifyPropertyChanged("nv_folder_2_konto_back")
            End If
        End Set
    End Property
    Private v_nv_folder_2_konto_back As folder_v01

    ''' <summary>
    ''' Transactions booked on this account through konto_id; their indices form the first block of
    ''' MixedChildren.
    ''' </summary>
    <ForeignKey("konto_id")>
    Overridable Property nv_kto_2_trans() As ObservableCollection(Of transactions_v01) = New ObservableCollection(Of transactions_v01)

    ''' <summary>
    ''' Transactions whose to_konto_id points here, that is, transfers arriving at this account;
    ''' they form the second block of MixedChildren after all nv_kto_2_trans items.
    ''' </summary>
    <ForeignKey("to_konto_id")>
    Overridable Property nv_kto_2_trans_transfer() As ObservableCollection(Of transactions_v01) = New ObservableCollection(Of transactions_v01)

    Overridable Property nv_kto_2_bookjournal As bookjournal_v01

    ''' <summary>
    ''' Saving targets take no part in the MixedChildren mirroring or in the balance arithmetic.
    ''' </summary>
    Overridable Property nv_kto_2_savingtargets() As ObservableCollection(Of savingtargets_v01) = New ObservableCollection(Of savingtargets_v01)
#End Region 'navigation_property
#End Region '--db-properies

#Region "computed-properies"
    ''' <summary>
    ''' Solid color of the color-property
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property solid_color As SolidColorBrush
        Get
            ' A missing color falls back to the themed foreground brush from resources.
            If color Is Nothing Then
                Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")
            Else
                ' FromHtml throws on text it cannot parse, and the Catch returns the same fallback
                ' brush, so a bad stored color never breaks the binding. For example, "#FF0000"
                ' becomes A=255, R=255, G=0, B=0.
                Try
                    Dim _color As System.Drawing.Color = System.Drawing.ColorTranslator.FromHtml(color)
                    Dim _winColor As New System.Windows.Media.Color
                    _winColor = System.Windows.Media.Color.FromArgb(_color.A, _color.R, _color.G, _color.B)
                    Return New SolidColorBrush(_winColor)
                Catch ex As Exception
                    Return mod_help.ColorBrushFromResources("IdealForegroundColorBrush")
                End Try
            End If
        End Get
    End Property

    ''' <summary>
    ''' Converts the Symboble byte-Data to a symbole as ImageSource. If symbole-byte-Data empty, get it from the resourcedictionary
    ''' </summary>
    Public ReadOnly Property symbol_ever() As Byte()
        Get
            ' When no custom symbol is stored, the bytes of the "Konto" image from the resource
            ' dictionary are returned, so bindings always get an image.
            If symbol Is Nothing Then
                Return mod_help.ResourceDictionaryImagetoByte("Konto")
            Else
                Return symbol
            End If
        End Get
    End Property
#End Region 'computed

#Region "Property Changed"
    Public ReadOnly Property ToolTipText As String
        Get
            ' The balance is formatted with the current culture's currency pattern. In VB, <> ""
            ' is also False for Nothing, so owner, number and bank lines are skipped both when
            ' unset and when empty.
            Dim _retval As String = "Kontostand: " & String.Format("{0:C}", Totalamount) & System.Environment.NewLine
            If inhaber <> "" Then
                _retval = _retval & "Inhaber: " & inhaber & System.Environment.NewLine
            End If
            If ktonr <> "" Then
                _retval = _retval & "Kontonummer: " & ktonr & System.Environment.NewLine
            End If
            If bankname <> "" Then
                _retval = _retval & "Bank: " & bankname
            End If
            ' The newline is added whether or not a bank line exists, and a Nothing comment
            ' concatenates as an empty string.
            _retval &= System.Environment.NewLine
            _retval &= comment
            Return _retval
        End Get
    End Property

    ''' <summary>
    ''' Calculate total amount
    ''' </summary>
    Public Sub Totalamount_Calculate()
        ' Each transaction in nv_kto_2_trans needs nv_transtyp_trans_back loaded, since every
        ' filter reads its multiplier. Multiplier 1 adds real_totamount, -1 subtracts totamount,
        ' and 0 (outgoing transfer) also subtracts totamount; other multiplier values are ignored.
        Dim _add As Decimal = nv_kto_2_trans.Where(Function(x) x.nv_transtyp_trans_back.multiplier = 1).Sum(Function(x) x.real_totamount) 'Plüs
        Dim _subst As Decimal = nv_kto_2_trans.Where(Function(x) x.nv_transtyp_trans_back.multiplier = -1).Sum(Function(x) x.totamount)
        ' Incoming transfers are added without any multiplier check. Example: start 100, income
        ' 50, expense 30, outgoing transfer 20, incoming transfer 10 gives 100 + 50 + 10 - 30 - 20
        ' = 110.
        _add += nv_kto_2_trans_transfer.Sum(Function(x) x.totamount)
        _subst += nv_kto_2_trans.Where(Function(x) x.nv_transtyp_trans_back.multiplier = 0).Sum(Function(x) x.totamount)
        Totalamount = start_value + _add - _subst
        ' Raised explicitly so ToolTipText refreshes even when the total is unchanged and the
        ' Totalamount setter stayed silent.
        notify_kontovaluechange()
    End Sub

    ''' <summary>
    ''' Calculates the difference of Transaktions in a time-frame, when
    '''  v_with_startvalue --> Startvalue will added
    ''' </summary>
    ''' <param name="v_begin">Begindatum</param>
    ''' <param name="v_end">Enddatum</param>
    ''' <param name="with_startvalue">True, when startvalue must be added</param>
    ''' <returns>Difference between when over transactions in a timeframe of Konto</returns>
    Public Function TotalamountTimeFrame(v_begin As Date, v_end As Date, with_startvalue As Boolean) As Decimal
        ' Comparing a Date with Nothing tests for the default Date value, so an unset bound
        ' returns 0 even when with_startvalue is True.
        If v_begin = Nothing OrElse v_end = Nothing Then
            Return 0
        Else
            ' Applies the same multiplier rules as Totalamount_Calculate but keeps only
            ' transactions whose datum lies inside the bounds, both ends included.
            Dim _add As Decimal = nv_kto_2_trans.Where(Function(x) x.nv_transtyp_trans_back.multiplier = 1 _
                  AndAlso x.datum >= v_begin AndAlso x.datum <= v_end).Sum(Function(x) x.real_totamount)
            Dim _subst As Decimal = nv_kto_2_trans.Where(Function(x) x.nv_transtyp_trans_back.multiplier = -1 _
                  AndAlso x.datum >= v_begin AndAlso x.datum <= v_end).Sum(Function(x) x.totamount)
            _add += nv_kto_2_trans_transfer.Where(Function(x) x.datum >= v_begin AndAlso x.datum <= v_end).Sum(Function(x) x.totamount)
            _subst += nv_kto_2_trans.Where(Function(x) x.nv_transtyp_trans_back.multiplier = 0 _
                  AndAlso x.datum >= v_begin AndAlso x.datum <= v_end).Sum(Function(x) x.totamount)
            ' With with_startvalue the result is a balance as of v_end starting from the opening
            ' value; without it, it is only the net movement inside the frame.
            If with_startvalue Then
                TotalamountTimeFrame = start_value + _add - _subst
            Else
                TotalamountTimeFrame = _add - _subst
            End If
        End If


    End Function

    Public ReadOnly Property ContextBezeichnung As String
        Get
            ' No separator is inserted, so "Giro" becomes "GiroBefehle".
            Return bezeichnung & "Befehle"
        End Get
    End Property

    ''' <summary>
    ''' Built around SuspendEvents; every mirrored edit in Collection_CollectionChanged runs inside
    ''' its Enter block.
    ''' </summary>
    Private ReadOnly _suspender As New ActionFrame(AddressOf SuspendEvents)

    ''' <summary>
    ''' Collection-Logic for changing the arrangment between MixedChildren-List and the seperated Child-Collections.
    ''' nv_kto_2_trans and nv_kto_2_trans_transfer together as MixedChildren
    ''' </summary>
    Private WithEvents MixedChildren As New ObservableCollection(Of Object)

    ''' <summary>
    ''' Wraps MixedChildren; its live-sorted order differs from the MixedChildren index order that
    ''' the mirroring logic relies on.
    ''' </summary>
    <NotMapped>
    Public Property cvMixedChildren As New ListCollectionView(MixedChildren)

    Sub New()
        CanClose = True
        IsClosed = False
        ' Must come before _suspender.Enter, because SuspendEvents iterates this array.
        ' MixedChildren is included so edits made through the combined list reach the split
        ' collections.
        _Collections = New INotifyCollectionChanged() {nv_kto_2_trans, nv_kto_2_trans_transfer, MixedChildren}
        Using _suspender.Enter
            ' Establishes the layout the handler depends on: every nv_kto_2_trans item first, then
            ' every nv_kto_2_trans_transfer item.
            MixedChildren.AddRangeAt(nv_kto_2_trans.Cast(Of Object).Concat(nv_kto_2_trans_transfer), Integer.MaxValue)
            With cvMixedChildren
                .MoveCurrentToFirst()
                ' Live sorting on datum keeps the view reordered as transaction dates change.
                .LiveSortingProperties.Add("datum")
                .IsLiveSorting = True
            End With 'cvMixedChildren
        End Using 'SuspendEvents
    End Sub


    Private _Collections As INotifyCollectionChanged()

    'data can suspend events during editing...
    Private Sub SuspendEvents(suspend As Boolean)
        ' True removes Collection_CollectionChanged from every collection in _Collections, and
        ' False adds it back. Collection_CollectionChanged is attached only here.
        If suspend Then
            _Collections.ForEach(Sub(c) RemoveHandler c.CollectionChanged, AddressOf Collection_CollectionChanged)
        Else
            _Collections.ForEach(Sub(c) AddHandler c.CollectionChanged, AddressOf Collection_CollectionChanged)
        End If
    End Sub

    Private Sub Collection_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        ' Suspending first stops the mirrored Insert, RemoveAt or assignment below from
        ' re-entering this handler and mirroring the change back.
        Using _suspender.Enter
            ' Changes arriving from MixedChildren are split by index: positions below
            ' nv_kto_2_trans.Count belong to the transactions block, and the rest belong to the
            ' transfer block.
            If sender Is MixedChildren Then
                Select Case e.Action
                    ' Only the first entry of NewItems is mirrored. An index equal to
                    ' nv_kto_2_trans.Count counts as appending to transactions. With 3
                    ' transactions and 2 transfers, mixed index 3 goes to transactions at 3, and
                    ' mixed index 5 goes to transfers at 2.
                    Case NotifyCollectionChangedAction.Add
                        'Fill both in collections because it's an item of Trans or Transfer
                        Dim _newTrans As transactions_v01 = TryCast(e.NewItems(0), transactions_v01)
                        If e.NewStartingIndex <= nv_kto_2_trans.Count Then
                            nv_kto_2_trans.Insert(e.NewStartingIndex, _newTrans)
                        Else
                            Dim _newTransfer = DirectCast(e.NewItems(0), transactions_v01)
                            nv_kto_2_trans_transfer.Insert(e.NewStartingIndex - nv_kto_2_trans.Count, _newTransfer)
                        End If

                    ' The comparison is strict, so with 3 transactions, removing mixed index 3
                    ' removes transfer index 0.
                    Case NotifyCollectionChangedAction.Remove
                        'Remove from both in collections depending on the index
                        If e.OldStartingIndex < nv_kto_2_trans.Count Then
                            nv_kto_2_trans.RemoveAt(e.OldStartingIndex)
                        Else
                            nv_kto_2_trans_transfer.RemoveAt(e.OldStartingIndex - nv_kto_2_trans.Count)
                        End If
                    ' Clearing MixedChildren raises Reset and therefore throws here.
                    Case NotifyCollectionChangedAction.Reset
                        Throw New NotImplementedException
                    ' Replacement uses the same strict split as removal, because the slot already
                    ' exists.
                    Case NotifyCollectionChangedAction.Replace
                        Dim _newTrans As transactions_v01 = TryCast(e.NewItems(0), transactions_v01)
                        If e.NewStartingIndex < nv_kto_2_trans.Count Then
                            nv_kto_2_trans(e.NewStartingIndex) = _newTrans
                        Else
                            Dim _newTransfer = DirectCast(e.NewItems(0), transactions_v01)
                            nv_kto_2_trans_transfer(e.NewStartingIndex - nv_kto_2_trans.Count) = _newTransfer
                        End If
                End Select
            Else
                ' Changes from a split collection are shifted into MixedChildren: transactions
                ' start at 0, and transfers start after all current transactions. With 3
                ' transactions, a transfer added at index 1 is inserted at mixed index 4.
                Dim _offset As Integer = If(sender Is nv_kto_2_trans, 0, nv_kto_2_trans.Count)
                Select Case e.Action
                    Case NotifyCollectionChangedAction.Add
                        MixedChildren.Insert(e.NewStartingIndex + _offset, e.NewItems(0))
                    Case NotifyCollectionChangedAction.Remove
                        MixedChildren.RemoveAt(e.OldStartingIndex + _offset)
                    Case NotifyCollectionChangedAction.Reset
                        ' _first is the exclusive end of the sender's block. After the
                        ' transactions are cleared, with 5 mixed items and 2 transfers, _first is
                        ' 3, so indices 2, 1 and 0 go before the sender's current items are
                        ' re-added at _offset.
                        Dim _first As Integer = If(sender Is nv_kto_2_trans, MixedChildren.Count - nv_kto_2_trans_transfer.Count, MixedChildren.Count)
                        ' Indices are removed from high to low so the remaining indices stay valid
                        ' while removing.
                        For i = _first - 1 To _offset Step -1
                            MixedChildren.RemoveAt(i)
                        Next
                        MixedChildren.AddRangeAt(DirectCast(sender, IList).Cast(Of Object), _offset)
                    Case NotifyCollectionChangedAction.Replace
                        MixedChildren(e.NewStartingIndex + _offset) = e.NewItems(0)
                End Select
            End If
        End Using 'SuspendEvents
    End Sub

    ''' <summary>
    ''' Public so other code can refresh the balance and tooltip bindings after changing
    ''' transactions without running the calculation.
    ''' </summary>
    Public Sub notify_kontovaluechange()
        NotifyPropertyChanged("Totalamount")
        NotifyPropertyChanged("ToolTipText")
    End Sub
#End Region 'ComputedProperti

#Region "NotMappedViewStuff"
    ''' <summary>
    ''' Selected Objects in Description-Tab
    ''' </summary>
    <NotMapped>
    Public Property SelectedObject As IList(Of transactions_v01)
        Get
            Return m_SelectedObject
        End Get
        Set(value As IList(Of transactions_v01))
            ' No equality check, so every assignment, even of the same list, raises
            ' SelectedObject.
            m_SelectedObject = value
            NotifyPropertyChanged("SelectedObject")
        End Set
    End Property
    Private m_SelectedObject As IList(Of transactions_v01)

    Private WithEvents v_statusamounts As New ObservableCollection(Of cls_statusamount)
    <NotMapped>
    Public Property StatusAmounts() As ObservableCollection(Of cls_statusamount)
        Get
            Return v_statusamounts
        End Get
        Set(ByVal value As ObservableCollection(Of cls_statusamount))
            If v_statusamounts IsNot value Then
                v_statusamounts = value
                NotifyPropertyChanged("StatusAmounts")
            End If
        End Set
    End Property

#Region "Konto_Statistics"
    <NotMapped>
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
    Private v_stat_min As Decimal = 0

    <NotMapped>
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
    Private v_stat_max As Decimal = 0

    <NotMapped>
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
    Private v_stat_sum As Decimal = 0

    <NotMapped>
    Public Property Stat_Avg As Decimal
        Get
            ' The getter rounds to 2 places, while the setter compares and stores the unrounded
            ' value. Decimal.Round uses banker's rounding, so 2.345 reads as 2.34.
            Return Decimal.Round(v_stat_avg, 2)
        End Get
        Set(ByVal value As Decimal)
            If v_stat_avg <> value Then
                v_stat_avg = value
                NotifyPropertyChanged("Stat_Avg")
            End If
        End Set
    End Property
    Private v_stat_avg As Decimal = 0

    <NotMapped>
    Public Property Stat_StdDev As Decimal
        Get
            ' Same rounding rule as Stat_Avg; the full precision stays in v_stat_stddev.
            Return Decimal.Round(v_stat_stddev, 2)
        End Get
        Set(ByVal value As Decimal)
            If v_stat_stddev <> value Then
                v_stat_stddev = value
                NotifyPropertyChanged("Stat_StdDev")
            End If
        End Set
    End Property
    Private v_stat_stddev As Decimal = 0

    <NotMapped>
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
    Private v_stat_count As Integer = 0
#End Region

    <NotMapped>
    Public Property FilterExtendedUse As Boolean
        Get
            Return v_filterextendeduse
        End Get
        Set(ByVal value As Boolean)
            If v_filterextendeduse <> value Then
                v_filterextendeduse = value
                NotifyPropertyChanged("FilterExtendedUse")
            End If
            ' Outside the equality check, so assigning True clears ChangeFilterNecessary even when
            ' FilterExtendedUse was already True.
            If value = True Then
                ChangeFilterNecessary = False
            End If

        End Set
    End Property
    Private v_filterextendeduse As Boolean = False

    <NotMapped>
    Public Property filter_ext_definition As cls_filter_extended
        Get
            Return v_filter_ext_definition
        End Get
        Set(ByVal value As cls_filter_extended)
            If v_filter_ext_definition IsNot value Then
                v_filter_ext_definition = value
                NotifyPropertyChanged("filter_ext_definition")
            End If
        End Set
    End Property
    Private v_filter_ext_definition As New cls_filter_extended

    'isbusy for scanningsview
    <NotMapped>
    Public Property isBusy() As Boolean
        Get
            Return v_isbusy
        End Get
        Set(ByVal value As Boolean)
            If v_isbusy <> value Then
                v_isbusy = value
                NotifyPropertyChanged("isBusy")
            End If
        End Set
    End Property
    Private v_isbusy As Boolean = False

#Region "oTimeFrameCurrent"
    <NotMapped>
    Public Property TimeFrameCurrent() As Integer
        Get
            Return m_TimeFrameCurrent
        End Get
        Set(ByVal value As Integer)
            ' Choosing a different time frame flags that the filter must be reapplied, and
            ' re-selecting the current one clears the flag.
            If m_TimeFrameCurrent <> value Then
                m_TimeFrameCurrent = value
                ChangeFilterNecessary = True
                NotifyPropertyChanged("TimeFrameCurrent")
            Else
                ChangeFilterNecessary = False
            End If
        End Set
    End Property
    Private m_TimeFrameCurrent As Integer = 2


    <NotMapped>
    Public Property ChangeFilterNecessary() As Boolean
        Get
            Return m_ChangeFilterNecessary
        End Get
        Set(ByVal value As Boolean)
            If m_ChangeFilterNecessary <> value Then
                m_ChangeFilterNecessary = value
                NotifyPropertyChanged("ChangeFilterNecessary")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Starts True, so the first filter pass runs before any time frame is chosen.
    ''' </summary>
    Private m_ChangeFilterNecessary As Boolean = True



#End Region 'oTimeFrame

    ''' <summary>
    ''' Set the Date of a Time-Tame
    ''' </summary>
    ''' <param name="v_start">Displayed ShowFrom of timeframe</param>
    ''' <param name="v_end">Displayed Show to of tineframe</param>
    Public Sub SetShowDates(v_start As String, v_end As String)
        ' In VB, = "" is also True for Nothing, so unset or empty dates show as "-", the same as
        ' the initial ShowFrom and ShowTo values.
        If v_start = "" Then v_start = "-"
        If v_end = "" Then v_end = "-"
        ShowFrom = v_start
        ShowTo = v_end
    End Sub
    <NotMapped>
    Public Property ShowFrom() As String
        Get
            Return m_showfrom
        End Get
        Set(ByVal value As String)
            If m_showfrom <> value Then
                m_showfrom = value
                NotifyPropertyChanged("ShowFrom")
            End If
        End Set
    End Property
    Private m_showfrom As String = "-"

    <NotMapped>
    Public Property ShowTo() As String
        Get
            Return m_showto
        End Get
        Set(ByVal value As String)
            If m_showto <> value Then
                m_showto = value
                NotifyPropertyChanged("ShowTo")
            End If
        End Set
    End Property
    Private m_showto As String = "-"

    <NotMapped>
    Public ReadOnly Property object_type As String
        Get
            ' Fixed type tag that lets UI code tell accounts apart from other objects without type
            ' checks.
            Return "Konto"
        End Get
    End Property

    Public ReadOnly Property bezeichnung_gal As String
        Get
            ' Cuts to the first 10 characters, so "Haushaltskonto" becomes "Haushaltsk".
            If bezeichnung IsNot Nothing AndAlso bezeichnung.Length > 10 Then
                ' A Nothing bezeichnung passes the guard and is returned as Nothing.
                Return bezeichnung.Substring(0, 10)
            Else
                Return bezeichnung
            End If
        End Get
    End Property
    Public ReadOnly Property bezeichnung_full As String
        Get
            ' Reads the folder navigation directly, so nv_folder_2_konto_back must be loaded or
            ' this getter throws a NullReferenceException.
            Return nv_folder_2_konto_back.bezeichnung & " - " & bezeichnung
        End Get
    End Property
    <NotMapped>
    Public Property cmdClose As RelayCommand = New RelayCommand(AddressOf Close, Function() CanClose, False)
    <NotMapped>
    Public Property IsClosed As Boolean
        Get
            Return _isclosed
        End Get
        Set(ByVal value As Boolean)
            If _isclosed <> value Then
                _isclosed = value
                NotifyPropertyChanged("IsClosed")
            End If
        End Set
    End Property
    Private _isclosed As Boolean

    <NotMapped>
    Public Property CanClose As Boolean
        Get
            Return _CanClose
        End Get
        Set(ByVal value As Boolean)
            If _CanClose <> value Then
                _CanClose = value
                NotifyPropertyChanged("CanClose")
            End If
        End Set
    End Property
    Private _CanClose As Boolean = True

    Public Sub Close()
        ' The explicit notification after the setter makes every Close call raise IsClosed, even
        ' when the account was already closed and the setter stayed silent.
        IsClosed = True
        NotifyPropertyChanged("IsClosed")
    End Sub

#End Region
End Class
