' Defines three data-bound entity classes on top of model_base: a user message and two link
' records that attach a tag to a transaction template or to a repeating transaction. Every
' persisted property reads and writes a v_ backing field and raises NotifyPropertyChanged only
' when the stored value actually changes, so bound views refresh without redundant events.
' Attributes mark keys, required fields, foreign-key columns for the navigation properties, and an
' unmapped display helper. Derived read-only properties (priority marks, expiry date, icon)
' compute from the stored fields on every read and raise no notifications of their own.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Windows
Imports System.Windows.Media.Imaging

Partial Public Class message_v01

    Inherits model_base

    Sub New()

    End Sub

    ''' <summary>
    ''' Sets the fields through the property setters, so each assignment that differs from the
    ''' default raises its change event; creation_date is left at its default and isread at Nothing.
    ''' </summary>
    Sub New(m_Header As String, m_Message As String, m_StayAlive As Boolean,
            Optional m_LifeSpan As Integer = 1, Optional m_Priority As Integer = 0,
            Optional m_isError As Boolean = False)
        header = m_Header
        message = m_Message
        stayalive = m_StayAlive
        lifespan = m_LifeSpan
        priority = m_Priority
        iserrormsg = m_isError
    End Sub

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

    <Required(AllowEmptyStrings:=False, ErrorMessage:="Bezeichnung darf nicht leer sein")>
    Public Property header As String
        Get
            Return v_header
        End Get
        Set(value As String)
            ' VB string <> treats Nothing and "" as equal, so switching between them raises no
            ' notification.
            If v_header <> value Then
                v_header = value
                NotifyPropertyChanged("header")
            End If
        End Set
    End Property

    Public Property message As String
        Get
            Return v_message
        End Get
        Set(value As String)
            If v_message <> value Then
                v_message = value
                NotifyPropertyChanged("message")
            End If
        End Set
    End Property

    Public Property creation_date As Date
        Get
            Return v_creation_date
        End Get
        Set(value As Date)
            If v_creation_date <> value Then
                v_creation_date = value
                NotifyPropertyChanged("creation_date")
            End If
        End Set
    End Property

    Public Property stayalive As Nullable(Of Boolean)
        Get
            Return v_stayalive
        End Get
        Set(value As Nullable(Of Boolean))
            ' Equals is used instead of <> because <> on a Nullable(Of Boolean) yields Nothing
            ' when either side is Nothing, which would skip changes to or from Nothing.
            If Not v_stayalive.Equals(value) Then
                v_stayalive = value
                NotifyPropertyChanged("stayalive")
            End If
        End Set
    End Property

    Public Property lifespan As Integer
        Get
            Return v_lifespan
        End Get
        Set(value As Integer)
            If v_lifespan <> value Then
                v_lifespan = value
                NotifyPropertyChanged("lifespan")
            End If
        End Set
    End Property

    Public Property isread As Nullable(Of Boolean)
        Get
            Return v_isread
        End Get
        Set(value As Nullable(Of Boolean))
            If Not v_isread.Equals(value) Then
                v_isread = value
                NotifyPropertyChanged("isread")
            End If
        End Set
    End Property

    Public Property iserrormsg As Nullable(Of Boolean)
        Get
            Return v_iserrormsg
        End Get
        Set(value As Nullable(Of Boolean))
            If Not v_iserrormsg.Equals(value) Then
                v_iserrormsg = value
                NotifyPropertyChanged("iserrormsg")
            End If
        End Set
    End Property

    Public Property priority As Integer
        Get
            Return v_priority
        End Get
        Set(value As Integer)
            If v_priority <> value Then
                v_priority = value
                NotifyPropertyChanged("priority")
            End If
        End Set
    End Property

    Public ReadOnly Property priority_str As String
        Get
            ' Parsed as (priority = 0) = True; a priority of zero yields no marks.
            If priority = 0 = True Then Return ""

            Dim help As String = ""

            ' The loop bound is inclusive, so priority 2 runs i = 0, 1, 2 and returns "!!!"; a
            ' negative priority skips the loop and also returns "".
            For i = 0 To priority
                help &= "!"
            Next

            Return help
        End Get
    End Property

    Public ReadOnly Property endoflifetime As Date
        Get
            ' Recomputed on every read, e.g. a lifespan of 1 puts the end one day after
            ' creation_date.
            Return creation_date.AddDays(lifespan)
        End Get
    End Property

    ReadOnly Property symbol_ever As Object
        Get
            ' Starts as an empty dictionary rather than Nothing, so when no merged dictionary
            ' matches, the lookups below run against this empty one.
            Dim help As New ResourceDictionary
            For Each res In Application.Current.Resources.MergedDictionaries
                ' Takes the first merged application dictionary whose source path contains
                ' "Icons_" as the icon set.
                If res.Source.ToString.Contains("Icons_") = True Then
                    help = res
                    Exit For
                End If
            Next

            If help Is Nothing = True Then
                Return Nothing
            End If
            ' A Nothing isread is treated as False by If, so unread and unknown messages both get
            ' the unread icon.
            If isread = True Then
                Return DirectCast(help.Item("message_read"), BitmapImage)
            Else
                Return DirectCast(help.Item("message_unread"), BitmapImage)
            End If
        End Get
    End Property

    Overrides Default ReadOnly Property ErrorItem(ByVal columnName As String) As String
        Get
            ' Raises ValidStatus on every validation query so bindings to the overall status
            ' re-evaluate whenever a single column is checked; the error text comes from the base
            ' class.
            NotifyPropertyChanged("ValidStatus")
            Return GetPropertyValidationError(columnName)
        End Get
    End Property


