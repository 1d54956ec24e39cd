' Defines database-mapped models for a data-bound UI. The first is a message with a header, body,
' lifespan, read and error flags, and a priority. The other two are link entities that join a tag
' to a transaction template or to a repeating transaction. Each class derives from model_base, and
' every setter raises PropertyChanged only when the value really changes. Key and ForeignKey
' attributes tie each navigation property to its integer ID column, while NotMapped and read-only
' properties are computed on each read and never stored. Message validation writes the shared
' v_haserrors flag through the IDataErrorInfo indexer.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Windows
Imports System.Windows.Media.Imaging

Public Class message_v01
    Inherits model_base
    ''' <summary>
    ''' Sets the defaults directly on the backing fields, so construction raises no PropertyChanged
    ''' events; a lifespan of 1 means one day after creation.
    ''' </summary>
    Sub New()
        v_creation_date = Date.Now
        v_stayalive = False
        v_lifespan = 1
        v_isread = False
        v_priority = 0
        v_iserrormsg = False
    End Sub

    ''' <summary>
    ''' Applies the same defaults first, then assigns the arguments through the public properties,
    ''' so an event fires only for an argument that differs from its default; m_LifeSpan 1 raises
    ''' nothing, while 3 raises one event.
    ''' </summary>
    Sub New(m_Header As String, m_Message As String, m_StayAlive As Boolean, Optional m_LifeSpan As Integer = 1, Optional m_Priority As Integer = 0, Optional m_isError As Boolean = False)
        v_creation_date = Date.Now
        v_stayalive = False
        v_lifespan = 1
        v_isread = False
        v_priority = 0
        v_iserrormsg = False
        ' In VB an empty string compares equal to Nothing, so passing "" leaves header or message
        ' as Nothing and raises no event.
        header = m_Header
        message = m_Message
        stayalive = m_StayAlive
        lifespan = m_LifeSpan
        priority = m_Priority
        iserrormsg = m_isError
    End Sub

#Region "Backingproperties"
    Private v_Id As Integer
    Private v_header As String
    Private v_message As String
    Private v_creation_date As Date
    ''' <summary>
    ''' Nullable flags can hold no value; their setters use Equals, which treats two empty values as
    ''' equal and an empty value as different from False.
    ''' </summary>
    Private v_stayalive As Boolean?
    Private v_lifespan As Integer
    Private v_isread As Boolean?
    Private v_iserrormsg As Boolean?
    Private v_priority As Integer
#End Region

#Region "Properties"
    <Key()>
    Public Property Id As Integer
        Get
            Return v_Id
        End Get
        Set(ByVal value As Integer)
            If v_Id <> value Then
                v_Id = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property header As String
        Get
            Return v_header
        End Get
        Set(ByVal value As String)
            If v_header <> value Then
                v_header = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property message As String
        Get
            Return v_message
        End Get
        Set(ByVal value As String)
            If v_message <> value Then
                v_message = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property creation_date As Date
        Get
            Return v_creation_date
        End Get
        Set(ByVal value As Date)
            If v_creation_date <> value Then
                v_creation_date = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property stayalive As Boolean?
        Get
            Return v_stayalive
        End Get
        Set(ByVal value As Boolean?)
            If Not (v_stayalive.Equals(value)) Then
                v_stayalive = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property lifespan As Integer
        Get
            Return v_lifespan
        End Get
        Set(ByVal value As Integer)
            If v_lifespan <> value Then
                v_lifespan = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property isread As Boolean?
        Get
            Return v_isread
        End Get
        Set(ByVal value As Boolean?)
            If Not (v_isread.Equals(value)) Then
                v_isread = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property iserrormsg As Boolean?
        Get
            Return v_iserrormsg
        End Get
        Set(ByVal value As Boolean?)
            If Not (v_iserrormsg.Equals(value)) Then
                v_iserrormsg = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Public Property priority As Integer
        Get
            Return v_priority
        End Get
        Set(ByVal value As Integer)
            If v_priority <> value Then
                v_priority = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
#End Region
#Region "Readonly Properties"
    ''' <summary>
    ''' Renders the priority as exclamation marks. The loop runs from 0 to priority inclusive, so
    ''' priority 1 gives "!!" and priority 3 gives "!!!!"; 0 returns early and negative values give
    ''' an empty string because the loop body never runs.
    ''' </summary>
    Public ReadOnly Property priority_str As String
        Get
            If priority = 0 Then
                Return ""
            Else
                Dim m_str As String = ""
                For i = 0 To priority
                    m_str &= "!"
                Next

                Return m_str
            End If

        End Get
    End Property

    ''' <summary>
    ''' Computed on each read as creation_date plus lifespan whole days, so a message created at
    ''' 09:30 with lifespan 2 ends at 09:30 two days later; changing either source raises no
    ''' notification for this property.
    ''' </summary>
    Public ReadOnly Property endoflifetime As Date
        Get
            Return creation_date.AddDays(lifespan)
        End Get
    End Property

    ''' <summary>
    ''' Searches the merged application dictionaries afresh on every read and takes the first whose
    ''' Source contains "Icons_", then returns its read or unread icon; the result follows isread,
    ''' but no notification is raised for this property.
    ''' </summary>
    Public ReadOnly Property symbol_ever As Object
        Get
            Dim m_iconres As New ResourceDictionary
            For Each m_res In Application.Current.Resources.MergedDictionaries
                If m_res.Source IsNot Nothing AndAlso m_res.Source.ToString.Contains("Icons_") Then
                    m_iconres = m_res
                    Exit For
                End If
            Next
            If m_iconres Is Nothing Then Return Nothing
            ' Only a stored True selects the read icon; False and an empty value both fall through
            ' to the unread one.
            If isread = True Then
                Return CType(m_iconres("message_read"), BitmapImage)
            Else
                Return CType(m_iconres("message_unread"), BitmapImage)
            End If


        End Get
    End Property

