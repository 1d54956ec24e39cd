Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

''' <summary>
''' Empfänger einer Buchung. Same shape as person_v01: the bookings, recurring bookings and
''' templates that name this receiver hang on its navigation collections.
''' </summary>
Public Class receiver_v01 : Inherits model_base

    ''' <summary>
    ''' Each time the view asks for a column's error, ValidStatus is also announced as changed, so
    ''' anything bound to it re-reads the overall state after every field check; the message itself
    ''' comes from GetPropertyValidationError.
    ''' </summary>
    Default Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            NotifyPropertyChanged("ValidStatus")
            Return GetPropertyValidationError(columnName)
        End Get
    End Property

    <Key>
    Public Property rec_id As Integer
        Get
            Return v_rec_id
        End Get
        Set(value As Integer)
            ' The change is announced only when the key really differs, so assigning the same
            ' value again raises no PropertyChanged.
            If v_rec_id <> value Then
                v_rec_id = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_rec_id As Integer

    <Required(AllowEmptyStrings:=False, ErrorMessage:="Bezeichnung darf nicht leer sein")>
    Public Property bezeichnung() As String
        Get
            Return v_bezeichnung
        End Get
        Set(ByVal value As String)
            If v_bezeichnung <> value Then
                v_bezeichnung = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_bezeichnung As String

    <MaxLength()>
    Public Property symbol() As Byte()
        Get
            Return v_symbol
        End Get
        Set(ByVal value As Byte())
            ' This compares references, not contents: a new array with identical bytes still
            ' counts as a change. symbol_ever is announced as well because it is derived from
            ' symbol.
            If v_symbol IsNot value Then
                v_symbol = value
                NotifyPropertyChanged()
                NotifyPropertyChanged("symbol_ever")
            End If
        End Set
    End Property
    Private v_symbol As Byte()

    Public Property aktiv() As Boolean? = True
    Public Property predefined() As Boolean? = False

    Public Overridable Property nv_receiver_trans() As New ObservableCollection(Of transactions_v01)
    Public Overridable Property trans_rep() As New ObservableCollection(Of transactions_repeat_v01)
    Public Overridable Property nv_receiver_2_transtemp() As New ObservableCollection(Of transactions_template_v01)

    Public ReadOnly Property symbol_ever As Byte()
        Get
            ' With no stored image, the receiver falls back to the "User" resource picture, so
            ' bindings get that picture's bytes instead of Nothing.
            If symbol Is Nothing Then
                Return mod_help.ResourceDictionaryImagetoByte("User")
            Else
                Return symbol
            End If
        End Get
    End Property

    ''' <summary>
    ''' Sums the signed amounts of this receiver's bookings from v_begin to v_end (both
    ''' inclusive), so incomes count positive and expenses negative. The result is kept in
    ''' totamount_timespan.
    ''' </summary>
    Public Function totamount_timespan_caluclator(v_begin As DateTime, v_end As DateTime) As Decimal
        ' The total is reset before the guards, so an early return leaves the stored total at 0 as
        ' well as returning 0.
        v_totamount_timespan = 0
        ' Nothing here means DateTime's default value, midnight of 1 January 0001, so either bound
        ' at that value yields 0.
        If v_begin = Nothing OrElse v_end = Nothing Then Return 0
        If nv_receiver_trans Is Nothing OrElse nv_receiver_trans.Count = 0 Then Return 0

        ' Example: bookings with real_totamount -20 and +100 inside the range and +50 outside it
        ' give 80. When no booking matches, Sum gives 0.
        v_totamount_timespan = Aggregate x In nv_receiver_trans Where x.datum >= v_begin AndAlso x.datum <= v_end Into Sum(x.real_totamount)
        NotifyPropertyChanged("totamount_timespan")
        Return v_totamount_timespan
    End Function
    Public ReadOnly Property totamount_timespan As Decimal
        Get
            Return v_totamount_timespan
        End Get
    End Property
    Private v_totamount_timespan As Decimal = 0

End Class
