Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

''' <summary>
''' Eine Zeile des Buchungsjournals, wie sie aus dem Kontoauszug (CSV) importiert wurde. Ein
''' Eintrag kann mit genau einer Buchung verknüpft werden (nv_transaction / transactions_v01.nv_journal).
''' </summary>
Public Class bookjournal_entry_v01
    Inherits model_base

    Default Public Overrides ReadOnly Property ErrorItem(ByVal columnName As String) As String
        Get
            NotifyPropertyChanged("ValidStatus")
            Return GetPropertyValidationError(columnName)
        End Get
    End Property

    <Key()>
    Public Property bje_id As Integer
    ''' <summary>Key of the journal (bookjournal_v01.bj_id) the entry belongs to.</summary>
    Public Property bj_id As Integer
    Public Overridable Property nv_bookjournal_back As bookjournal_v01

    <Required(ErrorMessage:="Datum darf nicht leer sein")>
    Public Property datum As Date
    Public Property valuta As Date?
    Public Property value As Decimal
    Public Property empfaenger As String
    Public Property iban As String
    Public Property buchungstext As String
    Public Property verwendungszweck As String

    ''' <summary>Id of the linked booking, written together with nv_transaction.</summary>
    Public Property trans_id As Integer?
        Get
            Return v_trans_id
        End Get
        Set(value As Integer?)
            If Not Nullable.Equals(v_trans_id, value) Then
                v_trans_id = value
                NotifyPropertyChanged("trans_id")
            End If
        End Set
    End Property
    Private v_trans_id As Integer?

    Public Overridable Property nv_transaction As transactions_v01
        Get
            Return v_nv_transaction
        End Get
        Set(value As transactions_v01)
            If v_nv_transaction IsNot value Then
                v_nv_transaction = value
                NotifyPropertyChanged("nv_transaction")
                NotifyPropertyChanged("linked")
            End If
        End Set
    End Property
    Private v_nv_transaction As transactions_v01

    <NotMapped>
    Public ReadOnly Property linked As Boolean
        Get
            Return nv_transaction IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Result of the import check: 0 not checked, 1 possible duplicate of an entry already in the
    ''' journal, 2 not readable (no date or amount), 3 new.
    ''' </summary>
    <NotMapped>
    Public Property validation_status As Integer
        Get
            Return v_validation_status
        End Get
        Set(value As Integer)
            If v_validation_status <> value Then
                v_validation_status = value
                NotifyPropertyChanged("validation_status")
            End If
        End Set
    End Property
    Private v_validation_status As Integer = 0

    ''' <summary>Set while linking: one booking of the account has the same date and amount.</summary>
    <NotMapped>
    Public Property possible_link As Boolean
        Get
            Return v_possible_link
        End Get
        Set(value As Boolean)
            If v_possible_link <> value Then
                v_possible_link = value
                NotifyPropertyChanged("possible_link")
            End If
        End Set
    End Property
    Private v_possible_link As Boolean = False
    <NotMapped>
    Public Property possible_link_id As Integer

End Class
