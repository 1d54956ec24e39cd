' Represents one column mapping of an import definition, pairing name_import with name_selected.
' Id is the key, and Idef_id is the foreign key that the ForeignKey attribute binds to
' nv_import_definition_back, the owning bookjournal_import_definition_v01. Setters raise
' PropertyChanged only on a real change, and ErrorItem checks name_import alone.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class bookjournal_import_definition_entry_v01 : Inherits model_base

    Public Sub New()

    End Sub

    Private v_id As Integer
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

    Private v_idef_id As Integer
    Public Property Idef_id() As Integer
        Get
            Return v_idef_id
        End Get
        Set(ByVal value As Integer)
            If v_idef_id <> value Then
                v_idef_id = value
                NotifyPropertyChanged("Idef_id")
            End If
        End Set
    End Property

    Private v_name_import As String
    Public Property name_import() As String 'name import file what will be mapped to schema field
        Get
            Return v_name_import
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between them neither stores nor notifies.
            If v_name_import <> value Then
                v_name_import = value
                NotifyPropertyChanged("name_import")
            End If
        End Set
    End Property

    Private v_name_selected As String
    Public Property name_selected() As String 'name of schema field what will be mapped to the import file
        Get
            Return v_name_selected
        End Get
        Set(ByVal value As String)
            If v_name_selected <> value Then
                v_name_selected = value
                NotifyPropertyChanged("name_selected")
            End If
        End Set
    End Property


    Private v_nv_import_definition_back As bookjournal_import_definition_v01

    <ForeignKey("Idef_id")> Public Property nv_import_definition_back As bookjournal_import_definition_v01
        Get
            Return v_nv_import_definition_back
        End Get
        Set(value As bookjournal_import_definition_v01)
            ' Compared by reference with Is, so assigning an equal but different instance still
            ' replaces the parent and notifies.
            If Not v_nv_import_definition_back Is value Then
                v_nv_import_definition_back = value
                NotifyPropertyChanged("nv_import_definition_back")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Per-column validation: for name_import, a null or empty value yields the message, sets
    ''' v_haserrors True and raises hasErrors; a filled value clears v_haserrors and also notifies.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get

            Dim strError As String = String.Empty

            Select Case columnName

                Case "name_import"

                    If String.IsNullOrEmpty(name_import) Then
                        strError = "Quellspalte darf nicht leer sein"
                    End If

                ' Other columns return an empty message at once and leave v_haserrors untouched,
                ' so checking them cannot clear an error found on name_import.
                Case Else
                    Return strError
            End Select

            If String.IsNullOrEmpty(strError) Then
                v_haserrors = False
            Else
                v_haserrors = True
            End If

            NotifyPropertyChanged("hasErrors")
            Return strError
        End Get
    End Property

End Class
