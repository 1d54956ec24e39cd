''' <summary>
''' Menu item for an account printout. Both constructors run the base constructor, and the second
''' one stores the given account name directly without raising notifications. The caption is built
''' from that name plus " - Ausdruck", so a changed PublicName raises notifications for both
''' PublicName and bezeichnung. ReportDocument starts as an empty FlowDocument and notifies only
''' when a different instance is assigned.
''' </summary>
Public Class cls_menuitem_kontoreport
    Inherits avalon_menuitem_base

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal v_ktoname As String)
        MyBase.New()
        v_public_name = v_ktoname
    End Sub

    Public Overrides ReadOnly Property bezeichnung As String
        Get
            Return $"{v_public_name} - Ausdruck"
        End Get

    End Property

    Private v_public_name As String = ""
    Public Property PublicName As String
        Get
            Return v_public_name
        End Get
        Set(value As String)
            If v_public_name <> value Then
                v_public_name = value
                NotifyPropertyChanged("PublicName")
                NotifyPropertyChanged("bezeichnung")
            End If
        End Set
    End Property

    Private v_report As New System.Windows.Documents.FlowDocument()
    Public Property ReportDocument As System.Windows.Documents.FlowDocument
        Get
            Return v_report
        End Get
        Set(value As System.Windows.Documents.FlowDocument)
            If Not (v_report Is value) Then
                v_report = value
                NotifyPropertyChanged("ReportDocument")
            End If
        End Set
    End Property
End Class
