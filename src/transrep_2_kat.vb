' Links a repeating booking to one category, together with the amount booked there. It is a
' bindable entity whose setters notify only on real changes. Its foreign keys point to the
' repeating booking and the category, and ErrorItem checks the data-annotation rules per column.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Partial Public Class transrep_2_kat
    Inherits model_base

#Region "Properties"

    <Key>
    Public Property Id As Integer
        Get
            Return v_id
        End Get
        Set(value As Integer)
            If v_id = value Then Return
            v_id = value
            NotifyPropertyChanged("Id")
        End Set
    End Property
    ''' <summary>
    ''' The range starts at 0, so negative amounts are rejected and 0 passes.
    ''' </summary>
    <Required>
    <Range(0, Decimal.MaxValue, ErrorMessage:="Betrag muss angegeben sein")>
    Public Property amount As Decimal
        Get
            Return v_amount
        End Get
        Set(value As Decimal)
            If v_amount = value Then Return
            v_amount = value
            NotifyPropertyChanged("amount")
        End Set
    End Property

    ''' <summary>
    ''' The range starts at 0, so an id of 0 passes validation.
    ''' </summary>
    <Required>
    <Range(0, Integer.MaxValue, ErrorMessage:="Wiederholungsbuchung muss angegeben sein")>
    Public Property trans_rep_id As Integer
        Get
            Return v_trans_rep_id
        End Get
        Set(value As Integer)
            If v_trans_rep_id = value Then Return
            v_trans_rep_id = value
            NotifyPropertyChanged("trans_rep_id")
        End Set
    End Property
    ''' <summary>
    ''' As with trans_rep_id, 0 is accepted here.
    ''' </summary>
    <Required>
    <Range(0, Integer.MaxValue, ErrorMessage:="Kategorie muss angegeben sein")>
    Public Property category_id As Integer
        Get
            Return v_category_id
        End Get
        Set(value As Integer)
            If v_category_id = value Then Return
            v_category_id = value
            NotifyPropertyChanged("category_id")
        End Set
    End Property

    <ForeignKey("trans_rep_id")>
    Public Property transrep As transactions_repeat_v01
        Get
            Return v_transrep
        End Get
        Set(value As transactions_repeat_v01)
            If v_transrep Is value Then Return
            v_transrep = value
            NotifyPropertyChanged("transrep")
        End Set
    End Property
    <ForeignKey("category_id")>
    Public Property category As category_v01
        Get
            Return v_category
        End Get
        Set(value As category_v01)
            If v_category Is value Then Return
            v_category = value
            NotifyPropertyChanged("category")
        End Set
    End Property
    ''' <summary>
    ''' Not persisted. Returns the loaded category's name and falls back to the value last assigned;
    ''' assigning does not change the category.
    ''' </summary>
    <NotMapped>
    Public Property bezeichnung_help As String
        Get
            If category Is Nothing Then Return v_helpname
            Return category.bezeichnung

        End Get
        Set(value As String)
            v_helpname = value
        End Set
    End Property
#End Region

    Sub New()
    End Sub

#Region "Methods and Functions"
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            ' ValidStatus is re-announced on every lookup before the column's annotation rules are
            ' checked.
            NotifyPropertyChanged("ValidStatus")
            Return GetPropertyValidationError(columnName)
        End Get
    End Property


#End Region


End Class
