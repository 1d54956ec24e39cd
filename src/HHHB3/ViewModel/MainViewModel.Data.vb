Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Data.SqlServerCe
Imports MahApps.Metro.Controls.Dialogs

Namespace HHHB3.ViewModel

    Partial Public Class MainViewModel

#Region "Backup"
        ''' <summary>
        ''' Backupmanager Start: legt den Sicherungsordner an, wenn Sicherungen eingeschaltet sind, und meldet die
        ''' Sicherung beim Beenden an. Die Sicherung beim Start macht der Konstruktor nach MessageLoad, weil
        ''' execute_backup eine Nachricht schreibt.
        ''' </summary>
        Private Sub BackupLoad()
            BackupPathCheck()
            If Application.Current IsNot Nothing Then
                RemoveHandler Application.Current.Exit, AddressOf BackupOnShutdown
                AddHandler Application.Current.Exit, AddressOf BackupOnShutdown
            End If
        End Sub

        ''' <summary>
        ''' execute_backup tut ohne vorhandenen Ordner nichts, deshalb wird ein angegebener, fehlender Ordner angelegt.
        ''' </summary>
        Private Sub BackupPathCheck()
            With SettingsCurrent
                If .backup_onstartup = True OrElse .backup_onshutdown = True Then
                    If String.IsNullOrEmpty(.backup_path) Then
                        cls_logger.v_logger.Error("Backup eingeschaltet, aber kein Backupordner angegeben")
                    ElseIf Not IO.Directory.Exists(.backup_path) Then
                        Try
                            IO.Directory.CreateDirectory(.backup_path)
                            cls_logger.v_logger.Info("Backupordner angelegt: " & .backup_path)
                        Catch ex As Exception
                            cls_logger.v_logger.Error("Backupordner konnte nicht angelegt werden: " & ex.Message)
                        End Try
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' The setting is read at exit, so a change made while the program runs counts. Environment.Exit (restart,
        ''' opening another database) raises no Exit event and makes no backup.
        ''' </summary>
        Private Sub BackupOnShutdown(sender As Object, e As ExitEventArgs)
            If SettingsCurrent IsNot Nothing AndAlso SettingsCurrent.backup_onshutdown = True Then
                Try
                    execute_backup()
                Catch ex As Exception
                    cls_logger.v_logger.Error("Backup beim Beenden fehlgeschlagen: " & ex.Message)
                End Try
            End If
        End Sub
#End Region

