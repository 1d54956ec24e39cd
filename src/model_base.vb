' Provides the shared base for entity classes: change notification, reflection-based edit
' snapshots and validation exposed through IDataErrorInfo. BeginEdit copies every public instance
' property that has a public setter into backup_props and sets isinEdit. CancelEdit writes those
' values back through the setters, and EndEdit just drops the snapshot. Each error lookup and
' IsValid call runs Validate again, so results follow the current property values. Derived classes
' override ErrorItem, Validate or IsValid to supply their own rules.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Runtime.CompilerServices

Public Class model_base : Implements INotifyPropertyChanged, IEditableObject, IDisposable, System.Collections.Specialized.INotifyCollectionChanged, IDataErrorInfo

    'Event for Property changed
    Public Event CollectionChanged As System.Collections.Specialized.NotifyCollectionChangedEventHandler Implements System.Collections.Specialized.INotifyCollectionChanged.CollectionChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' CallerMemberName fills propertyName with the calling member's name, so setters can call this
    ''' without arguments. Dependent computed properties must have their names passed explicitly.
    ''' </summary>
    Public Sub NotifyPropertyChanged(<CallerMemberName()> Optional ByVal propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub



    'Default Edit-Interface
    Dim backup_props As Hashtable

    ''' <summary>
    ''' NotMapped keeps this edit-state flag out of the persisted schema.
    ''' </summary>
    <NotMapped()>
    Public Property isinEdit As Boolean
        Get
            Return v_isinEdit
        End Get
        Private Set(value As Boolean)
            ' Raises the notification only when the value really changes.
            If v_isinEdit <> value Then
                v_isinEdit = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
    Private v_isinEdit As Boolean = False

    Public Overridable Sub BeginEdit() Implements IEditableObject.BeginEdit
        Dim props = Me.GetType.GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
        backup_props = New Hashtable(props.Length - 1)
        For i As Integer = 0 To props.Length - 1
            ' GetSetMethod without arguments returns only public setters, so read-only or
            ' private-set properties such as isinEdit and hasErrors are never captured or
            ' restored.
            If props(i).GetSetMethod IsNot Nothing Then
                ' Values are stored as returned. For reference types such as collections, the
                ' snapshot holds the same instance, so CancelEdit restores the reference but not
                ' its earlier contents.
                Dim value = props(i).GetValue(Me, Nothing)
                backup_props.Add(props(i).Name, value)
            End If
        Next
        ' Set only after the snapshot is complete. A second BeginEdit replaces the snapshot with
        ' the values current at that moment.
        isinEdit = True
    End Sub

    ''' <summary>
    ''' Commits by discarding the snapshot; the current values stay as they are.
    ''' </summary>
    Public Overridable Sub EndEdit() Implements IEditableObject.EndEdit
        backup_props = Nothing
        isinEdit = False
    End Sub

    Public Overridable Sub CancelEdit() Implements IEditableObject.CancelEdit
        ' Without a prior BeginEdit there is nothing to restore, so the call does nothing and
        ' isinEdit stays unchanged.
        If backup_props IsNot Nothing Then
            Dim props = Me.GetType.GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
            For i As Integer = 0 To props.Length - 1
                If props(i).GetSetMethod IsNot Nothing Then
                    Dim value = backup_props(props(i).Name)
                    ' Writing through the setters raises PropertyChanged for each property whose
                    ' value differs from the snapshot.
                    props(i).SetValue(Me, value, Nothing)
                End If
            Next
            backup_props = Nothing
            isinEdit = False
        End If
    End Sub


    'IDisposible Implementation
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub
    Private disposedValue As Boolean
    Sub Dispose() Implements IDisposable.Dispose

        Dispose(True)

    End Sub
    'Child collections whose changes the entity follows
    Protected _Collections As System.Collections.Specialized.INotifyCollectionChanged()
    'Collections Changed
    Private Sub Collection_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)

    End Sub
    'checks valid State
    Default Public Overridable ReadOnly Property ErrorItem(columnName As String) As String Implements IDataErrorInfo.Item
        Get
            ' By default no column reports an error; derived classes override this to supply
            ' messages.
            Return String.Empty
        End Get
    End Property
    Public ReadOnly Property [Error] As String Implements IDataErrorInfo.Error
        Get
            ' The object-level error text is always Nothing; only per-column errors are reported.
            Return Nothing
        End Get
    End Property
    Overridable Function Validate() As IEnumerable(Of ComponentModel.DataAnnotations.ValidationResult)
        ' Hands the instance to model_validation built for model_base and returns its list of
        ' failures.
        Return New model_validation(Of model_base)().Validate(Me)
    End Function

    Protected v_haserrors As Boolean = True
    ReadOnly Property hasErrors As Boolean
        Get
            Return v_haserrors
        End Get
    End Property

    ''' <summary>
    ''' Returns the message of the first failure that lists propertyName among its member names, or
    ''' Nothing when none does. For example, an empty bezeichnung yields its Required message for
    ''' "bezeichnung" and Nothing for "color".
    ''' </summary>
    Public Function GetPropertyValidationError(propertyName As String) As String

        '    Initialize.
        Dim ErrorMessage As String = Nothing

        '    Validate the property by name.
        Dim errs = From v In Validate() Where v.MemberNames.Contains(propertyName)
        If errs.Any Then
            ErrorMessage = errs.First.ErrorMessage
        Else
            ErrorMessage = Nothing
        End If

        '    Return error information.
        Return ErrorMessage
    End Function

    ''' <summary>
    ''' An empty failure list means valid; Count enumerates the whole validation result.
    ''' </summary>
    Public Overridable Function IsValid() As Boolean
        '    Return a value indicating whether 
        '    the current object is valid.
        Return Validate.Count = 0
    End Function
    Public ReadOnly Property ValidStatus() As Boolean
        Get
            Return IsValid()
        End Get
    End Property

    ''' <summary>
    ''' Returns True at once when the whole object is valid. Otherwise it runs Validate a second
    ''' time and reports whether no failure names this property.
    ''' </summary>
    Public Function IsValid(ByVal propertyName As String) As Boolean
        '    Refuse Invalid Operations.
        If propertyName Is Nothing Then
            Throw New ArgumentNullException("propertyName")
        End If

        '    If the current object is valid, 
        '    don't validate again.
        If IsValid() Then Return True

        '    Validate the specific property by name.
        Return Not Validate().Any(Function(v) v.MemberNames.Contains(propertyName))
    End Function

End Class
