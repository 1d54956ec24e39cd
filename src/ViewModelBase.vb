' View-model base classes for a WPF MVVM UI, all deriving from model_base and reporting each
' property change through its NotifyPropertyChanged. A closable menu-item base exposes a close
' command. A stack definition keeps preset values and copies them onto each transaction added to
' its observable stack. Timeframe, stack-entry and import-definition classes validate through a
' per-column error indexer that also updates the base's v_haserrors flag and raises "hasErrors".
' The import definition and its entries are linked by data-annotation key and foreign-key
' attributes.
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.ComponentModel.DataAnnotations
Imports GalaSoft.MvvmLight.CommandWpf
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Data

'Base for the owner/submenu definitions in the Avalon UI
Public MustInherit Class avalon_menuitem_base
    Inherits model_base
    ''' <summary>
    ''' Protected because the class is MustInherit, so it is only ever built through a derived menu
    ''' item.
    ''' </summary>
    Protected Sub New()
        MyBase.New()
    End Sub


#Region "Commands"


    ''' <summary>
    ''' The RelayCommand runs Close and uses rc as its can-execute test, so the command is disabled
    ''' whenever CanClose is False.
    ''' </summary>
    Public Property cmdClose As New RelayCommand(AddressOf Close, AddressOf rc)

#End Region


#Region "Properties"

    ''' <summary>
    ''' Starts True, so a new item counts as closed until code sets IsClosed to False.
    ''' </summary>
    Private _isclosed As Boolean = True
    Public Property IsClosed() As Boolean
        Get
            Return _isclosed
        End Get
        Set(ByVal value As Boolean)
            ' The inequality guard means assigning the current value raises no change
            ' notification.
            If _isclosed <> value Then
                _isclosed = value
                NotifyPropertyChanged("IsClosed")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read only by rc, the command's can-execute test; setting it False disables cmdClose.
    ''' </summary>
    Private _CanClose As Boolean = True
    Public Property CanClose() As Boolean
        Get
            Return _CanClose
        End Get
        Set(ByVal value As Boolean)
            If _CanClose <> value Then
                _CanClose = value
                NotifyPropertyChanged("CanClose")
            End If
        End Set
    End Property

#End Region

