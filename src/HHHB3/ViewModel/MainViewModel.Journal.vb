Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Globalization
Imports System.Text
Imports GeneralHelpersVb.CsvHelper
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs

Namespace HHHB3.ViewModel

    Partial Public Class MainViewModel

#Region "Buchungsjournal laden"

        Private __bookjournals As New ObservableCollection(Of bookjournal_v01)

        ''' <summary>
        ''' Die gespeicherten Importdefinitionen (Spaltenzuordnungen) für cmdImportDefinitionLoad.
        ''' </summary>
        Private _ImportDefinitions As ListCollectionView
        Public Property ImportDefinitions As ListCollectionView
            Get
                Return _ImportDefinitions
            End Get
            Set(value As ListCollectionView)
                _ImportDefinitions = value
                RaisePropertyChanged("ImportDefinitions")
            End Set
        End Property

        ''' <summary>
        ''' Lädt die Journale, alle Journaleinträge und die Importdefinitionen. Die Einträge werden eigens geladen,
        ''' damit sie in bookjournal_entries ihres Journals stehen (und damit in dessen vcBookJournalEntries) und
        ''' die Buchungen ihr nv_journal kennen.
        ''' </summary>
        Private Sub BookingJournalLoad()
            dbo.m_bookjournal_v01.Load()
            dbo.Set(Of bookjournal_entry_v01)().Load()
            __bookjournals = dbo.m_bookjournal_v01.Local
            __bookjournalentries = dbo.Set(Of bookjournal_entry_v01)().Local

            dbo.m_bookjournal_import_definition_v01.Load()
            dbo.Set(Of bookjournal_import_definition_entry_v01)().Load()
            __bj_import_definitions = dbo.m_bookjournal_import_definition_v01.Local
            ImportDefinitions = New ListCollectionView(__bj_import_definitions)
            ImportDefinitions.SortDescriptions.Add(New SortDescription("bezeichnung", ListSortDirection.Ascending))

            SetBJImportColumns()
        End Sub

        ''' <summary>
        ''' Öffnet das Journal des Kontos als Menüpunkt. Ein Konto ohne Journal bekommt eins: bj_id ist die kto_id.
        ''' </summary>
        Private Sub KontoBookingJournal(p As konto_v01)
            If p Is Nothing Then Exit Sub

            Dim v_journal As bookjournal_v01 = __bookjournals.FirstOrDefault(Function(x) x.bj_id = p.kto_id)
            If v_journal Is Nothing Then
                v_journal = New bookjournal_v01 With {.bj_id = p.kto_id, .nv_konto_back = p}
                __bookjournals.Add(v_journal)
                dbo.SaveChanges()
                cls_logger.v_logger.Info("Buchungsjournal angelegt für Konto " & p.kto_id.ToString)
            End If

            MenuAdd(v_journal)
        End Sub
#End Region

#Region "Import"

        ''' <summary>
        ''' Startet einen Import in das Journal: die Importdaten werden geleert und das Importfenster geöffnet
        ''' (DataContext ist das Journal). ImportDo schließt das Fenster nach dem Import; danach, wie beim Abbrechen,
        ''' werden die temporären Daten verworfen und die Ansicht des Journals neu gefiltert.
        ''' </summary>
        Private Sub ImportNew(p As bookjournal_v01)
            If p Is Nothing Then Exit Sub

            p.reset_import()
            Dim v_window As New frm_bookjournal_import
            With v_window
                .Title = "Kontoauszug importieren - " & p.bezeichnung
                .DataContext = p
                .Owner = Application.Current.MainWindow
                .WindowStartupLocation = WindowStartupLocation.CenterOwner
                .ShowDialog()
            End With

            p.reset_import()
            p.bookjournal_entries_updated()
            JournalFilter(New Object() {p})
        End Sub

        ''' <summary>
        ''' Wählt die CSV-Datei des Kontoauszugs und liest sie gleich zur Vorschau ein.
        ''' </summary>
        Private Sub ImportGetFile(p As bookjournal_v01)
            If p Is Nothing Then Exit Sub

            Dim v_dialog As New Microsoft.Win32.OpenFileDialog With {
                .Title = "Kontoauszug wählen",
                .Filter = "CSV-Dateien (*.csv)|*.csv|Textdateien (*.txt)|*.txt|Alle Dateien (*.*)|*.*"
            }
            If Not String.IsNullOrEmpty(p.FilePath) AndAlso IO.File.Exists(p.FilePath) Then
                v_dialog.InitialDirectory = IO.Path.GetDirectoryName(p.FilePath)
            End If

            If v_dialog.ShowDialog() = True Then
                p.FilePath = v_dialog.FileName
                ImportDoPreview(p)
            End If
        End Sub

        ''' <summary>
        ''' Liest die Datei mit Trennzeichen und Textqualifizierer des Journals. Die Kopfzeile ist die erste Zeile
        ''' mit der größten Spaltenzahl (Zeilen davor, etwa Kontoangaben, fallen weg); ihre Spalten kommen nach
        ''' RawData_Columns, die Zeilen danach nach RawData.
        ''' </summary>
        Private Async Sub ImportDoPreview(p As bookjournal_v01)
            If Not ImportDoPreviewCanExecute(p) Then Exit Sub

            Dim v_error As String = ImportReadFile(p)
            If v_error <> "" Then
                Await DialogManager.ShowMessageAsync(ImportDialogWindow(), "Import", "Die Datei konnte nicht gelesen werden." & Environment.NewLine & v_error)
            End If
        End Sub

        Private Function ImportDoPreviewCanExecute(p As bookjournal_v01) As Boolean
            If p Is Nothing Then Return False
            If String.IsNullOrEmpty(p.csv_limiter) Then Return False
            Return Not String.IsNullOrEmpty(p.FilePath) AndAlso IO.File.Exists(p.FilePath)
        End Function

        ''' <summary>
        ''' Gibt "" zurück, wenn die Datei gelesen wurde, sonst die Fehlermeldung. Schon gewählte Zuordnungen
        ''' bleiben für Spalten gleichen Namens erhalten (erneutes Lesen mit anderem Trennzeichen).
        ''' </summary>
        Private Function ImportReadFile(p As bookjournal_v01) As String
            Dim v_records As List(Of String())
            Try
                v_records = CsvParser.ParseFile(p.FilePath, p.csv_limiter, p.csv_textqualifier, ImportFileEncoding(p.FilePath))
            Catch ex As Exception
                cls_logger.v_logger.Error("Kontoauszug konnte nicht gelesen werden: " & p.FilePath & " " & ex.Message)
                Return ex.Message
            End Try

            Dim v_selected As New Dictionary(Of String, String)
            For Each v_col In p.RawData_Columns
                If v_col.ColnameSelected <> "" AndAlso Not v_selected.ContainsKey(v_col.ColnameImport) Then
                    v_selected.Add(v_col.ColnameImport, v_col.ColnameSelected)
                End If
            Next

            p.BookjournalEntriesTemp.Clear()
            p.can_import_start = False
            p.RawData_Columns.Clear()
            p.RawData.Clear()
            If v_records.Count = 0 Then Return ""

            Dim v_colcount As Integer = v_records.Max(Function(x) x.Length)
            Dim v_header As Integer = v_records.FindIndex(Function(x) x.Length = v_colcount)
            For Each v_name As String In v_records(v_header)
                Dim v_col As New cls_search_column_helper With {.ColnameImport = v_name.Trim}
                If v_selected.ContainsKey(v_col.ColnameImport) Then
                    v_col.ColnameSelected = v_selected(v_col.ColnameImport)
                End If
                p.RawData_Columns.Add(v_col)
            Next

            ' Each row is kept as one CSV line (fields in the text qualifier), so ImportBuildEntries can split it
            ' again with the same settings.
            For i As Integer = v_header + 1 To v_records.Count - 1
                p.RawData.Add(ImportJoinRecord(v_records(i), p.csv_limiter, p.csv_textqualifier))
            Next
            cls_logger.v_logger.Info($"Kontoauszug gelesen: {p.FilePath}, {p.RawData_Columns.Count} Spalten, {p.RawData.Count} Zeilen")
            Return ""
        End Function

        ''' <summary>
        ''' UTF-8, wenn die Datei gültiges UTF-8 ist, sonst die ANSI-Codepage des Systems (so speichern viele
        ''' Banken ihre Kontoauszüge). Eine Byte-Order-Mark hat beim Lesen ohnehin Vorrang.
        ''' </summary>
        Private Function ImportFileEncoding(v_path As String) As Encoding
            Try
                Dim v_strict As New UTF8Encoding(False, True)
                v_strict.GetString(IO.File.ReadAllBytes(v_path))
                Return Encoding.UTF8
            Catch ex As DecoderFallbackException
                Return Encoding.Default
            End Try
        End Function

        Private Function ImportJoinRecord(v_fields As String(), v_limiter As String, v_qualifier As String) As String
            If String.IsNullOrEmpty(v_qualifier) Then Return String.Join(v_limiter, v_fields)
            Return String.Join(v_limiter, v_fields.Select(Function(f) v_qualifier & f.Replace(v_qualifier, v_qualifier & v_qualifier) & v_qualifier))
        End Function

        ''' <summary>
        ''' Prüft die eingelesenen Zeilen gegen die Einträge des Journals: Status 2 (nicht lesbar) bleibt, gleiche
        ''' Buchung (Datum, Betrag und Texte) wie ein vorhandener Eintrag gibt 1 (mögliches Duplikat), sonst 3 (neu).
        ''' Die Zeilen werden dazu mit der aktuellen Zuordnung neu aufgebaut.
        ''' </summary>
        Private Sub ImportDoValidation(p As bookjournal_v01)
            If Not ImportDoValidationCanExecute(p) Then Exit Sub

            ImportBuildEntries(p)
            For Each v_entry In p.BookjournalEntriesTemp
                If v_entry.validation_status = 2 Then Continue For
                Dim v_new As bookjournal_entry_v01 = v_entry
                If p.bookjournal_entries.Any(Function(x) x.datum = v_new.datum AndAlso x.value = v_new.value AndAlso
                                                 If(x.empfaenger, "") = If(v_new.empfaenger, "") AndAlso
                                                 If(x.buchungstext, "") = If(v_new.buchungstext, "") AndAlso
                                                 If(x.verwendungszweck, "") = If(v_new.verwendungszweck, "")) Then
                    v_entry.validation_status = 1
                Else
                    v_entry.validation_status = 3
                End If
            Next
            p.can_import_start = True
            cls_logger.v_logger.Info($"Import geprüft: {p.BookjournalEntriesTemp.Where(Function(x) x.validation_status = 3).Count} neu, " &
                                     $"{p.BookjournalEntriesTemp.Where(Function(x) x.validation_status = 1).Count} mögliche Duplikate, " &
                                     $"{p.BookjournalEntriesTemp.Where(Function(x) x.validation_status = 2).Count} nicht lesbar")
        End Sub

        Private Function ImportDoValidationCanExecute(p As bookjournal_v01) As Boolean
            Return ImportDoAssignedCanExecute(p)
        End Function

        ''' <summary>
        ''' Übernimmt die Spaltenzuordnung: baut aus RawData die Einträge (BookjournalEntriesTemp), noch ungeprüft
        ''' (Status 0) oder nicht lesbar (2). Eine neue Zuordnung verlangt eine neue Prüfung vor dem Import.
        ''' </summary>
        Private Sub ImportDoAssigned(p As bookjournal_v01)
            If Not ImportDoAssignedCanExecute(p) Then Exit Sub

            ImportBuildEntries(p)
            p.can_import_start = False
        End Sub

        ''' <summary>
        ''' Es braucht eingelesene Zeilen und mindestens die Zuordnung von Datum und Betrag.
        ''' </summary>
        Private Function ImportDoAssignedCanExecute(p As bookjournal_v01) As Boolean
            If p Is Nothing OrElse p.RawData.Count = 0 Then Return False
            Return p.RawData_Columns.Any(Function(x) x.ColnameSelected = "datum") AndAlso
                   p.RawData_Columns.Any(Function(x) x.ColnameSelected = "value")
        End Function

        ''' <summary>
        ''' Datum, Valuta und Betrag aus der ersten zugeordneten Spalte; Texte aus mehreren Spalten gleicher
        ''' Zuordnung werden mit Leerzeichen verbunden. Ohne lesbares Datum oder lesbaren Betrag: Status 2.
        ''' </summary>
        Private Sub ImportBuildEntries(p As bookjournal_v01)
            p.BookjournalEntriesTemp.Clear()

            Dim v_columns As New Dictionary(Of String, List(Of Integer))
            For i As Integer = 0 To p.RawData_Columns.Count - 1
                Dim v_target As String = p.RawData_Columns(i).ColnameSelected
                If String.IsNullOrEmpty(v_target) Then Continue For
                If Not v_columns.ContainsKey(v_target) Then v_columns.Add(v_target, New List(Of Integer))
                v_columns(v_target).Add(i)
            Next

            For Each v_line As String In p.RawData
                Dim v_fields As String() = CsvParser.ParseText(v_line, p.csv_limiter, p.csv_textqualifier).FirstOrDefault
                If v_fields Is Nothing Then Continue For

                Dim v_text = Function(v_target As String) As String
                                 If Not v_columns.ContainsKey(v_target) Then Return Nothing
                                 Dim v_parts = v_columns(v_target).Where(Function(i) i < v_fields.Length).
                                                                   Select(Function(i) v_fields(i).Trim).Where(Function(s) s <> "")
                                 Return If(v_parts.Any, String.Join(" ", v_parts), Nothing)
                             End Function

                Dim v_datum As Date? = ImportParseDate(v_text("datum"))
                Dim v_value As Decimal? = ImportParseAmount(v_text("value"), p.csv_groupseparator)
                Dim v_entry As New bookjournal_entry_v01 With {
                    .bj_id = p.bj_id,
                    .valuta = ImportParseDate(v_text("valuta")),
                    .empfaenger = v_text("empfaenger"),
                    .iban = v_text("iban"),
                    .buchungstext = v_text("buchungstext"),
                    .verwendungszweck = v_text("verwendungszweck")
                }
                If v_datum.HasValue AndAlso v_value.HasValue Then
                    v_entry.datum = v_datum.Value
                    v_entry.value = v_value.Value
                    v_entry.validation_status = 0
                Else
                    v_entry.validation_status = 2
                End If
                p.BookjournalEntriesTemp.Add(v_entry)
            Next
        End Sub

        ''' <summary>
        ''' Deutsche Datumsangaben der Kontoauszüge (31.12.2024, 31.12.24), auch ISO (2024-12-31).
        ''' </summary>
        Private Function ImportParseDate(v_text As String) As Date?
            If String.IsNullOrWhiteSpace(v_text) Then Return Nothing
            Dim v_formats As String() = {"dd.MM.yyyy", "d.M.yyyy", "dd.MM.yy", "d.M.yy", "yyyy-MM-dd", "dd/MM/yyyy"}
            Dim v_date As Date
            If Date.TryParseExact(v_text.Trim, v_formats, New CultureInfo("de-DE"), DateTimeStyles.None, v_date) Then Return v_date
            Return Nothing
        End Function

        ''' <summary>
        ''' Beträge mit dem Tausendertrennzeichen des Journals; das Dezimalzeichen ist das andere der beiden
        ''' (Standard: "1.234,56"). Vorzeichen vorn oder hinten, Währungsangabe (EUR, €) wird überlesen.
        ''' </summary>
        Private Function ImportParseAmount(v_text As String, v_groupseparator As String) As Decimal?
            If String.IsNullOrWhiteSpace(v_text) Then Return Nothing
            If String.IsNullOrEmpty(v_groupseparator) Then v_groupseparator = "."
            Dim v_format As New NumberFormatInfo With {
                .NumberGroupSeparator = v_groupseparator,
                .NumberDecimalSeparator = If(v_groupseparator = ",", ".", ",")
            }
            Dim v_clean As String = v_text.Replace("EUR", "").Replace("€", "").Replace(ChrW(160), "").Replace(" ", "")
            Dim v_value As Decimal
            If Decimal.TryParse(v_clean, NumberStyles.Number, v_format, v_value) Then Return v_value
            Return Nothing
        End Function

        ''' <summary>
        ''' Erst nach der Prüfung und nur, wenn ImportDo etwas hinzufügen würde: neue Einträge, oder mögliche
        ''' Duplikate, wenn diese nicht übergangen werden.
        ''' </summary>
        Private Function ImportDoCanExecute(p As bookjournal_v01) As Boolean
            If p Is Nothing OrElse Not p.can_import_start Then Return False
            Return p.BookjournalEntriesTemp.Any(Function(x) x.validation_status = 3 OrElse
                                                    (x.validation_status = 1 AndAlso Not p.ignore_duplicates_possible))
        End Function

        ''' <summary>
        ''' Speichert Zuordnung und Einstellungen des Imports unter einer Bezeichnung. Eine vorhandene Definition
        ''' gleicher Bezeichnung wird nach Rückfrage ersetzt.
        ''' </summary>
        Private Async Sub ImportDefinitionSave(p As bookjournal_v01)
            If Not ImportDefinitionSaveCanExecute(p) Then Exit Sub

            Dim v_default As String = If(p.nv_konto_back Is Nothing, "", p.nv_konto_back.bezeichnung)
            Dim v_name As String = InputBox("Unter welcher Bezeichnung soll die Importdefinition gespeichert werden?", "Importdefinition speichern", v_default).Trim
            If v_name = "" Then Exit Sub

            Dim v_definition As bookjournal_import_definition_v01 = __bj_import_definitions.FirstOrDefault(Function(x) String.Equals(x.bezeichnung, v_name, StringComparison.CurrentCultureIgnoreCase))
            If v_definition Is Nothing Then
                v_definition = New bookjournal_import_definition_v01 With {.bezeichnung = v_name}
                __bj_import_definitions.Add(v_definition)
            Else
                Dim mySettingsMessageDialog As New MetroDialogSettings With {
                    .AffirmativeButtonText = "Ja",
                    .NegativeButtonText = "Nein"
                    }
                Dim result = Await DialogManager.ShowMessageAsync(ImportDialogWindow(), "Importdefinition speichern", $"Die Importdefinition ""{v_definition.bezeichnung}"" gibt es schon. Soll sie ersetzt werden?", MessageDialogStyle.AffirmativeAndNegative, mySettingsMessageDialog)
                If result <> MessageDialogResult.Affirmative Then Exit Sub
                For Each v_old In v_definition.import_definition_entries.ToList
                    dbo.Set(Of bookjournal_import_definition_entry_v01)().Remove(v_old)
                    v_definition.import_definition_entries.Remove(v_old)
                Next
            End If

            With v_definition
                .csv_textqualifier = p.csv_textqualifier
                .csv_thousand_sep = p.csv_groupseparator
                .csv_comma_sep = If(p.csv_groupseparator = ",", ".", ",")
                .ignore_duplicates_possible = p.ignore_duplicates_possible
                For Each v_col In p.RawData_Columns.Where(Function(x) x.ColnameImport <> "" AndAlso x.ColnameSelected <> "")
                    .import_definition_entries.Add(New bookjournal_import_definition_entry_v01 With {.name_import = v_col.ColnameImport, .name_selected = v_col.ColnameSelected})
                Next
            End With
            dbo.SaveChanges()
            cls_logger.v_logger.Info("Importdefinition gespeichert: " & v_name)
        End Sub

        Private Function ImportDefinitionSaveCanExecute(p As bookjournal_v01) As Boolean
            If p Is Nothing Then Return False
            Return p.RawData_Columns.Any(Function(x) x.ColnameImport <> "" AndAlso x.ColnameSelected <> "")
        End Function

        ''' <summary>
        ''' p enthält das Journal und die gewählte Importdefinition (in beliebiger Reihenfolge). Die Einstellungen
        ''' der Definition werden übernommen, die gelesene Datei wird damit neu gelesen, und die Spalten bekommen
        ''' die gespeicherte Zuordnung (Spalten ohne Eintrag in der Definition keine).
        ''' </summary>
        Private Async Sub ImportDefinitionLoad(p As Object())
            If Not ImportDefinitionLoadCanExecute(p) Then Exit Sub
            Dim v_journal As bookjournal_v01 = p.OfType(Of bookjournal_v01).First
            Dim v_definition As bookjournal_import_definition_v01 = p.OfType(Of bookjournal_import_definition_v01).First

            With v_journal
                .csv_textqualifier = v_definition.csv_textqualifier
                .csv_groupseparator = v_definition.csv_thousand_sep
                .ignore_duplicates_possible = v_definition.ignore_duplicates_possible
            End With

            Dim v_error As String = ImportReadFile(v_journal)
            If v_error <> "" Then
                Await DialogManager.ShowMessageAsync(ImportDialogWindow(), "Import", "Die Datei konnte nicht gelesen werden." & Environment.NewLine & v_error)
                Exit Sub
            End If

            For Each v_col In v_journal.RawData_Columns
                Dim v_name As String = v_col.ColnameImport
                Dim v_entry = v_definition.import_definition_entries.FirstOrDefault(Function(x) x.name_import = v_name)
                v_col.ColnameSelected = If(v_entry Is Nothing, "", v_entry.name_selected)
            Next
            v_journal.BookjournalEntriesTemp.Clear()
            v_journal.can_import_start = False
        End Sub

        ''' <summary>
        ''' Erst wenn die Datei gelesen ist (die Zuordnung gilt ihren Spalten).
        ''' </summary>
        Private Function ImportDefinitionLoadCanExecute(p As Object()) As Boolean
            If p Is Nothing OrElse Not p.OfType(Of bookjournal_import_definition_v01).Any Then Return False
            Dim v_journal As bookjournal_v01 = p.OfType(Of bookjournal_v01).FirstOrDefault
            Return v_journal IsNot Nothing AndAlso v_journal.RawData_Columns.Count > 0 AndAlso ImportDoPreviewCanExecute(v_journal)
        End Function

        ''' <summary>
        ''' Die Felder eines Journaleintrags, denen eine CSV-Spalte zugeordnet werden kann: Item1 ist der Feldname
        ''' (cls_search_column_helper.ColnameSelected), Item2 der angezeigte Name. "" hebt die Zuordnung auf.
        ''' </summary>
        Private Sub SetBJImportColumns()
            ImportColumns = New List(Of Tuple(Of String, String)) From {
                New Tuple(Of String, String)("", "(nicht übernehmen)"),
                New Tuple(Of String, String)("datum", "Buchungsdatum"),
                New Tuple(Of String, String)("valuta", "Valuta"),
                New Tuple(Of String, String)("value", "Betrag"),
                New Tuple(Of String, String)("empfaenger", "Empfänger / Auftraggeber"),
                New Tuple(Of String, String)("iban", "IBAN"),
                New Tuple(Of String, String)("buchungstext", "Buchungstext"),
                New Tuple(Of String, String)("verwendungszweck", "Verwendungszweck")
            }
            RaisePropertyChanged("ImportColumns")
        End Sub

        ''' <summary>
        ''' Das aktive Fenster (das Importfenster), sonst das Hauptfenster, für die Meldungen des Imports.
        ''' </summary>
        Private Function ImportDialogWindow() As MetroWindow
            Dim v_window As MetroWindow = Application.Current.Windows.OfType(Of MetroWindow).FirstOrDefault(Function(x) x.IsActive)
            If v_window Is Nothing Then v_window = TryCast(Application.Current.MainWindow, MetroWindow)
            Return v_window
        End Function
#End Region

#Region "Journal"

        ''' <summary>
        ''' p enthält das Journal und den Zeitraum (cls_timeframe aus TimeFramesView); ohne Zeitraum gilt der des
        ''' Journals (TimeFrameCurrent). Gezeigt werden die Einträge seit count Einheiten von scope vor heute
        ''' (count 0: alle), mit ShowUnlinkedOnly nur die noch nicht verknüpften. Die Ansicht wird auf ihrem Thread
        ''' gefiltert.
        ''' </summary>
        Private Sub JournalFilter(p As Object())
            If p Is Nothing Then Exit Sub
            Dim v_journal As bookjournal_v01 = p.OfType(Of bookjournal_v01).FirstOrDefault
            If v_journal Is Nothing OrElse v_journal.vcBookJournalEntries Is Nothing Then Exit Sub

            Dim v_timeframe As cls_timeframe = p.OfType(Of cls_timeframe).FirstOrDefault
            If v_timeframe Is Nothing Then
                v_timeframe = __timeframes_view.FirstOrDefault(Function(x) x.Id = v_journal.TimeFrameCurrent)
            Else
                v_journal.TimeFrameCurrent = v_timeframe.Id
            End If

            ' The same time span as an account's view.
            Dim v_start As Date? = konto_timeframe_start(v_timeframe, Date.Today)
            v_journal.SetShowDates(If(v_start.HasValue, v_start.Value.ToShortDateString, ""), "")

            Dim v_view As ListCollectionView = v_journal.vcBookJournalEntries
            v_view.Dispatcher.Invoke(Sub()
                                         If v_view.IsAddingNew OrElse v_view.IsEditingItem Then Exit Sub
                                         v_view.Filter = Function(item As Object) As Boolean
                                                             Dim v_entry = TryCast(item, bookjournal_entry_v01)
                                                             If v_entry Is Nothing Then Return False
                                                             If v_start.HasValue AndAlso v_entry.datum < v_start.Value Then Return False
                                                             Return Not v_journal.ShowUnlinkedOnly OrElse v_entry.nv_transaction Is Nothing
                                                         End Function
                                     End Sub)
        End Sub

        Private Function JournalFilterCanExecute(p As Object()) As Boolean
            If p Is Nothing Then Return False
            Return p.OfType(Of bookjournal_v01).Any AndAlso p.OfType(Of cls_timeframe).Any
        End Function

        ''' <summary>
        ''' Sortiert die Einträge eines geöffneten Journals, neueste zuerst; wie JournalFilter auf dem Thread der Ansicht.
        ''' </summary>
        Private Sub JournalSorter(v_obj As Object)
            Dim v_journal = TryCast(v_obj, bookjournal_v01)
            If v_journal Is Nothing OrElse v_journal.vcBookJournalEntries Is Nothing Then Exit Sub
            Dim v_view As ListCollectionView = v_journal.vcBookJournalEntries
            v_view.Dispatcher.Invoke(Sub()
                                         If v_view.IsAddingNew OrElse v_view.IsEditingItem Then Exit Sub
                                         With v_view.SortDescriptions
                                             .Clear()
                                             .Add(New SortDescription("datum", ListSortDirection.Descending))
                                             .Add(New SortDescription("bje_id", ListSortDirection.Descending))
                                         End With
                                     End Sub)
        End Sub

        ''' <summary>
        ''' JournalLink sucht in den Buchungen des Kontos, es braucht also das Konto und eine Auswahl. Sind alle
        ''' gewählten Einträge schon verknüpft, meldet JournalLink das selbst.
        ''' </summary>
        Private Function JournalLinkCanExecute(p As bookjournal_v01) As Boolean
            If p Is Nothing OrElse p.nv_konto_back Is Nothing Then Return False
            Return p.SelectedObjects IsNot Nothing AndAlso p.SelectedObjects.Count > 0
        End Function

        ''' <summary>
        ''' Löst nach Rückfrage die Verknüpfungen der gewählten Einträge; die Buchungen bleiben.
        ''' </summary>
        Private Async Sub JournalLinkRemove(p As bookjournal_v01)
            If Not JournalEntriesDeleteCanExecute(p) Then Exit Sub

            Dim myWindow As MainWindow = Application.Current.MainWindow
            Dim myLinked = p.SelectedObjects.Where(Function(x) x.nv_transaction IsNot Nothing).ToList
            If myLinked.Count = 0 Then
                Await DialogManager.ShowMessageAsync(myWindow, "Verknüpfung lösen", "Keiner der gewählten Einträge ist verknüpft.", MessageDialogStyle.Affirmative)
                Exit Sub
            End If

            Dim mySettingsMessageDialog As New MetroDialogSettings With {
                .AffirmativeButtonText = "Ja",
                .NegativeButtonText = "Nein"
                }
            Dim result = Await DialogManager.ShowMessageAsync(myWindow, "Verknüpfung lösen", $"Sollen die Verknüpfungen von {myLinked.Count} Einträgen zu ihren Buchungen gelöst werden? Die Buchungen bleiben erhalten.", MessageDialogStyle.AffirmativeAndNegative, mySettingsMessageDialog)
            If result <> MessageDialogResult.Affirmative Then Exit Sub

            For Each myEntry In myLinked
                JournalUnlinkPair(myEntry, myEntry.nv_transaction)
            Next
            dbo.SaveChanges()
            JournalFilter(New Object() {p})
        End Sub

        ''' <summary>
        ''' Ein verknüpfter Eintrag öffnet seine Buchung. Sonst wird eine Buchung des Kontos mit gleichem Datum und
        ''' Betrag gesucht: ist es genau eine, kann der Eintrag mit ihr verknüpft werden; ansonsten (oder auf
        ''' Wunsch) wird eine neue Buchung angelegt.
        ''' </summary>
        Private Async Sub JournalOpenTransOrLinkTrans(p As bookjournal_entry_v01)
            If Not JournalOpenTransOrLinkTransCanExecute(p) Then Exit Sub

            If p.nv_transaction IsNot Nothing Then
                TransactionEdit(p.nv_transaction)
                Exit Sub
            End If

            Dim v_journal As bookjournal_v01 = JournalOfEntry(p)
            Dim myWindow As MainWindow = Application.Current.MainWindow
            Dim myFound = v_journal.nv_konto_back.nv_kto_2_trans.Where(Function(x) x.datum = p.datum AndAlso x.real_totamount = p.value AndAlso x.nv_journal Is Nothing).ToList

            If myFound.Count = 1 Then
                Dim myTransaction As transactions_v01 = myFound.First
                Dim mySettingsMessageDialog As New MetroDialogSettings With {
                    .AffirmativeButtonText = "Verknüpfen",
                    .NegativeButtonText = "Abbrechen",
                    .FirstAuxiliaryButtonText = "Neue Buchung"
                    }
                Dim mySb As New StringBuilder()
                mySb.AppendLine("Der Eintrag ist noch mit keiner Buchung verknüpft. Passende Buchung:")
                mySb.AppendLine($"{myTransaction.datum.ToShortDateString} / {FormatCurrency(myTransaction.real_totamount, 2)} / {myTransaction.comment}")
                mySb.AppendLine("Soll der Eintrag mit dieser Buchung verknüpft oder eine neue Buchung angelegt werden?")
                Select Case Await DialogManager.ShowMessageAsync(myWindow, "Journaleintrag", mySb.ToString(), MessageDialogStyle.AffirmativeAndNegativeAndSingleAuxiliary, mySettingsMessageDialog)
                    Case MessageDialogResult.Affirmative
                        JournalLinkPair(p, myTransaction)
                        dbo.SaveChanges()
                        JournalFilter(New Object() {v_journal})
                    Case MessageDialogResult.FirstAuxiliary
                        JournalCreateTransactionDo(New List(Of bookjournal_entry_v01) From {p})
                End Select
            Else
                Dim mySettingsMessageDialog As New MetroDialogSettings With {
                    .AffirmativeButtonText = "Ja",
                    .NegativeButtonText = "Nein"
                    }
                Dim result = Await DialogManager.ShowMessageAsync(myWindow, "Journaleintrag", "Der Eintrag ist noch mit keiner Buchung verknüpft, und es gibt keine eindeutig passende Buchung." & Environment.NewLine & "Soll eine neue Buchung angelegt werden?", MessageDialogStyle.AffirmativeAndNegative, mySettingsMessageDialog)
                If result = MessageDialogResult.Affirmative Then
                    JournalCreateTransactionDo(New List(Of bookjournal_entry_v01) From {p})
                End If
            End If
        End Sub

        Private Function JournalOpenTransOrLinkTransCanExecute(p As bookjournal_entry_v01) As Boolean
            If p Is Nothing Then Return False
            If p.nv_transaction IsNot Nothing Then Return True
            Dim v_journal As bookjournal_v01 = JournalOfEntry(p)
            Return v_journal IsNot Nothing AndAlso v_journal.nv_konto_back IsNot Nothing
        End Function

        ''' <summary>
        ''' Löst nach Rückfrage die Verknüpfung einer Buchung mit ihrem Journaleintrag.
        ''' </summary>
        Private Async Sub JournalUnlink(p As transactions_v01)
            If Not JournalUnlinkCanExecute(p) Then Exit Sub

            Dim mySettingsMessageDialog As New MetroDialogSettings With {
                .AffirmativeButtonText = "Ja",
                .NegativeButtonText = "Nein"
                }
            Dim result = Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Verknüpfung lösen", "Soll die Verknüpfung der Buchung mit ihrem Journaleintrag gelöst werden?", MessageDialogStyle.AffirmativeAndNegative, mySettingsMessageDialog)
            If result <> MessageDialogResult.Affirmative Then Exit Sub

            Dim v_entry As bookjournal_entry_v01 = p.nv_journal
            JournalUnlinkPair(v_entry, p)
            dbo.SaveChanges()
            Dim v_journal As bookjournal_v01 = JournalOfEntry(v_entry)
            If v_journal IsNot Nothing Then JournalFilter(New Object() {v_journal})
        End Sub

        Private Function JournalUnlinkCanExecute(p As transactions_v01) As Boolean
            Return p IsNot Nothing AndAlso p.nv_journal IsNot Nothing
        End Function

        ''' <summary>
        ''' Buchungen werden nur für noch nicht verknüpfte Einträge eines Journals mit Konto angelegt.
        ''' </summary>
        Private Function JournalCreateTransactionCanExecute(p As bookjournal_v01) As Boolean
            If p Is Nothing OrElse p.nv_konto_back Is Nothing OrElse p.SelectedObjects Is Nothing Then Return False
            Return p.SelectedObjects.Any(Function(x) x.nv_transaction Is Nothing)
        End Function

        ''' <summary>
        ''' Legt für die noch nicht verknüpften Einträge Buchungen an, mit Fortschrittsanzeige. Bereits verknüpfte
        ''' Einträge werden übergangen.
        ''' </summary>
        Private Async Sub JournalCreateTransactionDo(v_entries As IList(Of bookjournal_entry_v01))
            If v_entries Is Nothing Then Exit Sub
            ' A copy, because the selection may change while the bookings are created.
            Dim myEntries = v_entries.Where(Function(x) x.nv_transaction Is Nothing).ToList
            If myEntries.Count = 0 Then Exit Sub

            Dim myWindow As MainWindow = Application.Current.MainWindow
            Dim controller As ProgressDialogController = Await DialogManager.ShowProgressAsync(myWindow, "Buchungen anlegen", "Buchungen werden angelegt und verknüpft...", False, Nothing)
            With controller
                .Minimum = 0
                .Maximum = myEntries.Count
                Dim myPosition As Double = 0
                For Each myEntry In myEntries
                    JournalCreateTransactionFromEntry(myEntry)
                    myPosition += 1
                    .SetProgress(myPosition)
                Next
                Await .CloseAsync
            End With

            JournalCreateTransactionFinish(myEntries)
        End Sub

        ''' <summary>
        ''' Wie JournalCreateTransactionDo, aber ohne eigene Anzeige: JournalLink ruft dies innerhalb seiner
        ''' Fortschrittsanzeige auf.
        ''' </summary>
        Private Sub JournalCreateTransactionBulk(v_entries As List(Of bookjournal_entry_v01))
            If v_entries Is Nothing Then Exit Sub
            Dim myEntries = v_entries.Where(Function(x) x.nv_transaction Is Nothing).ToList
            If myEntries.Count = 0 Then Exit Sub

            For Each myEntry In myEntries
                JournalCreateTransactionFromEntry(myEntry)
            Next
            JournalCreateTransactionFinish(myEntries)
        End Sub

        ''' <summary>
        ''' Eine Buchung zum Eintrag: Typ "ein" oder "aus" nach dem Vorzeichen des Betrags, Konto des Journals,
        ''' Datum, der Betrag als eine Aufteilung auf die aktuelle aktive Kategorie, Kommentar aus den Texten des
        ''' Eintrags; Person, Empfänger und Status die vorgegebenen. Danach wird sie mit dem Eintrag verknüpft.
        ''' </summary>
        Private Function JournalCreateTransactionFromEntry(v_entry As bookjournal_entry_v01) As transactions_v01
            Dim v_journal As bookjournal_v01 = JournalOfEntry(v_entry)
            If v_journal Is Nothing OrElse v_entry.nv_transaction IsNot Nothing Then Return Nothing

            Dim v_internal As String = If(v_entry.value < 0, "aus", "ein")
            Dim v_typ As trans_typ_v01 = __typen.FirstOrDefault(Function(x) x.internal_name = v_internal)
            If v_typ Is Nothing Then
                cls_logger.v_logger.Error("Journal: kein Buchungstyp " & v_internal & " vorhanden, keine Buchung für Eintrag " & v_entry.bje_id.ToString)
                Return Nothing
            End If

            Dim v_texts = {v_entry.empfaenger, v_entry.buchungstext, v_entry.verwendungszweck}.Where(Function(s) Not String.IsNullOrWhiteSpace(s))
            Dim v_trans As New transactions_v01 With {
                .datum = v_entry.datum,
                .konto_id = v_journal.bj_id,
                .transtyp_id = v_typ.typ_id,
                .comment = String.Join(" / ", v_texts)
            }

            Dim v_category As category_v01 = Nothing
            If Categories_Aktiv IsNot Nothing Then
                v_category = TryCast(Categories_Aktiv.CurrentItem, category_v01)
                If v_category Is Nothing Then v_category = Categories_Aktiv.OfType(Of category_v01).FirstOrDefault
            End If
            If v_category IsNot Nothing Then
                v_trans.nv_trans_t2k.Add(New trans_2_kat With {.amount = Math.Abs(v_entry.value), .category_id = v_category.cat_id})
                v_trans.TotAmountCalc()
            Else
                ' Without any active category there is no split; the booking carries the amount alone.
                v_trans.totamount = Math.Abs(v_entry.value)
            End If

            If Not transaction_consistency_checker(v_trans) Then
                cls_logger.v_logger.Error("Journal: Buchung für Eintrag " & v_entry.bje_id.ToString & " nicht konsistent")
                Return Nothing
            End If

            Transactions.AddNewItem(v_trans)
            Transactions.CommitNew()
            dbo.SaveChanges()

            ' The ids exist only after the first save.
            JournalLinkPair(v_entry, v_trans)
            If v_trans.nv_kto_2_trans_back IsNot Nothing Then
                v_trans.nv_kto_2_trans_back.Totalamount_Calculate()
            End If
            dbo.SaveChanges()
            Return v_trans
        End Function

        ''' <summary>
        ''' Nach dem Anlegen: Ansichten der Journale, Diagramme, Kontostände und Sparziele auffrischen.
        ''' </summary>
        Private Sub JournalCreateTransactionFinish(v_entries As List(Of bookjournal_entry_v01))
            For Each v_journal In v_entries.Select(Function(x) JournalOfEntry(x)).Where(Function(x) x IsNot Nothing).Distinct
                JournalFilter(New Object() {v_journal})
            Next
            ChartsLoadAndUpdate()
            Konto_set_stati_all()
            RecalculateAllSavingTargets()
        End Sub

        ''' <summary>
        ''' Löscht nach Rückfrage die gewählten Einträge; ihre Buchungen bleiben, nur die Verknüpfung entfällt.
        ''' </summary>
        Private Async Sub JournalEntriesDelete(p As bookjournal_v01)
            If Not JournalEntriesDeleteCanExecute(p) Then Exit Sub

            Dim myEntries = p.SelectedObjects.ToList
            Dim mySettingsMessageDialog As New MetroDialogSettings With {
                .AffirmativeButtonText = "Ja",
                .NegativeButtonText = "Nein"
                }
            Dim mySb As New StringBuilder()
            mySb.AppendLine($"Sollen {myEntries.Count} Einträge aus dem Journal gelöscht werden?")
            If myEntries.Any(Function(x) x.nv_transaction IsNot Nothing) Then
                mySb.AppendLine("Verknüpfte Buchungen bleiben erhalten, nur ihre Verknüpfung wird gelöst.")
            End If
            Dim result = Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Journaleinträge löschen", mySb.ToString(), MessageDialogStyle.AffirmativeAndNegative, mySettingsMessageDialog)
            If result <> MessageDialogResult.Affirmative Then Exit Sub

            For Each myEntry In myEntries
                If myEntry.nv_transaction IsNot Nothing Then JournalUnlinkPair(myEntry, myEntry.nv_transaction)
                ' Deleted first: taken out of the collection alone, the entry would lose its required journal.
                dbo.Set(Of bookjournal_entry_v01)().Remove(myEntry)
                If p.bookjournal_entries.Contains(myEntry) Then p.bookjournal_entries.Remove(myEntry)
            Next
            dbo.SaveChanges()
            p.bookjournal_entries_updated()
            cls_logger.v_logger.Info($"Journal {p.bj_id}: {myEntries.Count} Einträge gelöscht")
        End Sub

        Private Function JournalEntriesDeleteCanExecute(p As bookjournal_v01) As Boolean
            Return p IsNot Nothing AndAlso p.SelectedObjects IsNot Nothing AndAlso p.SelectedObjects.Count > 0
        End Function

        ''' <summary>
        ''' Verknüpft Eintrag und Buchung (eins zu eins) und setzt die Ids beider Seiten, wie das Ziehen auf eine
        ''' Buchung in ucl_konto.
        ''' </summary>
        Private Sub JournalLinkPair(v_entry As bookjournal_entry_v01, v_trans As transactions_v01)
            v_trans.BeginEdit()
            v_trans.nv_journal = v_entry
            v_trans.journal_id = v_entry.bje_id
            v_trans.EndEdit()
            v_entry.BeginEdit()
            v_entry.nv_transaction = v_trans
            v_entry.trans_id = v_trans.trans_id
            v_entry.EndEdit()
        End Sub

        Private Sub JournalUnlinkPair(v_entry As bookjournal_entry_v01, v_trans As transactions_v01)
            If v_trans IsNot Nothing Then
                v_trans.BeginEdit()
                v_trans.nv_journal = Nothing
                v_trans.journal_id = Nothing
                v_trans.EndEdit()
            End If
            If v_entry IsNot Nothing Then
                v_entry.BeginEdit()
                v_entry.nv_transaction = Nothing
                v_entry.trans_id = Nothing
                v_entry.EndEdit()
            End If
        End Sub

        Private Function JournalOfEntry(v_entry As bookjournal_entry_v01) As bookjournal_v01
            If v_entry Is Nothing Then Return Nothing
            If v_entry.nv_bookjournal_back IsNot Nothing Then Return v_entry.nv_bookjournal_back
            Return __bookjournals.FirstOrDefault(Function(x) x.bj_id = v_entry.bj_id)
        End Function
#End Region

    End Class

End Namespace
