' Holds one message (header, text, priority, lifetime, read and error flags) as a bindable model
' built on model_base. Each settable property writes its backing field and calls the inherited
' NotifyPropertyChanged only when the value really changes, so bound views get no redundant
' events. The exclamation string, expiry time and read/unread icon are recomputed on every read
' from those fields. Validation runs through the overridden indexer, which also sets the shared
' v_haserrors flag that model_base exposes as hasErrors.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel
Imports System.Resources
Imports System.Windows
Imports System.Windows.Media.Imaging
Public Class message_v01
    Inherits model_base

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Assigns through the properties rather than the fields, so each argument that differs from
    ''' its field's default raises PropertyChanged; the Boolean flags are widened into Nullable(Of
    ''' Boolean).
    ''' </summary>
    Public Sub New(m_Header As String,
                   m_Message As String,
                   m_StayAlive As Boolean,
                   Optional m_LifeSpan As Integer = 1,
                   Optional m_Priority As Integer = 0,
                   Optional m_isError As Boolean = False)
        MyBase.New()
        header = m_Header
        message = m_Message
        stayalive = m_StayAlive
        lifespan = m_LifeSpan
        priority = m_Priority
        iserrormsg = m_isError
    End Sub

    Private v_Id As Int32
    <Key>
    Public Property Id As Int32
        Get
            Return v_Id
        End Get
        Set(value As Int32)
            If v_Id <> value Then
                v_Id = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private v_header As String
    Public Property header As String
        Get
            Return v_header
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between them raises no notification.
            If v_header <> value Then
                v_header = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_message As String
    Public Property message As String
        Get
            Return v_message
        End Get
        Set(value As String)
            If v_message <> value Then
                v_message = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stamped when the instance is created, so endoflifetime counts from construction unless a
    ''' caller overwrites it.
    ''' </summary>
    Private v_creation_date As DateTime = DateTime.Now
    Public Property creation_date As DateTime
        Get
            Return v_creation_date
        End Get
        Set(value As DateTime)
            If v_creation_date <> value Then
                v_creation_date = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private v_stayalive As System.Nullable(Of Boolean) = New System.Nullable(Of Boolean)(False)
    Public Property stayalive As System.Nullable(Of Boolean)
        Get
            Return v_stayalive
        End Get
        Set(value As System.Nullable(Of Boolean))
            ' Nullable.Equals treats two empty values as equal but an empty value and False as
            ' different, so Nothing to False does notify.
            If v_stayalive.Equals(value) = False Then
                v_stayalive = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_lifespan As Integer = 1
    Public Property lifespan As Integer
        Get
            Return v_lifespan
        End Get
        Set(value As Integer)
            If v_lifespan <> value Then
                v_lifespan = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private v_isread As System.Nullable(Of Boolean) = New System.Nullable(Of Boolean)(False)
    Public Property isread As System.Nullable(Of Boolean)
        Get
            Return v_isread
        End Get
        Set(value As System.Nullable(Of Boolean))
            If v_isread.Equals(value) = False Then
                v_isread = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private v_iserrormsg As System.Nullable(Of Boolean) = New System.Nullable(Of Boolean)(False)
    Public Property iserrormsg As System.Nullable(Of Boolean)
        Get
            Return v_iserrormsg
        End Get
        Set(value As System.Nullable(Of Boolean))
            If v_iserrormsg.Equals(value) = False Then
                v_iserrormsg = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    Private v_priority As Integer = 0
    Public Property priority As Integer
        Get
            Return v_priority
        End Get
        Set(value As Integer)
            If v_priority <> value Then
                v_priority = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The loop runs from 0 to priority inclusive, giving priority + 1 marks: priority 2 yields
    ''' "!!!"; zero returns an empty string, and a negative value skips the loop and also ends with
    ''' an empty string.
    ''' </summary>
    Public ReadOnly Property priority_str As String
        Get
            If priority = 0 Then
                Return ""
            Else
                Dim strvar As String = ""
                For i As Integer = 0 To priority
                    strvar = strvar + "!"
                Next i
                Return strvar
            End If
        End Get
    End Property

    ''' <summary>
    ''' Creation time plus lifespan in days, e.g. created at noon with lifespan 1 gives noon the
    ''' next day.
    ''' </summary>
    Public ReadOnly Property endoflifetime As DateTime
        Get
            Return creation_date.AddDays(lifespan)
        End Get
    End Property

    ''' <summary>
    ''' Resolves the icon on every read by scanning the application's merged dictionaries and taking
    ''' the first whose Source contains "Icons_"; it depends on Application.Current being set.
    ''' </summary>
    Public ReadOnly Property symbol_ever As Object
        Get
            Dim rd_icon As New ResourceDictionary
            For Each ri As ResourceDictionary In Application.Current.Resources.MergedDictionaries
                If ri.Source IsNot Nothing AndAlso ri.Source.ToString.Contains("Icons_") Then
                    rd_icon = ri
                    Exit For
                End If
            Next

            If rd_icon Is Nothing Then
                Return Nothing
            Else
                ' Comparing a Nullable with True yields Nothing when isread has no value, which
                ' the If treats as false, so an unknown state shows the unread icon.
                If isread = True Then
                    Return DirectCast(rd_icon.Item("message_read"), BitmapImage)
                Else
                    Return DirectCast(rd_icon.Item("message_unread"), BitmapImage)
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Only the "header" column is checked; any other name returns an empty string at once and
    ''' leaves v_haserrors untouched, so hasErrors reflects the latest header check.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            Dim result As String = String.Empty
            Select Case columnName
                Case "header"
                    If String.IsNullOrEmpty(header) Then
                        result = "Überschrift darf nicht leer sein"
                    End If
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

End Class
