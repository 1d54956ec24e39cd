' Holds a stack of pending transactions entered together, along with preset values that each newly
' added stack item receives. The private ObservableCollection is exposed through the
' StackTransactions ListCollectionView. Its CollectionChanged handler copies the presets into each
' added item's transaction, its category and, optionally, its tag. Presets are read at the moment
' of each add, so changing them affects only items added later.
Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Windows.Data

Public Class cls_stacktransactiondefinition
  Inherits model_base

#Region " Error Propertys "

  ''' <summary>
  ''' No per-column checks are made; every column reports no error.
  ''' </summary>
  Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
    Get
      Return String.Empty
    End Get
  End Property

#End Region


#Region " Properties "

  ''' <summary>
  ''' The Now initializer survives only with the parameterless constructor; the other constructor
  ''' overwrites it.
  ''' </summary>
  Public Property preset_date As Date = Now
  Public Property preset_konto_id As Integer
  Public Property preset_typ_id As Integer
  Public Property preset_status_id As Integer
  Public Property preset_receiver_id As Integer
  Public Property preset_person_id As Integer
  Public Property preset_category_id As Integer
  Public Property preset_tag_id As Integer

  ''' <summary>
  ''' Gate for preset_tag_id: while False, new items keep their own tag id.
  ''' </summary>
  Public Property preset_tag_id_use As Boolean = False

#End Region


#Region "Stack Observ Collections"
  ''' <summary>
  ''' WithEvents lets the Handles clause below receive this collection's CollectionChanged events.
  ''' </summary>
  Private WithEvents __stacktransactions As New ObservableCollection(Of Global.HHHB3.transactions_stack)

  Public Property StackTransactions As ListCollectionView

  Public Property StackBusy As Boolean = False

#End Region


#Region " Construktor "

  ''' <summary>
  ''' Omitted arguments arrive as their type defaults, so preset_date becomes Date's default value
  ''' and the ids become 0 rather than keeping the Now initializer.
  ''' </summary>
  Public Sub New(Optional set_date As Date = Nothing, Optional set_typ As Integer = Nothing, Optional set_konto As Integer = Nothing, Optional set_status As Integer = Nothing, Optional set_receiver As Integer = Nothing, Optional set_person As Integer = Nothing, Optional set_category As Integer = Nothing, Optional set_tag As Integer = Nothing)
    MyBase.New()

    preset_date = set_date
    preset_typ_id = set_typ
    preset_konto_id = set_konto
    preset_status_id = set_status
    preset_receiver_id = set_receiver
    preset_person_id = set_person
    preset_category_id = set_category
    preset_tag_id = set_tag

    Me.__stacktransactions.Clear()
    ' The view wraps the same collection, so items added through it, such as a grid's new row,
    ' reach the handler below.
    Me.StackTransactions = New ListCollectionView(Me.__stacktransactions)


  End Sub

  Public Sub New()
    MyBase.New()


    Me.__stacktransactions.Clear()
    Me.StackTransactions = New ListCollectionView(Me.__stacktransactions)

  End Sub

#End Region


#Region "Own handling for new entry"
  Private Sub __stacktransactions_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs) Handles __stacktransactions.CollectionChanged
    ' Removals, replacements and resets are ignored. Only the first new item is read, which
    ' matches ObservableCollection raising one Add per inserted item.
    If e.Action = Specialized.NotifyCollectionChangedAction.Add Then
      Dim become_item As transactions_stack

      become_item = CType(e.NewItems(0), transactions_stack)

      If become_item IsNot Nothing Then
        With become_item.cont_transaction
          .datum = preset_date
          .transtyp_id = preset_typ_id
          .konto_id = preset_konto_id
          .transstatus_id = preset_status_id
          .receiver_id = preset_receiver_id
          .person_id = preset_person_id
        End With
        ' The category is always written, even when it is 0. An id of 0 then fails
        ' transactions_stack's category range check.
        become_item.cont_category_id = preset_category_id

        If Me.preset_tag_id_use Then
          become_item.cont_tag_id = preset_tag_id
        End If

      End If


    End If


  End Sub

#End Region

End Class
