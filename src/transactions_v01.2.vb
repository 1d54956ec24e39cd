' Holds the stored state of a transactions_v01 transaction: scalar ids and values alongside object
' fields for related records. Nullable ids mark links a transaction may lack.
Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity
Imports System.Text
Imports System.Windows
Imports System.Windows.Data

Partial Public Class transactions_v01
    Private v_nv_journal As bookjournal_entry_v01
    Private v_trans_id As Integer
    Private v_totamount As Decimal = 0
    Private v_journal_id As Integer?
    Private v_comment As String
    ''' <summary>
    ''' Set when an instance is created, so a new transaction starts with the current date and time.
    ''' </summary>
    Private v_datum As Date = Date.Now
    Private v_konto_id As Integer
    ''' <summary>
    ''' Nullable, so Nothing means no value, whereas konto_id always holds a number, 0 if never set.
    ''' </summary>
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