#Region "Subs"
    ''' <summary>
    ''' Overridable so derived items can add their own steps; an override that skips MyBase.Close
    ''' leaves IsClosed unchanged.
    ''' </summary>
    Public Overridable Sub Close()
        Debug.Print("Close execute")
        IsClosed = True
        NotifyPropertyChanged("IsClosed")
        Debug.Print("Close executed")
    End Sub

    ''' <summary>
    ''' Can-execute callback for cmdClose, returning the current CanClose value on each query.
    ''' </summary>
    Private Function rc() As Boolean
        Return CanClose
    End Function
#End Region


End Class

'Base to define a stack of Transaction for repetitive entries, 
'definition of presets is here contained too
Public Class cls_stacktransactiondefinition
    Inherits model_base
    ''' <summary>
    ''' The stack view wraps the private collection, so items added through StackTransactions land
    ''' in __stacktransactions and receive the presets.
    ''' </summary>
    Public Sub New
        MyBase.New()
        ' Every preset keeps its field default here: preset_date is the construction time and all
        ' ids are 0.
        __stacktransactions.Clear()
        StackTransactions = New ListCollectionView(__stacktransactions)
    End Sub
    ''' <summary>
    ''' Each omitted argument takes its default: Nothing for a Date is Date.MinValue, and 0 for each
    ''' id.
    ''' </summary>
    Public Sub New(Optional set_date As Date = Nothing,
                   Optional set_typ As Integer = 0,
                   Optional set_konto As Integer = 0,
                   Optional set_status As Integer = 0,
                   Optional set_receiver As Integer = 0,
                   Optional set_person As Integer = 0,
                   Optional set_category As Integer = 0,
                   Optional set_tag As Integer = 0)
        MyBase.New()
        preset_date = set_date
        preset_typ_id = set_typ
        preset_konto_id = set_konto
        preset_status_id = set_status
        preset_receiver_id = set_receiver
        preset_person_id = set_person
        preset_category_id = set_category
        ' Assigned to the field directly, so no change notification is raised for the tag preset.
        ' The tag is copied onto new items only after preset_tag_id_use is set True.
        v_preset_tag_id = set_tag
        __stacktransactions.Clear()
        ' The view must be built after the collection exists, because ListCollectionView wraps the
        ' list it receives.
        StackTransactions = New ListCollectionView(__stacktransactions)
    End Sub

    ''' <summary>
    ''' Returns an empty string for every column, so a stack definition never reports a validation
    ''' error.
    ''' </summary>
    <IndexerName("ErrorItem")>
    Default Overrides ReadOnly Property Item(ByVal columnName As String) As String
        Get


            Return String.Empty
        End Get

    End Property

#Region "Properties"

    ''' <summary>
    ''' Initialized once when the object is built, so the preset date is the construction time, not
    ''' the moment a transaction is added.
    ''' </summary>
    Private v_preset_date As Date = DateTime.Now
    Public Property preset_date As Date
        Get
            Return v_preset_date
        End Get
        Set(value As Date)
            If v_preset_date <> value Then
                v_preset_date = value
                NotifyPropertyChanged(NameOf(preset_date))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each preset id below follows the same pattern: the field defaults to 0, and the setter
    ''' notifies only when the value actually changes.
    ''' </summary>
    Private v_preset_konto_id As Integer
    Public Property preset_konto_id As Integer
        Get
            Return v_preset_konto_id
        End Get
        Set(value As Integer)
            If v_preset_konto_id <> value Then
                v_preset_konto_id = value
                NotifyPropertyChanged(NameOf(preset_konto_id))
            End If
        End Set
    End Property

    Private v_preset_typ_id As Integer
    Public Property preset_typ_id As Integer
        Get
            Return v_preset_typ_id
        End Get
        Set(value As Integer)
            If v_preset_typ_id <> value Then
                v_preset_typ_id = value
                NotifyPropertyChanged(NameOf(preset_typ_id))
            End If
        End Set
    End Property

    Private v_preset_status_id As Integer
    Public Property preset_status_id As Integer
        Get
            Return v_preset_status_id
        End Get
        Set(value As Integer)
            If v_preset_status_id <> value Then
                v_preset_status_id = value
                NotifyPropertyChanged(NameOf(preset_status_id))
            End If
        End Set
    End Property

    Private v_preset_receiver_id As Integer
    Public Property preset_receiver_id As Integer
        Get
            Return v_preset_receiver_id
        End Get
        Set(value As Integer)
            If v_preset_receiver_id <> value Then
                v_preset_receiver_id = value
                NotifyPropertyChanged(NameOf(preset_receiver_id))
            End If
        End Set
    End Property

    Private v_preset_person_id As Integer
    Public Property preset_person_id As Integer
        Get
            Return v_preset_person_id
        End Get
        Set(value As Integer)
            If v_preset_person_id <> value Then
                v_preset_person_id = value
                NotifyPropertyChanged(NameOf(preset_person_id))
            End If
        End Set
    End Property

    Private v_preset_category_id As Integer
    Public Property preset_category_id As Integer
        Get
            Return v_preset_category_id
        End Get
        Set(value As Integer)
            If v_preset_category_id <> value Then
                v_preset_category_id = value
                NotifyPropertyChanged(NameOf(preset_category_id))
            End If
        End Set
    End Property

    Private v_preset_tag_id As Integer
    Public Property preset_tag_id As Integer
        Get
            Return v_preset_tag_id
        End Get
        Set(value As Integer)
            If v_preset_tag_id <> value Then
                v_preset_tag_id = value
                NotifyPropertyChanged(NameOf(preset_tag_id))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gates the tag preset. While it is False, new stack entries keep their own cont_tag_id (0 by
    ''' default) even if preset_tag_id is set.
    ''' </summary>
    Private v_preset_tag_id_use As Boolean = False
    Public Property preset_tag_id_use As Boolean
        Get
            Return v_preset_tag_id_use
        End Get
        Set(value As Boolean)
            If v_preset_tag_id_use <> value Then
                v_preset_tag_id_use = value
                NotifyPropertyChanged(NameOf(preset_tag_id_use))
            End If
        End Set
    End Property

    'There is a stack with the repetitive transactions
    '...this is the list for the stack
    Private WithEvents __stacktransactions As New ObservableCollection(Of transactions_stack)

    'The collections are always implemented as ListCollectionView.
    'The application code can always cast to ListCollectionView and manipulate the views.
    Public Property StackTransactions As ListCollectionView
#End Region

    ''' <summary>
    ''' Applies the presets to each transaction as it is added. Presets changed later do not alter
    ''' entries already in the stack.
    ''' </summary>
    Private Sub __stacktransactions_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles __stacktransactions.CollectionChanged
        ' Remove, Replace, Move and Reset actions are ignored, so removed items keep the values
        ' they were given.
        If e.Action = NotifyCollectionChangedAction.Add Then
            ' Only the first item of NewItems is read. A single Add, such as one made through
            ' AddNew on the view, carries exactly one item.
            Dim it_newitem = CType(e.NewItems(0), transactions_stack)
            If it_newitem IsNot Nothing Then
                ' Date, type, account, status, receiver and person go onto the contained
                ' transaction, because these values live on transactions_v01, not on the stack
                ' entry.
                With it_newitem.cont_transaction
                    .datum = preset_date
                    .transtyp_id = preset_typ_id
                    .konto_id = preset_konto_id
                    .transstatus_id = preset_status_id
                    .receiver_id = preset_receiver_id
                    .person_id = preset_person_id
                End With
                ' The category is always copied, so an entry added with preset_category_id 0 fails
                ' its category check until the user picks a category.
                it_newitem.cont_category_id = preset_category_id
                If preset_tag_id_use Then
                    it_newitem.cont_tag_id = preset_tag_id
                End If

            End If
        End If
    End Sub

End Class

''' <summary>
''' Holds a start and an end date, validated so that neither is unset and the start does not come
''' after the end.
''' </summary>
Public Class cls_timeframe_defined
    Inherits model_base

#Region "Constructors"
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' The field initializers run first, so start and end already default to now and now plus one
    ''' day.
    ''' </summary>
    Public Sub New(DateStart As Date, DateEnd As Date)
        MyBase.New()
        ' A Date equals Nothing only at Date.MinValue. Passing that value keeps the default, so
        ' New(Nothing, Nothing) gives the range from now to one day later.
        If DateStart <> Nothing Then
            start_date = DateStart
        End If
        If DateEnd <> Nothing Then
            end_date = DateEnd
        End If
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Returns the error text for start_date or end_date, and an empty string for any other column.
    ''' </summary>
    <IndexerName("ErrorItem")>
    Default Overrides ReadOnly Property Item(ByVal columnName As String) As String
        Get
            Dim errorText As String = String.Empty
            ' The cases use NameOf, so renaming either date property keeps the column names in
            ' step.
            Select Case columnName
                Case NameOf(cls_timeframe_defined.start_date)
                    ' The order check runs after the unset check, so when both apply, the order
                    ' message overwrites the unset message.
                    If Me.start_date = Nothing Then
                        errorText = "Startdatum ist nicht gewählt oder ungültig"
                    End If
                    ' Example: start 10 March and end 5 March give the start-after-end message for
                    ' start_date, and the matching end-before-start message for end_date.
                    If Me.end_date <> Nothing Then
                        If Me.start_date > Me.end_date Then
                            errorText = "Startdatum darf nicht größer als Enddatum sein"
                        End If
                    End If
                Case NameOf(cls_timeframe_defined.end_date)
                    If Me.end_date = Nothing Then
                        errorText = "Enddatum ist nicht gewählt oder ungültig"
                    End If
                    If Me.start_date <> Nothing Then
                        If Me.end_date < Me.start_date Then
                            errorText = "Enddatum darf nicht kleiner als Startdatum sein"
                        End If
                    End If
                ' Returns here, so validating an unrelated column leaves v_haserrors and the
                ' hasErrors notification untouched.
                Case Else
                    Return errorText
            End Select

            'datenfehlerkennung
            If String.IsNullOrEmpty(errorText) Then
                ' The flag reflects only the date column checked last, not both dates together.
                Me.v_haserrors = False
            Else
                Me.v_haserrors = True
            End If
            ' Raised on every validation of either date, even when the flag did not change.
            Me.NotifyPropertyChanged("hasErrors")
            'Return the error string for that column.
            Return errorText
        End Get

    End Property


    ''' <summary>
    ''' Defaults to now, and end_date to one day later, so a new instance already passes both
    ''' checks.
    ''' </summary>
    Private v_start_date As Date = DateTime.Now
    Public Property start_date As Date
        Get
            Return v_start_date
        End Get
        Set(value As Date)
            If v_start_date <> value Then
                v_start_date = value
                NotifyPropertyChanged(NameOf(start_date))
            End If
        End Set
    End Property

    Private v_end_date As Date = DateTime.Now.AddDays(1)
    Public Property end_date As Date
        Get
            Return v_end_date
        End Get
        Set(value As Date)
            If v_end_date <> value Then
                v_end_date = value
                NotifyPropertyChanged(NameOf(end_date))
            End If
        End Set
    End Property
