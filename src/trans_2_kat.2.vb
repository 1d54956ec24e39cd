' Links a transaction to a category with an amount, as an Entity Framework entity built on
' model_base for change notification and per-column validation. Data binding reads the error
' indexer one column at a time; each read returns that column's message, recomputes the shared
' v_haserrors flag from all three key values, and announces hasErrors. Setters notify only on real
' changes. The ForeignKey attributes tie the transactions_v01 and category_v01 navigations to
' their scalar key columns. bezeichnung_help supplies the loaded category's name, or a locally
' held fallback.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity

Public Class trans_2_kat
    Inherits model_base

    ''' <summary>
    ''' Returns the message for one column, or an empty string when it passes. For Integer and
    ''' Decimal, comparing with Nothing means comparing with 0, so a zero transaction id or a zero
    ''' amount is reported as missing.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            Dim errortext As String = String.Empty

            Select Case columnName

                Case NameOf(Me.transaction_id)
                    If Me.transaction_id = Nothing Then
                        errortext = "Transaktion nicht übergeben"
                        cls_logger.v_logger.Error("Fehler in der Entität trans_2_kat, es wurde keine TransactionsID übergeben")

                    End If

                ' Matched by a literal string rather than NameOf, so renaming amount without
                ' updating this text silently drops the check.
                Case "amount"
                    If Me.amount = Nothing Then
                        errortext = "Betrag muss angegeben sein"
                    End If

                Case NameOf(Me.category_id)

                    If Me.category_id = 0 Then
                        errortext = "Bitte Kategorie wählen"
                    End If

            End Select

            ' v_haserrors reflects every rule of the split, whichever column was checked.
            If String.IsNullOrEmpty(errortext) AndAlso Me.transaction_id <> 0 AndAlso Me.amount <> 0 AndAlso Me.category_id <> 0 Then
                ' Example: checking category_id with category 4 gives no message, but if
                ' transaction_id is still 0 the flag is set to True anyway.
                Me.v_haserrors = False
            Else
                Me.v_haserrors = True
            End If

            ' Raised on every read, so a view bound to hasErrors re-reads the flag after each
            ' column check.
            NotifyPropertyChanged("hasErrors")

            Return errortext
        End Get
    End Property
#Region "Properties"

    <Key>
    Public Property Id() As Integer
        Get
            Return v_Id
        End Get
        Set(value As Integer)
            ' Assigns and notifies only when the value differs, so setting the same value again
            ' raises no change event.
            If v_Id <> value Then
                v_Id = value
                NotifyPropertyChanged("Id")
            End If
        End Set
    End Property
    Public Property amount() As Decimal
        Get
            Return v_amount
        End Get
        Set(ByVal value As Decimal)
            If v_amount <> value Then
                v_amount = value
                NotifyPropertyChanged("amount")
            End If
        End Set
    End Property

    Public Property transaction_id() As Integer
        Get
            Return v_transaction_id
        End Get
        Set(ByVal value As Integer)
            If v_transaction_id <> value Then
                v_transaction_id = value
                NotifyPropertyChanged("transaction_id")
            End If
        End Set
    End Property

    Public Property category_id() As Integer
        Get
            Return v_category_id
        End Get
        Set(ByVal value As Integer)
            If v_category_id <> value Then
                v_category_id = value
                NotifyPropertyChanged("category_id")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Binds this navigation to the transaction_id column instead of a key name found by
    ''' convention.
    ''' </summary>
    <ForeignKey("transaction_id")>
    Public Property nv_trans_t2k_back() As transactions_v01
        Get
            Return v_nv_trans_t2k_back
        End Get
        Set(ByVal value As transactions_v01)
            ' Compared by reference, so assigning a different object with equal contents still
            ' raises a notification.
            If v_nv_trans_t2k_back IsNot value Then
                v_nv_trans_t2k_back = value
                NotifyPropertyChanged("nv_trans_t2k_back")
            End If
        End Set
    End Property

    <ForeignKey("category_id")>
    Public Property nv_cat_trans2kat_back() As category_v01
        Get
            Return v_nv_cat_trans2kat_back
        End Get
        Set(ByVal value As category_v01)
            If v_nv_cat_trans2kat_back IsNot value Then
                v_nv_cat_trans2kat_back = value
                NotifyPropertyChanged("nv_cat_trans2kat_back")
            End If
        End Set
    End Property

    <NotMapped>
    Public Property bezeichnung_help() As String
        Get
            ' Once the category navigation is loaded, its bezeichnung wins and a value written
            ' through the setter is ignored; that value shows only while the navigation is
            ' Nothing.
            If Me.nv_cat_trans2kat_back Is Nothing Then
                Return v_helpname
            Else
                Return Me.nv_cat_trans2kat_back.bezeichnung
            End If
        End Get
        Set(ByVal value As String)
            v_helpname = value
        End Set
    End Property
#End Region

#Region "Member"

    Private v_Id As Integer
    Private v_amount As Decimal = 0
    Private v_transaction_id As Integer
    Private v_category_id As Integer

    Private v_nv_trans_t2k_back As transactions_v01
    Private v_nv_cat_trans2kat_back As category_v01

#End Region

End Class
