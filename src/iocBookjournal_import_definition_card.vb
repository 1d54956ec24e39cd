' Defines a CSV import definition and its column-mapping entries as entity classes linked by a
' foreign key. Each entry points back to its definition through Idef_id and
' nv_import_definition_back, and the definition holds its entries in an observable collection.
' Both classes raise change notifications from setters only when a value changes. Each validates
' one required text field through ErrorItem, which also sets the model_base hasErrors state and
' notifies it. The definition carries CSV parsing settings with defaults for the text qualifier,
' thousand separator and comma separator.
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Collections.ObjectModel

Public Class bookjournal_import_definition_entry_v01
    Inherits model_base

    ''' <summary>
    ''' Property holding my tableId
    ''' </summary>
    Private v_id As Integer
    ''' <summary>
    ''' Marks Id as the primary key for Entity Framework mapping.
    ''' </summary>
    <Key>
    Public Property Id As Integer
        Set(value As Integer)
            ' Each setter exits on an unchanged value, so no redundant notification is raised.
            If v_id = value Then Exit Property
            v_id = value
            NotifyPropertyChanged("Id")
        End Set
        Get
            Return v_id
        End Get
    End Property

    ''' <summary>
    ''' Property holding my Idef_id
    ''' </summary>
    Private v_idef_id As Integer
    ''' <summary>
    ''' Holds the key of the owning definition; the ForeignKey attribute on
    ''' nv_import_definition_back names this property and ties the two together.
    ''' </summary>
    Public Property Idef_id As Integer
        Set(value As Integer)
            If v_idef_id = value Then Exit Property
            v_idef_id = value
            NotifyPropertyChanged("Idef_id")
        End Set
        Get
            Return v_idef_id
        End Get
    End Property


    ''' <summary>
    ''' Property holding my csv_name_import
    ''' </summary>
    Private v_name_import As String
    ''' <summary>
    ''' Has to be non-empty to pass validation; name_selected has no such check.
    ''' </summary>
    Public Property name_import As String
        Set(value As String)
            If v_name_import = value Then Exit Property
            v_name_import = value
            NotifyPropertyChanged("name_import")
        End Set
        Get
            Return v_name_import
        End Get
    End Property


    ''' <summary>
    ''' Property holding my csv_name_selected
    ''' </summary>
    Private v_name_selected As String
    Public Property name_selected As String
        Set(value As String)
            If v_name_selected = value Then Exit Property
            v_name_selected = value
            NotifyPropertyChanged("name_selected")
        End Set
        Get
            Return v_name_selected
        End Get
    End Property


    ''' <summary>
    ''' Property holding my Navigation-Backproperty
    ''' </summary>
    Private v_nv_import_definition_back As bookjournal_import_definition_v01
    ''' <summary>
    ''' Links this navigation property to Idef_id explicitly rather than relying on a naming
    ''' convention.
    ''' </summary>
    <ForeignKey("Idef_id")>
    Public Property nv_import_definition_back As bookjournal_import_definition_v01
        Set(value As bookjournal_import_definition_v01)
            ' Compares by reference identity, so assigning another instance with the same data
            ' still stores it and notifies.
            If v_nv_import_definition_back Is value Then Exit Property
            v_nv_import_definition_back = value
            NotifyPropertyChanged("nv_import_definition_back")
        End Set
        Get
            Return v_nv_import_definition_back
        End Get
    End Property


#Region "define own behavior"
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            Dim result = String.Empty
            ' Only name_import is validated; every other column returns an empty message early
            ' without changing hasErrors. Nothing and an empty string both fail.
            Select Case columnName
                Case "name_import"
                    If String.IsNullOrEmpty(name_import) Then
                        result = "Quellspalte darf nicht leer sein"
                    End If

                Case Else
                    Return result
            End Select
            ' hasErrors is overwritten on each validated lookup, so it reflects only the last
            ' check.
            If String.IsNullOrEmpty(result) Then
                v_haserrors = False
            Else
                v_haserrors = True
            End If

            NotifyPropertyChanged("hasErrors")
            Return result
        End Get
    End Property
#End Region


End Class

''' <summary>
''' Class for handling import definitions for csv imports
''' </summary>
Public Class bookjournal_import_definition_v01
    Inherits model_base

    ''' <summary>
    ''' Property holding my tableId
    ''' </summary>
    Private v_id As Integer
    <Key>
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
    ''' Property holding my bezeichnung
    ''' </summary>
    Private v_bezeichnung As String
    Public Property bezeichnung As String
        Set(value As String)
            If v_bezeichnung = value Then Exit Property
            v_bezeichnung = value
            NotifyPropertyChanged("bezeichnung")
        End Set
        Get
            Return v_bezeichnung
        End Get
    End Property


    ''' <summary>
    ''' Property holding my csv_textqualifier
    ''' </summary>
    Private v_csv_textqualifier As String = """"
    ''' <summary>
    ''' Defaults to one double-quote character; the VB literal of four quotes holds a single quote.
    ''' </summary>
    Public Property csv_textqualifier As String
        Set(value As String)
            If v_csv_textqualifier = value Then Exit Property
            v_csv_textqualifier = value
            NotifyPropertyChanged("csv_textqualifier")
        End Set
        Get
            Return v_csv_textqualifier
        End Get
    End Property

    ''' <summary>
    ''' Property holding my csv_thousand_sep
    ''' </summary>
    Private v_csv_thousand_sep As String = "."
    ''' <summary>
    ''' Defaults to a period, while csv_comma_sep defaults to a comma; nothing here prevents both
    ''' from being set to the same character.
    ''' </summary>
    Public Property csv_thousand_sep As String
        Set(value As String)
            If v_csv_thousand_sep = value Then Exit Property
            v_csv_thousand_sep = value
            NotifyPropertyChanged("csv_thousand_sep")
        End Set
        Get
            Return v_csv_thousand_sep
        End Get
    End Property

    ''' <summary>
    ''' Property holding my csv_comma_sep
    ''' </summary>
    Private v_csv_comma_sep As String = ","
    Public Property csv_comma_sep As String
        Set(value As String)
            If v_csv_comma_sep = value Then Exit Property
            v_csv_comma_sep = value
            NotifyPropertyChanged("csv_comma_sep")
        End Set
        Get
            Return v_csv_comma_sep
        End Get
    End Property

    ''' <summary>
    ''' Property holding my ignore_duplicates_possible
    ''' </summary>
    Private v_ignore_duplicates_possible As Boolean = False
    Public Property ignore_duplicates_possible As Boolean
        Set(value As Boolean)
            If v_ignore_duplicates_possible = value Then Exit Property
            v_ignore_duplicates_possible = value
            NotifyPropertyChanged("ignore_duplicates_possible")
        End Set
        Get
            Return v_ignore_duplicates_possible
        End Get
    End Property

    ''' <summary>
    ''' Property holding my Navigation Object
    ''' </summary>
    Overridable Public Property import_definition_entries As New ObservableCollection(Of bookjournal_import_definition_entry_v01)

    ''' <summary>
    ''' The entries collection is created by its property initializer, so a new definition starts
    ''' with an empty, non-null list. That property is Overridable, which lets Entity Framework
    ''' substitute a lazy-loading proxy.
    ''' </summary>
    Public Sub New()

    End Sub

#Region "define own behavior"
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            Dim result = String.Empty
            ' Only bezeichnung is validated. An empty or Nothing value yields the message and sets
            ' hasErrors, while any other column returns empty early.
            Select Case columnName
                Case "bezeichnung"
                    If String.IsNullOrEmpty(bezeichnung) Then
                        result = "Bezeichnung darf nicht leer sein"
                    End If

                Case Else
                    Return result
            End Select
            If String.IsNullOrEmpty(result) Then
                v_haserrors = False
            Else
                v_haserrors = True
            End If

            ' The notification lets bindings on hasErrors refresh after each validated lookup.
            NotifyPropertyChanged("hasErrors")
            Return result
        End Get
    End Property
#End Region


End Class