End Class
Partial Public Class transtemp_tag_v01

    Inherits model_base


    Sub New()


    End Sub

    <Key()>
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

    Public Property transtemp_id As Integer
        Get
            Return v_transtemp_id
        End Get
        Set(value As Integer)
            If v_transtemp_id <> value Then
                v_transtemp_id = value
                NotifyPropertyChanged("transtemp_id")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Navigation to the tag identified by tagid; the setter compares by reference, so assigning an
    ''' equal but distinct object still notifies.
    ''' </summary>
    <ForeignKey("tagid")>
    Public Property nv_tag_tt_back As tags_v01
        Get
            Return v_nv_tag_tt_back
        End Get
        Set(value As tags_v01)
            If v_nv_tag_tt_back IsNot value Then
                v_nv_tag_tt_back = value
                NotifyPropertyChanged("nv_tag_tt_back")
            End If
        End Set
    End Property

    <ForeignKey("transtemp_id")>
    Property nv_transtemp_transtag_back As transactions_template_v01
        Get
            Return v_nv_transtemp_transtag_back
        End Get
        Set(value As transactions_template_v01)
            If v_nv_transtemp_transtag_back IsNot value Then
                v_nv_transtemp_transtag_back = value
                NotifyPropertyChanged("nv_transtemp_transtag_back")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Not stored; while the tag navigation is loaded it returns the tag's bezeichnung, otherwise
    ''' the locally set name, e.g. before the tag has been attached.
    ''' </summary>
    <System.ComponentModel.DataAnnotations.Schema.NotMapped()>
    Public Property bezeichnung_help As String
        Get
            If (nv_tag_tt_back Is Nothing) Then

                Return v_helpname
            Else
                Return nv_tag_tt_back.bezeichnung

            End If
        End Get
        Set(value As String)
            ' Only fills the fallback, raises no notification, and has no visible effect while
            ' nv_tag_tt_back is set.
            v_helpname = value
        End Set
    End Property

End Class
Partial Public Class transrep_tag_v01


    Inherits model_base

    Sub New()

    End Sub

    <Key()>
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

    Public Property transrep_id As Integer
        Get
            Return v_transrep_id
        End Get
        Set(value As Integer)
            If v_transrep_id <> value Then
                v_transrep_id = value
                NotifyPropertyChanged("transrep_id")
            End If
        End Set
    End Property

    <ForeignKey("tagid")>
    Public Property nv_tag_tt_back As tags_v01
        Get
            Return v_nv_tag_tt_back
        End Get
        Set(value As tags_v01)
            If v_nv_tag_tt_back IsNot value Then
                v_nv_tag_tt_back = value
                NotifyPropertyChanged("nv_tag_tt_back")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The notification uses the property name, not the backing field name, so bindings to
    ''' nv_trans_transtag_back are the ones refreshed.
    ''' </summary>
    <ForeignKey("transrep_id")>
    Property nv_trans_transtag_back As transactions_repeat_v01
        Get
            Return v_nv_transrep_transtag_back
        End Get
        Set(value As transactions_repeat_v01)
            If v_nv_transrep_transtag_back IsNot value Then
                v_nv_transrep_transtag_back = value
                NotifyPropertyChanged("nv_trans_transtag_back")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Unmapped display name: the tag's bezeichnung when the navigation is present, otherwise the
    ''' value last written to the setter.
    ''' </summary>
    <System.ComponentModel.DataAnnotations.Schema.NotMapped()>
    Public Property bezeichnung_help As String
        Get
            If (nv_tag_tt_back Is Nothing) Then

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
