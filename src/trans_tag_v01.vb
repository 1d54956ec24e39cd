' Join entity between a transaction and a tag. Id is the key, and tagid and transaction_id are the
' foreign keys named by the two navigation properties; each setter notifies only when the value
' actually changes. bezeichnung_help is unmapped and shows the loaded tag's name, or a locally set
' string while the tag is not loaded. Unlike trans_2_kat, it declares no validation rules and no
' error indexer.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Public Class trans_tag_v01
    Inherits model_base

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
    Private v_tagid As Integer
    Public Property tagid() As Integer
        Get
            Return v_tagid
        End Get
        Set(value As Integer)
            If v_tagid = value Then Exit Property
            v_tagid = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private v_transaction_id As Integer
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
    Private v_nv_tag_tt_back As tags_v01
    ''' <summary>
    ''' ForeignKey ties this navigation to tagid, so tagid is the scalar that holds the tag's key
    ''' for this link.
    ''' </summary>
    <ForeignKey("tagid")>
    Public Property nv_tag_tt_back() As tags_v01
        Get
            Return v_nv_tag_tt_back
        End Get
        Set(value As tags_v01)
            If v_nv_tag_tt_back Is value Then Exit Property
            v_nv_tag_tt_back = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private v_nv_trans_transtag_back As transactions_v01
    <ForeignKey("transaction_id")>
    Public Property nv_trans_transtag_back() As transactions_v01
        Get
            Return v_nv_trans_transtag_back
        End Get
        Set(value As transactions_v01)
            If v_nv_trans_transtag_back Is value Then Exit Property
            v_nv_trans_transtag_back = value
            NotifyPropertyChanged()
        End Set
    End Property
    Private v_helpname As String
    <NotMapped>
    Public Property bezeichnung_help() As String
        Get
            ' The setter's string is returned only while nv_tag_tt_back is Nothing. Once the tag
            ' is loaded, its name is returned instead, and the stored string is kept but not
            ' shown.
            If nv_tag_tt_back Is Nothing Then
                Return v_helpname
            Else
                Return nv_tag_tt_back.bezeichnung
            End If
        End Get
        Set(value As String)
            v_helpname = value
        End Set
    End Property
End Class
