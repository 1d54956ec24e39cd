' Holds one account's book journal as an Entity Framework entity, together with the unmapped state
' a WPF view needs for CSV import, date-range display and closing. The key bj_id is also the
' foreign key to the owning account, so each journal shares its account's key. Import state (raw
' lines, detected columns, temporary entries, file path and separators) lives only in memory and
' reset_import wipes it, while a ListCollectionView built over the same collection shows the
' persisted entries. Settable properties report changes through the base class's
' NotifyPropertyChanged, nearly all of them only when the value actually differs.
Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity
Imports System.Data.Entity.Spatial
Imports System.Windows.Data
Imports MahApps.Metro.Controls.Dialogs
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.CommandWpf


Public Class bookjournal_v01
    Inherits model_base

    Public Sub New()
        MyBase.New()

        ' Both flags already hold these values from their field defaults, so these setter calls
        ' raise no notifications.
        CanClose = True
        IsClosed = False

        ' _Collections receives the collection instances that exist at this point, after the
        ' property initializers have run. Replacing RawData or RawData_Columns through their
        ' setters later would leave this array holding the old instances, which is why
        ' reset_import clears them in place. BookjournalEntriesTemp is not in this array.
        _Collections = {
            bookjournal_entries, RawData, RawData_Columns, vcBookJournalEntries
        }

    End Sub

    ''' <summary>
    ''' Returns the import to its starting point before a new file is read. Entries, columns and
    ''' lines are cleared in place, so the instances bound in the view and held in _Collections stay
    ''' the same. The start flag drops to False and ignoring duplicates is offered again, while the
    ''' separator, group separator and text qualifier keep their current values.
    ''' </summary>
    Public Sub reset_import()
        BookjournalEntriesTemp.Clear()
        RawData_Columns.Clear()
        RawData.Clear()
        ' VB string equality treats Nothing and an empty string as equal, so this raises no
        ' FilePath notification while FilePath has never been set.
        FilePath = String.Empty
        can_import_start = False
        ignore_duplicates_possible = True
    End Sub

    ''' <summary>
    ''' Important for working of application
    ''' </summary>
    <Key()>
    <ForeignKey("nv_konto_back")>
    Public Property bj_id As Integer
        Get
            ' Key together with ForeignKey to nv_konto_back makes Entity Framework use this single
            ' column both as the primary key and as the link to the account, so there is one
            ' journal per account.
            Return v_bj_id
        End Get
        Set(value As Integer)
            If Not v_bj_id = value Then
                v_bj_id = value
                NotifyPropertyChanged("bj_id")
            End If
        End Set
    End Property
    Private v_bj_id As Integer

    Public ReadOnly Property bezeichnung As String
        Get
            ' Uses the fixed German text whenever the account navigation is not set or not loaded.
            ' Otherwise " - Journal" is appended to the account's bezeichnung, so an account named
            ' "Cash" gives "Cash - Journal".
            Return If(nv_konto_back Is Nothing, "Fehlerhaftes Journal", nv_konto_back.bezeichnung & " - Journal")
        End Get
    End Property

    ''' <summary>
    ''' Rawdata for Import from CSV-File
    ''' </summary>
    <NotMapped()>
    Public Property RawData As ObservableCollection(Of String)
        Get
            Return v_rawdata
        End Get
        Set(value As ObservableCollection(Of String))
            If Not v_rawdata Is value Then
                v_rawdata = value
                NotifyPropertyChanged("RawData")
            End If
        End Set
    End Property
    Private v_rawdata As New ObservableCollection(Of String)

    ''' <summary>
    ''' Rawdata_Columns for Import from CSV-File
    ''' </summary>
    <NotMapped()>
    Public Property RawData_Columns As ObservableCollection(Of cls_search_column_helper)
        Get
            Return v_rawdata_columns
        End Get
        Set(value As ObservableCollection(Of cls_search_column_helper))
            If Not v_rawdata_columns Is value Then
                v_rawdata_columns = value
                NotifyPropertyChanged("RawData_Columns")
            End If
        End Set
    End Property
    Private v_rawdata_columns As New ObservableCollection(Of cls_search_column_helper)

    ''' <summary>
    ''' Bookjournal_Entries_temp
    ''' </summary>
    <NotMapped()>
    Public Property BookjournalEntriesTemp As ObservableCollection(Of bookjournal_entry_v01)
        Get
            Return v_bookjournal_entries_temp
        End Get
        Set(value As ObservableCollection(Of bookjournal_entry_v01))
            If Not v_bookjournal_entries_temp Is value Then
                v_bookjournal_entries_temp = value
                NotifyPropertyChanged("BookjournalEntriesTemp")
            End If
        End Set
    End Property
    Private v_bookjournal_entries_temp As New ObservableCollection(Of bookjournal_entry_v01)

    ''' <summary>
    ''' Filepath for Import from CSV-File
    ''' </summary>
    <NotMapped()>
    Public Property FilePath As String
        Get
            Return v_filepath
        End Get
        Set(value As String)
            If Not v_filepath = value Then
                v_filepath = value
                NotifyPropertyChanged("FilePath")
            End If
        End Set
    End Property
    Private v_filepath As String

    ''' <summary>
    ''' Classic: ";"
    ''' </summary>
    <NotMapped()>
    Public Property csv_limiter As String
        Get
            Return v_csv_limiter
        End Get
        Set(value As String)
            If Not v_csv_limiter = value Then
                v_csv_limiter = value
                NotifyPropertyChanged("csv_limiter")
            End If
        End Set
    End Property
    ''' <summary>
    ''' None of the CSV settings is touched by reset_import, so a choice made for one file carries
    ''' over to the next import.
    ''' </summary>
    Private v_csv_limiter As String = ";"

    ''' <summary>
    ''' Classic: "."
    ''' </summary>
    <NotMapped()>
    Public Property csv_groupseparator As String
        Get
            Return v_csv_groupseparator
        End Get
        Set(value As String)
            If Not v_csv_groupseparator = value Then
                v_csv_groupseparator = value
                NotifyPropertyChanged("csv_groupseparator")
            End If
        End Set
    End Property
    Private v_csv_groupseparator As String = "."

    ''' <summary>
    ''' Classic: """
    ''' </summary>
    <NotMapped()>
    Public Property csv_textqualifier As String
        Get
            Return v_csv_textqualifier
        End Get
        Set(value As String)
            If Not v_csv_textqualifier = value Then
                v_csv_textqualifier = value
                NotifyPropertyChanged("csv_textqualifier")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Chr(34) is the double quote character, which avoids an escaped quote in the literal.
    ''' </summary>
    Private v_csv_textqualifier As String = Chr(34)

    ''' <summary>
    ''' Can Import begin?
    ''' </summary>
    <NotMapped()>
    Public Property can_import_start As Boolean
        Get
            Return v_can_import_start
        End Get
        Set(value As Boolean)
            If Not v_can_import_start = value Then
                v_can_import_start = value
                NotifyPropertyChanged("can_import_start")
            End If
        End Set
    End Property
    Private v_can_import_start As Boolean = False

    ''' <summary>
    ''' Can Ignore duplicates possible?
    ''' </summary>
    <NotMapped()>
    Public Property ignore_duplicates_possible As Boolean
        Get
            Return v_ignore_duplicates_possible
        End Get
        Set(value As Boolean)
            If Not v_ignore_duplicates_possible = value Then
                v_ignore_duplicates_possible = value
                NotifyPropertyChanged("ignore_duplicates_possible")
            End If
        End Set
    End Property
    Private v_ignore_duplicates_possible As Boolean = True

    <NotMapped()>
    Public Property SelectedObjects As IList(Of bookjournal_entry_v01)
        Get
            Return m_SelectedObject
        End Get
        Set(ByVal value As IList(Of bookjournal_entry_v01))
            ' Unlike the other setters this one has no equality check, so assigning the same list
            ' again still raises SelectedObjects.
            m_SelectedObject = value
            NotifyPropertyChanged("SelectedObjects")
        End Set
    End Property
    Private m_SelectedObject As IList(Of bookjournal_entry_v01)

    <NotMapped()>
    Public Property TimeFrameCurrent As Integer
        Get
            Return m_TimeFrameCurrent
        End Get
        Set(ByVal value As Integer)

            If Not m_TimeFrameCurrent = value Then
                m_TimeFrameCurrent = value
                NotifyPropertyChanged("TimeFrameCurrent")
            End If

        End Set
    End Property
    Private m_TimeFrameCurrent As Integer = 2

    ''' <summary>
    ''' An empty or Nothing argument becomes "-", the same placeholder that ShowFrom and ShowTo
    ''' start with, so the view never shows a blank. For example, SetShowDates("", "x") sets
    ''' ShowFrom to "-" and ShowTo to "x".
    ''' </summary>
    Public Sub SetShowDates(ByVal v_start As String, v_end As String)
        If v_start = "" Then v_start = "-"
        If v_end = "" Then v_end = "-"
        ShowFrom = v_start
        ShowTo = v_end
    End Sub

    <NotMapped()>
    Public Property ShowFrom As String
        Get
            Return m_showfrom
        End Get
        Set(ByVal value As String)
            If Not m_showfrom = value Then
                m_showfrom = value
                NotifyPropertyChanged("ShowFrom")
            End If
        End Set
    End Property
    Private m_showfrom As String = "-"

    <NotMapped()>
    Public Property ShowTo As String
        Get
            Return m_showto
        End Get
        Set(ByVal value As String)
            If Not m_showto = value Then
                m_showto = value
                NotifyPropertyChanged("ShowTo")
            End If
        End Set
    End Property
    Private m_showto As String = "-"

    <NotMapped()>
    Public Property ShowUnlinkedOnly As Boolean
        Get
            Return v_showunlinkedonly
        End Get
        Set(ByVal value As Boolean)
            If Not v_showunlinkedonly = value Then
                v_showunlinkedonly = value
                NotifyPropertyChanged("ShowUnlinkedOnly")
            End If
        End Set
    End Property
    Private v_showunlinkedonly As Boolean = False

    ''' <summary>
    ''' Bezug zu Konto
    ''' </summary>
    Public Overridable Property nv_konto_back As konto_v01

    ''' <summary>
    ''' Bookjournal_entries
    ''' </summary>
    Public Overridable Property bookjournal_entries As New ObservableCollection(Of bookjournal_entry_v01)

    ''' <summary>
    ''' Bookjournal_entries
    ''' </summary>
    <NotMapped()>
    Public Property vcBookJournalEntries As New System.Windows.Data.ListCollectionView(bookjournal_entries)

    ''' <summary>
    ''' Raises a change for the bookjournal_entries property itself. The ObservableCollection
    ''' already reports adds and removes, so this serves bindings that must re-read the whole
    ''' property. vcBookJournalEntries wraps the instance created at construction and is not rebuilt
    ''' here.
    ''' </summary>
    Public Sub bookjournal_entries_updated()
        NotifyPropertyChanged("bookjournal_entries")
    End Sub

    Default Public Overrides ReadOnly Property ErrorItem(columnName As String) As String
        Get

            ' No column ever reports an error, because the indexer returns an empty string for
            ' every columnName.
            Dim result As String = String.Empty

            Return result

        End Get

    End Property

    ''' <summary>
    ''' CanExecute re-reads CanClose on each query. The False argument is MvvmLight's
    ''' keepTargetAlive, so the command refers to its Close target through a weak reference.
    ''' </summary>
    <NotMapped()>
    Public Property cmdClose As New RelayCommand(AddressOf Close, Function() CanClose, False)

    <NotMapped()>
    Public Property IsClosed As Boolean
        Get
            Return _isclosed
        End Get
        Set(value As Boolean)
            If Not _isclosed = value Then
                _isclosed = value
                NotifyPropertyChanged("IsClosed")
            End If
        End Set
    End Property
    Dim _isclosed As Boolean

    <NotMapped()>
    Public Property CanClose As Boolean
        Get
            Return _CanClose
        End Get
        Set(value As Boolean)
            If Not _CanClose = value Then
                _CanClose = value
                NotifyPropertyChanged("CanClose")
            End If
        End Set
    End Property
    Private _CanClose As Boolean = True

    Public Sub Close()
        IsClosed = True
        ' The setter raises IsClosed on a change, and this line raises it once more for
        ' bindings. It also fires when the journal was already closed.
        NotifyPropertyChanged("IsClosed")
    End Sub
End Class
