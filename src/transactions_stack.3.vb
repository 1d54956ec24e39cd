' Wraps a pending transaction together with the amount, category and tag entered alongside it,
' plus an executed flag shown as an image. Validation through ErrorItem requires a non-zero amount
' and a non-zero category. State_Executed also notifies its image property, so a bound image
' updates together with the flag.
Imports System.ComponentModel
Imports System.Data.Entity

Public Class transactions_stack
    Inherits model_base

#Region "define members"

#Region "local members for Properties"
    Private v_cont_category_id As Integer
    Private v_cont_tag_id As Integer

#End Region

#End Region

#Region "define own behavior"
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            Dim result = String.Empty
            Select Case columnName

                Case "cont_amount"
                    ' Nothing for a Decimal is 0D, so an amount of exactly 0 is reported as
                    ' missing; for example, 0 fails while 0.01 and negative values pass.
                    If cont_amount = Nothing Then
                        result = "Betrag muss angegeben werden"
                    End If
                Case "cont_category_id"
                    ' Both tests compare against 0, since Nothing for an Integer is 0, so an item
                    ' that received a category preset of 0 fails here.
                    If cont_category_id = Nothing OrElse cont_category_id = 0 Then
                        result = "Kategorie muss angegeben werden"
                    End If
                Case Else
                    Return result

            End Select
            ' Sets hasErrors for the validated column but raises no hasErrors notification here,
            ' unlike the other model classes.
            If String.IsNullOrEmpty(result) Then
                v_haserrors = False
            Else
                v_haserrors = True
            End If
            Return result
        End Get
    End Property
#End Region

#Region "define properties"
    ''' <summary>
    ''' Property holding container transaction
    ''' </summary>
    Private v_cont_transaction As New transactions_v01
    ''' <summary>
    ''' There is no equality guard, so every assignment notifies. The field starts with a new
    ''' transactions_v01, so the getter returns an object until Nothing is assigned.
    ''' </summary>
    Public Property cont_transaction As transactions_v01
        Set(value As transactions_v01)
            v_cont_transaction = value
            NotifyPropertyChanged("cont_transaction")
        End Set
        Get
            Return v_cont_transaction
        End Get
    End Property


    ''' <summary>
    ''' property holding my amount to foot
    ''' </summary>
    Private v_cont_amount As Decimal = 0D
    Public Property cont_amount As Decimal
        Set(value As Decimal)
            If v_cont_amount = value Then Exit Property
            v_cont_amount = value
            NotifyPropertyChanged("cont_amount")

        End Set
        Get
            Return v_cont_amount
        End Get
    End Property

    ''' <summary>
    ''' Property holding cont_category_id
    ''' </summary>
    Public Property cont_category_id As Integer
        Set(value As Integer)
            If v_cont_category_id = value Then Exit Property
            v_cont_category_id = value
            NotifyPropertyChanged("cont_category_id")

        End Set
        Get
            Return v_cont_category_id
        End Get
    End Property

    ''' <summary>
    ''' Property holding cont_tag_id
    ''' </summary>
    Public Property cont_tag_id As Integer
        Set(value As Integer)
            If v_cont_tag_id = value Then Exit Property
            v_cont_tag_id = value
            NotifyPropertyChanged("cont_tag_id")

        End Set
        Get
            Return v_cont_tag_id
        End Get
    End Property
#End Region

#Region "define expand-properties"
    ''' <summary>
    ''' Property: Indicate if was deleted already
    ''' </summary>
    Private v_state_executed As Boolean = False
    Public Property State_Executed As Boolean
        Set(value As Boolean)
            If v_state_executed = value Then Exit Property
            v_state_executed = value
            NotifyPropertyChanged("State_Executed")
            ' Both notifications are raised together so that a binding on State_Executed_Image
            ' re-reads the image whenever the flag changes.
            NotifyPropertyChanged("State_Executed_Image")

        End Set
        Get
            Return v_state_executed
        End Get
    End Property

    Public ReadOnly Property State_Executed_Image As Byte()
        Get
            ' The image bytes are fetched on every read through the Ok or Cancel resource key and
            ' are not cached.
            If v_state_executed = True Then
                Return mod_help.ResourceDictionaryImagetoByte("Ok")
            Else
                Return mod_help.ResourceDictionaryImagetoByte("Cancel")
            End If
        End Get
    End Property

#End Region


End Class
