''' <summary>
''' Stores one planned amount (should_amount) with a date range for a budget_2_cat_v01 and computes
''' the actual amount from that parent's category. is_amount adds up the category's nv_cat_trans2kat
''' amounts whose transaction dates fall within real_from..real_to, and delta_amount subtracts it
''' from the planned amount. Both are recalculated on every read and raise no change notification.
''' ErrorItem rejects a zero planned amount and keeps the inherited v_haserrors flag current.
''' </summary>
Public Class budget2cat_2_value_v01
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

    Private v_bezeichnung As String
    Public Property bezeichnung As String
        Get
            Return v_bezeichnung
        End Get
        Set(value As String)
            If value <> v_bezeichnung Then
                v_bezeichnung = value
                Me.NotifyPropertyChanged("bezeichnung")
            End If
        End Set
    End Property

    Private v_b2c_id As Integer
    Public Property b2c_id As Integer
        Get
            Return v_b2c_id
        End Get
        Set(value As Integer)
            If (v_b2c_id <> value) Then
                v_b2c_id = value
                Me.NotifyPropertyChanged("b2c_id")
            End If
        End Set
    End Property

    Private v_scope_order As Integer = 1
    Public Property scope_order As Integer
        Get
            Return v_scope_order
        End Get
        Set(value As Integer)
            If (v_scope_order <> value) Then
                v_scope_order = value
                Me.NotifyPropertyChanged("scope_order")
            End If
        End Set
    End Property

    Private v_should_amount As Decimal = 0
    Public Property should_amount As Decimal
        Get
            Return v_should_amount
        End Get
        Set(value As Decimal)
            If v_should_amount <> value Then
                v_should_amount = value
                Me.NotifyPropertyChanged("should_amount")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Date.MinValue means the date is unset; is_amount returns 0 while either bound still has it.
    ''' </summary>
    Private v_real_from As Date = Date.MinValue
    Public Property real_from As Date
        Get
            Return Me.v_real_from
        End Get
        Set(value As Date)
            If Me.v_real_from <> value Then
                Me.v_real_from = value
                Me.NotifyPropertyChanged("real_from")
            End If
        End Set
    End Property

    Private v_real_to As Date = Date.MinValue
    Public Property real_to As Date
        Get
            Return Me.v_real_to
        End Get
        Set(value As Date)
            If Me.v_real_to <> value Then
                Me.v_real_to = value
                Me.NotifyPropertyChanged("real_to")
            End If
        End Set
    End Property

    Public ReadOnly Property is_amount As Decimal
        Get
            If Me.real_from = Date.MinValue OrElse Me.real_to = Date.MinValue Then
                Return 0D
            End If

            ' A missing parent or a parent without a loaded category yields 0 instead of running
            ' the query.
            If Me.nv_budget_2_cat_back Is Nothing OrElse Me.nv_budget_2_cat_back.nv_category_2_budcat_back Is Nothing Then Return 0D

            Dim c As category_v01 = Me.nv_budget_2_cat_back.nv_category_2_budcat_back

            ' Both bounds are inclusive. For example, with real_from 1 March and real_to 31 March,
            ' link amounts of 20, -5 and 10 on dates inside the range sum to 25. Sum over no
            ' matching rows gives 0.
            Dim t = (From x In c.nv_cat_trans2kat
                     Where x.nv_trans_t2k_back.datum >= Me.real_from AndAlso
                         x.nv_trans_t2k_back.datum <= Me.real_to
                     Select x.amount).Sum

            Return t

        End Get
    End Property

    ''' <summary>
    ''' Positive when the actual amount stays below plan. For example, should 100 and is 80 give 20.
    ''' If either amount is 0 the result is 0, so should 100 with nothing booked yet also gives 0.
    ''' </summary>
    Public ReadOnly Property delta_amount As Decimal
        Get
            Dim i = Me.is_amount
            If i = 0 Then Return 0
            If Me.should_amount = 0 Then Return 0
            Return Me.should_amount - i
        End Get
    End Property

#End Region

#Region "Parent"

    Private v_nv_budget_2_cat_back As budget_2_cat_v01
    <System.ComponentModel.DataAnnotations.Schema.ForeignKey("b2c_id")>
    Public Property nv_budget_2_cat_back As budget_2_cat_v01
        Get
            Return v_nv_budget_2_cat_back
        End Get
        Set(value As budget_2_cat_v01)
            If v_nv_budget_2_cat_back IsNot value Then
                v_nv_budget_2_cat_back = value
                Me.NotifyPropertyChanged("nv_budget_2_cat_back")
            End If
        End Set
    End Property

#End Region

#Region "ERROR"

    ''' <summary>
    ''' Only should_amount is checked; every other column is accepted.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(ByVal columnName As String) As String
        Get
            Dim m_error As String = String.Empty

            Select Case columnName
                Case "should_amount"

                    If Me.should_amount = 0 Then
                        m_error = "Soll-Betrag darf nicht leer sein"
                    End If

                Case Else

            End Select

            ' The flag follows the column queried last, so asking about any other column after
            ' should_amount sets v_haserrors back to False.
            If String.IsNullOrEmpty(m_error) Then
                Me.v_haserrors = False

            Else
                Me.v_haserrors = True

            End If

            ' Raised on every read, whether or not the flag changed.
            Me.NotifyPropertyChanged("hasErrors")
            Return m_error

        End Get
    End Property

#End Region

End Class