#End Region

#Region "Validation"
    ''' <summary>
    ''' Only the header column is validated, and any other column returns an empty string at once
    ''' without touching v_haserrors. Because model_base starts that flag as True, hasErrors stays
    ''' True until header has been checked at least once.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            Dim result As String = String.Empty

            Select Case columnName
                Case "header"
                    ' Null and empty headers fail with a German message saying the heading must
                    ' not be empty; text made only of whitespace passes.
                    If String.IsNullOrEmpty(header) Then result = "Überschrift darf nicht leer sein"
                Case Else
                    Return result
            End Select

            If String.IsNullOrEmpty(result) Then
                v_haserrors = False
            Else
                v_haserrors = True
            End If

            Return result
        End Get
    End Property
#End Region
End Class


' transtemp_tag
Public Class transtemp_tag_v01
    Inherits model_base

#Region "Common"
    ''' <summary>
    ''' A link entity joining one tag to one transaction template; this Id is its own primary key,
    ''' separate from the two foreign keys below.
    ''' </summary>
    <Key()>
    Public Property Id As Integer
        Get
            Return v_Id
        End Get
        Set(ByVal value As Integer)
            If v_Id <> value Then
                v_Id = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_Id As Integer
#End Region

#Region "Backing Properties"


    Public Property tagid As Integer
        Get
            Return v_tagid
        End Get
        Set(ByVal value As Integer)
            If v_tagid <> value Then
                v_tagid = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_tagid As Integer

    Public Property transtemp_id As Integer
        Get
            Return v_transtemp_id
        End Get
        Set(ByVal value As Integer)
            If v_transtemp_id <> value Then
                v_transtemp_id = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_transtemp_id As Integer
#End Region
#Region "Navigation Properties"
    ''' <summary>
    ''' ForeignKey binds this navigation to tagid. The setter compares by reference, so assigning a
    ''' different instance with equal contents still notifies.
    ''' </summary>
    <ForeignKey("tagid")>
    Public Property nv_tag_tt_back As tags_v01
        Get
            Return v_nv_tag_tt_back
        End Get
        Set(ByVal value As tags_v01)
            If v_nv_tag_tt_back IsNot value Then
                v_nv_tag_tt_back = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_nv_tag_tt_back As tags_v01


    <ForeignKey("transtemp_id")>
    Public Property nv_transtemp_transtag_back As transactions_template_v01
        Get
            Return v_nv_transtemp_transtag_back
        End Get
        Set(ByVal value As transactions_template_v01)
            If v_nv_transtemp_transtag_back IsNot value Then
                v_nv_transtemp_transtag_back = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_nv_transtemp_transtag_back As transactions_template_v01

#End Region


    ''' <summary>
    ''' Not stored. Returns the linked tag's bezeichnung whenever the tag navigation is loaded, and
    ''' otherwise the value set here. The setter raises no notification, and a value written while a
    ''' tag is present stays hidden.
    ''' </summary>
    <NotMapped()>
    Public Property bezeichnung_help As String
        Get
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

    Private v_helpname As String

End Class

''' <summary>
''' Has the same link shape as transtemp_tag_v01 but points to a repeating transaction through
''' transrep_id.
''' </summary>
Public Class transrep_tag_v01
    Inherits model_base

#Region "Common"
    <Key()>
    Public Property Id As Integer
        Get
            Return v_Id
        End Get
        Set(ByVal value As Integer)
            If v_Id <> value Then
                v_Id = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_Id As Integer
#End Region

#Region "Backing Properties"
    Public Property tagid As Integer
        Get
            Return v_tagid
        End Get
        Set(ByVal value As Integer)
            If v_tagid <> value Then
                v_tagid = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_tagid As Integer

    Public Property transrep_id As Integer
        Get
            Return v_transrep_id
        End Get
        Set(ByVal value As Integer)
            If v_transrep_id <> value Then
                v_transrep_id = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_transrep_id As Integer
#End Region

#Region "Navigation Properties"
    <ForeignKey("tagid")>
    Public Property nv_tag_tt_back As tags_v01
        Get
            Return v_nv_tag_tt_back
        End Get
        Set(ByVal value As tags_v01)
            If v_nv_tag_tt_back IsNot value Then
                v_nv_tag_tt_back = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_nv_tag_tt_back As tags_v01

    <ForeignKey("transrep_id")>
    Public Property nv_trans_transtag_back As transactions_repeat_v01
        Get
            Return v_nv_transrep_transtag_back
        End Get
        Set(ByVal value As transactions_repeat_v01)
            If v_nv_transrep_transtag_back IsNot value Then
                v_nv_transrep_transtag_back = value
                ' The explicit name matches the property name, so listeners get the same
                ' notification CallerMemberName would supply.
                NotifyPropertyChanged("nv_trans_transtag_back")
            End If
        End Set
    End Property
    Private v_nv_transrep_transtag_back As transactions_repeat_v01
#End Region

    ''' <summary>
    ''' Uses the same fallback: the linked tag's name first, and the stored helper value only when
    ''' no tag is loaded.
    ''' </summary>
    <NotMapped()>
    Public Property bezeichnung_help As String
        Get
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

    Private v_helpname As String

End Class
