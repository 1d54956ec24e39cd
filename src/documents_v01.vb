' Defines a persisted document record whose properties raise change notifications through the
' inherited NotifyPropertyChanged only when a value actually changes, except the two transaction
' ids, which notify on every set. The Key and ForeignKey data annotations mark doc_id as the
' primary key and tie the navigation to a transaction record through transaction_id. The default
' ErrorItem indexer validates bezeichnung and path for a bound view and records the outcome in the
' inherited v_haserrors flag before announcing hasErrors.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Partial Public Class documents_v01
    Inherits model_base
#Disable Warning BC40051 ' in Kolisionsnamen "doc_id": Unterkomponentenname nur in abgeleiteten Klassen schattiert.
    <Key()>
    Public Property doc_id As Integer
        Get
            Return v_doc_id
        End Get
        Set(value As Integer)
            If Not v_doc_id = value Then
                v_doc_id = value
                NotifyPropertyChanged("doc_id")
            End If
        End Set
    End Property
#Enable Warning BC40051 ' in Kolisionsnamen "doc_id": Unterkomponentenname nur in abgeleiteten Klassen schattiert.

    Public Property bezeichnung As String
        Get
            Return v_bezeichnung
        End Get
        Set(value As String)
            ' VB string equality treats Nothing and an empty string as equal, so replacing Nothing
            ' with "" raises no notification.
            If Not v_bezeichnung = value Then
                v_bezeichnung = value
                NotifyPropertyChanged("bezeichnung")
            End If
        End Set
    End Property
    Public Property path As String
        Get
            Return v_path
        End Get
        Set(value As String)
            If Not v_path = value Then
                v_path = value
                NotifyPropertyChanged("path")
            End If
        End Set
    End Property

    Public Property transaction_id As Nullable(Of Integer)
        Get
            Return v_transaction_id
        End Get
        Set(value As Nullable(Of Integer))

            ' There is no equality check here, so assigning the same id still raises a
            ' notification.
            v_transaction_id = value
            NotifyPropertyChanged("transaction_id")

        End Set
    End Property
    Public Property transaction_rep_id As Nullable(Of Integer)
        Get
            Return v_transaction_rep_id
        End Get
        Set(value As Nullable(Of Integer))
            v_transaction_rep_id = value
            NotifyPropertyChanged("transaction_rep_id")

        End Set
    End Property

    <ForeignKey("transaction_id")>
    Public Property nv_trans_2_doc_back As transactions_v01
        Get
            Return v_nv_trans_2_doc_back
        End Get
        Set(value As transactions_v01)
            If Not v_nv_trans_2_doc_back Is value Then
                v_nv_trans_2_doc_back = value
                NotifyPropertyChanged("nv_trans_2_doc_back")
            End If

        End Set
    End Property
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            Dim ret As String = String.Empty
            Select Case columnName
                Case "bezeichnung"
                    If String.IsNullOrEmpty(bezeichnung) Then ret = "Bezeichnung darf nicht leer sein"
                Case "path"
                    If String.IsNullOrEmpty(path) Then ret = "Pfad darf nicht leer sein"
                Case Else
            End Select
            ' The flag reflects only the column just asked about; a query for any other column
            ' lands in Case Else and sets it to False.
            If String.IsNullOrEmpty(ret) Then
                v_haserrors = False
            Else
                v_haserrors = True
            End If
            NotifyPropertyChanged("hasErrors")
            Return ret
        End Get
    End Property

End Class
