' Represents one entry on a transaction stack: a wrapped transactions_v01 plus an amount,
' category, tag and executed flag. The amount and category are checked through data-annotation
' attributes reached by the ErrorItem indexer. The executed flag drives an image, Ok or Cancel.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

Public Class transactions_stack
  Inherits model_base

#Region " Error Propertys "

  Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
    Get
      NotifyPropertyChanged("ValidStatus")
      Return GetPropertyValidationError(columnName)
    End Get
  End Property


#End Region


#Region " Properties "

  Public Property cont_transaction As transactions_v01
    Get
      Return Me.v_cont_transaction
    End Get
    Set(value As transactions_v01)
      ' Unlike the other setters, this one notifies even when the same object is assigned again.
      Me.v_cont_transaction = value
      Me.NotifyPropertyChanged("cont_transaction")
    End Set
  End Property
  ''' <summary>
  ''' Created along with the item so its fields can be filled at once, as the stack definition's add
  ''' handler does.
  ''' </summary>
  Private v_cont_transaction As New transactions_v01

  <Required>
  <Range(0.0, 79228162514264337593543950335.0, ErrorMessage:="Betrag muss angegeben sein")>
  Public Property cont_amount As Decimal
    Get
      Return Me.v_cont_amount
    End Get
    Set(value As Decimal)
      If Me.v_cont_amount <> value Then
        Me.v_cont_amount = value
        Me.NotifyPropertyChanged("cont_amount")
      End If
    End Set
  End Property
  Private v_cont_amount As Decimal = 0

  <Required>
  <Range(1, Integer.MaxValue, ErrorMessage:="Kategorie muss angegeben sein")>
  Public Property cont_category_id As Integer
    Get
      Return Me.v_cont_category_id
    End Get
    Set(value As Integer)
      If Me.v_cont_category_id <> value Then
        Me.v_cont_category_id = value
        Me.NotifyPropertyChanged("cont_category_id")
      End If
    End Set
  End Property
  Private v_cont_category_id As Integer

  Public Property cont_tag_id As Integer
    Get
      Return Me.v_cont_tag_id
    End Get
    Set(value As Integer)
      If Me.v_cont_tag_id <> value Then
        Me.v_cont_tag_id = value
        Me.NotifyPropertyChanged("cont_tag_id")
      End If
    End Set
  End Property
  Private v_cont_tag_id As Integer

  Public Property State_Executed() As Boolean
    Get
      Return Me.v_state_executed
    End Get
    Set(ByVal value As Boolean)
      If Me.v_state_executed <> value Then
        Me.v_state_executed = value
        Me.NotifyPropertyChanged("State_Executed")
        ' State_Executed_Image is derived from this flag, so its bindings must be told to re-read
        ' as well.
        Me.NotifyPropertyChanged("State_Executed_Image")
      End If
    End Set
  End Property

  Public ReadOnly Property State_Executed_Image() As Byte()
    Get
      If Me.v_state_executed Then
        ' The image is fetched by resource key on every read; nothing is cached here.
        Return mod_help.ResourceDictionaryImagetoByte("Ok")
      Else
        Return mod_help.ResourceDictionaryImagetoByte("Cancel")
      End If
    End Get
  End Property
  Private v_state_executed As Boolean = False

#End Region

End Class
