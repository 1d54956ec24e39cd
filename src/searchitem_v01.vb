Imports System.ComponentModel.DataAnnotations

''' <summary>
''' One condition of a stored search (searchdefinition_v01.nv_search_2_searchitem), read as
''' "( entity comparer value ) link": e.g. "( value &gt;= 100 ) AND". entity_str names the booking
''' field ("date", "value", ...); the view picks its editor from it.
''' </summary>
Public Class searchitem_v01
    Inherits model_base

    <Key()>
    Public Property si_id As Integer
    ''' <summary>Key of the search (searchdefinition_v01.search_id) the condition belongs to.</summary>
    Public Property search_id As Integer
    Public Overridable Property nv_searchitem_back As searchdefinition_v01

    Public Property sortorder As Integer
    Public Property left_parenthesis As String = ""
    Public Property entity_str As String
        Get
            Return v_entity_str
        End Get
        Set(value As String)
            v_entity_str = value
            ' The view picks the comparers offered from the field (search_templateselector_comparer).
            NotifyPropertyChanged("entity_str")
        End Set
    End Property
    Private v_entity_str As String = "date"
    Public Property comparer As String = "="
    Public Property search_value As String
    Public Property right_parenthesis As String = ""
    ''' <summary>"AND" or "OR" to the next condition; empty on the last one.</summary>
    Public Property link As String = ""

    ''' <summary>The value as printed: a date as short date, an amount with two decimals.</summary>
    Public ReadOnly Property search_value_display As String
        Get
            Dim v_date As Date
            Dim v_value As Decimal
            Select Case entity_str
                Case "date"
                    If Date.TryParse(search_value, v_date) Then Return v_date.ToShortDateString
                Case "value"
                    If Decimal.TryParse(search_value, v_value) Then Return v_value.ToString("N2")
            End Select
            Return search_value
        End Get
    End Property

End Class
