' Describes a named import definition: bezeichnung, CSV reading options with preset defaults, a
' duplicates flag, and the collection of bookjournal_import_definition_entry_v01 rows that point
' back to it through Idef_id. The constructor creates that collection empty, so rows can be added
' at once. Scalar setters raise PropertyChanged only on a real change. ErrorItem validates
' bezeichnung alone, following the same pattern as the entry class.
Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class bookjournal_import_definition_v01 : Inherits model_base

    Public Sub New()
        Me.import_definition_entries = New ObservableCollection(Of bookjournal_import_definition_entry_v01)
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

    Private v_bezeichnung As String
    Public Property bezeichnung() As String
        Get
            Return v_bezeichnung
        End Get
        Set(ByVal value As String)
            ' Nothing and an empty string compare equal here, so replacing one with the other
            ' raises no notification.
            If v_bezeichnung <> value Then
                v_bezeichnung = value
                NotifyPropertyChanged("bezeichnung")
            End If
        End Set
    End Property

    ''' <summary>
    ''' A doubled quote inside a VB literal is one character, so the default text qualifier is a
    ''' single double-quote character.
    ''' </summary>
    Private v_csv_textqualifier As String = """"
    Public Property csv_textqualifier() As String
        Get
            Return v_csv_textqualifier
        End Get
        Set(ByVal value As String)
            If v_csv_textqualifier <> value Then
                v_csv_textqualifier = value
                NotifyPropertyChanged("csv_textqualifier")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Defaults are a period for csv_thousand_sep and a comma for csv_comma_sep.
    ''' </summary>
    Private v_csv_thousand_sep As String = "."
    Public Property csv_thousand_sep() As String
        Get
            Return v_csv_thousand_sep
        End Get
        Set(ByVal value As String)
            If v_csv_thousand_sep <> value Then
                v_csv_thousand_sep = value
                NotifyPropertyChanged("csv_thousand_sep")
            End If
        End Set
    End Property

    Private v_csv_comma_sep As String = ","
    Public Property csv_comma_sep() As String
        Get
            Return v_csv_comma_sep
        End Get
        Set(ByVal value As String)
            If v_csv_comma_sep <> value Then
                v_csv_comma_sep = value
                NotifyPropertyChanged("csv_comma_sep")
            End If
        End Set
    End Property

    Private v_ignore_duplicates_possible As Boolean = False
    Public Property ignore_duplicates_possible() As Boolean
        Get
            Return v_ignore_duplicates_possible
        End Get
        Set(ByVal value As Boolean)
            If v_ignore_duplicates_possible <> value Then
                v_ignore_duplicates_possible = value
                NotifyPropertyChanged("ignore_duplicates_possible")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The public field and the property expose the same collection. The setter raises no
    ''' PropertyChanged, so a binding keeps the old instance after a replacement, and the new
    ''' instance may be Nothing. Item additions and removals are reported by ObservableCollection
    ''' itself.
    ''' </summary>
    Public _import_definition_entries As ObservableCollection(Of bookjournal_import_definition_entry_v01)
    Public Overridable Property import_definition_entries As ObservableCollection(Of bookjournal_import_definition_entry_v01)
        Get
            Return _import_definition_entries
        End Get
        Set(value As ObservableCollection(Of bookjournal_import_definition_entry_v01))
            _import_definition_entries = value
        End Set
    End Property

    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get

            Dim strError As String = String.Empty

            Select Case columnName

                Case "bezeichnung"

                    If String.IsNullOrEmpty(bezeichnung) Then
                        strError = "Bezeichnung darf nicht leer sein"
                    End If

                ' Other columns return at once without touching v_haserrors or raising hasErrors.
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
