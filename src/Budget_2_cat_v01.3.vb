' Links a budget_v01 to a category_v01 through budget_id and category_id, and owns the
' budget2cat_2_value_v01 rows that hold planned amounts per date range. sum_soll, sum_ist and
' sum_delta roll those rows up into totals. Each total is recomputed on every read, and sum_ist
' runs every child's transaction query again each time.
Imports System.Collections.ObjectModel

Public Class budget_2_cat_v01
    Inherits model_base

#Region "CTOR"
#End Region

#Region "DBDATA"

    Private v_id As Integer
    <System.ComponentModel.DataAnnotations.Key>
    Public Property Id As Integer
        Get
            Return v_id
        End Get
        Set(value As Integer)
            If (v_id <> value) Then
                v_id = value
                Me.NotifyPropertyChanged("Id")
            End If
        End Set
    End Property

    Private v_budget_id As Integer
    Public Property budget_id As Integer
        Get
            Return v_budget_id
        End Get
        Set(value As Integer)
            If (v_budget_id <> value) Then
                v_budget_id = value
                Me.NotifyPropertyChanged("budget_id")
            End If
        End Set
    End Property

    Private v_category_id As Integer
    Public Property category_id As Integer
        Get
            Return v_category_id
        End Get
        Set(value As Integer)
            If (v_category_id <> value) Then
                v_category_id = value
                Me.NotifyPropertyChanged("category_id")
            End If
        End Set
    End Property

    Private v_income As Boolean = False
    Public Property income As Boolean
        Get
            Return v_income
        End Get
        Set(value As Boolean)
            If v_income <> value Then
                v_income = value
                Me.NotifyPropertyChanged("income")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Only stored and notified here; none of the totals below read it.
    ''' </summary>
    Private v_should_amount_internal As Decimal = 0
    Public Property should_amount_internal As Decimal
        Get
            Return v_should_amount_internal
        End Get
        Set(value As Decimal)
            If v_should_amount_internal <> value Then
                v_should_amount_internal = value
                Me.NotifyPropertyChanged("should_amount_internal")
            End If
        End Set
    End Property




#End Region

#Region "Parent"

    Private v_nv_budget_2_budcat_back As budget_v01
    <System.ComponentModel.DataAnnotations.Schema.ForeignKey("budget_id")>
    Public Property nv_budget_2_budcat_back As budget_v01
        Get
            Return v_nv_budget_2_budcat_back
        End Get
        Set(value As budget_v01)
            If v_nv_budget_2_budcat_back IsNot value Then
                v_nv_budget_2_budcat_back = value
                Me.NotifyPropertyChanged("nv_budget_2_budcat_back")
            End If
        End Set
    End Property

    Private v_nv_category_2_budcat_back As category_v01
    <System.ComponentModel.DataAnnotations.Schema.ForeignKey("category_id")>
    Public Property nv_category_2_budcat_back As category_v01
        Get
            Return v_nv_category_2_budcat_back
        End Get
        Set(value As category_v01)
            If v_nv_category_2_budcat_back IsNot value Then
                v_nv_category_2_budcat_back = value
                Me.NotifyPropertyChanged("nv_category_2_budcat_back")
            End If
        End Set
    End Property

#End Region

#Region "CHILD"

    ''' <summary>
    ''' The child rows point back here through their b2c_id foreign key.
    ''' </summary>
    Public Overridable Property nv_budget2cat_2_value As New ObservableCollection(Of budget2cat_2_value_v01)

#End Region


#Region "ERROR"

    ''' <summary>
    ''' Returns an empty string for every column, so this link never reports a validation error.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(ByVal columnName As String) As String
        Get
            Dim m_error As String = String.Empty

            Return m_error

        End Get
    End Property

#End Region
    ''' <summary>
    ''' Sums the planned amount of every child row; with no rows the result is 0.
    ''' </summary>
    Public ReadOnly Property sum_soll As Decimal
        Get
            Return (From x In Me.nv_budget2cat_2_value
                    Select x.should_amount).Sum
        End Get
    End Property

    ''' <summary>
    ''' Reads is_amount on each child, and each of those reads runs its own transaction query.
    ''' </summary>
    Public ReadOnly Property sum_ist As Decimal
        Get
            Return (From x In Me.nv_budget2cat_2_value
                    Select x.is_amount).Sum
        End Get
    End Property

    ''' <summary>
    ''' Computed from the totals, not from each row's delta_amount, so the two can differ. For
    ''' example, a row planned at 100 with nothing booked adds 100 here, while its own delta_amount
    ''' is 0.
    ''' </summary>
    Public ReadOnly Property sum_delta As Decimal
        Get
            Return Me.sum_soll - Me.sum_ist
        End Get
    End Property
End Class
