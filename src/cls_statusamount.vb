' Bindable amount per status: an id, a label, the status amount and an account start value, plus
' their sum SpecAccountAmount. The sum has no field of its own. Instead, the two setters it
' depends on announce it along with themselves, so a view bound to SpecAccountAmount updates
' whenever either input changes. Change notifications come from the MVVM Light ObservableObject
' base.
Imports GalaSoft.MvvmLight

Public Class cls_statusamount
    Inherits ObservableObject

    Private v_status_id As Integer
    Private v_status_bez As String
    Private v_status_value As Decimal = 0
    Private v_accountstartvalue As Decimal = 0
   

#Region "New"
    Public Sub New()

    End Sub
    Public Sub New(ByVal Id As Integer, ByVal Bez As String)
        StatusId = Id
        StatusBez = Bez
    End Sub
    ''' <summary>
    ''' Both amounts start at 0, so passing 0 for either raises no change for it. Passing 150 and
    ''' 1000 raises StatusValue, AccountStartValue and SpecAccountAmount twice.
    ''' </summary>
    Public Sub New(ByVal Id As Integer, ByVal Bez As String, Amount As Decimal, StartValue As Decimal)
        StatusId = Id
        StatusBez = Bez
        StatusValue = Amount
        AccountStartValue = StartValue
    End Sub
#End Region


#Region "StatusId"
    Public Property StatusId As Integer
        Get
            Return v_status_id
        End Get
        Set(value As Integer)
            If v_status_id <> value Then
                v_status_id = value
                RaisePropertyChanged("StatusId")
            End If
        End Set
    End Property
#End Region

#Region "StatusBez"
    Public Property StatusBez As String
        Get
            Return v_status_bez
        End Get
        Set(value As String)
            If v_status_bez <> value Then
                v_status_bez = value
                RaisePropertyChanged("StatusBez")
            End If
        End Set
    End Property
#End Region

#Region "StatusValue"
    Public Property StatusValue As Decimal
        Get
            Return v_status_value
        End Get
        Set(value As Decimal)
            ' Only a real change notifies. Setting StatusValue from 150 to 200 with a start value
            ' of 1000 announces both names, and SpecAccountAmount then reads 1200.
            If v_status_value <> value Then
                v_status_value = value
                RaisePropertyChanged("StatusValue")
                RaisePropertyChanged("SpecAccountAmount")
            End If
        End Set
    End Property
#End Region

#Region "AccountStartValue"
    Public Property AccountStartValue As Decimal
        Get
            Return v_accountstartvalue
        End Get
        Set(value As Decimal)
            If v_accountstartvalue <> value Then
                v_accountstartvalue = value
                RaisePropertyChanged("AccountStartValue")
                RaisePropertyChanged("SpecAccountAmount")
            End If
        End Set
    End Property
#End Region

#Region "SpecAccountAmount"
    Public ReadOnly Property SpecAccountAmount As Decimal
        Get
            ' Either value being 0 yields the other value. For example, 150 and 0
            ' give 150, while 150 and 1000 give 1150.
            Return StatusValue + AccountStartValue
        End Get
    End Property
#End Region

  

   
End Class
