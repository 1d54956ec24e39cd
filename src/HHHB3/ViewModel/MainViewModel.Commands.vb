' Builds the collections and actions behind the main window: the special-folder shortcuts, the
' recently used database list, the about texts, creating a new database, backup rotation and the
' balancer's account and person selection. The recent-database entries live in one observable
' collection read from an XML file under the user's roaming application data folder. Three
' ListCollectionViews sit over that collection, two of them filtered by pinned state. Each pin,
' unpin or removal writes the list back through save_lastdb_to_file. InitLastUsedDBs has to run
' before the collection-changed handler or the pin methods, because they use the views it creates.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Shell
Imports GalaSoft.MvvmLight.CommandWpf
Imports HHHB3.HHHB3.ViewModel
Imports MahApps.Metro.Controls.Dialogs

Namespace HHHB3.ViewModel
Partial Public Class MainViewModel
    Inherits GalaSoft.MvvmLight.ViewModelBase

#Region "special folders section"
    ''' <summary>
    ''' Appends the entries in a fixed order and wraps the list in a new view. Entries are added,
    ''' not replaced, so each call adds another full set. The backup folder entry is listed only
    ''' when a backup runs at startup or at shutdown.
    ''' </summary>
    Private Sub InitSpecialFolders()
        With Me.__specialfolders

            .Add(New cls_specialfolderitem With {.FolderName = "Desktop", .FolderPath = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), .FolderPicture = mod_help.FindResourceImage("Desktop")})
            .Add(New cls_specialfolderitem With {.FolderName = "Dokumente", .FolderPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal), .FolderPicture = mod_help.FindResourceImage("DocumentFolder")})
            ' GetFolderPath returns an empty string for MyComputer, so this entry, like the last
            ' one, has an empty FolderPath.
            .Add(New cls_specialfolderitem With {.FolderName = "Dieser Computer", .FolderPath = Environment.GetFolderPath(Environment.SpecialFolder.MyComputer), .FolderPicture = mod_help.FindResourceImage("Computer")})
            If Me.SettingsCurrent.backup_onstartup = True OrElse Me.SettingsCurrent.backup_onshutdown = True Then
                .Add(New cls_specialfolderitem With {.FolderName = "Backupordner", .FolderPath = Me.SettingsCurrent.backup_path, .FolderPicture = mod_help.FindResourceImage("BackupFolder")})

            End If
            .Add(New cls_specialfolderitem With {.FolderName = "Durchsuchen", .FolderPath = "", .FolderPicture = mod_help.FindResourceImage("SearchFile")})

        End With

        Me.SpecialFolders = New ListCollectionView(Me.__specialfolders)
    End Sub
#End Region
#Region "Lastuseddbs"
    ''' <summary>
    ''' Supplies the PinnedDBs and UnPinnedDBs predicates that split the list into the pinned and
    ''' unpinned views.
    ''' </summary>
    Private fil_lastuseddbs As New cls_filter_lastuseddb
    ''' <summary>
    ''' This is the single source for all three views. Because the field is WithEvents, assigning a
    ''' new collection to it in InitLastUsedDBs moves __LastUsedDBs_CollectionChanged onto that new
    ''' collection.
    ''' </summary>
    Private WithEvents __LastUsedDBs As New ObservableCollection(Of cls_lastdb)

    ''' <summary>
    ''' These view properties raise no property-changed notice when set. A binding that has already
    ''' read one keeps the old view until it reads the property again.
    ''' </summary>
    Private _LastUsedDBs_pinned As ListCollectionView

    Public Property LastUsedDBs_pinned As ListCollectionView
        Get
            Return _LastUsedDBs_pinned
        End Get
        Set(value As ListCollectionView)
            _LastUsedDBs_pinned = value
        End Set
    End Property

    Private _LastUsedDBs_unpinned As ListCollectionView

    Public Property LastUsedDBs_unpinned As ListCollectionView
        Get
            Return _LastUsedDBs_unpinned
        End Get
        Set(value As ListCollectionView)
            _LastUsedDBs_unpinned = value
        End Set
    End Property

    Private _LastUsedDBs As ListCollectionView

    Public Property LastUsedDBs As ListCollectionView
        Get
            Return _LastUsedDBs
        End Get
        Set(value As ListCollectionView)
            _LastUsedDBs = value
        End Set
    End Property

    Private Sub InitLastUsedDBs()
        ' The old collection is cleared while the handler still watches it. Clear raises a Reset,
        ' not a Remove, so this does not trigger a save.
        Me.__LastUsedDBs.Clear()
        Me.__LastUsedDBs = get_lastdbs_from_file()

        ' get_lastdbs_from_file returns Nothing when the file was missing, is empty, has another
        ' root, or fails to load. An empty list stands in for all of those cases.
        If __LastUsedDBs Is Nothing Then

            Me.__LastUsedDBs = New ObservableCollection(Of cls_lastdb)

        End If
        ' Each view is its own ListCollectionView over the same collection, so each keeps its own
        ' current item. The pinned and unpinned views filter by the predicates, while LastUsedDBs
        ' shows every entry.
        Me.LastUsedDBs_pinned = New ListCollectionView(Me.__LastUsedDBs)
        With Me.LastUsedDBs_pinned
            .Filter = New Predicate(Of Object)(AddressOf Me.fil_lastuseddbs.PinnedDBs)
        End With
        Me.LastUsedDBs_unpinned = New ListCollectionView(Me.__LastUsedDBs)
        With Me.LastUsedDBs_unpinned
            .Filter = New Predicate(Of Object)(AddressOf Me.fil_lastuseddbs.UnPinnedDBs)
        End With

        Me.LastUsedDBs = New ListCollectionView(Me.__LastUsedDBs)

        ' On an empty view, MoveCurrentToFirst leaves no current item and returns False.
        Me.LastUsedDBs_pinned.MoveCurrentToFirst()
        Me.LastUsedDBs_unpinned.MoveCurrentToFirst()
        Me.LastUsedDBs.MoveCurrentToFirst()

    End Sub

    ''' <summary>
    ''' Only Remove actions are handled here, so adds, replaces and resets neither move the
    ''' selection nor save. After a removal, each view steps to the next item. If it runs past the
    ''' end, it steps back onto the last item. Example: with two items and the second current,
    ''' MoveCurrentToNext goes past the end and returns False, and MoveCurrentToPrevious lands on
    ''' the second item again.
    ''' </summary>
    Private Sub __LastUsedDBs_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles __LastUsedDBs.CollectionChanged
        If e.Action = NotifyCollectionChangedAction.Remove Then
            If Me.LastUsedDBs.MoveCurrentToNext = False Then
                Me.LastUsedDBs.MoveCurrentToPrevious()
            End If
            If Me.LastUsedDBs_pinned.MoveCurrentToNext = False Then
                Me.LastUsedDBs_pinned.MoveCurrentToPrevious()
            End If
            If Me.LastUsedDBs_unpinned.MoveCurrentToNext = False Then
                Me.LastUsedDBs_unpinned.MoveCurrentToPrevious()
            End If
            ' The list is saved after every removal from the collection, whatever caused it.
            Me.save_lastdb_to_file()
        End If
    End Sub
#End Region
#Region "about section"
    ''' <summary>
    ''' The about properties are set once by AboutLoad from the assembly information, and their
    ''' setters raise no change notice.
    ''' </summary>
    Private _AppTitle As String

    Public Property AppTitle As String
        Get
            Return _AppTitle
        End Get
        Set(value As String)
            _AppTitle = value
        End Set
    End Property

    Private _AppProductname As String

    Public Property AppProductname As String
        Get
            Return _AppProductname
        End Get
        Set(value As String)
            _AppProductname = value
        End Set
    End Property

    Private _AppVersion As String

    Public Property AppVersion As String
        Get
            Return _AppVersion
        End Get
        Set(value As String)
            _AppVersion = value
        End Set
    End Property

    Private _AppCopyright As String

    Public Property AppCopyright As String
        Get
            Return _AppCopyright
        End Get
        Set(value As String)
            _AppCopyright = value
        End Set
    End Property

    Private _AppVendor As String

    Public Property AppVendor As String
        Get
            Return _AppVendor
        End Get
        Set(value As String)
            _AppVendor = value
        End Set
    End Property

    Private _AppDescription As String

    Public Property AppDescription As String
        Get
            Return _AppDescription
        End Get
        Set(value As String)
            _AppDescription = value
        End Set
    End Property

    Private Sub AboutLoad()

        ' An empty assembly title falls back to the assembly name without its last extension. For
        ' example, "HHHB3" stays "HHHB3", while a name such as "Foo.Bar" would give "Foo".
        If My.Application.Info.Title <> "" Then
            AppTitle = My.Application.Info.Title
        Else
            AppTitle = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If

        AppProductname = My.Application.Info.ProductName
        AppVersion = My.Application.Info.Version.ToString

        AppCopyright = My.Application.Info.Copyright
        AppVendor = My.Application.Info.CompanyName
        AppDescription = My.Application.Info.Description
    End Sub
#End Region
#Region "database section"


    ''' <summary>
    ''' This does not create or open the file. It only asks for a path with a WinForms save dialog
    ''' and stores it in the registry under db_lastused. The chosen path is passed on only through
    ''' that registry value. Cancelling the dialog or getting an empty name changes nothing.
    ''' </summary>
    Private Sub NewDatabase(Optional v_filename As String = "")
        Dim fd As New System.Windows.Forms.SaveFileDialog

        With fd
            If v_filename <> "" Then
                ' A given name gets the extension appended, so "Haushalt" is offered as
                ' "Haushalt.hhdb3". With no name, the dialog starts with an empty file name.
                .FileName = v_filename & ".hhdb3"
            End If

            .Filter = DbFileFilter
            .Title = "Datenbank erstellen"
        End With

        If fd.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            If fd.FileName <> "" Then
                ' The registry value is logged before and after writing, so the log shows the
                ' switch from the old path to the new one.
                cls_logger.v_logger.Info("DBLastUsed before: " & mod_help.GetValueFromRegistryKey("db_lastused"))
                mod_help.SetValueFromRegistryKey("db_lastused", fd.FileName)
                cls_logger.v_logger.Info("DBLastUsed after: " & mod_help.GetValueFromRegistryKey("db_lastused"))

                If Not mod_help.isRestart Then
                    ' A new instance of the executable is started unless isRestart is set.
                    ' Environment.Exit then ends this process at once, so nothing after this call
                    ' in any caller runs.
                    Process.Start(Application.ResourceAssembly.Location)
                End If

                Environment.Exit(0)
            End If

        End If

    End Sub

    ''' <summary>
    ''' The flag is set between BeginEdit and EndEdit. Then the filters are assigned again, because
    ''' a ListCollectionView applies its filter when the filter is set or refreshed, not when a
    ''' property of an item changes. Reassigning the filters is what moves the entry from the
    ''' unpinned view to the pinned one.
    ''' </summary>
    Private Sub AddDB2Fav(v_db As cls_lastdb)

        If v_db IsNot Nothing Then

            With v_db
                .BeginEdit()
                .pinned = True
                .EndEdit()
            End With

            With Me.LastUsedDBs_pinned
                .Filter = New Predicate(Of Object)(AddressOf Me.fil_lastuseddbs.PinnedDBs)
            End With
            With Me.LastUsedDBs_unpinned
                .Filter = New Predicate(Of Object)(AddressOf Me.fil_lastuseddbs.UnPinnedDBs)
            End With

            ' Each view's current item is reset to its first entry, since the previous current
            ' item may have left that view.
            Me.LastUsedDBs_pinned.MoveCurrentToFirst()
            Me.LastUsedDBs_unpinned.MoveCurrentToFirst()

            Me.save_lastdb_to_file()
        End If

    End Sub

    ''' <summary>
    ''' Unpinning mirrors AddDB2Fav, but it leaves each view's current position wherever the refresh
    ''' puts it.
    ''' </summary>
    Private Sub DeleteDB2Fav(v_db As cls_lastdb)
        If v_db IsNot Nothing Then

            With v_db
                .BeginEdit()
                .pinned = False
                .EndEdit()
            End With

            With Me.LastUsedDBs_pinned
                .Filter = New Predicate(Of Object)(AddressOf Me.fil_lastuseddbs.PinnedDBs)
            End With
            With Me.LastUsedDBs_unpinned
                .Filter = New Predicate(Of Object)(AddressOf Me.fil_lastuseddbs.UnPinnedDBs)

            End With

            Me.save_lastdb_to_file()
        End If

    End Sub

    Private Sub DeleteLastUsedDB(v_db As cls_lastdb)
        If v_db IsNot Nothing Then
            ' Removing raises the collection's Remove action. __LastUsedDBs_CollectionChanged
            ' therefore also moves the current items and saves, and the list is then saved once
            ' more on the next line.
            Me.__LastUsedDBs.Remove(v_db)
            Me.save_lastdb_to_file()
        End If
    End Sub

    ''' <summary>
    ''' When the file is missing, the folders and an empty file are created, and Nothing is
    ''' returned. Nothing is also returned for another root, an empty root, or any load or parse
    ''' exception. Otherwise the Database entries come back in file order.
    ''' </summary>
    Private Function get_lastdbs_from_file() As ObservableCollection(Of cls_lastdb)
        Dim k As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\CalsaVik\HHHB3\lastuseddb.xml"

        If IO.File.Exists(k) = False Then
            ' Each folder level is created if absent before the new file is written, because
            ' XDocument.Save fails when the folder does not exist.
            If IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\CalsaVik") = False Then
                IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\CalsaVik")
            End If
            If IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\CalsaVik\HHHB3") = False Then
                IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\CalsaVik\HHHB3")
            End If

            If IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\CalsaVik\HHHB3\lastuseddb.xml") = False Then
                Dim doc As New XDocument(
                            New XDeclaration("1.0", "UTF-8", Nothing),
                            Nothing
                        )
                ' The new file holds only an empty Databases root. Loaded again, that root has no
                ' child nodes, so the next read returns Nothing at the HasChildNodes check.
                doc.Add(New XElement("Databases", ""))
                doc.Save(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\CalsaVik\HHHB3\lastuseddb.xml")
                Return Nothing
            End If


        Else
            Dim res As New ObservableCollection(Of cls_lastdb)
            Dim xd As New System.Xml.XmlDocument
            Try
                With xd
                    .Load(k)

                    ' Any root other than Databases gives Nothing, which InitLastUsedDBs turns
                    ' into an empty list.
                    If .DocumentElement.Name <> "Databases" Then
                        Return Nothing
                    End If

                    If Not .DocumentElement.HasChildNodes Then
                        Return Nothing
                    End If

                    ' Child nodes with any other name, comments included, are skipped.
                    For i As Integer = 0 To .DocumentElement.ChildNodes.Count - 1
                        If .DocumentElement.ChildNodes(i).Name = "Database" Then
                            Dim __dbname As String = ""
                            Dim __path As String = ""
                            Dim __pinned As Boolean = False
                            Dim __sorter As Integer = 0
                            ' Any attribute missing from an entry keeps its default: an empty name
                            ' and path, unpinned, sorter 0, and the current time as the add date.
                            Dim __add_date As Date = Date.Now

                            For ia As Integer = 0 To .DocumentElement.ChildNodes(i).Attributes.Count - 1
                                Select Case .DocumentElement.ChildNodes(i).Attributes(ia).Name
                                    Case "DBName"
                                        __dbname = .DocumentElement.ChildNodes(i).Attributes(ia).InnerText.ToString

                                    Case "Path"
                                        __path = .DocumentElement.ChildNodes(i).Attributes(ia).InnerText.ToString

                                    Case "Pinned"
                                        ' Only the exact text "True" pins an entry. Texts such as
                                        ' "true" or "1" are read as unpinned.
                                        If .DocumentElement.ChildNodes(i).Attributes(ia).InnerText.ToString = "True" Then
                                            __pinned = True
                                        Else
                                            __pinned = False
                                        End If

                                    Case "Sorter"
                                        ' CInt throws on text that is not a number, such as "abc".
                                        ' That exception leaves the whole read through the Catch,
                                        ' so one bad Sorter value discards every entry.
                                        __sorter = CInt(.DocumentElement.ChildNodes(i).Attributes(ia).InnerText.ToString)

                                    Case "Add_Date"
                                        __add_date = mod_help.ConvertToDateTime(.DocumentElement.ChildNodes(i).Attributes(ia).InnerText.ToString)
                                        ' A conversion result of Date.MinValue is replaced by the
                                        ' current time.
                                        If __add_date = Date.MinValue Then __add_date = Date.Now

                                    Case Else

                                End Select
                            Next

                            res.Add(New cls_lastdb With {.dbname = __dbname, .pfad = __path, .pinned = __pinned, .sorter = __sorter, .add_date = __add_date})
                            __dbname = ""
                            __path = ""
                            __pinned = False
                            __add_date = Date.Now
                        End If
                    Next


                End With


            Catch ex As Exception
                ' If the main window is not set yet, win is Nothing, and only the log records the
                ' error.
                Dim win As MainWindow = CType(Application.Current.MainWindow, MainWindow)
                If win IsNot Nothing Then
                    DialogManager.ShowModalMessageExternal(win, "Fehler", ex.Message)
                End If
                cls_logger.v_logger.Error("Fehler bei get_last_db: " & ex.Message)

                Return Nothing
            End Try

            Return res
        End If
    End Function


    ''' <summary>
    ''' Adds one jump item per recent database, in collection order, to the jump list already
    ''' attached to the application, then applies it. Without an attached list, the method does
    ''' nothing. Items are appended, not replaced.
    ''' </summary>
    Private Sub activate_jumplist()
        Dim jlist As JumpList
        jlist = JumpList.GetJumpList(Application.Current)
        If jlist Is Nothing Then Exit Sub
        For Each k As cls_lastdb In Me.__LastUsedDBs
            jlist.JumpItems.Add(k.jump_path)
        Next
        jlist.ShowFrequentCategory = False
        jlist.Apply()
        cls_logger.v_logger.Info("Jumplist wurde gesetzt")
        cls_logger.v_logger.Info("Jumplist applied")
    End Sub
