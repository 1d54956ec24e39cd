' Describes how a bookjournal CSV import is read: a name, the text qualifier, the csv_thousand_sep
' and csv_comma_sep separators, a duplicates flag, and the list of per-column mapping entries.
' Setters notify only on a real change. The name is checked through attribute-based validation
' reached by the ErrorItem indexer.
Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class bookjournal_import_definition_v01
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
  ''' A missing, empty or whitespace-only name fails validation, so a definition cannot be saved
  ''' without a name.
  ''' </summary>
  <Required(AllowEmptyStrings:=False, ErrorMessage:="Bezeichnung darf nicht leer sein")>
  Public Property bezeichnung As String
    Get
      Return Me.v_bezeichnung
    End Get
    Set(value As String)
      If Me.v_bezeichnung <> value Then
        Me.v_bezeichnung = value
        Me.NotifyPropertyChanged("bezeichnung")
      End If
    End Set
  End Property
  Private v_bezeichnung As String

  Public Property csv_textqualifier As String
    Get
      Return Me.v_csv_textqualifier
    End Get
    Set(value As String)
      If Me.v_csv_textqualifier <> value Then
        Me.v_csv_textqualifier = value
        Me.NotifyPropertyChanged("csv_textqualifier")
      End If
    End Set
  End Property
  ''' <summary>
  ''' Defaults to a single double-quote character, the usual CSV text qualifier.
  ''' </summary>
  Private v_csv_textqualifier As String = """"

  Public Property csv_thousand_sep As String
    Get
      Return Me.v_csv_thousand_sep
    End Get
    Set(value As String)
      If Me.v_csv_thousand_sep <> value Then
        Me.v_csv_thousand_sep = value
        Me.NotifyPropertyChanged("csv_thousand_sep")
      End If
    End Set
  End Property
  Private v_csv_thousand_sep As String = "."

  Public Property csv_comma_sep As String
    Get
      Return Me.v_csv_comma_sep
    End Get
    Set(value As String)
      If Me.v_csv_comma_sep <> value Then
        Me.v_csv_comma_sep = value
        Me.NotifyPropertyChanged("csv_comma_sep")
      End If
    End Set
  End Property
  ''' <summary>
  ''' With this default and the thousands default above, a number is written like 1.234,56: dots
  ''' group thousands and the comma separates the fraction.
  ''' </summary>
  Private v_csv_comma_sep As String = ","

  Public Property ignore_duplicates_possible As Boolean
    Get
      Return Me.v_ignore_duplicates_possible
    End Get
    Set(value As Boolean)
      If Me.v_ignore_duplicates_possible <> value Then
        Me.v_ignore_duplicates_possible = value
        Me.NotifyPropertyChanged("ignore_duplicates_possible")
      End If
    End Set
  End Property
  Private v_ignore_duplicates_possible As Boolean = False


  ''' <summary>
  ''' Created with the object so callers can add entries without a null check. Each entry points
  ''' back here through its Idef_id.
  ''' </summary>
  Public Overridable Property import_definition_entries As ObservableCollection(Of bookjournal_import_definition_entry_v01) = New ObservableCollection(Of bookjournal_import_definition_entry_v01)

#End Region

#Region " Construktor "

  Public Sub New()
    MyBase.New()
  End Sub

#End Region


#Region " Error Propertys "

  ''' <summary>
  ''' Raises a ValidStatus notification, then returns the attribute-based error text for the
  ''' requested column.
  ''' </summary>
  Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
    Get
      NotifyPropertyChanged("ValidStatus")
      Return GetPropertyValidationError(columnName)
    End Get
  End Property

#End Region


End Class