#Region "Timeframes"
        ''' <summary>
        ''' Zeitspannen der Wiederholungsbuchungen (rep_timeframe_id). Die nächste Fälligkeit ist die letzte um count
        ''' Einheiten von scope (D, M, Y) weiter, siehe transrep_calc_bookingdate. Bei userdef_count gibt die Buchung
        ''' die Anzahl selbst an (rep_timeframe_userdef).
        ''' </summary>
        Private Sub TimeFramesLoad()
            __timeframes.Clear()
            With __timeframes
                .Add(New cls_timeframe With {.Id = 1, .bezeichnung = "Täglich", .scope = "D", .count = 1, .userdef_count = False})
                .Add(New cls_timeframe With {.Id = 2, .bezeichnung = "Wöchentlich", .scope = "D", .count = 7, .userdef_count = False})
                .Add(New cls_timeframe With {.Id = 3, .bezeichnung = "Alle 14 Tage", .scope = "D", .count = 14, .userdef_count = False})
                .Add(New cls_timeframe With {.Id = 4, .bezeichnung = "Monatlich", .scope = "M", .count = 1, .userdef_count = False})
                .Add(New cls_timeframe With {.Id = 5, .bezeichnung = "Vierteljährlich", .scope = "M", .count = 3, .userdef_count = False})
                .Add(New cls_timeframe With {.Id = 6, .bezeichnung = "Halbjährlich", .scope = "M", .count = 6, .userdef_count = False})
                .Add(New cls_timeframe With {.Id = 7, .bezeichnung = "Jährlich", .scope = "Y", .count = 1, .userdef_count = False})
                .Add(New cls_timeframe With {.Id = 8, .bezeichnung = "Alle x Tage", .scope = "D", .count = 1, .userdef_count = True})
                .Add(New cls_timeframe With {.Id = 9, .bezeichnung = "Alle x Monate", .scope = "M", .count = 1, .userdef_count = True})
                .Add(New cls_timeframe With {.Id = 10, .bezeichnung = "Alle x Jahre", .scope = "Y", .count = 1, .userdef_count = True})
            End With
        End Sub

        ''' <summary>
        ''' Zeiträume der Sparziele (savingtargets_v01.scope = Id): die laufende Periode aus count Einheiten von scope.
        ''' Bei userdef_count gilt der freie Zeitraum des Sparziels (scope_free_start bis scope_free_end).
        ''' </summary>
        Private Sub TimeFramesTargetLoad()
            RemoveHandler __timeframestarget.CollectionChanged, AddressOf __timeframestarget_CollectionChanged
            __timeframestarget.Clear()
            With __timeframestarget
                .Add(New cls_timeframe With {.Id = 1, .bezeichnung = "Monat", .scope = "M", .count = 1, .userdef_count = False})
                .Add(New cls_timeframe With {.Id = 2, .bezeichnung = "Quartal", .scope = "M", .count = 3, .userdef_count = False})
                .Add(New cls_timeframe With {.Id = 3, .bezeichnung = "Halbjahr", .scope = "M", .count = 6, .userdef_count = False})
                .Add(New cls_timeframe With {.Id = 4, .bezeichnung = "Jahr", .scope = "Y", .count = 1, .userdef_count = False})
                .Add(New cls_timeframe With {.Id = 5, .bezeichnung = "Freier Zeitraum", .scope = "", .count = 0, .userdef_count = True})
            End With
            AddHandler __timeframestarget.CollectionChanged, AddressOf __timeframestarget_CollectionChanged
            Me.TimeFramesTarget = CollectionViewSource.GetDefaultView(__timeframestarget)
        End Sub

        ''' <summary>
        ''' Zeiträume der Ansichten (Konten, Journale, Dokumente): von heute count Einheiten von scope zurück; count 0
        ''' heißt ohne Grenze. Id 2 ist die Vorgabe (konto_v01/bookjournal_v01.TimeFrameCurrent, MenuAddDo), die
        ''' Dokumente öffnen mit Position 1, also ebenfalls Id 2.
        ''' </summary>
        Private Sub TimeFramesViewLoad()
            __timeframes_view.Clear()
            With __timeframes_view
                .Add(New cls_timeframe With {.Id = 1, .bezeichnung = "Alle", .scope = "", .count = 0, .userdef_count = False})
                .Add(New cls_timeframe With {.Id = 2, .bezeichnung = "Letzter Monat", .scope = "M", .count = 1, .userdef_count = False})
                .Add(New cls_timeframe With {.Id = 3, .bezeichnung = "Letzte 3 Monate", .scope = "M", .count = 3, .userdef_count = False})
                .Add(New cls_timeframe With {.Id = 4, .bezeichnung = "Letzte 6 Monate", .scope = "M", .count = 6, .userdef_count = False})
                .Add(New cls_timeframe With {.Id = 5, .bezeichnung = "Letztes Jahr", .scope = "Y", .count = 1, .userdef_count = False})
            End With
            Me.TimeFramesView = CollectionViewSource.GetDefaultView(__timeframes_view)
        End Sub

        Private _TimeFramesView As ICollectionView
        Public Property TimeFramesView As ICollectionView
            Get
                Return _TimeFramesView
            End Get
            Set(value As ICollectionView)
                _TimeFramesView = value
                RaisePropertyChanged("TimeFramesView")
            End Set
        End Property

        Private _TimeFramesTarget As ICollectionView
        Public Property TimeFramesTarget As ICollectionView
            Get
                Return _TimeFramesTarget
            End Get
            Set(value As ICollectionView)
                _TimeFramesTarget = value
                RaisePropertyChanged("TimeFramesTarget")
            End Set
        End Property

        Private _TimeFramesPeriodsReport As ICollectionView
        Public Property TimeFramesPeriodsReport As ICollectionView
            Get
                Return _TimeFramesPeriodsReport
            End Get
            Set(value As ICollectionView)
                _TimeFramesPeriodsReport = value
                RaisePropertyChanged("TimeFramesPeriodsReport")
            End Set
        End Property
