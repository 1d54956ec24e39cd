' Holds one account journal: the entity-mapped key, the parent account and the entry collection,
' plus unmapped state for a CSV import, a list filter and closing. The CSV import keeps its state
' in RawData, RawData_Columns and BookjournalEntriesTemp, together with the delimiter settings and
' two flags, and reset_import returns that state to its starting values. The stored entries are
' exposed through bookjournal_entries and a ListCollectionView built over that same instance. The
' constructor registers the collection instances in the inherited _Collections array. Every setter
' notifies through NotifyPropertyChanged, and most notify only when the value actually changes.
Imports System.Collections.ObjectModel
Imports GalaSoft.MvvmLight.CommandWpf
Imports System.Windows.Input

Public Class bookjournal_v01
    Inherits model_base


#Region "CTOR"

    ''' <summary>
    ''' Field initializers have already run by the time this body runs, so every collection placed
    ''' in _Collections below is non-null. CanClose and IsClosed are set to the same values their
    ''' fields start with.
    ''' </summary>
    Public Sub New()
        Me.CanClose = True
        Me.IsClosed = False
        ' The array keeps the instances that exist right now. If one of these properties is later
        ' given a new collection, the array still holds the old one.
        Me._Collections = New System.Collections.Specialized.INotifyCollectionChanged() {Me.bookjournal_entries, Me.RawData, Me.RawData_Columns, Me.vcBookJournalEntries}
    End Sub

#End Region

#Region "DBDATA"

    ''' <summary>
    ''' Clears the import collections in place rather than replacing them, so any binding to those
    ''' instances stays attached. It restores FilePath and both flags to their starting values but
    ''' leaves the delimiter, group separator and text qualifier as the user set them.
    ''' </summary>
    Public Sub reset_import()
        Me.BookjournalEntriesTemp.Clear()
        Me.RawData_Columns.Clear()
        Me.RawData.Clear()
        Me.FilePath = String.Empty
        Me.can_import_start = False
        Me.ignore_duplicates_possible = True


    End Sub

    Private v_bj_id As Integer
    ''' <summary>
    ''' The key doubles as the foreign key to nv_konto_back, so a journal shares its key value with
    ''' its parent account.
    ''' </summary>
    <System.ComponentModel.DataAnnotations.Key, System.ComponentModel.DataAnnotations.Schema.ForeignKey("nv_konto_back")>
    Public Property bj_id As Integer
        Get
            Return v_bj_id
        End Get
        Set(value As Integer)
            If v_bj_id <> value Then
                v_bj_id = value
                Me.NotifyPropertyChanged("bj_id")
            End If
        End Set
    End Property

    Public ReadOnly Property bezeichnung As String
        Get
            ' With no parent loaded, a fixed text is returned; otherwise the account's bezeichnung
            ' is used with a suffix appended.
            If Me.nv_konto_back Is Nothing Then Return "Fehlerhaftes Journal"
            Return Me.nv_konto_back.bezeichnung & " - Journal"
        End Get
    End Property
#End Region

