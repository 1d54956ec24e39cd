' Models one column mapping of a bookjournal import definition: the imported column name, the
' selected target name and a link back to the owning definition. Each setter stores the value and
' raises a change notification only when it differs. Validation runs through the default ErrorItem
' indexer.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class bookjournal_import_definition_entry_v01
  Inherits model_base

#Region " Properties "
  <Key>
  Public Property Id As Integer
    Get
      Return Me.v_id
    End Get
    Set(value As Integer)
      If Me.v_id <> value Then
        Me.v_id = value
        Me.NotifyPropertyChanged("Id")
      End If
    End Set
  End Property
  Private v_id As Integer

  ''' <summary>
  ''' Holds the owning definition's Id; the ForeignKey attribute on nv_import_definition_back ties
  ''' this key to that navigation property.
  ''' </summary>
  Public Property Idef_id As Integer
    Get
      Return Me.v_idef_id
    End Get
    Set(value As Integer)
      If Me.v_idef_id <> value Then
        Me.v_idef_id = value
        Me.NotifyPropertyChanged("Idef_id")
      End If
    End Set
  End Property
  Private v_idef_id As Integer

  ''' <summary>
  ''' Required with AllowEmptyStrings False rejects Nothing, empty and whitespace-only names,
  ''' reporting the message given here.
  ''' </summary>
  <Required(AllowEmptyStrings:=False, ErrorMessage:="Bezeichnung darf nicht leer sein")>
  Public Property name_import As String
    Get
      Return Me.v_name_import
    End Get
    Set(value As String)
      ' VB string comparison treats Nothing and an empty string as equal, so switching between the
      ' two raises no notification.
      If Me.v_name_import <> value Then
        Me.v_name_import = value
        Me.NotifyPropertyChanged("name_import")
      End If
    End Set
  End Property
  Private v_name_import As String

  Public Property name_selected As String
    Get
      Return Me.v_name_selected
    End Get
    Set(value As String)
      If Me.v_name_selected <> value Then
        Me.v_name_selected = value
        Me.NotifyPropertyChanged("name_selected")
      End If
    End Set
  End Property
  Private v_name_selected As String


  ' One to many relation to main definition 
  <ForeignKey("Idef_id")>
  Public Property nv_import_definition_back As bookjournal_import_definition_v01
    Get
      Return Me.v_nv_import_definition_back
    End Get
    Set(value As bookjournal_import_definition_v01)
      ' Compared by reference, so assigning a different but equal object still notifies.
      If Me.v_nv_import_definition_back IsNot value Then
        Me.v_nv_import_definition_back = value
        Me.NotifyPropertyChanged("nv_import_definition_back")
      End If
    End Set
  End Property
  Private v_nv_import_definition_back As bookjournal_import_definition_v01

#End Region

#Region " Construktor "

  Public Sub New()
    MyBase.New()
  End Sub

#End Region


#Region " Error Propertys "

  Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
    Get
      ' ValidStatus is announced on every column lookup so anything bound to it re-reads after
      ' each check.
      NotifyPropertyChanged("ValidStatus")
      Return GetPropertyValidationError(columnName)
    End Get
  End Property

#End Region


End Class
