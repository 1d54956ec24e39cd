' Entity linking one transaction to one category with an amount, mapped through DataAnnotations.
' Id is the key, and transaction_id and category_id are the foreign keys behind the two navigation
' properties. Range rules require a non-negative amount and a category id of at least 1, and each
' mapped setter notifies only on a real change. bezeichnung_help is unmapped: it returns the
' loaded category's name and falls back to a locally stored string.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Public Class trans_2_kat
    Inherits model_base
    ''' <summary>
    ''' Indexer for per-column validation messages. It first raises ValidStatus so bindings on that
    ''' property re-read it, then returns the base's error text for the column.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            NotifyPropertyChanged("ValidStatus")
            Return MyBase.GetPropertyValidationError(columnName)
        End Get
    End Property
    Private v_Id As Integer
    <Key()>
    Public Property Id() As Integer
        Get
            Return v_Id
        End Get
        Set(value As Integer)
            If v_Id = value Then Exit Property
            v_Id = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private v_amount As Decimal = 0
    ''' <summary>
    ''' The range starts at 0, so a zero amount passes; only negative amounts fail, and they get the
    ''' message about a missing amount.
    ''' </summary>
    <System.ComponentModel.DataAnnotations.Required()>
    <Range(0, Decimal.MaxValue, ErrorMessage:="Betrag muss angegeben sein")>
    Public Property amount() As Decimal
        Get
            Return v_amount
        End Get
        Set(value As Decimal)
            If v_amount = value Then Exit Property
            v_amount = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private v_transaction_id As Integer
    ''' <summary>
    ''' Zero passes this Range check, unlike category_id, whose lower bound is 1. The default value
    ''' 0 therefore fails only for the category.
    ''' </summary>
    <System.ComponentModel.DataAnnotations.Required()>
    <Range(0, Integer.MaxValue, ErrorMessage:="Buchungs ID wurde nicht übergeben")>
    Public Property transaction_id() As Integer
        Get
            Return v_transaction_id
        End Get
        Set(value As Integer)
            If v_transaction_id = value Then Exit Property
            v_transaction_id = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private v_category_id As Integer
    <System.ComponentModel.DataAnnotations.Required()>
    <Range(1, Integer.MaxValue, ErrorMessage:="Kategorie muss angeben sein")>
    Public Property category_id() As Integer
        Get
            Return v_category_id
        End Get
        Set(value As Integer)
            If v_category_id = value Then Exit Property
            v_category_id = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private v_nv_trans_t2k_back As transactions_v01
    ''' <summary>
    ''' ForeignKey names transaction_id as the scalar holding this navigation's key.
    ''' </summary>
    <ForeignKey("transaction_id")>
    Public Property nv_trans_t2k_back() As transactions_v01
        Get
            Return v_nv_trans_t2k_back
        End Get
        Set(value As transactions_v01)
            If v_nv_trans_t2k_back Is value Then Exit Property
            v_nv_trans_t2k_back = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private v_nv_cat_trans2kat_back As category_v01
    <ForeignKey("category_id")>
    Public Property nv_cat_trans2kat_back() As category_v01
        Get
            Return v_nv_cat_trans2kat_back
        End Get
        Set(value As category_v01)
            If v_nv_cat_trans2kat_back Is value Then Exit Property
            v_nv_cat_trans2kat_back = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private v_helpname As String
    <NotMapped>
    Public Property bezeichnung_help() As String
        Get
            ' When the category is loaded, its name is returned and the setter's value is ignored.
            ' The stored string is returned only while the navigation is Nothing.
            If nv_cat_trans2kat_back Is Nothing Then
                Return v_helpname
            Else
                Return nv_cat_trans2kat_back.bezeichnung
            End If
        End Get
        Set(value As String)
            v_helpname = value
        End Set
    End Property
End Class