#End Region
#Region "backup section"

    ''' <summary>
    ''' Rotates the backup folder, then copies the current database into it. With a missing backup
    ''' folder, nothing happens, not even the copy.
    ''' </summary>
    Public Sub execute_backup()
        If IO.Directory.Exists(Me.SettingsCurrent.backup_path) = False Then
            Exit Sub
        End If
        Dim counter As Integer = 0
        Dim dir As New System.IO.DirectoryInfo(Me.SettingsCurrent.backup_path)
        Dim ext As String = ".hhdb3"
        counter = IO.Directory.GetFiles(Me.SettingsCurrent.backup_path, "*" & ext, IO.SearchOption.TopDirectoryOnly).Length
        Dim compare_date As Date = Date.MaxValue
        Dim backupfile As String = ""
        ' The loop runs while the folder holds at least backup_count files with the extension,
        ' deleting the oldest on each pass. That leaves backup_count - 1, and the new copy brings
        ' the count back to backup_count. Example: with backup_count 5 and 6 files, two are
        ' deleted, 4 remain, and the copy makes 5.
        Do Until counter < Me.SettingsCurrent.backup_count
            compare_date = Date.MaxValue
            backupfile = ""

            For Each f As System.IO.FileInfo In dir.GetFiles
                ' The oldest backup is chosen by file creation time, not by the date in its name.
                ' Only files directly in the backup folder are considered. The extension is
                ' compared as GetFiles counts it on Windows, without case, or a counted ".HHDB3" backup is
                ' never picked and the loop never ends.
                If String.Equals(f.Extension, ext, StringComparison.OrdinalIgnoreCase) AndAlso f.CreationTime < compare_date Then
                    compare_date = f.CreationTime
                    backupfile = f.FullName
                End If
            Next

            Try
                ' If no file matched, backupfile is still empty and File.Exists is False, so
                ' nothing is deleted on that pass.
                If IO.File.Exists(backupfile) Then

                    IO.File.Delete(backupfile)

                End If
            Catch ex As Exception
                ' This message is not awaited. The rotation stops here (the file would fail again on
                ' every pass), and the new backup is still written afterwards.
                DialogManager.ShowMessageAsync(CType(Application.Current.MainWindow, MahApps.Metro.Controls.MetroWindow), "Backup-System", "Ältestes Backup konnte nicht gelöscht werden" & System.Environment.NewLine & "Backup wird dennoch erstellt, maximale Backupanzahl könnte überschritten werden")
                Exit Do
            End Try


            ' The folder is counted again after each deletion, so the loop condition reflects the
            ' files actually present.
            counter = IO.Directory.GetFiles(Me.SettingsCurrent.backup_path, "*" & ext, IO.SearchOption.TopDirectoryOnly).Length


        Loop

        ' The file backed up is the path stored under db_lastused, the same value NewDatabase
        ' writes. If that file does not exist, neither the copy nor any message follows.
        Dim currentfile As String = GetValueFromRegistryKey("db_lastused")
        If IO.File.Exists(currentfile) Then


            ' The date and time parts are joined without zero padding. Month 3 and day 5 give
            ' "35", and 9:07:04 gives "974". The source's own name and extension frame them, as in
            ' "Haushalt_…35_974.hhdb3".
            Dim filename As String = Me.SettingsCurrent.backup_path & "\" & IO.Path.GetFileNameWithoutExtension(currentfile) & "_" & Date.Now.Year & Date.Now.Month & Date.Now.Day & "_" & Date.Now.Hour.ToString & Date.Now.Minute.ToString & Date.Now.Second.ToString & IO.Path.GetExtension(currentfile)

            ' An existing file with the same name is left in place and not overwritten, and the
            ' success message still follows.
            If IO.File.Exists(filename) = False Then
                IO.File.Copy(currentfile, filename)

            End If

            Dim head As String = "Backup-System"
            Dim content As String = "Backup wurde erfolgreich durchgeführt"
            ' The toast appears only when toasts are enabled, while the message is always added to
            ' the message list.
            If ctoast.ToastEnabled = True Then
                ctoast.define_toaster(head, content, True, "")

            End If
            MessageAdd(New message_v01(head, content, False, 1, 0, False))
            head = Nothing
            content = Nothing

        End If

    End Sub
