Imports System.Collections.ObjectModel
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity
Imports System.Data.Entity.ModelConfiguration.Conventions
Imports System.Windows.Data

''' <summary>
''' Verbindet das Buchjournal mit dem Objekt.
''' Mach das Objekt nötig? Reicht nicht die Verbindung?
''' Außerdem kann damit dann eine Verbindung zu einer einzifügenden Transaktion hergestellt werden:
''' Was soll diese --> Einzeln / Wiederholend (Monatlich oder dergleichen) / Zeitraum
'''                     Verbindung (Umsatzbuchung / Übertragung Konto zu Konto / Tilgung / Differenzbuchung) 
'''                     --> Die diversen Verbindungen müssen dann nur separat iniziert werden.
'''     
''' Evtl. Zuweisung Budget 2 Cat --> Budget passt hier wohl nicht rein. Welches "l_enthält"  ist auszuwählen?
''' --> Es muss evtl. dann auch die verbindung zu den Kategoriebuchung mit Budgets versehen werden.
''' --> Was ist, wenn die Kategoriebuchungen nicht übertragen werden können? --> "Bleibt dann bei Kategorien ohne Budget hängen"
''' --> Bei den "großen" Kategoriebuchung wird das dann auch etwas schwieriger, dazu sollte es aber Rückfragen geben.
''' --> Sinnvoll wäre, dass man das Budgetjournal vom letzten Jahr raussucht ... Wenn gleiche Buchung, dann wird gleiches budget genommen ... 
'''     Beim Betrachten der Ausgaben des Vorjahres sollte der Umsatz dann entfernt bleiben? Weil dann nach Budget geschaut wird.
'''     Ist sonst unklar: Soll der Umsatz nochzugebucht werden? Soll Budget falsch aufgeteilt werden?
'''     PROBLEM: Das kann dazu führen, dass normale Ausgaben mit Budget verbucht werden, obwohl sie nicht im Budget-Raum liegen, sondern zB aufs Sparbuch gehen.
''' </summary>
''' <remarks>
''' Für Nicht-Transfer:
''' --> Einzelne Kategorie:             Summe aller Untereinheiten = Summe oberste Kategorie
''' --> Mehrere Kategorien:             Summe beider mehrerer Kategorien = Summe des Buchungsjournals
''' --> Alle Kategorien:                Summe der Kategorien = Summe des Buchungsjournals
''' </remarks>
Public Class bookjournal_v01
    Inherits model_base

    ''' <summary>
    ''' Property initializers such as bookjournal_entries and vcBookJournalEntries run after
    ''' MyBase.New and before the rest of this body, so the collections listed below already exist
    ''' here.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Both values equal the field defaults, so the setters raise no change events here.
        CanClose = True
        IsClosed = False
        ' The array keeps the instances present now. If one of these properties is later given a
        ' new collection, the array still holds the old one. BookjournalEntriesTemp is not among
        ' them.
        _Collections = {bookjournal_entries, RawData, RawData_Columns, vcBookJournalEntries}
    End Sub
    'Löscht die temporären Daten
    Public Sub reset_import()
        ' The collections are cleared in place rather than replaced, so bindings and the array
        ' from the constructor keep the same instances.
        BookjournalEntriesTemp.Clear()
        RawData_Columns.Clear()
        RawData.Clear()
        ' VB string comparison treats Nothing and String.Empty as equal, so going from the initial
        ' Nothing to String.Empty raises no FilePath change.
        FilePath = String.Empty

        can_import_start = False
        ' This is the field default, so after a reset the import flags match a new journal.
        ignore_duplicates_possible = True
    End Sub

    '''/// <summary>
    '''/// The standard key with the mapping to the Accounts ... 
    '''/// </summary>
    <Key()>
    <ForeignKey("nv_konto_back")>
    Public Property bj_id As Integer
        Get
            ' bj_id is both the key and the foreign key to nv_konto_back, so it is the account's
            ' own key and each account has at most one journal.
            Return v_bj_id
        End Get
        Set(value As Integer)
            If v_bj_id <> value Then
                v_bj_id = value
                NotifyPropertyChanged("bj_id")
            End If
        End Set
    End Property
    Private v_bj_id As Integer
    ' Es wird die Bezeichnung des Kontos gebraucht, damit das Zeugs im Combobox funtioniert
    ' m.b.M.: Problem bei nv_konto_back_bezeichnung.
    ' Dennoch darf dieses Ding nciht wie ein Buch angezeigt werden.
    Public ReadOnly Property bezeichnung As String
        Get
            ' Without a loaded account this returns the fixed text instead of failing on Nothing.
            ' The value is built on each read and raises no change event of its own.
            If nv_konto_back Is Nothing Then
                Return "Fehlerhaftes Journal"
            Else
                Return nv_konto_back.bezeichnung & " - Journal"
            End If
        End Get
    End Property

    <NotMapped>
    Public Property RawData As ObservableCollection(Of String)
        Get
            Return v_rawdata
        End Get
        Set(value As ObservableCollection(Of String))
            ' The check compares references. Assigning the same collection raises nothing, but a
            ' different one with equal content still does.
            If v_rawdata IsNot value Then
                v_rawdata = value
                NotifyPropertyChanged("RawData")
            End If
        End Set
    End Property
    Private v_rawdata As New ObservableCollection(Of String)
    <NotMapped>
    Public Property RawData_Columns As ObservableCollection(Of cls_search_column_helper)
        Get
            Return v_rawdata_columns
        End Get
        Set(value As ObservableCollection(Of cls_search_column_helper))
            If v_rawdata_columns IsNot value Then
                v_rawdata_columns = value
                NotifyPropertyChanged("RawData_Columns")
            End If
        End Set
    End Property
    Private v_rawdata_columns As New ObservableCollection(Of cls_search_column_helper)
    <NotMapped>
    Public Property BookjournalEntriesTemp As ObservableCollection(Of bookjournal_entry_v01)
        Get
            Return v_bookjournal_entries_temp
        End Get
        Set(value As ObservableCollection(Of bookjournal_entry_v01))
            If v_bookjournal_entries_temp IsNot value Then
                v_bookjournal_entries_temp = value
                NotifyPropertyChanged("BookjournalEntriesTemp")
            End If
        End Set
    End Property
    Private v_bookjournal_entries_temp As New ObservableCollection(Of bookjournal_entry_v01)
    <NotMapped>
    Public Property FilePath As String
        Get
            Return v_filepath
        End Get
        Set(value As String)
            If v_filepath <> value Then
                v_filepath = value
                NotifyPropertyChanged("FilePath")
            End If
        End Set
    End Property
    Private v_filepath As String
    <NotMapped()>
    Public Property csv_limiter As String
        Get
            Return v_csv_limiter
        End Get
        Set(value As String)
            If v_csv_limiter <> value Then
                v_csv_limiter = value
                NotifyPropertyChanged("csv_limiter")
            End If
        End Set
    End Property
    ''' <summary>
    ''' These settings are NotMapped, so they are not stored. A reloaded journal starts again from
    ''' ";", "." and a single double-quote character.
    ''' </summary>
    Private v_csv_limiter As String = ";"
    <NotMapped()>
    Public Property csv_groupseparator As String
        Get
            Return v_csv_groupseparator
        End Get
        Set(value As String)
            If v_csv_groupseparator <> value Then
                v_csv_groupseparator = value
                NotifyPropertyChanged("csv_groupseparator")
            End If
        End Set
    End Property
    Private v_csv_groupseparator As String = "."
    <NotMapped()>
    Public Property csv_textqualifier As String
        Get
            Return v_csv_textqualifier
        End Get
        Set(value As String)
            If v_csv_textqualifier <> value Then
                v_csv_textqualifier = value
                NotifyPropertyChanged("csv_textqualifier")
            End If
        End Set
    End Property
    Private v_csv_textqualifier As String = """"
    <NotMapped>
    Public Property can_import_start As Boolean
        Get
            Return v_can_import_start
        End Get
        Set(value As Boolean)
            If v_can_import_start <> value Then
                v_can_import_start = value
                NotifyPropertyChanged("can_import_start")
            End If
        End Set
    End Property
    Private v_can_import_start As Boolean = False
    <NotMapped>
    Public Property ignore_duplicates_possible As Boolean
        Get
            Return v_ignore_duplicates_possible
        End Get
        Set(value As Boolean)
            If v_ignore_duplicates_possible <> value Then
                v_ignore_duplicates_possible = value
                NotifyPropertyChanged("ignore_duplicates_possible")
            End If
        End Set
    End Property
    Private v_ignore_duplicates_possible As Boolean = True
    <NotMapped>
    Public Property SelectedObjects As IList(Of bookjournal_entry_v01)
        Get
            Return m_SelectedObject
        End Get
        Set(ByVal _user As IList(Of bookjournal_entry_v01))
            ' There is no equality check here, so every assignment raises an event, even with the
            ' same list.
            m_SelectedObject = _user
            NotifyPropertyChanged("SelectedObjects")
        End Set
    End Property
    Private m_SelectedObject As IList(Of bookjournal_entry_v01)

    <NotMapped>
    Public Property TimeFrameCurrent As Integer
        Get
            Return m_TimeFrameCurrent
        End Get
        Set(value As Integer)
            If m_TimeFrameCurrent <> value Then
                m_TimeFrameCurrent = value
                NotifyPropertyChanged("TimeFrameCurrent")
            End If
        End Set
    End Property
    Private m_TimeFrameCurrent As Integer = 2
    Public Sub SetShowDates(ByVal v_start As String, ByVal v_end As String)
        ' The = "" test is also true for Nothing, so both arrive as "-", the placeholder the
        ' fields start with. For example, SetShowDates("x", "") gives ShowFrom "x" and ShowTo "-".
        If v_start = "" Then
            v_start = "-"
        End If
        If v_end = "" Then
            v_end = "-"
        End If
        ShowFrom = v_start
        ShowTo = v_end
    End Sub
    <NotMapped>
    Public Property ShowFrom As String
        Get
            Return m_showfrom
        End Get
        Set(value As String)
            If m_showfrom <> value Then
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
        Set(value As String)
            If m_showto <> value Then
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
        Set(value As Boolean)
            If v_showunlinkedonly <> value Then
                v_showunlinkedonly = value
                NotifyPropertyChanged("ShowUnlinkedOnly")
            End If
        End Set
    End Property
    Private v_showunlinkedonly As Boolean = False

    '''/// <summary>
    '''/// Es wäre einfach unendlich nervig, jedes Mal zum Konto rüber zu gehen!!!!
    '''/// </summary>
    Public Overridable Property nv_konto_back As konto_v01

    ''' <summary>
    ''' Overridable lets Entity Framework place a lazy-loading proxy here. The initializer gives a
    ''' new journal an empty collection instead of Nothing.
    ''' </summary>
    Public Overridable Property bookjournal_entries As New ObservableCollection(Of bookjournal_entry_v01)

    <NotMapped()>
    Public Property vcBookJournalEntries As New ListCollectionView(bookjournal_entries)
    ''' <summary>
    ''' This raises the change for bookjournal_entries, whose auto-property has no notification of
    ''' its own.
    ''' </summary>
    Public Sub bookjournal_entries_updated()
        NotifyPropertyChanged("bookjournal_entries")
    End Sub
    Default Public Overrides ReadOnly Property ErrorItem(ByVal columnName As String) As String
        Get
            ' Each error lookup also raises ValidStatus, so the shown validity is refreshed
            ' together with every field error.
            NotifyPropertyChanged("ValidStatus")
            Return GetPropertyValidationError(columnName)
        End Get
    End Property
    <NotMapped()>
    Property cmdClose As New GalaSoft.MvvmLight.CommandWpf.RelayCommand(AddressOf Close, Function() CanClose)
    <NotMapped()>
    Public Property IsClosed As Boolean
        Get
            Return _isclosed
        End Get
        Set(value As Boolean)
            If _isclosed <> value Then
                _isclosed = value
                NotifyPropertyChanged("IsClosed")
            End If
        End Set
    End Property
    Private _isclosed As Boolean
    <NotMapped()>
    Public Property CanClose As Boolean
        Get
            Return _CanClose
        End Get
        Set(value As Boolean)
            If _CanClose <> value Then
                _CanClose = value
                NotifyPropertyChanged("CanClose")
            End If
        End Set
    End Property
    Private _CanClose As Boolean = True
    Public Sub Close()
        IsClosed = True
        ' The setter raises IsClosed on a change, and this line raises it once more, even when
        ' IsClosed was already True.
        NotifyPropertyChanged("IsClosed")
    End Sub

End Class
