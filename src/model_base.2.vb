' A shared base for the models. It raises PropertyChanged for subclasses, snapshots all public
' settable properties by reflection in BeginEdit and writes them back in CancelEdit. It also gives
' neutral IDataErrorInfo answers for subclasses to override. The protected v_haserrors flag is
' written by subclass validation and read through hasErrors. Edits run as BeginEdit followed by
' EndEdit or CancelEdit, and CancelEdit does nothing when no snapshot exists.
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Reflection
Imports System.Runtime.CompilerServices

Public Class model_base

    Implements INotifyPropertyChanged
    Implements IEditableObject
    Implements IDisposable
    Implements INotifyCollectionChanged
    Implements IDataErrorInfo
#Region "CollectionChanged"

    Public Event CollectionChanged As NotifyCollectionChangedEventHandler Implements INotifyCollectionChanged.CollectionChanged

#End Region
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' CallerMemberName supplies the calling property's name, so setters can call this without
    ''' arguments.
    ''' </summary>
    Public Sub NotifyPropertyChanged(<CallerMemberName> Optional ByVal propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#Region "Backingproperties"
    Private v_isinEdit As Boolean = False
    Private backup_props As Hashtable
    ''' <summary>
    ''' Starts True, so an object counts as erroneous until subclass validation sets it to False.
    ''' </summary>
    Protected v_haserrors As Boolean = True

#End Region

#Region "public property"
    ''' <summary>
    ''' The private setter keeps this flag out of the BeginEdit snapshot, because GetSetMethod
    ''' returns only public setters.
    ''' </summary>
    <NotMapped()>
    Public Property isinEdit As Boolean
        Get
            Return v_isinEdit
        End Get
        Private Set(ByVal value As Boolean)
            If v_isinEdit <> value Then
                v_isinEdit = value
                NotifyPropertyChanged()
            End If
        End Set
    End Property
#End Region

#Region "IEditableObject"

    Public Overridable Sub BeginEdit() Implements IEditableObject.BeginEdit
        ' Stores the value of every public instance property with a public setter, keyed by name;
        ' navigation objects are kept as references, so changes inside them are not undone. A
        ' second BeginEdit replaces the earlier snapshot.
        Dim props() As PropertyInfo = Me.GetType().GetProperties(BindingFlags.Instance Or BindingFlags.Public)
        backup_props = New Hashtable(props.Length - 1)
        For i As Integer = 0 To props.Length - 1
            If props(i).GetSetMethod IsNot Nothing Then
                Dim v = CObj(props(i).GetValue(Me, Nothing))
                backup_props.Add(props(i).Name, v)
            End If
        Next
        isinEdit = True
    End Sub

    Public Overridable Sub EndEdit() Implements IEditableObject.EndEdit
        backup_props = Nothing
        isinEdit = False
    End Sub

    Public Overridable Sub CancelEdit() Implements IEditableObject.CancelEdit
        If backup_props Is Nothing Then
            Return
        End If
        ' Writes each snapshot value back through its setter, so each property that differs from
        ' its snapshot raises PropertyChanged.
        Dim props() As PropertyInfo = Me.GetType().GetProperties(BindingFlags.Instance Or BindingFlags.Public)
        For i As Integer = 0 To props.Length - 1
            If props(i).GetSetMethod IsNot Nothing Then
                Dim v = backup_props(props(i).Name)

                props(i).SetValue(Me, v, Nothing)
            End If
        Next
        backup_props = Nothing
        isinEdit = False
    End Sub
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only records disposal; nothing is released here, and repeated calls just set the flag
        ' again.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub
#End Region

    Private Sub Collection_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        Debug.Print("model_base collectionchanged")
    End Sub

#Region "IDataErrorInfo"


    ''' <summary>
    ''' Returns Nothing, meaning no column has an error until a subclass overrides it.
    ''' </summary>
    Default Public Overridable ReadOnly Property ErrorItem(columnName As String) As String Implements IDataErrorInfo.Item
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Always empty, so no object-level error is reported; column errors come from ErrorItem.
    ''' </summary>
    ReadOnly Property [Error] As String Implements IDataErrorInfo.Error
        Get
            Return ""
        End Get
    End Property

    ReadOnly Property hasErrors As Boolean
        Get
            Return v_haserrors
        End Get
    End Property
#End Region
End Class
