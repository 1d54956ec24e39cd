''' <summary>
''' Plain change-notifying record of Id, bezeichnung, scope, count and the userdef_count flag, with
''' no validation of its own. Each setter compares with the stored value and raises PropertyChanged
''' with its name as a string literal, so renaming a property means updating that literal too.
''' </summary>
Public Class cls_timeframe : Inherits model_base

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Id carries no Key attribute, unlike the import definition classes.
    ''' </summary>
    Private v_id As Integer
    Public Property Id() As Integer
        Get
            Return v_id
        End Get
        Set(ByVal value As Integer)
            If v_id <> value Then
                v_id = value
                NotifyPropertyChanged("Id")
            End If
        End Set
    End Property

    Private v_bezeichnung As String
    Public Property bezeichnung() As String
        Get
            Return v_bezeichnung
        End Get
        Set(ByVal value As String)
            ' Nothing and an empty string compare equal in VB, so switching between them is
            ' ignored.
            If v_bezeichnung <> value Then
                v_bezeichnung = value
                NotifyPropertyChanged("bezeichnung")
            End If
        End Set
    End Property

    Private v_scope As String
    Public Property scope() As String
        Get
            Return v_scope
        End Get
        Set(ByVal value As String)
            If v_scope <> value Then
                v_scope = value
                NotifyPropertyChanged("scope")
            End If
        End Set
    End Property

    Private v_count As Integer
    Public Property count() As Integer
        Get
            Return v_count
        End Get
        Set(ByVal value As Integer)
            If v_count <> value Then
                v_count = value
                NotifyPropertyChanged("count")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts False; count starts at 0 and the strings at Nothing.
    ''' </summary>
    Private v_userdef_count As Boolean = False
    Public Property userdef_count() As Boolean
        Get
            Return v_userdef_count
        End Get
        Set(ByVal value As Boolean)
            If v_userdef_count <> value Then
                v_userdef_count = value
                NotifyPropertyChanged("userdef_count")
            End If
        End Set
    End Property

End Class
