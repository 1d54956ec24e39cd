' Holds preset values for new transactions and a stack of pending transactions_stack items, which
' views reach through a ListCollectionView. When an item is added to the underlying
' ObservableCollection, the CollectionChanged handler copies the current presets into the item and
' into its contained transaction. Presets therefore have to be set before items are added to take
' effect. Items added through StackTransactions land in the same collection, so they also receive
' the presets. Each preset and each matching _use flag raises a change notification through
' model_base when its value actually changes.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Windows.Data

Public Class cls_stacktransactiondefinition
    Inherits model_base
#Region "define members"
#Region "commands"

#End Region

#Region "local members for Properties"
    ''' <summary>
    ''' Starts at DateTime.MinValue until a constructor writes Date.Now into it.
    ''' </summary>
    Private v_preset_date As DateTime
    ''' <summary>
    ''' The _use flags default to true for date, typ and konto and to false for the remaining
    ''' presets. The stack handler copies every preset regardless of these flags.
    ''' </summary>
    Private v_preset_date_use As Boolean = True
    Private v_preset_typ_id As Integer
    Private v_preset_typ_id_use As Boolean = True
    Private v_preset_konto_id As Integer
    Private v_preset_konto_id_use As Boolean = True
    Private v_preset_status_id As Integer
    Private v_preset_status_id_use As Boolean = False
    Private v_preset_receiver_id As Integer
    Private v_preset_receiver_id_use As Boolean = False
    Private v_preset_person_id As Integer
    Private v_preset_person_id_use As Boolean = False
    Private v_preset_category_id As Integer
    Private v_preset_category_id_use As Boolean = False
    Private v_preset_tag_id As Integer
    Private v_preset_tag_id_use As Boolean = False


#End Region

#End Region

#Region "define own behavior"
    ''' <summary>
    ''' Returns an empty message for every column name, so this object never reports a validation
    ''' error.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            Return String.Empty
        End Get
    End Property
#End Region

#Region "define properties"

#Region "define presets for transactions"
    Public Property preset_date As DateTime
        Set(value As DateTime)
            ' Setters return early on an unchanged value, so bindings see notifications only for
            ' real changes. The same pattern repeats for every preset and _use flag below.
            If v_preset_date = value Then Exit Property
            v_preset_date = value
            NotifyPropertyChanged("preset_date")
        End Set
        Get
            Return v_preset_date
        End Get
    End Property

    Public Property preset_konto_id As Integer
        Set(value As Integer)

            If v_preset_konto_id = value Then Exit Property
            v_preset_konto_id = value
            NotifyPropertyChanged("preset_konto_id")

        End Set
        Get
            Return v_preset_konto_id
        End Get
    End Property

    Public Property preset_typ_id As Integer
        Set(value As Integer)

            If v_preset_typ_id = value Then Exit Property
            v_preset_typ_id = value
            NotifyPropertyChanged("preset_typ_id")

        End Set
        Get
            Return v_preset_typ_id
        End Get
    End Property

    Public Property preset_status_id As Integer
        Set(value As Integer)

            If v_preset_status_id = value Then Exit Property
            v_preset_status_id = value
            NotifyPropertyChanged("preset_status_id")

        End Set
        Get
            Return v_preset_status_id
        End Get
    End Property

    Public Property preset_receiver_id As Integer
        Set(value As Integer)

            If v_preset_receiver_id = value Then Exit Property
            v_preset_receiver_id = value
            NotifyPropertyChanged("preset_receiver_id")

        End Set
        Get
            Return v_preset_receiver_id
        End Get
    End Property

    Public Property preset_person_id As Integer
        Set(value As Integer)

            If v_preset_person_id = value Then Exit Property
            v_preset_person_id = value
            NotifyPropertyChanged("preset_person_id")

        End Set
        Get
            Return v_preset_person_id
        End Get
    End Property

    Public Property preset_category_id As Integer
        Set(value As Integer)

            If v_preset_category_id = value Then Exit Property
            v_preset_category_id = value
            NotifyPropertyChanged("preset_category_id")

        End Set
        Get
            Return v_preset_category_id
        End Get
    End Property

    Public Property preset_tag_id As Integer
        Set(value As Integer)

            If v_preset_tag_id = value Then Exit Property
            v_preset_tag_id = value
            NotifyPropertyChanged("preset_tag_id")

        End Set
        Get
            Return v_preset_tag_id
        End Get
    End Property
#End Region

#End Region

