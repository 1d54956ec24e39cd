''' <summary>
''' One pending entry of a transaction batch: a transactions_v01 plus an amount, category id, tag id
''' and an executed flag whose state also drives State_Executed_Image.
''' cls_stacktransactiondefinition fills its presets into new entries when they are added to its
''' collection. ErrorItem requires a nonzero amount and category.
''' </summary>
Public Class transactions_stack : Inherits model_base

    Public Sub New()

        ' The field initializer has already created a transactions_v01; this replaces it with a
        ' fresh one and notifies. The amount and flag lines match the defaults, so they raise
        ' nothing.
        Me.cont_transaction = New transactions_v01
        Me.cont_amount = 0
        State_Executed = False

    End Sub

    Private v_cont_transaction As transactions_v01 = New transactions_v01
    Public Property cont_transaction As transactions_v01
        Get
            Return Me.v_cont_transaction
        End Get
        Set(value As transactions_v01)
            ' Notifies on every assignment, even when the same instance is set again.
            Me.v_cont_transaction = value
            Me.NotifyPropertyChanged(NameOf(cont_transaction))
        End Set
    End Property

    Private v_cont_amount As Decimal = 0
    Public Property cont_amount As Decimal
        Get
            Return Me.v_cont_amount
        End Get
        Set(value As Decimal)
            If Me.v_cont_amount <> value Then
                Me.v_cont_amount = value
                Me.NotifyPropertyChanged(NameOf(cont_amount))
            End If
        End Set
    End Property

    Private v_cont_category_id As Integer
    Public Property cont_category_id As Integer
        Get
            Return Me.v_cont_category_id
        End Get
        Set(value As Integer)
            If Me.v_cont_category_id <> value Then
                Me.v_cont_category_id = value
                Me.NotifyPropertyChanged(NameOf(cont_category_id))
            End If
        End Set
    End Property

    Private v_cont_tag_id As Integer
    Public Property cont_tag_id As Integer
        Get
            Return Me.v_cont_tag_id
        End Get
        Set(value As Integer)
            If Me.v_cont_tag_id <> value Then
                Me.v_cont_tag_id = value
                Me.NotifyPropertyChanged(NameOf(cont_tag_id))
            End If
        End Set
    End Property

    Private v_state_executed As Boolean = False
    Public Property State_Executed As Boolean
        Get
            Return Me.v_state_executed
        End Get
        Set(value As Boolean)
            If Me.v_state_executed <> value Then
                Me.v_state_executed = value
                Me.NotifyPropertyChanged(NameOf(State_Executed))
                ' State_Executed_Image is derived from this flag, so its binding is told to
                ' refresh too.
                Me.NotifyPropertyChanged(NameOf(State_Executed_Image))
            End If
        End Set
    End Property

    ''' <summary>
    ''' On each read, looks up the Ok or Cancel image by key through ResourceDictionaryImagetoByte.
    ''' </summary>
    Public ReadOnly Property State_Executed_Image As Byte()
        Get
            If Me.v_state_executed = True Then
                Return ResourceDictionaryImagetoByte("Ok")
            Else
                Return ResourceDictionaryImagetoByte("Cancel")
            End If
        End Get

    End Property

    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get

            Dim strError As String = String.Empty

            Select Case columnName

                Case "cont_amount"

                    ' For Decimal, Nothing equals 0, so both tests are the same: 0 fails, while
                    ' negative values such as -5 pass.
                    If cont_amount = Nothing OrElse cont_amount = 0 Then
                        strError = "Betrag muss angegeben werden"
                    End If

                Case "cont_category_id"

                    ' The same holds for Integer: only 0 fails, which is the value a row gets when
                    ' no category preset was given.
                    If cont_category_id = Nothing OrElse cont_category_id = 0 Then
                        strError = "Kategorie muss angegeben werden"
                    End If

                Case Else
                    Return strError
            End Select

            ' v_haserrors is updated here without raising hasErrors.
            If String.IsNullOrEmpty(strError) Then
                v_haserrors = False
            Else
                v_haserrors = True
            End If

            Return strError
        End Get
    End Property

End Class