#End Region
#Region "balancer section"

    ''' <summary>
    ''' Contains keeps the same account from being selected twice. AddNewItem followed by CommitNew
    ''' adds it through the view's add transaction.
    ''' </summary>
    Private Sub BalancerKontoAdd(v_konto As konto_v01)
        If v_konto IsNot Nothing Then
            With MenuBalancer
                If Not .Selected_Kontos.Contains(v_konto) Then
                    .Selected_Kontos.AddNewItem(v_konto)
                    .Selected_Kontos.CommitNew()

                End If

            End With
        End If

    End Sub

    ''' <summary>
    ''' ClearAll runs first, with the second flag set here and the first flag set in
    ''' BalancerPersonAddAll. Then every active account is added without a duplicate check, and
    ''' CommitNew runs once after the loop.
    ''' </summary>
    Private Sub BalancerKontoAddAll()
        With MenuBalancer
            .ClearAll(False, True)
            For Each k As konto_v01 In Me.Konten_Aktiv
                .Selected_Kontos.AddNewItem(k)
            Next

            .Selected_Kontos.CommitNew()

        End With
    End Sub

    ''' <summary>
    ''' Add-all is enabled only with at least one active account. Both Nothing and an empty list
    ''' disable it.
    ''' </summary>
    Private Function BalancerKontoAddAllCanExecute() As Boolean
        If Me.Konten_Aktiv Is Nothing Then Return False
        If Me.Konten_Aktiv.Count < 1 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Mirrors BalancerKontoAdd for persons: a person already selected is not added again.
    ''' </summary>
    Private Sub BalancerPersonAdd(v_person As person_v01)
        If v_person IsNot Nothing Then
            With MenuBalancer
                If Not .Selected_Persons.Contains(v_person) Then
                    .Selected_Persons.AddNewItem(v_person)
                    .Selected_Persons.CommitNew()

                End If

            End With
        End If

    End Sub

    ''' <summary>
    ''' Mirrors BalancerKontoAddAll, clearing with the flags the other way round before adding every
    ''' active person.
    ''' </summary>
    Private Sub BalancerPersonAddAll()
        With MenuBalancer
            .ClearAll(True, False)
            For Each k As person_v01 In Me.Persons_Aktiv
                .Selected_Persons.AddNewItem(k)
            Next


            .Selected_Persons.CommitNew()


        End With
    End Sub

    ''' <summary>
    ''' Add-all for persons is enabled only when at least one active person exists.
    ''' </summary>
    Private Function BalancerPersonAddAllCanExecute() As Boolean
        If Me.Persons_Aktiv Is Nothing Then Return False
        If Me.Persons_Aktiv.Count < 1 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' The account is removed through the view, and CommitEdit follows on the same view. A Nothing
    ''' argument does nothing.
    ''' </summary>
    Private Sub BalancerKontoRemove(v_konto As konto_v01)
        If v_konto IsNot Nothing Then
            Me.MenuBalancer.Selected_Kontos.Remove(v_konto)
            Me.MenuBalancer.Selected_Kontos.CommitEdit()
        End If
    End Sub

    Private Sub BalancerPersonRemove(v_person As person_v01)
        If v_person IsNot Nothing Then
            Me.MenuBalancer.Selected_Persons.Remove(v_person)
            Me.MenuBalancer.Selected_Persons.CommitEdit()
        End If
    End Sub
#End Region
End Class
End Namespace
