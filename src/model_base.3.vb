' Supplies shared plumbing for bindable models: change notification, edit transactions and
' validation hooks. BeginEdit snapshots the public writable properties by reflection, CancelEdit
' writes that snapshot back through the same setters, and EndEdit discards it, with isinEdit
' marking the phase in between. Derived classes override the indexer to report column errors and
' set v_haserrors.
Imports System.ComponentModel
Imports System.Collections.Specialized
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Reflection
Public Class model_base
    Implements INotifyPropertyChanged, IEditableObject, IDisposable, INotifyCollectionChanged, IDataErrorInfo

    Public Event CollectionChanged As NotifyCollectionChangedEventHandler Implements INotifyCollectionChanged.CollectionChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' CallerMemberName fills in the calling property's name, so setters call this without
    ''' arguments and listeners get the correct property.
    ''' </summary>
    Public Sub NotifyPropertyChanged(<System.Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))

    End Sub

    Private v_isinEdit As Boolean = False
    <NotMapped>
    Public Property isinEdit As Boolean
        Get
            Return v_isinEdit
        End Get
        Private Set(value As Boolean)
            If v_isinEdit <> value Then
                v_isinEdit = value
                NotifyPropertyChanged()
            End If

        End Set
    End Property

    ''' <summary>
    ''' Read-only properties and indexers such as ErrorItem have no public setter and are skipped;
    ''' calling BeginEdit again replaces the earlier snapshot.
    ''' </summary>
    Public Sub BeginEdit() Implements IEditableObject.BeginEdit
        Dim properties = Me.GetType().GetProperties(BindingFlags.Instance Or BindingFlags.Public)
        backup_props = New Hashtable(properties.Length - 1)

        For i = 0 To properties.Length - 1
            If Not properties(i).GetSetMethod() Is Nothing Then
                Dim currentValue = properties(i).GetValue(Me)
                backup_props.Add(properties(i).Name, currentValue)
            End If
        Next

        isinEdit = True
    End Sub

    Public Sub EndEdit() Implements IEditableObject.EndEdit
        backup_props = Nothing
        isinEdit = False
    End Sub

    Public Sub CancelEdit() Implements IEditableObject.CancelEdit
        ' Without a prior BeginEdit there is nothing to restore, so the call does nothing.
        If backup_props Is Nothing Then Exit Sub
        Dim properties = Me.GetType().GetProperties(BindingFlags.Instance Or BindingFlags.Public)

        For i = 0 To properties.Length - 1
            If Not properties(i).GetSetMethod() Is Nothing Then
                Dim backValue = backup_props(properties(i).Name)
                ' Restoring through the setters means each property changed during the edit raises
                ' PropertyChanged again.
                properties(i).SetValue(Me, backValue)
            End If
        Next

        backup_props = Nothing
        isinEdit = False
    End Sub


#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        ' No resources are released here; the flag only records that Dispose ran.
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub
#End Region


#Region "IEditableBase"
    Dim backup_props As Hashtable
    Private Sub Collection_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        Debug.Print("model_base collectionchanged")
    End Sub
#End Region

#Region "IDataErrorInfo"

    Default Public Overridable ReadOnly Property ErrorItem(columnName As String) As String Implements IDataErrorInfo.Item
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Starts True, so an object counts as invalid until a derived indexer has validated it.
    ''' </summary>
    Protected v_haserrors As Boolean = True
    Public ReadOnly Property hasErrors As Boolean
        Get
            Return v_haserrors
        End Get
    End Property

    ''' <summary>
    ''' Object-level error text is always Nothing; errors are reported per column only.
    ''' </summary>
    Public ReadOnly Property [Error] As String Implements IDataErrorInfo.Error
        Get
            Return Nothing
        End Get
    End Property

#End Region


End Class