#Region "CSV Temporay"

    ''' <summary>
    ''' Raw text lines from the file being imported; not stored in the database.
    ''' </summary>
    Private v_rawdata As New ObservableCollection(Of String)
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property RawData As ObservableCollection(Of String)
        Get
            Return v_rawdata
        End Get
        Set(value As ObservableCollection(Of String))
            If v_rawdata IsNot value Then
                v_rawdata = value
                Me.NotifyPropertyChanged("RawData")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Column descriptions for the raw CSV data, used only during an import.
    ''' </summary>
    Private v_rawdata_columns As New ObservableCollection(Of cls_search_column_helper)
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property RawData_Columns As ObservableCollection(Of cls_search_column_helper)
        Get
            Return v_rawdata_columns
        End Get
        Set(value As ObservableCollection(Of cls_search_column_helper))
            If v_rawdata_columns IsNot value Then
                v_rawdata_columns = value
                Me.NotifyPropertyChanged("RawData_Columns")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Entries read from the file that have not yet been added to bookjournal_entries.
    ''' </summary>
    Private v_bookjournal_entries_temp As New ObservableCollection(Of bookjournal_entry_v01)
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property BookjournalEntriesTemp As ObservableCollection(Of bookjournal_entry_v01)
        Get
            Return v_bookjournal_entries_temp
        End Get
        Set(value As ObservableCollection(Of bookjournal_entry_v01))
            If v_bookjournal_entries_temp IsNot value Then
                v_bookjournal_entries_temp = value
                Me.NotifyPropertyChanged("BookjournalEntriesTemp")
            End If
        End Set
    End Property

    Private v_filepath As String
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property FilePath As String
        Get
            Return v_filepath
        End Get
        Set(value As String)
            ' VB string <> treats Nothing and "" as equal, so switching FilePath between Nothing
            ' and String.Empty raises no notification.
            If v_filepath <> value Then
                v_filepath = value
                Me.NotifyPropertyChanged("FilePath")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The defaults are a semicolon field delimiter, a dot group separator and a single
    ''' double-quote character as the text qualifier.
    ''' </summary>
    Private v_csv_limiter As String = ";"
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property csv_limiter As String
        Get
            Return v_csv_limiter
        End Get
        Set(value As String)
            If v_csv_limiter <> value Then
                v_csv_limiter = value
                Me.NotifyPropertyChanged("csv_limiter")
            End If
        End Set
    End Property

    Private v_csv_groupseparator As String = "."
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property csv_groupseparator As String
        Get
            Return v_csv_groupseparator
        End Get
        Set(value As String)
            If v_csv_groupseparator <> value Then
                v_csv_groupseparator = value
                Me.NotifyPropertyChanged("csv_groupseparator")
            End If
        End Set
    End Property

    Private v_csv_textqualifier As String = """"
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property csv_textqualifier As String
        Get
            Return v_csv_textqualifier
        End Get
        Set(value As String)
            If v_csv_textqualifier <> value Then
                v_csv_textqualifier = value
                Me.NotifyPropertyChanged("csv_textqualifier")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts False and is set back to False by reset_import.
    ''' </summary>
    Private v_can_import_start As Boolean = False
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property can_import_start As Boolean
        Get
            Return v_can_import_start
        End Get
        Set(value As Boolean)
            If v_can_import_start <> value Then
                v_can_import_start = value
                Me.NotifyPropertyChanged("can_import_start")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts True and is set back to True by reset_import.
    ''' </summary>
    Private v_ignore_duplicates_possible As Boolean = True
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property ignore_duplicates_possible As Boolean
        Get
            Return v_ignore_duplicates_possible
        End Get
        Set(value As Boolean)
            If v_ignore_duplicates_possible <> value Then
                v_ignore_duplicates_possible = value
                Me.NotifyPropertyChanged("ignore_duplicates_possible")
            End If
        End Set
    End Property

#End Region

#Region "SELECTION"
    ''' <summary>
    ''' Stores the list reference it is given without copying it.
    ''' </summary>
    Private m_SelectedObject As IList(Of bookjournal_entry_v01)
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property SelectedObjects As IList(Of bookjournal_entry_v01)
        Get
            Return m_SelectedObject
        End Get
        Set(ByVal value As IList(Of bookjournal_entry_v01))
            ' Unlike the other setters, this one notifies even when the same list is assigned
            ' again.
            m_SelectedObject = value
            Me.NotifyPropertyChanged("SelectedObjects")
        End Set
    End Property

#End Region

