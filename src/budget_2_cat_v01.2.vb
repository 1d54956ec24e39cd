' Links one budget to one category as an Entity Framework entity, with its own should amount, an
' income flag and the value rows that carry should and is amounts. The integer columns budget_id
' and category_id back the two navigation properties through their ForeignKey attributes. The
' read-only totals are summed from the value rows on every read and never raise notifications
' themselves, so code that changes those rows must call notify_all to refresh bindings.
Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class budget_2_cat_v01
    Inherits model_base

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
    Private v_id As Integer

    Public Property budget_id As Integer
        Get
            Return v_budget_id
        End Get
        Set(value As Integer)
            If Not v_budget_id = value Then
                v_budget_id = value
                NotifyPropertyChanged("budget_id")
            End If
        End Set
    End Property
    Private v_budget_id As Integer

    Public Property category_id As Integer
        Get
            Return v_category_id
        End Get
        Set(value As Integer)
            If Not v_category_id = value Then
                v_category_id = value
                NotifyPropertyChanged("category_id")
            End If
        End Set
    End Property
    Private v_category_id As Integer

    Public Property income As Boolean
        Get
            Return v_income
        End Get
        Set(value As Boolean)
            If Not v_income = value Then
                v_income = value
                NotifyPropertyChanged("income")
            End If
        End Set
    End Property
    Private v_income As Boolean = False
    ''' <summary>
    ''' Backing field of should_amount_internal, declared apart from its property; both start at
    ''' zero.
    ''' </summary>
    Private v_should_amount_internal As Decimal = 0

    Public Property sumchilds As Boolean
        Get
            Return v_sumchilds
        End Get
        Set(value As Boolean)
            If Not v_sumchilds = value Then
                v_sumchilds = value
                NotifyPropertyChanged("sumchilds")
            End If
        End Set
    End Property
    Private v_sumchilds As Boolean = False

    Public Property should_amount_internal As Decimal
        Get
            Return v_should_amount_internal
        End Get
        Set(value As Decimal)
            If Not v_should_amount_internal = value Then
                v_should_amount_internal = value
                NotifyPropertyChanged("should_amount_internal")
            End If
        End Set
    End Property

    Public Property ShowDetails As Boolean
        Get
            Return v_showdetails
        End Get
        Set(value As Boolean)
            If Not v_showdetails = value Then
                v_showdetails = value
                NotifyPropertyChanged("ShowDetails")
            End If
        End Set
    End Property
    Private v_showdetails As Boolean = False

    ''' <summary>
    ''' ForeignKey("budget_id") tells Entity Framework that budget_id is the column behind this
    ''' navigation, so no separate key column is generated.
    ''' </summary>
    <ForeignKey("budget_id")>
    Public Property nv_budget_2_budcat_back As budget_v01
        Get
            Return v_nv_budget_2_budcat_back
        End Get
        Set(value As budget_v01)
            If Not v_nv_budget_2_budcat_back Is value Then
                v_nv_budget_2_budcat_back = value
                NotifyPropertyChanged("nv_budget_2_budcat_back")
            End If
        End Set
    End Property
    Private v_nv_budget_2_budcat_back As budget_v01

    <ForeignKey("category_id")>
    Public Property nv_category_2_budcat_back As category_v01
        Get
            Return v_nv_category_2_budcat_back
        End Get
        Set(value As category_v01)
            If Not v_nv_category_2_budcat_back Is value Then
                v_nv_category_2_budcat_back = value
                NotifyPropertyChanged("nv_category_2_budcat_back")
            End If
        End Set
    End Property
    Private v_nv_category_2_budcat_back As category_v01

    Public Overridable Property nv_budget2cat_2_value As New ObservableCollection(Of budget2cat_2_value_v01)

    ''' <summary>
    ''' Every column validates without error.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            Return String.Empty
        End Get
    End Property

    Public ReadOnly Property sum_soll As Decimal
        Get
            ' Sums should_amount over all value rows; with no rows the total is 0.
            Return nv_budget2cat_2_value.Sum(Function(x) x.should_amount)
        End Get
    End Property

    Public ReadOnly Property sum_ist As Decimal
        Get
            Return nv_budget2cat_2_value.Sum(Function(x) x.is_amount)
        End Get
    End Property

    Public ReadOnly Property sum_delta As Decimal
        Get
            ' The subtraction order flips for income, so a positive delta means ist below soll for
            ' an expense and ist above soll for an income. With soll 100 and ist 80, an expense
            ' gives 20 and an income gives -20.
            Return If(income, sum_ist - sum_soll, sum_soll - sum_ist)
        End Get
    End Property

    ''' <summary>
    ''' None of the three sums has a setter, so bindings refresh them only when this is called, for
    ''' example after value rows are added, removed or edited. sum_delta also depends on income, and
    ''' setting income does not raise it.
    ''' </summary>
    Public Sub notify_all()
        NotifyPropertyChanged("sum_soll")
        NotifyPropertyChanged("sum_ist")
        NotifyPropertyChanged("sum_delta")
    End Sub

End Class
