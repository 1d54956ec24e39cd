' Models the head of an import definition: a name, a file type string and the collection of rows
' belonging to it. The row objects point back to it through parent_id. The type string decides
' which icon symbol_ever returns. Per-column error lookup always reports no error.
Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class import_definition_head
    Inherits model_base
    ''' <summary>
    ''' Wird nicht verwendet, da Validierung über xaml-Datei
    ''' Somit leer, dass vom Interface nichts mehr verwendet wird
    ''' </summary>
    Public Overrides Default ReadOnly Property ErrorItem(ByVal columnName As String) As String
        Get
            ' Every column reports an empty error string, so no field of a head is ever flagged as
            ' invalid through this indexer.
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
            ' Notification fires only on a real change, so assigning the same id twice raises one
            ' event at most.
            If v_id <> value Then
                v_id = value
                NotifyPropertyChanged("Id")
            End If
        End Set
    End Property
    Private v_id As Integer
    Public Property bezeichnung() As String
        Get
            Return v_bezeichnung
        End Get
        Set(ByVal value As String)
            ' VB's string <> treats Nothing and "" as equal, so clearing between them does not
            ' notify.
            If v_bezeichnung <> value Then
                v_bezeichnung = value
                NotifyPropertyChanged("bezeichnung")
            End If
        End Set
    End Property
    Private v_bezeichnung As String

    ''' <summary>
    ''' csv, xls, qif
    ''' </summary>
    Public Property typ() As String
        Get
            Return v_typ
        End Get
        Set(ByVal value As String)
            If v_typ <> value Then
                v_typ = value
                NotifyPropertyChanged("typ")
            End If
        End Set
    End Property
    Private v_typ As String
    Private v_csv_limiter As String = ";"

    ''' <summary>
    ''' Initialised inline, so a freshly created head always has an empty, non-Nothing row
    ''' collection.
    ''' </summary>
    Public Overridable Property nv_import_definition_rows As ObservableCollection(Of import_definition_row) = New ObservableCollection(Of import_definition_row)

#End Region

#Region "readonly-Eigenschaften"
    ''' <summary>
    ''' Only "xls" selects the EXCEL image. Nothing, "", "csv", "qif" and any other value all fall
    ''' through to the CSV image, e.g. typ = "txt" returns CSV.
    ''' </summary>
    Public ReadOnly Property symbol_ever As Byte()
        Get
            If typ = Nothing OrElse typ = String.Empty Then
                Return ResourceDictionaryImagetoByte("CSV")
            Else
                Select Case typ
                    Case "csv"
                        Return ResourceDictionaryImagetoByte("CSV")
                    Case "xls"
                        Return ResourceDictionaryImagetoByte("EXCEL")
                    Case "qif"
                        Return ResourceDictionaryImagetoByte("CSV")
                    Case Else
                        Return ResourceDictionaryImagetoByte("CSV")
                End Select
            End If

        End Get
    End Property
#End Region

End Class
