' Holds the persisted definition of an import format: a head record with a name and a type string,
' and its ordered row records, each naming one column. Rows point back to their head through
' parent_id, which the ForeignKey annotation ties to the nv_import_definition_head navigation,
' while the head keeps its rows in an observable collection. Both classes raise change
' notifications only on real value changes. Neither performs validation, since both ErrorItem
' indexers always return an empty message.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Collections.ObjectModel

Partial Public Class import_definition_head
    Inherits model_base

    Sub New()
        ' New heads start with a semicolon as the CSV delimiter and an empty, non-Nothing row
        ' collection, so rows can be added straight away.
        v_csv_limiter = ";"
        nv_import_definition_rows = New ObservableCollection(Of import_definition_row)

    End Sub

#Region "I-Ident"

    <Key()>
    Public Property Id As Integer
        Get
            Return v_id
        End Get
        Set(value As Integer)
            If Not v_id = value Then
                v_id = value
                NotifyPropertyChanged("Id")
            End If
        End Set
    End Property
#End Region

#Region "Importdefinitions"
    Public Property bezeichnung As String
        Get
            Return v_bezeichnung
        End Get
        Set(value As String)
            If Not v_bezeichnung = value Then
                v_bezeichnung = value
                NotifyPropertyChanged("bezeichnung")
            End If
        End Set
    End Property
    Public Property typ As String
        Get
            Return v_typ
        End Get
        Set(value As String)
            If Not v_typ = value Then
                v_typ = value
                NotifyPropertyChanged("typ")
            End If
        End Set
    End Property
#End Region

#Region "Object References"
    Public Overridable Property nv_import_definition_rows As ObservableCollection(Of import_definition_row)
#End Region

    Public ReadOnly Property symbol_ever As Byte()
        Get

            Dim honk As String

            ' In VB, typ = Nothing is also True for an empty string, so both unset cases become
            ' "CSV".
            If typ = Nothing OrElse typ = String.Empty Then honk = "CSV" Else honk = typ

            ' Under the default binary comparison Select Case is case-sensitive, so the
            ' substituted "CSV" matches no branch and reaches Case Else. "xls" picks the Excel
            ' image, and every other type, including "qif", gets the CSV image.
            Select Case honk


                Case "csv"
                    Return mod_help.ResourceDictionaryImagetoByte("CSV")
                Case "xls"
                    Return mod_help.ResourceDictionaryImagetoByte("EXCEL")
                Case "qif"
                    Return mod_help.ResourceDictionaryImagetoByte("CSV")
                Case Else
                    Return mod_help.ResourceDictionaryImagetoByte("CSV")
            End Select
        End Get
    End Property

#Region "Error handling"
#Disable Warning BC40000 ' "ErrorItem" : Unterkomponente wird ausgeblendet.
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
#Enable Warning BC40000 ' "ErrorItem" : Unterkomponente wird ausgeblendet.
        Get
            ' This always returns an empty string, so binding never shows an error and the
            ' inherited hasErrors flag is left as it is.
            Return String.Empty
        End Get
    End Property
#End Region

End Class
Partial Public Class import_definition_row
    Inherits model_base


    Sub New()
        ' New rows start at sort position 1 rather than the Integer default of 0.
        v_sorter = 1
    End Sub

#Region "I-Ident"

    <Key()>
    Public Property Id As Integer
        Get
            Return v_id
        End Get
        Set(value As Integer)
            If Not v_id = value Then
                v_id = value
                NotifyPropertyChanged("Id")
            End If
        End Set
    End Property
#End Region

#Region "Importdefinitions"
    Public Property parent_id As Integer
        Get
            Return v_parent_id
        End Get
        Set(value As Integer)
            If Not v_parent_id = value Then
                v_parent_id = value
                NotifyPropertyChanged("parent_id")
            End If
        End Set
    End Property
    Public Property sorter As Integer
        Get
            Return v_sorter
        End Get
        Set(value As Integer)
            If Not v_sorter = value Then
                v_sorter = value
                NotifyPropertyChanged("sorter")
            End If
        End Set
    End Property
    Public Property columnname As String
        Get
            Return v_columnname

        End Get
        Set(value As String)
            If Not v_columnname = value Then
                v_columnname = value
                NotifyPropertyChanged("columnname")
            End If
        End Set
    End Property
#End Region

#Region "Object References"
    ''' <summary>
    ''' parent_id holds the Id of the owning head, and the data annotation lets the navigation
    ''' property be resolved from it.
    ''' </summary>
    <ForeignKey("parent_id")>
    Public Property nv_import_definition_head As import_definition_head
        Get
            Return v_nv_import_definition_head
        End Get
        Set(value As import_definition_head)
            If Not v_nv_import_definition_head Is value Then
                v_nv_import_definition_head = value
                NotifyPropertyChanged("nv_import_definition_head")
            End If
        End Set
    End Property
#End Region

#Region "Error handling"
#Disable Warning BC40000 ' "ErrorItem" : Unterkomponente wird ausgeblendet.
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
#Enable Warning BC40000 ' "ErrorItem" : Unterkomponente wird ausgeblendet.
        Get
            ' No column is validated for rows either.
            Return String.Empty
        End Get
    End Property
#End Region
End Class
