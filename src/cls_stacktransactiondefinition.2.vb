' Holds preset values for a batch of pending transactions, along with the batch itself. The
' CollectionChanged handler copies the presets into every transactions_stack added to the private
' collection: date, type, account, status, receiver and person go into its cont_transaction, the
' category goes into cont_category_id, and the tag is copied only when preset_tag_id_use is True.
' Presets are read at the moment of each add, so changing them later affects only rows added
' afterwards. Callers and bindings use StackTransactions, the ListCollectionView over that
' collection.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Windows.Data

Public Class cls_stacktransactiondefinition : Inherits model_base


    Public Sub New()
        ' Field initializers run before the constructor body, so the collection already exists
        ' here. Clear on it does nothing apart from raising a Reset event, which the handler
        ' ignores.
        Me.__stacktransactions.Clear()
        ' The view wraps the same collection, so items added through it reach __stacktransactions
        ' and trigger the preset copy.
        Me.StackTransactions = New ListCollectionView(Me.__stacktransactions)
    End Sub

    ''' <summary>
    ''' Calling New() with no arguments picks the parameterless constructor. With this one, an
    ''' omitted set_date arrives as Date.MinValue and keeps the Date.Now default. Ids of 0 mean
    ''' no preset.
    ''' </summary>
    Public Sub New(Optional set_date As Date = Nothing, Optional set_typ As Integer = 0, Optional set_konto As Integer = 0, Optional set_status As Integer = 0, Optional set_receiver As Integer = 0, Optional set_person As Integer = 0, Optional set_category As Integer = 0, Optional set_tag As Integer = 0)

        If set_date <> Date.MinValue Then Me.preset_date = set_date
        Me.preset_typ_id = set_typ
        Me.preset_konto_id = set_konto
        Me.preset_status_id = set_status
        Me.preset_receiver_id = set_receiver
        Me.preset_person_id = set_person
        Me.preset_category_id = set_category
        ' Written to the backing field, so unlike the other presets no preset_tag_id notification
        ' is raised. preset_tag_id_use stays False, so the tag is not copied until it is switched
        ' on.
        Me.v_preset_tag_id = set_tag

        Me.__stacktransactions.Clear()

        Me.StackTransactions = New ListCollectionView(Me.__stacktransactions)

    End Sub

    ''' <summary>
    ''' Captured once per instance at construction, not refreshed when rows are added later.
    ''' </summary>
    Private v_preset_date As Date = Date.Now
    Public Property preset_date As Date
        Get
            Return v_preset_date
        End Get
        Set(value As Date)
            If v_preset_date <> value Then
                v_preset_date = value
                NotifyPropertyChanged("preset_date")
            End If
        End Set
    End Property


    Private v_preset_konto_id As Integer
    Public Property preset_konto_id() As Integer
        Get
            Return v_preset_konto_id
        End Get
        Set(ByVal value As Integer)
            If v_preset_konto_id <> value Then
                v_preset_konto_id = value
                NotifyPropertyChanged("preset_konto_id")
            End If
        End Set
    End Property

    Private v_preset_typ_id As Integer
    Public Property preset_typ_id() As Integer
        Get
            Return v_preset_typ_id
        End Get
        Set(ByVal value As Integer)
            If v_preset_typ_id <> value Then
                v_preset_typ_id = value
                NotifyPropertyChanged("preset_typ_id")
            End If
        End Set
    End Property


    Private v_preset_status_id As Integer
    Public Property preset_status_id() As Integer
        Get
            Return v_preset_status_id
        End Get
        Set(ByVal value As Integer)
            If v_preset_status_id <> value Then
                v_preset_status_id = value
                NotifyPropertyChanged("preset_status_id")
            End If
        End Set
    End Property


    Private v_preset_receiver_id As Integer
    Public Property preset_receiver_id() As Integer
        Get
            Return v_preset_receiver_id
        End Get
        Set(ByVal value As Integer)
            If v_preset_receiver_id <> value Then
                v_preset_receiver_id = value
                NotifyPropertyChanged("preset_receiver_id")
            End If
        End Set
    End Property


    Private v_preset_person_id As Integer
    Public Property preset_person_id() As Integer
        Get
            Return v_preset_person_id
        End Get
        Set(ByVal value As Integer)
            If v_preset_person_id <> value Then
                v_preset_person_id = value
                NotifyPropertyChanged("preset_person_id")
            End If
        End Set
    End Property

    Private v_preset_category_id As Integer
    Public Property preset_category_id() As Integer
        Get
            Return v_preset_category_id
        End Get
        Set(ByVal value As Integer)
            If v_preset_category_id <> value Then
                v_preset_category_id = value
                NotifyPropertyChanged("preset_category_id")
            End If
        End Set
    End Property


    Private v_preset_tag_id As Integer
    Public Property preset_tag_id() As Integer
        Get
            Return v_preset_tag_id
        End Get
        Set(ByVal value As Integer)
            If v_preset_tag_id <> value Then
                v_preset_tag_id = value
                NotifyPropertyChanged("preset_tag_id")
            End If
        End Set
    End Property


    Private v_preset_tag_id_use As Boolean = False
    Public Property preset_tag_id_use() As Boolean
        Get
            Return v_preset_tag_id_use
        End Get
        Set(ByVal value As Boolean)
            If v_preset_tag_id_use <> value Then
                v_preset_tag_id_use = value
                NotifyPropertyChanged("preset_tag_id_use")
            End If
        End Set
    End Property


    Private WithEvents __stacktransactions As New ObservableCollection(Of transactions_stack)

    ''' <summary>
    ''' Only Add is handled; ObservableCollection reports each added item in its own event, so
    ''' reading NewItems(0) covers it. Remove, Move, Replace and Reset leave items as they are.
    ''' </summary>
    Private Sub __stacktransactions_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles __stacktransactions.CollectionChanged

        'EventHandler - Add,Remove,Move,Replace

        If e.Action = NotifyCollectionChangedAction.Add Then
            Dim tmp As transactions_stack
            tmp = e.NewItems(0)

            If Not tmp Is Nothing Then
                ' Overwrites whatever the new item already held, zeros included. For example, with
                ' New(set_konto:=3) and nothing else, each added row gets konto_id 3, transtyp_id
                ' 0 and a datum equal to the construction time.
                With tmp.cont_transaction
                    .datum = Me.preset_date
                    .transtyp_id = Me.preset_typ_id
                    .konto_id = Me.preset_konto_id
                    .transstatus_id = Me.preset_status_id
                    .receiver_id = Me.preset_receiver_id
                    .person_id = Me.preset_person_id
                End With
                ' Always copied, so with no category preset the row gets 0, which
                ' transactions_stack reports as a missing category until it is set.
                tmp.cont_category_id = Me.preset_category_id
                If Me.preset_tag_id_use = True Then tmp.cont_tag_id = Me.preset_tag_id
            End If
        End If

    End Sub


    Public Property StackTransactions As ListCollectionView

    ''' <summary>
    ''' No checks: every column yields an empty message, and hasErrors is left untouched.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get
            Return String.Empty
        End Get
    End Property

End Class