#Region "FILTER"

    ''' <summary>
    ''' Starts at 2 and is only stored and notified here.
    ''' </summary>
    Private m_TimeFrameCurrent As Integer = 2
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property TimeFrameCurrent As Integer
        Get
            Return Me.m_TimeFrameCurrent
        End Get
        Set(value As Integer)
            If Me.m_TimeFrameCurrent <> value Then
                Me.m_TimeFrameCurrent = value
                Me.NotifyPropertyChanged("TimeFrameCurrent")
            End If
        End Set
    End Property

    ''' <summary>
    ''' An empty or Nothing argument becomes "-", the same placeholder ShowFrom and ShowTo start
    ''' with. For example, SetShowDates("", "31.12.") sets ShowFrom to "-" and ShowTo to "31.12.".
    ''' </summary>
    Public Sub SetShowDates(v_start As String, v_end As String)
        If v_start = "" Then v_start = "-"
        If v_end = "" Then v_end = "-"
        Me.ShowFrom = v_start
        Me.ShowTo = v_end
    End Sub

    Private m_showfrom As String = "-"
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property ShowFrom As String
        Get
            Return Me.m_showfrom
        End Get
        Set(value As String)
            If Me.m_showfrom <> value Then
                Me.m_showfrom = value
                Me.NotifyPropertyChanged("ShowFrom")
            End If
        End Set
    End Property

    Private m_showto As String = "-"
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property ShowTo As String
        Get
            Return Me.m_showto
        End Get
        Set(value As String)
            If Me.m_showto <> value Then
                Me.m_showto = value
                Me.NotifyPropertyChanged("ShowTo")
            End If
        End Set
    End Property

    Private v_showunlinkedonly As Boolean = False
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property ShowUnlinkedOnly As Boolean
        Get
            Return Me.v_showunlinkedonly
        End Get
        Set(value As Boolean)
            If Me.v_showunlinkedonly <> value Then
                Me.v_showunlinkedonly = value
                Me.NotifyPropertyChanged("ShowUnlinkedOnly")
            End If
        End Set
    End Property

#End Region

#Region "Parent"

    Public Overridable Property nv_konto_back As konto_v01
#End Region

#Region "CHILD"

    ''' <summary>
    ''' Declared before vcBookJournalEntries, so it is already filled when the view's initializer
    ''' reads it.
    ''' </summary>
    Public Overridable Property bookjournal_entries As New ObservableCollection(Of bookjournal_entry_v01)


#Region "VCettel"

    ''' <summary>
    ''' The view wraps the collection instance held when this initializer runs. Assigning a
    ''' different collection to bookjournal_entries later does not move the view onto it.
    ''' </summary>
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property vcBookJournalEntries As System.Windows.Data.ListCollectionView = New System.Windows.Data.ListCollectionView(Me.bookjournal_entries)


#End Region


    ''' <summary>
    ''' The auto-property raises nothing by itself, so callers use this method to tell bindings to
    ''' re-read bookjournal_entries.
    ''' </summary>
    Public Sub bookjournal_entries_updated()
        Me.NotifyPropertyChanged("bookjournal_entries")
    End Sub

#End Region

#Region "ERROR"

    ''' <summary>
    ''' Returns an empty string for every column, so no validation error is ever reported for a
    ''' journal.
    ''' </summary>
    Default Public Overrides ReadOnly Property ErrorItem(ByVal columnName As String) As String
        Get
            Dim m_error As String = String.Empty

            Return m_error

        End Get
    End Property

#End Region


#Region "Close"

    Private v_isclosed As Boolean

    ''' <summary>
    ''' Runs Close and is enabled only while CanClose is True.
    ''' </summary>
    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property cmdClose As RelayCommand = New RelayCommand(AddressOf Close, Function() Me.CanClose, False)


    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property IsClosed As Boolean
        Get
            Return v_isclosed
        End Get
        Set
            If v_isclosed <> Value Then
                v_isclosed = Value
                Me.NotifyPropertyChanged("IsClosed")
            End If
        End Set
    End Property

    <System.ComponentModel.DataAnnotations.Schema.NotMapped>
    Public Property CanClose As Boolean
        Get
            Return v_CanClose
        End Get
        Set
            If v_CanClose <> Value Then
                v_CanClose = Value
                Me.NotifyPropertyChanged("CanClose")
            End If
        End Set
    End Property
    Private v_CanClose As Boolean = True

    Public Sub Close()
        Me.IsClosed = True
        ' This explicit call fires even when IsClosed was already True, a case in which the setter
        ' stays silent. Listeners therefore hear about every call to Close.
        Me.NotifyPropertyChanged("IsClosed")
    End Sub

#End Region

#Region "System"

#End Region

End Class
