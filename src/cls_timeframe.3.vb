''' <summary>
''' Class for defining own Timeframe
''' </summary>
Public Class cls_timeframe
    Inherits model_base
    ''' <summary>
    ''' Property: Id holds the Id of IContTimeframe
    ''' </summary>
    Private v_id As Integer
    ''' <summary>
    ''' Every setter here exits early on an unchanged value, so a notification means a real change.
    ''' </summary>
    Public Property Id As Integer
        Set(value As Integer)
            If v_id = value Then Exit Property
            v_id = value
            NotifyPropertyChanged("Id")
        End Set
        Get
            Return v_id
        End Get
    End Property

    ''' <summary>
    ''' Property: bezeichnung holds the bezeichnung of IContTimeframe
    ''' </summary>
    Private v_bezeichnung As String
    Public Property bezeichnung As String
        Set(value As String)
            ' VB string = treats Nothing and "" as equal. Switching between them raises no
            ' notification and keeps the old value.
            If v_bezeichnung = value Then Exit Property
            v_bezeichnung = value
            NotifyPropertyChanged("bezeichnung")
        End Set
        Get
            Return v_bezeichnung
        End Get
    End Property

    ''' <summary>
    ''' Property: scope 
    ''' </summary>
    Private v_scope As String
    Public Property scope As String
        Set(value As String)
            ' The same Nothing and "" rule as for bezeichnung applies.
            If v_scope = value Then Exit Property
            v_scope = value
            NotifyPropertyChanged("scope")
        End Set
        Get
            Return v_scope
        End Get
    End Property

    ''' <summary>
    ''' Property: count holds the count of IContTimeframe
    ''' </summary>
    Private v_count As Integer
    Public Property count As Integer
        Set(value As Integer)
            If v_count = value Then Exit Property
            v_count = value
            NotifyPropertyChanged("count")
        End Set
        Get
            Return v_count
        End Get
    End Property

    ''' <summary>
    ''' Property: indicator if user defined count
    ''' </summary>
    Private v_userdef_count As Boolean = False
    ''' <summary>
    ''' Starts False until set.
    ''' </summary>
    Public Property userdef_count As Boolean
        Set(value As Boolean)
            If v_userdef_count = value Then Exit Property
            v_userdef_count = value
            NotifyPropertyChanged("userdef_count")
        End Set
        Get
            Return v_userdef_count
        End Get
    End Property

End Class
