' Links one tag to one transaction as a join entity. The integer foreign keys tagid and
' transaction_id back the navigation properties nv_tag_tt_back and nv_trans_transtag_back. Each
' setter raises a change notification only when the value actually differs; navigation values are
' compared by reference. bezeichnung_help provides a display name that works before the tag
' navigation is loaded.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Partial Public Class trans_tag_v01
    Inherits model_base

#Region "Properties"


    Dim v_Id As Integer
    ''' <summary>
    ''' Id is this link row's own key, separate from the two foreign keys.
    ''' </summary>
    <Key>
    Public Property Id As Integer
        Get
            Return v_Id
        End Get
        Set(value As Integer)
            If v_Id <> value Then
                v_Id = value
                NotifyPropertyChanged("Id")
            End If
        End Set
    End Property

    Dim v_tagid As Integer
    Public Property tagid As Integer
        Get
            Return v_tagid
        End Get
        Set(value As Integer)
            If v_tagid <> value Then
                v_tagid = value
                NotifyPropertyChanged("tagid")
            End If
        End Set
    End Property

    Dim v_transaction_id As Integer
    Public Property transaction_id As Integer
        Get
            Return v_transaction_id
        End Get
        Set(value As Integer)
            If v_transaction_id <> value Then
                v_transaction_id = value
                NotifyPropertyChanged("transaction_id")
            End If
        End Set
    End Property

    Dim v_nv_tag_tt_back As tags_v01
    ''' <summary>
    ''' ForeignKey names the integer property above, so the tag reference and tagid describe the
    ''' same relation.
    ''' </summary>
    <ForeignKey("tagid")>
    Public Property nv_tag_tt_back As tags_v01
        Get
            Return v_nv_tag_tt_back
        End Get
        Set(value As tags_v01)
            ' Is compares references, so only assigning a different tag instance raises the
            ' notification.
            If Not (v_nv_tag_tt_back Is value) Then
                v_nv_tag_tt_back = value
                NotifyPropertyChanged("nv_tag_tt_back")
            End If
        End Set
    End Property

    Dim v_nv_trans_transtag_back As transactions_v01
    <ForeignKey("transaction_id")>
    Public Property nv_trans_transtag_back As transactions_v01
        Get
            Return v_nv_trans_transtag_back
        End Get
        Set(value As transactions_v01)
            If Not (v_nv_trans_transtag_back Is value) Then
                v_nv_trans_transtag_back = value
                NotifyPropertyChanged("nv_trans_transtag_back")
            End If
        End Set
    End Property


    ''' <summary>
    ''' NotMapped keeps this helper out of the database; its value exists only in memory.
    ''' </summary>
    <NotMapped>
    Public Property [bezeichnung_help] As String
        Get
            ' Once a tag is attached, its bezeichnung wins and the stored help name is ignored.
            ' Before that, the value last assigned here is returned.
            If nv_tag_tt_back Is Nothing Then Return v_helpname
            Return nv_tag_tt_back.bezeichnung
        End Get
        Set(value As String)
            ' The setter raises no notification, and it has no visible effect while a tag is
            ' attached.
            v_helpname = value
        End Set
    End Property

    Dim v_helpname As String

#End Region

End Class
