' Associates an amount and a category with a transactions_repeat_v01 record, as an Entity
' Framework entity built on model_base for change notification and per-column validation. The
' error indexer checks one named column at a time and sets v_haserrors from that single result
' only. It then raises hasErrors so bound views refresh. Setters notify only on real changes. The
' ForeignKey attributes bind the transrep and category navigations to trans_rep_id and
' category_id. bezeichnung_help supplies the category name or a stored fallback.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity

Public Class transrep_2_kat
    Inherits model_base

    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            Dim errortext As String = String.Empty

            Select Case columnName

                ' A request for the column named transaction_id is answered by testing
                ' trans_rep_id. A request naming trans_rep_id matches no case and returns no
                ' message.
                Case "transaction_id"
                    If Me.trans_rep_id = Nothing Then
                        errortext = "Transaktion nicht übergeben"
                        cls_logger.v_logger.Error("Fehler in der Entität transrep_2_kat, es wurde keine TransactionsID übergeben")

                    End If

                Case "amount"
                    ' Comparing a Decimal with Nothing tests against 0, so an amount of 0.00
                    ' counts as not given.
                    If Me.amount = Nothing Then
                        errortext = "Betrag muss angegeben sein"
                    End If

                Case NameOf(Me.category_id)

                    If Me.category_id = 0 Then
                        errortext = "Bitte Kategorie wählen"
                    End If

            End Select

            ' The flag follows only the column just asked for. For example, checking amount with
            ' 12.50 sets it to False even while category_id is still 0.
            If String.IsNullOrEmpty(errortext) Then
                Me.v_haserrors = False
            Else
                Me.v_haserrors = True
            End If

            ' Raised on every indexer read, so the hasErrors binding refreshes after each column
            ' check.
            NotifyPropertyChanged("hasErrors")

            Return errortext
        End Get
    End Property


    <Key>
    Public Property Id() As Integer
        Get
            Return v_id
        End Get
        Set(value As Integer)
            If v_id <> value Then
                v_id = value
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

    Public Property trans_rep_id() As Integer
        Get
            Return v_trans_rep_id
        End Get
        Set(ByVal value As Integer)
            If v_trans_rep_id <> value Then
                v_trans_rep_id = value
                NotifyPropertyChanged("trans_rep_id")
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
    ''' Binds the transrep navigation to the trans_rep_id column.
    ''' </summary>
    <ForeignKey("trans_rep_id")>
    Public Property transrep() As transactions_repeat_v01
        Get
            Return v_transrep
        End Get
        Set(ByVal value As transactions_repeat_v01)
            If v_transrep IsNot value Then
                v_transrep = value
                NotifyPropertyChanged("transrep")
            End If
        End Set
    End Property

    <ForeignKey("category_id")>
    Public Property category() As category_v01
        Get
            Return v_category
        End Get
        Set(ByVal value As category_v01)
            ' Compared by reference, so a different category_v01 instance always replaces the
            ' current one and raises a notification.
            If v_category IsNot value Then
                v_category = value
                NotifyPropertyChanged("category")
            End If
        End Set
    End Property

    <NotMapped>
    Public Property bezeichnung_help() As String
        Get
            ' A loaded category supplies the name; the value stored through the setter is returned
            ' only while category is Nothing.
            If Me.category Is Nothing Then
                Return v_helpname
            Else
                Return Me.category.bezeichnung
            End If
        End Get
        Set(ByVal value As String)
            v_helpname = value
        End Set
    End Property

    Private v_id As Integer
    Private v_amount As Decimal
    Private v_trans_rep_id As Integer
    Private v_category_id As Integer
    Private v_transrep As transactions_repeat_v01
    Private v_category As category_v01
    ''' <summary>
    ''' Holds the display name set through bezeichnung_help, used only when no category is loaded.
    ''' </summary>
    Private v_helpname As String
End Class