#End Region

#Region "Konten"
        Private Sub KontenLoad()
            dbo.m_konto_v01.Load()
            ' Assigning the WithEvents field moves __konten_CollectionChanged onto the context's Local collection.
            __konten = dbo.m_konto_v01.Local

            Konten_Aktiv = New ListCollectionView(__konten)
            Konten_Aktiv.Filter = New Predicate(Of Object)(AddressOf Filters.ObjAktiv)
            Konten_Inaktiv = New ListCollectionView(__konten)
            Konten_Inaktiv.Filter = New Predicate(Of Object)(AddressOf Filters.FoldersInAktiv)
        End Sub

        ''' <summary>
        ''' Also called directly with Nothing as event args after an account's aktiv changed (archive, restore), so e
        ''' is not read. Reassigning the filters moves accounts between the active and inactive views and out of or
        ''' into their folders' account views.
        ''' </summary>
        Private Sub __konten_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles __konten.CollectionChanged
            If Me.Konten_Aktiv IsNot Nothing Then
                If Me.Konten_Aktiv.MoveCurrentToNext = False Then
                    Me.Konten_Aktiv.MoveCurrentToPrevious()
                End If
                ' WPF refuses a Filter change during an AddNew or EditItem transaction.
                If Not (Me.Konten_Aktiv.IsAddingNew OrElse Me.Konten_Aktiv.IsEditingItem) Then
                    Me.Konten_Aktiv.Filter = AddressOf Filters.ObjAktiv
                End If
            End If

            If Me.Konten_Inaktiv IsNot Nothing Then
                If Me.Konten_Inaktiv.MoveCurrentToNext = False Then
                    Me.Konten_Inaktiv.MoveCurrentToPrevious()
                End If
                If Not (Me.Konten_Inaktiv.IsAddingNew OrElse Me.Konten_Inaktiv.IsEditingItem) Then
                    Me.Konten_Inaktiv.Filter = AddressOf Filters.FoldersInAktiv
                End If
            End If

            If __folders IsNot Nothing Then
                For Each fol In __folders
                    fol.refresh_konto_filter()
                Next
            End If
        End Sub

        ''' <summary>
        ''' Sorts an opened account's bookings, newest first, on the thread that owns the view.
        ''' </summary>
        Private Sub KontoSorterView(v_obj As Object)
            Dim v_konto = TryCast(v_obj, konto_v01)
            If v_konto Is Nothing OrElse v_konto.cvMixedChildren Is Nothing Then Exit Sub
            Dim v_view As ListCollectionView = v_konto.cvMixedChildren
            v_view.Dispatcher.Invoke(Sub()
                                         If v_view.IsAddingNew OrElse v_view.IsEditingItem Then Exit Sub
                                         With v_view.SortDescriptions
                                             .Clear()
                                             .Add(New SortDescription("datum", ListSortDirection.Descending))
                                             .Add(New SortDescription("trans_id", ListSortDirection.Descending))
                                         End With
                                     End Sub)
        End Sub

        Private _Konten_Aktiv As ListCollectionView
        Public Property Konten_Aktiv As ListCollectionView
            Get
                Return _Konten_Aktiv
            End Get
            Set(value As ListCollectionView)
                _Konten_Aktiv = value
                RaisePropertyChanged("Konten_Aktiv")
            End Set
        End Property

        Private _Konten_Inaktiv As ListCollectionView
        Public Property Konten_Inaktiv As ListCollectionView
            Get
                Return _Konten_Inaktiv
            End Get
            Set(value As ListCollectionView)
                _Konten_Inaktiv = value
                RaisePropertyChanged("Konten_Inaktiv")
            End Set
        End Property

        Private _SpecialFolders As ListCollectionView
        Public Property SpecialFolders As ListCollectionView
            Get
                Return _SpecialFolders
            End Get
            Set(value As ListCollectionView)
                _SpecialFolders = value
                RaisePropertyChanged("SpecialFolders")
            End Set
        End Property
