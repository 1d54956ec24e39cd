' Associates a category and an amount with a transactions_template_v01 record, as an Entity
' Framework entity built on model_base for change notification and per-column validation. The
' error indexer validates only the transaction link and the category, and sets v_haserrors from
' the column just checked. It then raises hasErrors for bound views. Setters notify only when a
' value changes. The ForeignKey attributes bind the two navigations to transtemp_id and
' category_id, and bezeichnung_help returns the loaded category's name or a stored fallback.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity

Public Class transtemp_2_kat
    Inherits model_base

    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            Dim errortext As String = String.Empty

            Select Case columnName

                Case "transaction_id"
                    ' The column named transaction_id is checked against transtemp_id; a zero id
                    ' yields the message and also writes an error to the logger.
                    If Me.transtemp_id = Nothing Then
                        errortext = "Transaktion nicht übergeben"
                        cls_logger.v_logger.Error("Fehler in der Entität transtemp_2_kat, es wurde keine TransactionsID übergeben")
                    End If

                ' There is no amount case, so any amount, including 0, passes validation here.
                Case NameOf(Me.category_id)

                    If Me.category_id = 0 Then
                        errortext = "Bitte Kategorie wählen"
                    End If

            End Select

            ' For example, checking category_id with category 3 sets the flag to False even if
            ' transtemp_id is still 0.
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
            Return v_Id
        End Get
        Set(ByVal value As Integer)
            ' Assigns and notifies only on a real change, so repeated sets with the same value
            ' raise no event.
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

    Public Property transtemp_id() As Integer
        Get
            Return v_transtemp_id
        End Get
        Set(ByVal value As Integer)
            If v_transtemp_id <> value Then
                v_transtemp_id = value
                NotifyPropertyChanged("transtemp_id")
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
    ''' Binds the template navigation to the transtemp_id column.
    ''' </summary>
    <ForeignKey("transtemp_id")>
    Public Property nv_transtemp_2_kat_back() As transactions_template_v01
        Get
            Return v_nv_transtemp_2_kat_back
        End Get
        Set(ByVal value As transactions_template_v01)
            If v_nv_transtemp_2_kat_back IsNot value Then
                v_nv_transtemp_2_kat_back = value
                NotifyPropertyChanged("nv_transtemp_2_kat_back")
            End If
        End Set
    End Property

    <ForeignKey("category_id")>
    Public Property nv_cat_2_transtemp_back() As category_v01
        Get
            Return v_nv_cat_2_transtemp_back
        End Get
        Set(ByVal value As category_v01)
            If v_nv_cat_2_transtemp_back IsNot value Then
                v_nv_cat_2_transtemp_back = value
                NotifyPropertyChanged("nv_cat_2_transtemp_back")
            End If
        End Set
    End Property

    <NotMapped>
    Public Property bezeichnung_help() As String
        Get
            ' A loaded category supplies the name; the setter's stored value is returned only
            ' while the navigation is Nothing.
            If Me.nv_cat_2_transtemp_back Is Nothing Then
                Return v_helpname
            Else
                Return Me.nv_cat_2_transtemp_back.bezeichnung
            End If
        End Get
        Set(ByVal value As String)
            v_helpname = value
        End Set
    End Property

    Private v_Id As Integer
    Private v_amount As Decimal
    Private v_transtemp_id As Integer
    Private v_category_id As Integer
    Private v_nv_transtemp_2_kat_back As transactions_template_v01
    Private v_nv_cat_2_transtemp_back As category_v01
    ''' <summary>
    ''' Holds the display name set through bezeichnung_help, used only while no category is loaded.
    ''' </summary>
    Private v_helpname As String

End Class