#End Region

End Class

''' <summary>
''' One row of the repetitive-entry stack: a contained transaction plus an amount, a category, a tag
''' and an executed marker.
''' </summary>
Public Class transactions_stack
    Inherits model_base
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Returns the error text for cont_amount or cont_category_id, and an empty string for any
    ''' other column.
    ''' </summary>
    <IndexerName("ErrorItem")>
    Default Overrides ReadOnly Property Item(ByVal columnName As String) As String
        Get
            Dim errorText As String = String.Empty
            Select Case columnName
                Case NameOf(cont_amount)
                    ' An amount of exactly 0 counts as missing. Negative amounts pass.
                    If cont_amount = 0 Then
                        errorText = "Betrag muss angegeben werden"
                    End If

                Case NameOf(cont_category_id)
                    ' A category id of 0 counts as missing, which is the state of a new entry
                    ' before a preset or the user sets one.
                    If cont_category_id = Nothing OrElse cont_category_id = 0 Then
                        errorText = "Kategorie muss angegeben werden"
                    End If
                ' Other columns return before the flag is touched, so only amount and category
                ' validations refresh hasErrors.
                Case Else
                    Return errorText
            End Select

            'Datenfehlerkennung
            Me.v_haserrors = (cont_amount = 0 OrElse cont_category_id = 0)
            ' The flag always checks both fields, whichever column was asked for. Example: amount
            ' 12.50 and category 0 return an empty text for cont_amount, yet v_haserrors is True.
            Me.NotifyPropertyChanged("hasErrors")
            'Return the error string for that column.
            Return errorText
        End Get

    End Property


    ''' <summary>
    ''' Each entry owns a new transactions_v01 from construction, so the stack handler can write
    ''' presets into it without a null check.
    ''' </summary>
    Private v_cont_transaction As New transactions_v01
    Public Property cont_transaction As transactions_v01
        Get
            Return v_cont_transaction
        End Get
        Set(value As transactions_v01)
            ' No equality guard: assigning the same instance still raises a notification.
            v_cont_transaction = value
            NotifyPropertyChanged(NameOf(cont_transaction))
        End Set
    End Property

    ''' <summary>
    ''' New Decimal is zero, so a fresh entry fails the amount check until an amount is entered.
    ''' </summary>
    Private v_cont_amount As Decimal = New Decimal
    Public Property cont_amount As Decimal
        Get
            Return v_cont_amount
        End Get
        Set(value As Decimal)
            If v_cont_amount <> value Then
                v_cont_amount = value
                NotifyPropertyChanged(NameOf(cont_amount))
            End If
        End Set
    End Property

    Private v_cont_category_id As Integer
    Public Property cont_category_id As Integer
        Get
            Return v_cont_category_id
        End Get
        Set(value As Integer)
            If v_cont_category_id <> value Then
                v_cont_category_id = value
                NotifyPropertyChanged(NameOf(cont_category_id))
            End If
        End Set
    End Property

    Private v_cont_tag_id As Integer
    Public Property cont_tag_id As Integer
        Get
            Return v_cont_tag_id
        End Get
        Set(value As Integer)
            If v_cont_tag_id <> value Then
                v_cont_tag_id = value
                NotifyPropertyChanged(NameOf(cont_tag_id))
            End If
        End Set
    End Property


    ''' <summary>
    ''' False by default, so new entries show the "Cancel" image until they are marked executed.
    ''' </summary>
    Private v_state_executed As Boolean = False
    Public Property State_Executed As Boolean
        Get
            Return v_state_executed
        End Get
        Set(value As Boolean)
            If v_state_executed <> value Then
                v_state_executed = value
                NotifyPropertyChanged(NameOf(State_Executed))
                ' State_Executed_Image is derived from this flag, so its notification is raised
                ' here too, letting bound images refresh.
                NotifyPropertyChanged(NameOf(State_Executed_Image))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Recomputed on each read, with no caching. It returns whatever ResourceDictionaryImagetoByte
    ''' gives for the key "Ok" or "Cancel", depending on the flag.
    ''' </summary>
    Public ReadOnly Property State_Executed_Image As Byte()
        Get
            If v_state_executed Then
                Return ResourceDictionaryImagetoByte("Ok")
            Else
                Return ResourceDictionaryImagetoByte("Cancel")
            End If
        End Get
    End Property