#End Region

#Region "Datenbank"
        Private Const DbFileFilter As String = "HHHB3 Datenbank (*.hhdb3)|*.hhdb3"

        ''' <summary>
        ''' p is the folder the file dialog starts in (an entry of SpecialFolders; "Durchsuchen" gives "").
        ''' </summary>
        Private Sub OpenDatabase(p As String)
            Dim fd As New System.Windows.Forms.OpenFileDialog
            With fd
                .Filter = DbFileFilter
                .Title = "Datenbank öffnen"
                If Not String.IsNullOrEmpty(p) AndAlso IO.Directory.Exists(p) Then
                    .InitialDirectory = p
                End If
            End With

            ' Cancelling the dialog changes nothing and keeps the app running.
            If fd.ShowDialog = System.Windows.Forms.DialogResult.OK AndAlso fd.FileName <> "" Then
                OpenDatabaseFile(fd.FileName)
            End If
        End Sub

        Private Async Sub OpenDatabaseDirect(p As cls_lastdb)
            If p Is Nothing Then Exit Sub
            If Not mod_dbhelper.check_db(p.pfad) Then
                cls_logger.v_logger.Error("Zuletzt benutzte Datenbank nicht gefunden: " & p.pfad)
                Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Datenbank öffnen", "Die Datenbank " & p.pfad & " wurde nicht gefunden.")
                Exit Sub
            End If
            OpenDatabaseFile(p.pfad)
        End Sub

        ''' <summary>
        ''' Like NewDatabase: the file is stored as db_lastused and the program starts anew, and the new instance
        ''' opens it. The database left and the one opened are both recorded in the list of last used databases.
        ''' </summary>
        Private Sub OpenDatabaseFile(v_filename As String)
            Dim v_current As String = mod_help.GetValueFromRegistryKey("db_lastused")
            ' The database already open is not opened again.
            If String.Equals(v_filename, v_current, StringComparison.OrdinalIgnoreCase) Then Exit Sub

            ' Environment.Exit below skips every later save.
            dbo.SaveChanges()

            If mod_dbhelper.check_db(v_current) Then LastUsedDBRecord(v_current)
            LastUsedDBRecord(v_filename)
            Me.save_lastdb_to_file()

            cls_logger.v_logger.Info("DBLastUsed before: " & v_current)
            mod_help.SetValueFromRegistryKey("db_lastused", v_filename)
            cls_logger.v_logger.Info("DBLastUsed after: " & mod_help.GetValueFromRegistryKey("db_lastused"))

            ' When isRestart is set, no new instance is launched from here.
            If Not mod_help.isRestart Then
                Process.Start(Application.ResourceAssembly.Location)
            End If
            Environment.Exit(0)
        End Sub

        ''' <summary>
        ''' A path already in the list (case is ignored) only gets the current date; a new one is added unpinned, named
        ''' after its file.
        ''' </summary>
        Private Sub LastUsedDBRecord(v_filename As String)
            Dim v_db = Me.__LastUsedDBs.FirstOrDefault(Function(x) String.Equals(x.pfad, v_filename, StringComparison.OrdinalIgnoreCase))
            If v_db Is Nothing Then
                Me.__LastUsedDBs.Add(New cls_lastdb With {.pfad = v_filename, .dbname = IO.Path.GetFileNameWithoutExtension(v_filename), .pinned = False, .sorter = Me.__LastUsedDBs.Count, .add_date = Date.Now})
            Else
                v_db.add_date = Date.Now
            End If
        End Sub

        ''' <summary>
        ''' Copies the open database file to a file chosen in a dialog that starts in folder p. The program stays on
        ''' the database it has open.
        ''' </summary>
        Private Async Sub DatabaseSaveTo(p As String)
            Dim v_current As String = mod_help.GetValueFromRegistryKey("db_lastused")
            If Not mod_dbhelper.check_db(v_current) Then
                cls_logger.v_logger.Error("DatabaseSaveTo: Datenbankdatei nicht gefunden: " & v_current)
                Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Datenbank speichern unter", "Die geöffnete Datenbankdatei wurde nicht gefunden.")
                Exit Sub
            End If

            Dim fd As New System.Windows.Forms.SaveFileDialog
            With fd
                .Filter = DbFileFilter
                .Title = "Datenbank speichern unter"
                .FileName = IO.Path.GetFileName(v_current)
                If Not String.IsNullOrEmpty(p) AndAlso IO.Directory.Exists(p) Then
                    .InitialDirectory = p
                End If
            End With
            If fd.ShowDialog <> System.Windows.Forms.DialogResult.OK OrElse fd.FileName = "" Then Exit Sub

            Dim v_msg As String
            Try
                ' Pending changes go into the file before it is copied.
                dbo.SaveChanges()
                IO.File.Copy(v_current, fd.FileName, True)
                cls_logger.v_logger.Info("Datenbank kopiert nach: " & fd.FileName)
                v_msg = "Die Datenbank wurde nach " & fd.FileName & " kopiert."
            Catch ex As Exception
                cls_logger.v_logger.Error("DatabaseSaveTo fehlgeschlagen: " & ex.Message)
                v_msg = "Die Datenbank konnte nicht kopiert werden:" & Environment.NewLine & ex.Message
            End Try
            Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Datenbank speichern unter", v_msg)
        End Sub

        ''' <summary>
        ''' Checks the open database file and repairs it when the check fails. The repair keeps every row or fails.
        ''' </summary>
        Private Async Sub RepairDB()
            Dim msgsetting As New MetroDialogSettings() With {.AffirmativeButtonText = "Ja", .NegativeButtonText = "Nein"}
            Dim myresult As MessageDialogResult = Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Datenbank reparieren",
                                                                                       "Wollen Sie die Datenbank prüfen und bei Fehlern reparieren?",
                                                                                       MessageDialogStyle.AffirmativeAndNegative, msgsetting)
            If myresult <> MessageDialogResult.Affirmative Then Exit Sub

            Dim v_msg As String
            Try
                dbo.SaveChanges()
                Dim v_engine As New SqlCeEngine(dbo.Database.Connection.ConnectionString)
                If v_engine.Verify() Then
                    v_msg = "Die Datenbank ist in Ordnung."
                Else
                    cls_logger.v_logger.Info("RepairDB: Prüfung fehlgeschlagen, Datenbank wird repariert")
                    v_engine.Repair(Nothing, RepairOption.RecoverAllOrFail)
                    v_msg = "Die Datenbank wurde repariert."
                End If
                cls_logger.v_logger.Info("RepairDB: " & v_msg)
            Catch ex As Exception
                cls_logger.v_logger.Error("RepairDB fehlgeschlagen: " & ex.Message)
                v_msg = "Die Datenbank konnte nicht repariert werden:" & Environment.NewLine & ex.Message
            End Try
            Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Datenbank reparieren", v_msg)
        End Sub

        ''' <summary>
        ''' Writes the list of last used databases to the file get_lastdbs_from_file reads.
        ''' </summary>
        Private Sub save_lastdb_to_file()
            Dim v_folder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\CalsaVik\HHHB3\"
            Try
                If Not IO.Directory.Exists(v_folder) Then
                    IO.Directory.CreateDirectory(v_folder)
                End If
            Catch ex As Exception
                cls_logger.v_logger.Error("Ordner der Datenbankliste konnte nicht angelegt werden: " & ex.Message)
                Exit Sub
            End Try
            If New cls_xml_handler().create_new_xml_config_file("lastuseddb.xml", v_folder, Me.__LastUsedDBs) <> cls_xml_handler.e_status.ok Then
                cls_logger.v_logger.Error("Liste der zuletzt benutzten Datenbanken konnte nicht gespeichert werden")
            End If
        End Sub
#End Region

#Region "Neuberechnung"
        Private Async Sub RecalculateAccounts()
            KontenTotalamountCalculate()
            dbo.SaveChanges()
            ChartsLoadAndUpdate()
            Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Neuberechnung", "Die Kontostände wurden neu berechnet.")
        End Sub

        ''' <summary>
        ''' Recomputes every derived value: booking totals from their category lines, account balances, the amounts
        ''' per status, the saving targets and the charts.
        ''' </summary>
        Private Async Sub RecalculateAll()
            For Each v_trans In __transactions
                ' A booking without category lines keeps its amount; TotAmountCalc would make it 0.
                If v_trans.nv_trans_t2k IsNot Nothing AndAlso v_trans.nv_trans_t2k.Count > 0 Then
                    v_trans.TotAmountCalc()
                End If
            Next
            KontenTotalamountCalculate()
            dbo.SaveChanges()
            Konto_set_stati_all()
            RecalculateAllSavingTargets()
            ChartsLoadAndUpdate()
            Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Neuberechnung", "Buchungen, Kontostände und Sparziele wurden neu berechnet.")
        End Sub

        Private Sub KontenTotalamountCalculate()
            For Each kt In __konten
                ' Totalamount_Calculate also notifies the account's views.
                kt.Totalamount_Calculate()
            Next
        End Sub
#End Region

#Region "Einstellungen"
        ''' <summary>
        ''' Ends the edit begun when the settings page opened and saves it. p = True closes the settings page; with
        ''' False it stays open and a new edit begins, so CancelSettings can undo later changes.
        ''' </summary>
        Private Sub SaveSettings(p As Boolean)
            If SettingsCurrent Is Nothing Then Exit Sub
            SettingsCurrent.EndEdit()
            dbo.SaveChanges()
            SettingsApply()

            If MenuCollection Is Nothing OrElse Not MenuCollection.Contains(SettingsCurrent) Then Exit Sub
            If p Then
                MenuCollection.Remove(SettingsCurrent)
                MenuCurrentObject = MenuCollection.CurrentItem
            Else
                SettingsCurrent.BeginEdit()
            End If
        End Sub

        ''' <summary>
        ''' Only an edit can be saved. Backups need a folder and a count of at least 1 (execute_backup deletes until
        ''' fewer than backup_count files are left), and the document watcher needs a folder.
        ''' </summary>
        Private Function SaveSettingsCanExecute(p As Boolean) As Boolean
            If SettingsCurrent Is Nothing OrElse Not SettingsCurrent.isinEdit Then Return False
            With SettingsCurrent
                If (.backup_onstartup = True OrElse .backup_onshutdown = True) AndAlso String.IsNullOrEmpty(.backup_path) Then Return False
                If .backup_count < 1 Then Return False
                If .doc_watcher_use AndAlso String.IsNullOrEmpty(.doc_watcher_path) Then Return False
            End With
            Return True
        End Function

        ''' <summary>
        ''' Restores the values from before the edit. While the page stays open a new edit begins.
        ''' </summary>
        Private Sub CancelSettings()
            If SettingsCurrent Is Nothing Then Exit Sub
            SettingsCurrent.CancelEdit()
            If MenuCollection IsNot Nothing AndAlso MenuCollection.Contains(SettingsCurrent) Then
                SettingsCurrent.BeginEdit()
            End If
        End Sub

        ''' <summary>
        ''' Puts saved settings into effect: bindings over SettingsCurrent, the template panel, the backup folder and
        ''' its entry in SpecialFolders, and the document watcher.
        ''' </summary>
        Private Sub SettingsApply()
            RaisePropertyChanged("SettingsCurrent")
            RaisePropertyChanged("Trans_temp_visibility")
            BackupPathCheck()
            __specialfolders.Clear()
            InitSpecialFolders()
            If SettingsCurrent.doc_watcher_use = True Then
                InitDocWatcher()
            Else
                doc_watcher.EnableRaisingEvents = False
            End If
        End Sub

        Public Enum DocTypes
            Doc
            DocWatch
            Backup
        End Enum
#End Region

    End Class

End Namespace
