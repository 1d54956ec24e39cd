' Models one column mapping within an import definition. sorter gives the column's position,
' columnname names the internal account column it feeds, and parent_id links the row to its
' import_definition_head. The ForeignKey attribute on the navigation property ties that property
' to parent_id. As in the head, error lookup always returns an empty string.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class import_definition_row
    Inherits model_base
    ''' <summary>
    ''' Wird nicht verwendet, da Validierung über xaml-Datei
    ''' Somit leer, dass vom Interface nichts mehr verwendet wird
    ''' </summary>
    Public Overrides Default ReadOnly Property ErrorItem(ByVal columnName As String) As String
        Get
            ' Always empty, so no property of a row is ever reported as invalid here.
            Return String.Empty
        End Get
    End Property

#Region "Eigenschaften"

    <Key()>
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
    Private v_id As Integer
    ''' <summary>
    ''' Scalar key of the owning head; the ForeignKey attribute on nv_import_definition_head names
    ''' this property.
    ''' </summary>
    Public Property parent_id() As Integer
        Get
            Return v_parent_id
        End Get
        Set(ByVal value As Integer)
            If v_parent_id <> value Then
                v_parent_id = value
                NotifyPropertyChanged("parent_id")
            End If
        End Set
    End Property
    Private v_parent_id As Integer

    ''' <summary>
    ''' Reihenfolge der Spalten bestimmen
    ''' </summary>
    Public Property sorter() As Integer
        Get
            Return v_sorter
        End Get
        Set(ByVal value As Integer)
            If v_sorter <> value Then
                v_sorter = value
                NotifyPropertyChanged("sorter")
            End If
        End Set
    End Property
    ''' <summary>
    ''' New rows start at position 1, so several unsorted rows share the same value until each is
    ''' assigned its own.
    ''' </summary>
    Private v_sorter As Integer = 1

    ''' <summary>
    ''' Interne Spalte aus Konto-Tabelle
    ''' </summary>
    Public Property columnname() As String
        Get
            Return v_columnname
        End Get
        Set(ByVal value As String)
            If v_columnname <> value Then
                v_columnname = value
                NotifyPropertyChanged("columnname")
            End If
        End Set
    End Property
    Private v_columnname As String
    ''' <summary>
    ''' The setter compares by reference with Is, so assigning a different but equal instance still
    ''' notifies. Assigning a head here does not change parent_id in this class.
    ''' </summary>
    <ForeignKey("parent_id")>
    Public Property nv_import_definition_head As import_definition_head
        Get
            Return v_nv_import_definition_head
        End Get
        Set(ByVal value As import_definition_head)
            If Not v_nv_import_definition_head Is value Then
                v_nv_import_definition_head = value
                NotifyPropertyChanged("nv_import_definition_head")
            End If
        End Set
    End Property
    Private v_nv_import_definition_head As import_definition_head

#End Region

#Region "readonly-Eigenschaften"

#End Region

End Class