End Class


''' <summary>
''' A named timeframe choice with a scope, a count and a flag for a user-defined count. No
''' validation indexer is declared here.
''' </summary>
Public Class cls_timeframe
    Inherits model_base

#Region "Properties"

    Public Sub New()
        MyBase.New()
    End Sub
    'Run Time Properties - not mapped
    Private v_id As Integer
    Public Property Id As Integer
        Get
            Return v_id
        End Get
        Set(value As Integer)
            If v_id <> value Then
                v_id = value
                NotifyPropertyChanged(NameOf(Id))
            End If
        End Set
    End Property

    Private v_bezeichnung As String
    Public Property bezeichnung As String
        Get
            Return v_bezeichnung
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and "" as equal, so changing between them raises
            ' no notification. The same holds for every String setter here.
            If v_bezeichnung <> value Then
                v_bezeichnung = value
                NotifyPropertyChanged(NameOf(bezeichnung))
            End If
        End Set
    End Property

    Private v_scope As String
    Public Property scope As String
        Get
            Return v_scope
        End Get
        Set(value As String)
            If v_scope <> value Then
                v_scope = value
                NotifyPropertyChanged(NameOf(scope))
            End If
        End Set
    End Property

    ''' <summary>
    ''' userdef_count is a separate flag. The setter does not tie it to count, which can be set
    ''' either way.
    ''' </summary>
    Private v_count As Integer
    Public Property count As Integer
        Get
            Return v_count
        End Get
        Set(value As Integer)
            If v_count <> value Then
                v_count = value
                NotifyPropertyChanged(NameOf(count))
            End If
        End Set
    End Property


    Private v_userdef_count As Boolean = False
    Public Property userdef_count As Boolean
        Get
            Return v_userdef_count
        End Get
        Set(value As Boolean)
            If v_userdef_count <> value Then
                v_userdef_count = value
                NotifyPropertyChanged(NameOf(userdef_count))
            End If
        End Set
    End Property

