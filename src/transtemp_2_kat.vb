' Links a booking template to one category, together with an amount. It is a bindable entity whose
' setters notify only on real changes. Its foreign keys point to the template and the category,
' and ErrorItem validates each column against its annotations.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Partial Public Class transtemp_2_kat
    Inherits model_base

#Region "Properties"

    <Key>
    Public Property Id As Integer
        Get
            Return v_Id
        End Get
        Set(value As Integer)
            If v_Id = value Then Return
            v_Id = value
            NotifyPropertyChanged("Id")
        End Set
    End Property
    ''' <summary>
    ''' There is no validation attribute, so any amount, including 0 or a negative one, passes.
    ''' </summary>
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
    <Range(0, Integer.MaxValue, ErrorMessage:="Vorlagetransaktion wurde nicht übergeben")>
    Public Property transtemp_id As Integer
        Get
            Return v_transtemp_id
        End Get
        Set(value As Integer)
            If v_transtemp_id = value Then Return
            v_transtemp_id = value
            NotifyPropertyChanged("transtemp_id")
        End Set
    End Property
    ''' <summary>
    ''' The range starts at 1, so the default 0 counts as no category chosen.
    ''' </summary>
    <Required>
    <Range(1, Integer.MaxValue, ErrorMessage:="Kategorie muss angegeben sein")>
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

    <ForeignKey("transtemp_id")>
    Public Property nv_transtemp_2_kat_back As transactions_template_v01
        Get
            Return v_nv_transtemp_2_kat_back
        End Get
        Set(value As transactions_template_v01)
            If v_nv_transtemp_2_kat_back Is value Then Return
            v_nv_transtemp_2_kat_back = value
            NotifyPropertyChanged("nv_transtemp_2_kat_back")
        End Set
    End Property
    <ForeignKey("category_id")>
    Public Property nv_cat_2_transtemp_back As category_v01
        Get
            Return v_nv_cat_2_transtemp_back
        End Get
        Set(value As category_v01)
            If v_nv_cat_2_transtemp_back Is value Then Return
            v_nv_cat_2_transtemp_back = value
            NotifyPropertyChanged("nv_cat_2_transtemp_back")
        End Set
    End Property
    ''' <summary>
    ''' Not persisted. Returns the loaded category's name and falls back to the value last assigned;
    ''' assigning leaves the category link untouched.
    ''' </summary>
    <NotMapped>
    Public Property bezeichnung_help As String
        Get
            If nv_cat_2_transtemp_back Is Nothing Then Return v_helpname
            Return nv_cat_2_transtemp_back.bezeichnung

        End Get
        Set(value As String)
            v_helpname = value
        End Set
    End Property

#End Region

    Public Sub New()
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