#Region "define presets for visibility"
    Public Property preset_date_use As Boolean
        Set(value As Boolean)

            If v_preset_date_use = value Then Exit Property
            v_preset_date_use = value
            NotifyPropertyChanged("preset_date_use")

        End Set
        Get
            Return v_preset_date_use
        End Get
    End Property

    Public Property preset_typ_id_use As Boolean
        Set(value As Boolean)

            If v_preset_typ_id_use = value Then Exit Property
            v_preset_typ_id_use = value
            NotifyPropertyChanged("preset_typ_id_use")

        End Set
        Get
            Return v_preset_typ_id_use
        End Get
    End Property

    Public Property preset_konto_id_use As Boolean
        Set(value As Boolean)

            If v_preset_konto_id_use = value Then Exit Property
            v_preset_konto_id_use = value
            NotifyPropertyChanged("preset_konto_id_use")

        End Set
        Get
            Return v_preset_konto_id_use
        End Get
    End Property

    Public Property preset_status_id_use As Boolean
        Set(value As Boolean)

            If v_preset_status_id_use = value Then Exit Property
            v_preset_status_id_use = value
            NotifyPropertyChanged("preset_status_id_use")

        End Set
        Get
            Return v_preset_status_id_use
        End Get
    End Property

    Public Property preset_receiver_id_use As Boolean
        Set(value As Boolean)

            If v_preset_receiver_id_use = value Then Exit Property
            v_preset_receiver_id_use = value
            NotifyPropertyChanged("preset_receiver_id_use")

        End Set
        Get
            Return v_preset_receiver_id_use
        End Get
    End Property

    Public Property preset_person_id_use As Boolean
        Set(value As Boolean)

            If v_preset_person_id_use = value Then Exit Property
            v_preset_person_id_use = value
            NotifyPropertyChanged("preset_person_id_use")

        End Set
        Get
            Return v_preset_person_id_use
        End Get
    End Property

    Public Property preset_category_id_use As Boolean
        Set(value As Boolean)

            If v_preset_category_id_use = value Then Exit Property
            v_preset_category_id_use = value
            NotifyPropertyChanged("preset_category_id_use")

        End Set
        Get
            Return v_preset_category_id_use
        End Get
    End Property

    Public Property preset_tag_id_use As Boolean
        Set(value As Boolean)

            If v_preset_tag_id_use = value Then Exit Property
            v_preset_tag_id_use = value
            NotifyPropertyChanged("preset_tag_id_use")

        End Set
        Get
            Return v_preset_tag_id_use
        End Get
    End Property
#End Region


#Region "define stack"
    ''' <summary>
    ''' WithEvents lets the Handles clause below subscribe to this collection; the handler follows
    ''' whatever collection is assigned to the field.
    ''' </summary>
    Private WithEvents __stacktransactions As ObservableCollection(Of transactions_stack)
    ''' <summary>
    ''' A view over __stacktransactions. It has to wrap that same collection so that items added
    ''' through it raise the handler below.
    ''' </summary>
    Public Property StackTransactions As ListCollectionView
#End Region


    ''' <summary>
    ''' Omitted Integer arguments arrive as 0, because Nothing is the default of a value type, so
    ''' each preset without an argument becomes 0. Nothing for a DateTime is DateTime.MinValue.
    ''' </summary>
    Public Sub New(Optional set_date As DateTime = Nothing, Optional set_typ As Integer = Nothing, Optional set_konto As Integer = Nothing, Optional set_status As Integer = Nothing, Optional set_receiver As Integer = Nothing, Optional set_person As Integer = Nothing, Optional set_category As Integer = Nothing, Optional set_tag As Integer = Nothing)

        v_preset_date = Date.Now
        ' The collection and its view are created before any preset is assigned.
        __stacktransactions = New ObservableCollection(Of transactions_stack)
        StackTransactions = New ListCollectionView(CType(__stacktransactions, IList))
        preset_date = set_date
        preset_typ_id = set_typ
        preset_konto_id = set_konto
        preset_status_id = set_status
        preset_receiver_id = set_receiver
        preset_person_id = set_person
        preset_category_id = set_category
        v_preset_tag_id = set_tag

    End Sub

    ''' <summary>
    ''' Leaves every Integer preset at 0 and every _use flag at its field default; only the date is
    ''' set, to now.
    ''' </summary>
    Public Sub New()
        v_preset_date = Date.Now
        __stacktransactions = New ObservableCollection(Of transactions_stack)

        __stacktransactions.Clear()

        StackTransactions = New ListCollectionView(CType(__stacktransactions, IList))
    End Sub

    ''' <summary>
    ''' when something is added to the stack then set preset-values
    ''' </summary>
    Private Sub __stacktransactions_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs) Handles __stacktransactions.CollectionChanged
        ' Only Add actions are handled; Remove, Replace, Move and Reset leave items untouched.
        ' Only e.NewItems(0) is read, which covers the single-item adds that ObservableCollection
        ' raises.
        If e.Action = Specialized.NotifyCollectionChangedAction.Add Then
            Dim stack_item As transactions_stack = CType(e.NewItems(0), transactions_stack)
            ' A Nothing entry in the collection is ignored rather than dereferenced.
            If IsNothing(stack_item) Then Exit Sub
            With stack_item
                ' Transaction fields are written into the item's cont_transaction, which
                ' transactions_stack initialises with a new transactions_v01, so a freshly created
                ' item has a target here.
                With .cont_transaction
                    .datum = preset_date
                    .transtyp_id = preset_typ_id
                    .konto_id = preset_konto_id
                    .transstatus_id = preset_status_id
                    .receiver_id = preset_receiver_id
                    .person_id = preset_person_id
                End With

                ' Category and tag presets go onto the stack item itself, not onto its
                ' transaction. For example, with preset_category_id at 0 the item's
                ' cont_category_id stays 0, and its ErrorItem then reports the category as
                ' missing.
                .cont_category_id = preset_category_id
                .cont_tag_id = preset_tag_id
            End With

        End If
    End Sub



End Class