#End Region
End Class


''' <summary>
''' One column mapping of an import definition, pairing name_import with name_selected and pointing
''' back to its parent through Idef_id.
''' </summary>
Public Class bookjournal_import_definition_entry_v01
    Inherits model_base

#Region "Constructors"
    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "Properties"
    'fields mapped to columns in the database
    Private v_id As Integer
    ''' <summary>
    ''' The Key attribute marks Id as the primary key for the data-annotation mapping.
    ''' </summary>
    <Key()>
    Public Property Id As Integer
        Get
            Return v_id
        End Get
        Set(value As Integer)
            If v_id <> value Then
                v_id = value
                NotifyPropertyChanged(NameOf(Id))
            End If
        End Set
    End Property

    Private v_idef_id As Integer
    Public Property Idef_id As Integer
        Get
            Return v_idef_id
        End Get
        Set(value As Integer)
            If v_idef_id <> value Then
                v_idef_id = value
                NotifyPropertyChanged(NameOf(Idef_id))
            End If
        End Set
    End Property

    Private v_name_import As String
    Public Property name_import As String
        Get
            Return v_name_import
        End Get
        Set(value As String)
            If v_name_import <> value Then
                v_name_import = value
                NotifyPropertyChanged(NameOf(name_import))
            End If
        End Set
    End Property

    Private v_name_selected As String
    Public Property name_selected As String
        Get
            Return v_name_selected
        End Get
        Set(value As String)
            If v_name_selected <> value Then
                v_name_selected = value
                NotifyPropertyChanged(NameOf(name_selected))
            End If
        End Set
    End Property

    'Run Time Properties - not mapped
    Private v_nv_import_definition_back As bookjournal_import_definition_v01
    ''' <summary>
    ''' ForeignKey names Idef_id as the scalar key behind this navigation, so the parent reference
    ''' and Idef_id describe the same link.
    ''' </summary>
    <ForeignKey("Idef_id")>
    Public Property nv_import_definition_back As bookjournal_import_definition_v01
        Get
            Return v_nv_import_definition_back
        End Get
        Set(value As bookjournal_import_definition_v01)
            ' Compares references with IsNot, so assigning a different but equal-looking parent
            ' object still notifies.
            If v_nv_import_definition_back IsNot value Then
                v_nv_import_definition_back = value
                NotifyPropertyChanged(NameOf(nv_import_definition_back))
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Only name_import is validated. Every other column returns an empty string without touching
    ''' v_haserrors.
    ''' </summary>
    <IndexerName("ErrorItem")>
    Default Overrides ReadOnly Property Item(ByVal columnName As String) As String
        Get
            Dim errorText As String = String.Empty
            Select Case columnName
                ' An empty or null source-column name is rejected. name_selected may stay empty.
                Case NameOf(bookjournal_import_definition_entry_v01.name_import)
                    If String.IsNullOrEmpty(Me.name_import) Then
                        errorText = "Quellspalte darf nicht leer sein"
                    End If

                    'Datenfehlerkennung
                    If String.IsNullOrEmpty(errorText) Then
                        Me.v_haserrors = False
                    Else
                        Me.v_haserrors = True
                    End If
                    Me.NotifyPropertyChanged("hasErrors")
                    'Return the error string for that column.
                    Return errorText
            End Select
            Return errorText
        End Get

    End Property

End Class


''' <summary>
''' Defines a CSV import: a name, the parsing characters, a duplicate option and its collection of
''' column-mapping entries.
''' </summary>
Public Class bookjournal_import_definition_v01
    Inherits model_base

#Region "Constructors"
    Public Sub New()
        MyBase.New()

    End Sub
#End Region

#Region "Properties"
    'fields mapped to columns in the database
    Private v_id As Integer
    <Key()>
    Public Property Id As Integer
        Get
            Return v_id
        End Get
        Set(value As Integer)
            If v_id <> value Then
                v_id = value
                NotifyPropertyChanged(NameOf(Id))
            End If
        End Set
    End Property

    Private v_bezeichnung As String
    Public Property bezeichnung As String
        Get
            Return v_bezeichnung
        End Get
        Set(value As String)
            If v_bezeichnung <> value Then
                v_bezeichnung = value
                NotifyPropertyChanged(NameOf(bezeichnung))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The literal """" is a single double-quote character, used as the default text qualifier.
    ''' </summary>
    Private v_csv_textqualifier As String = """"
    Public Property csv_textqualifier As String
        Get
            Return v_csv_textqualifier
        End Get
        Set(value As String)
            If v_csv_textqualifier <> value Then
                v_csv_textqualifier = value
                NotifyPropertyChanged(NameOf(csv_textqualifier))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Defaults to "." for thousands and "," for csv_comma_sep. A different file layout needs both
    ''' changed together.
    ''' </summary>
    Private v_csv_thousand_sep As String = "."
    Public Property csv_thousand_sep As String
        Get
            Return v_csv_thousand_sep
        End Get
        Set(value As String)
            If v_csv_thousand_sep <> value Then
                v_csv_thousand_sep = value
                NotifyPropertyChanged(NameOf(csv_thousand_sep))
            End If
        End Set
    End Property

    Private v_csv_comma_sep As String = ","
    Public Property csv_comma_sep As String
        Get
            Return v_csv_comma_sep
        End Get
        Set(value As String)
            If v_csv_comma_sep <> value Then
                v_csv_comma_sep = value
                NotifyPropertyChanged(NameOf(csv_comma_sep))
            End If
        End Set
    End Property

    ''' <summary>
    ''' False by default; the setter only stores and notifies the value.
    ''' </summary>
    Private v_ignore_duplicates_possible As Boolean = False
    Public Property ignore_duplicates_possible As Boolean
        Get
            Return v_ignore_duplicates_possible
        End Get
        Set(value As Boolean)
            If v_ignore_duplicates_possible <> value Then
                v_ignore_duplicates_possible = value
                NotifyPropertyChanged(NameOf(ignore_duplicates_possible))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Created empty with the definition, so code can add entries at once without a null check. The
    ''' collection has no setter notification.
    ''' </summary>
    Public Overridable Property import_definition_entries As New ObservableCollection(Of bookjournal_import_definition_entry_v01)

#End Region
    ''' <summary>
    ''' Only bezeichnung is validated. For any other column the method falls through to return an
    ''' empty string, leaving v_haserrors as it was.
    ''' </summary>
    <IndexerName("ErrorItem")>
    Default Overrides ReadOnly Property Item(ByVal columnName As String) As String
        Get
            Dim errorText As String = String.Empty
            Select Case columnName
                Case NameOf(bookjournal_import_definition_v01.bezeichnung)
                    If String.IsNullOrEmpty(Me.bezeichnung) Then
                        errorText = "Bezeichnung darf nicht leer sein"
                    End If

                    'Datenfehlerkennung
                    If String.IsNullOrEmpty(errorText) Then
                        Me.v_haserrors = False
                    Else
                        Me.v_haserrors = True
                    End If
                    Me.NotifyPropertyChanged("hasErrors")
                    'Return the error string for that column.
                    Return errorText
            End Select
            ' Reached for every column except bezeichnung, whose case returns inside the Select.
            Return errorText
        End Get

    End Property
End Class
