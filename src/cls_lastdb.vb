' Describes one database entry in a recently used list: its path, name, pinned state, sort
' position and the time it was added. Each setter except pinned's raises PropertyChanged only on a
' real change, and toggling pinned also refreshes the derived pinned_str label. IEditableObject
' support snapshots the writable public properties by reflection in BeginEdit and writes them back
' in CancelEdit, while EndEdit drops the snapshot. jump_path turns the entry into a Windows jump
' list path.
Imports System.Windows.Shell
Imports System.Runtime.CompilerServices
Imports System.ComponentModel
Imports System.Reflection

Public Class cls_lastdb
    Implements IEditableObject
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private Sub NotifyPropertyChanged(<CallerMemberName()> Optional ByVal propertyName As String = Nothing)
        ' Copying the delegate first keeps the null check and the call on the same handler list,
        ' even if a subscriber detaches in between.
        Dim handler As PropertyChangedEventHandler = PropertyChangedEvent
        If handler IsNot Nothing Then
            handler(Me, New PropertyChangedEventArgs(propertyName))
        End If

    End Sub


    Private v_pfad As String
    Private v_dbname As String
    Private v_pinned As Boolean
    Private v_sorter As Integer
    ''' <summary>
    ''' Starts at the creation time, so an entry has a date even when add_date is never set.
    ''' </summary>
    Private v_date As Date = Date.Now

    Public Property pfad As String
        Get
            Return v_pfad
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so assigning ""
            ' while v_pfad is still Nothing neither stores it nor raises an event.
            If v_pfad <> value Then
                v_pfad = value
                NotifyPropertyChanged("pfad")
            End If
        End Set
    End Property
    Public Property dbname As String
        Get
            Return v_dbname
        End Get
        Set(value As String)
            If v_dbname <> value Then
                v_dbname = value
                NotifyPropertyChanged("dbname")
            End If
        End Set
    End Property
    Public Property pinned As Boolean
        Get
            Return v_pinned
        End Get
        Set(value As Boolean)
            If pinned <> value Then
                v_pinned = value
                NotifyPropertyChanged("pinned")
                NotifyPropertyChanged("pinned_str")
            End If
        End Set
    End Property
    ''' <summary>
    ''' This group label follows pinned, which is why the pinned setter raises both names.
    ''' </summary>
    Public ReadOnly Property pinned_str As String
        Get
            If v_pinned Then
                Return "Favoriten"
            Else
                Return "Zuletzt benutzte Datenbanken"
            End If
        End Get
    End Property
    Public Property sorter As Integer
        Get
            Return v_sorter
        End Get
        Set(value As Integer)
            If v_sorter <> value Then
                v_sorter = value
                NotifyPropertyChanged("sorter")
            End If
        End Set
    End Property

    Public Property add_date As Date
        Get
            Return v_date
        End Get
        Set(value As Date)
            If v_date <> value Then
                v_date = value
                NotifyPropertyChanged("add_date")
            End If
        End Set
    End Property
    Public Sub New()

    End Sub
    Public Sub New(ByVal _pfad As String, ByVal _pinned As Boolean, Optional ByVal _sorter As Integer = 0)
        pfad = _pfad
        pinned = _pinned
        sorter = _sorter
    End Sub

    Public Sub BeginEdit() Implements IEditableObject.BeginEdit
        Dim pil = Me.GetType().GetProperties(BindingFlags.Instance Or BindingFlags.Public)
        ' A second BeginEdit without EndEdit or CancelEdit replaces the earlier snapshot, so only
        ' the latest state can be restored.
        backup_props = New Hashtable(pil.Length - 1)
        For i As Integer = 0 To pil.Length - 1
            ' Read-only properties such as pinned_str and jump_path are skipped because they
            ' cannot be written back.
            If pil(i).GetSetMethod() IsNot Nothing Then
                Dim o As Object = pil(i).GetValue(Me, Nothing)
                backup_props.Add(pil(i).Name, o)
            End If
        Next

    End Sub

    Public Sub EndEdit() Implements IEditableObject.EndEdit
        backup_props = Nothing
    End Sub

    Public Sub CancelEdit() Implements IEditableObject.CancelEdit
        ' Without a prior BeginEdit there is no snapshot, and cancelling does nothing.
        If backup_props Is Nothing = False Then
            Dim pil = Me.GetType().GetProperties(BindingFlags.Instance Or BindingFlags.Public)
            For i As Integer = 0 To pil.Length - 1
                If pil(i).GetSetMethod() IsNot Nothing Then
                    Dim o As Object = backup_props(pil(i).Name)
                    ' Restoring through the setters raises PropertyChanged for each value that
                    ' differs from the current one.
                    pil(i).SetValue(Me, o, Nothing)
                End If
            Next

            backup_props = Nothing
        End If

    End Sub

    Private backup_props As Hashtable

    Public ReadOnly Property jump_path As JumpPath
        Get
            Dim neuer_jump_path As New JumpPath
            With neuer_jump_path
                .Path = Me.pfad
                If Me.pinned Then
                    .CustomCategory = "Angeheftet"
                Else
                    .CustomCategory = "Zuletzt benutzt"
                End If

            End With
            Return neuer_jump_path
        End Get
    End Property


End Class
