' Drives the folder, message and report parts of the main view model: entities loaded from the
' data context (dbo) sit in WithEvents ObservableCollections, which are wrapped in
' ListCollectionViews for binding. CollectionChanged handlers keep those views in step by moving
' the current item and reapplying filters or sorts. Folders and reports are added or edited in
' modal dialogs whose DataContext is the entity itself, and dbo.SaveChanges runs only when the
' dialog returns True. ReportDo sends a report to a builder chosen by its type key, and the
' builder fills the report's result tuples and LiveCharts series.
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.CommandWpf
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Windows.Data
Imports System.Windows.Media
Imports LiveCharts
Imports LiveCharts.Wpf
Imports GeneralHelpers.GeneralX
Imports System.Windows

Namespace HHHB3.ViewModel
    Partial Public Class MainViewModel
        Inherits ViewModelBase


#Region " "
#End Region


#Region "--------------- Declarations ---------------"

        ''' <summary>
        ''' Backing fields for the bound views over the message and report collections; the views
        ''' are created fresh in MessageLoad and ReportsLoad.
        ''' </summary>
        Private _MessagesAll As ListCollectionView
        Private _MessagesUnread As ListCollectionView
        Private _Reports As ListCollectionView


#End Region


#Region "--------------- Properties ---------------"


#End Region

#Region "--------------- Eventhandlers ---------------"

#End Region

#Region " Folders "

#Region "--------------- Declarations ---------------"


#End Region

#Region "--------------- Properties ---------------"


#End Region

#Region "--------------- Eventhandlers ---------------"


        ''' <summary>
        ''' Runs on every change to __folders and updates the three folder views in turn, each only
        ''' if it has already been created.
        ''' </summary>
        Private Sub __folders_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles __folders.CollectionChanged

            If Me.Folders IsNot Nothing Then
                ' MoveCurrentToNext returns False once it runs past the last item, so stepping
                ' back leaves the last item current instead of none.
                If Me.Folders.MoveCurrentToNext = False Then
                    Me.Folders.MoveCurrentToPrevious()
                End If
            End If

            If Me.Folders_Aktiv IsNot Nothing Then
                If Me.Folders_Aktiv.MoveCurrentToNext = False Then
                    Me.Folders_Aktiv.MoveCurrentToPrevious()
                End If

                ' ListCollectionView throws if Filter is set during an AddNew or EditItem
                ' transaction, so the filter is reapplied only when neither is open; assigning it
                ' again makes the view re-evaluate every folder.
                If Me.Folders_Aktiv.IsAddingNew = False AndAlso Me.Folders_Aktiv.IsEditingItem = False Then
                    Me.Folders_Aktiv.Filter = AddressOf Filters.FoldersAktiv
                End If

            End If

            If Me.Folders_Inaktiv IsNot Nothing Then
                If Me.Folders_Inaktiv.MoveCurrentToNext = False Then
                    Me.Folders_Inaktiv.MoveCurrentToPrevious()
                End If
                If Me.Folders_Inaktiv.IsAddingNew = False AndAlso Me.Folders_Inaktiv.IsEditingItem = False Then
                    Me.Folders_Inaktiv.Filter = AddressOf Filters.FoldersInAktiv
                End If
            End If


        End Sub

#End Region

#End Region

#Region " Messages "

#Region "--------------- Declarations ---------------"

        ''' <summary>
        ''' Declared WithEvents so the Handles clause below receives its CollectionChanged events;
        ''' MessageLoad replaces it with the context's Local collection, and VB moves the handler to
        ''' the new instance on assignment.
        ''' </summary>
        Dim WithEvents __messages As ObservableCollection(Of message_v01) = New ObservableCollection(Of message_v01)

#End Region

#Region "--------------- Properties ---------------"

        Public Property MessagesAll As ListCollectionView
            Get
                Return _MessagesAll
            End Get
            Set(value As ListCollectionView)
                _MessagesAll = value
            End Set
        End Property

        Public Property MessagesUnread As ListCollectionView
            Get
                Return _MessagesUnread
            End Get
            Set(value As ListCollectionView)
                _MessagesUnread = value
            End Set
        End Property

        ''' <summary>
        ''' Red when at least one unread message exists, otherwise Nothing so the bound control
        ''' keeps its default background; this is a computed value, so callers must raise
        ''' PropertyChanged for it by hand.
        ''' </summary>
        Public ReadOnly Property MessageAllBackground As SolidColorBrush
            Get
                If Me.MessagesUnread Is Nothing OrElse Me.MessagesUnread.Count = 0 Then
                    Return Nothing
                Else
                    Return Brushes.Red
                End If
            End Get
        End Property



#End Region

#Region "--------------- Eventhandlers ---------------"

        ''' <summary>
        ''' Every add or removal moves the current item, restores the sort order and tells the UI to
        ''' re-read the background colour.
        ''' </summary>
        Private Sub __messages_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles __messages.CollectionChanged
            If Me.MessagesAll IsNot Nothing Then
                If Me.MessagesAll.MoveCurrentToNext = False Then
                    Me.MessagesAll.MoveCurrentToPrevious()
                End If
                MessagesResetSort(Me.MessagesAll)
            End If
            Me.RaisePropertyChanged("MessageAllBackground")
        End Sub

#End Region

#End Region

#Region " Reports "

#Region "--------------- Declarations ---------------"

        ''' <summary>
        ''' Also WithEvents; ReportsLoad swaps in the context's Local collection, and the handler
        ''' follows the new instance.
        ''' </summary>
        Dim WithEvents __reports As New ObservableCollection(Of report_base_v01)


#End Region

#Region "--------------- Properties ---------------"

        Public Property Reports As ListCollectionView
            Get
                Return _Reports
            End Get
            Set(value As ListCollectionView)
                _Reports = value
            End Set
        End Property



#End Region

#Region "--------------- Eventhandlers ---------------"

#End Region

#End Region


#Region "--------------- Declarations ---------------"

        ''' <summary>
        ''' Lookup sources for the report builders: RepCapitalDo searches accounts by kto_id and
        ''' RepEinausDo sums over the transactions.
        ''' </summary>
        Private WithEvents __konten As New ObservableCollection(Of konto_v01)

        Private WithEvents __transactions As New ObservableCollection(Of transactions_v01)

#End Region


#Region "--------------- Properties ---------------"

#End Region

#Region "--------------- Eventhandlers ---------------"


#End Region


#Region " ----------------- Folders ----------------- "

        ''' <summary>
        ''' The dialog edits a fresh folder; the folder joins the active view and the database only
        ''' if the dialog returns True, and is otherwise dropped.
        ''' </summary>
        Private Sub FolderAdd()
            Dim tmpwin As New frm_folder_addedit
            Dim newfolder As New folder_v01

            tmpwin.Title = "Ordner hinzufügen"
            tmpwin.DataContext = newfolder
            tmpwin.ShowDialog()


            If tmpwin.DialogResult = True Then
                ' AddNewItem followed by CommitNew puts the folder into the view's source
                ' collection as one finished add, and the filter is then reapplied so the new
                ' folder is judged by the active-folder rule.
                Folders_Aktiv.AddNewItem(newfolder)
                Folders_Aktiv.CommitNew()
                Folders_Aktiv.Filter = AddressOf Filters.FoldersAktiv
                dbo.SaveChanges()
            End If

        End Sub


        ''' <summary>
        ''' Dialog edits are bound straight to the folder, so they are bracketed by BeginEdit;
        ''' EndEdit and SaveChanges keep them on True, and CancelEdit is called on any other result.
        ''' </summary>
        Private Sub FolderEdit(v_folder As folder_v01)
            If v_folder IsNot Nothing Then
                v_folder.BeginEdit()
                Dim tmpwin As New frm_folder_addedit With {.Title = "Ordner bearbeiten", .DataContext = v_folder}
                tmpwin.ShowDialog()
                If tmpwin.DialogResult = True Then
                    v_folder.EndEdit()
                    dbo.SaveChanges()
                Else
                    v_folder.CancelEdit()
                End If
            End If
        End Sub

        ''' <summary>
        ''' A folder can be deleted only when it exists and no account is linked to it; for example,
        ''' a folder with one account in nv_folder_2_konto returns False.
        ''' </summary>
        Private Function FolderCanDelete(v_folder As folder_v01) As Boolean
            If v_folder Is Nothing Then
                Return False
            End If

            If v_folder.nv_folder_2_konto.Count > 0 Then
                Return False
            End If
            Return True
        End Function

#End Region

#Region " ----------------- Messages ---------------- "

        ''' <summary>
        ''' Loads all messages from the context, builds two views over the same Local collection,
        ''' sorts the full view and purges messages that are no longer wanted; later adds and
        ''' removals in either view show up in both.
        ''' </summary>
        Private Sub MessageLoad()
            __messages.Clear()
            dbo.m_message_v01.Load()
            __messages = dbo.m_message_v01.Local

            Me.MessagesAll = New ListCollectionView(__messages)
            Me.MessagesUnread = New ListCollectionView(__messages)

            With Me.MessagesUnread
                ' Live filtering on isread lets the unread view drop a message as soon as its
                ' isread flag changes, without waiting for a manual refresh.
                .IsLiveFiltering = True
                .LiveFilteringProperties.Add("isread")
                .Filter = AddressOf Filters.MessagesUnread
                .Refresh()
            End With

            MessagesResetSort(Me.MessagesAll)

            Me.PurgeMessages()

        End Sub

        ''' <summary>
        ''' Returns False and changes nothing for a null message; otherwise the message is added and
        ''' the sort is reapplied so it lands in its ranked place.
        ''' </summary>
        Private Function MessageAdd(v_newmsg As message_v01) As Boolean

            If v_newmsg Is Nothing Then
                Return False
            End If

            __messages.Add(v_newmsg)
            MessagesResetSort(Me.MessagesAll)
            Return True
        End Function

        ''' <summary>
        ''' The order is unread before read (False sorts before True ascending), then higher
        ''' priority first, then newest first. For example, an unread priority-1 message comes
        ''' before a read priority-5 one, and two unread priority-2 messages are ordered by
        ''' creation_date, latest first.
        ''' </summary>
        Private Sub MessagesResetSort(v_list As ListCollectionView)
            If v_list Is Nothing Then
                Exit Sub
            End If

            With v_list
                .SortDescriptions.Clear()
                .SortDescriptions.Add(New SortDescription With {.PropertyName = "isread", .Direction = ListSortDirection.Ascending})
                .SortDescriptions.Add(New SortDescription With {.PropertyName = "priority", .Direction = ListSortDirection.Descending})
                .SortDescriptions.Add(New SortDescription With {.PropertyName = "creation_date", .Direction = ListSortDirection.Descending})
                .Refresh()
            End With

        End Sub

        ''' <summary>
        ''' Works in two steps whatever stayalive holds: the first call on an unread message marks
        ''' it read, and a call on a message that is already read removes it from the collection.
        ''' </summary>
        Private Sub MessageSetRead(v_msg As message_v01)

            If v_msg Is Nothing Then
                Exit Sub
            End If

            With v_msg
                If .stayalive = True Then
                    If .isread = True Then
                        __messages.Remove(v_msg)
                    Else
                        ' BeginEdit and EndEdit bracket the change so the entity's edit
                        ' notifications fire and the live-filtered unread view drops the message.
                        .BeginEdit()
                        .isread = True
                        .EndEdit()
                    End If
                Else
                    If .isread = True Then
                        __messages.Remove(v_msg)
                    Else
                        .BeginEdit()
                        .isread = True
                        .EndEdit()
                    End If
                End If
            End With

            ' Saves the change, then restores the sort, refreshes the unread view and updates the
            ' background colour, because a change to isread alone raises no CollectionChanged on
            ' __messages.
            dbo.SaveChanges()
            MessagesResetSort(MessagesAll)
            MessagesUnread.Refresh()
            Me.RaisePropertyChanged("MessageAllBackground")

        End Sub

        ''' <summary>
        ''' Opens the messages window modally in the centre of the screen; no DataContext is set
        ''' here.
        ''' </summary>
        Private Sub MessagesShow()
            Dim tmpwin As Window
            tmpwin = New frm_messages
            tmpwin.WindowStartupLocation = WindowStartupLocation.CenterScreen
            tmpwin.ShowDialog()
        End Sub

        ''' <summary>
        ''' Removes every message that is not stayalive, and every stayalive message whose
        ''' endoflifetime has passed; for example, a stayalive message that expired yesterday is
        ''' removed, while one expiring tomorrow is kept.
        ''' </summary>
        Private Sub PurgeMessages()

            Dim tmplst As IList(Of message_v01)

            ' ToList copies the matches first, because removing items from __messages while
            ' enumerating it with the query would throw.
            tmplst = (From m In __messages Where Not m.stayalive OrElse m.endoflifetime <= Date.Now).ToList
            If tmplst.Count > 0 Then
                For Each _msg In tmplst
                    __messages.Remove(_msg)
                Next
            Else
                ' Returns before SaveChanges when nothing matched, so an empty purge makes no
                ' database call.
                Exit Sub
            End If

            dbo.SaveChanges()
        End Sub

#End Region

#Region " ----------------- Reports ---------------- "

        ''' <summary>
        ''' Follows the same load pattern as MessageLoad: the context's Local collection becomes
        ''' __reports and the only view over it, then the list of report types is rebuilt.
        ''' </summary>
        Private Sub ReportsLoad()

            __reports.Clear()
            dbo.m_report_base_v01.Load()
            __reports = dbo.m_report_base_v01.Local

            Me.Reports = New ListCollectionView(__reports)

            UpdateReportsAvailable()

        End Sub

        ''' <summary>
        ''' Keeps the report view's current item valid after adds and removals, stepping back to the
        ''' last item when the move runs past the end.
        ''' </summary>
        Private Sub __reports_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles __reports.CollectionChanged
            If Me.Reports IsNot Nothing Then
                If Me.Reports.MoveCurrentToNext = False Then
                    Me.Reports.MoveCurrentToPrevious()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the list of report types the user can choose from. Each tuple holds the type
        ''' key, which must match a Case in ReportDo, then a display name and a description. Six
        ''' types are always listed, and two more each for receivers and persons when those features
        ''' are switched on, so the list holds 6, 8 or 10 entries.
        ''' </summary>
        Private Sub UpdateReportsAvailable()
            If Me.ReportsAvailable IsNot Nothing Then
                If Me.ReportsAvailable.Count > 0 Then
                    Me.ReportsAvailable.Clear()
                End If
            End If

            With Me.ReportsAvailable
                .Add(New Tuple(Of String, String, String)("rep_capital", "Vermögensbericht", "Erstellt einen Bericht über die aktuelle Vermögenssituation"))
                .Add(New Tuple(Of String, String, String)("rep_periods", "Periodenbericht", "Erstellt einen Bericht ähnlich einem Budget mit Einnahmen bzw. Ausgabengegenüberstellung bestimmter Kategorien innerhalb eines Zeitraums aufgeteilt in Zeiträume (Perioden)"))
                .Add(New Tuple(Of String, String, String)("rep_foldertrans", "Ordner Buchungen", "Erstellt einen Bericht der alle Buchungen der einem Ordner zugeordneten Konten beinhaltet"))
                .Add(New Tuple(Of String, String, String)("rep_einaus", "Einnahmen vs. Ausgaben", "Erstellt einen Bericht der die Einnahmen den Ausgaben gegenüberstellt"))
                .Add(New Tuple(Of String, String, String)("rep_cats", "Kategorien", "Erstellt einen Bericht über ausgewählte Kategorien in einem bestimmten Datumsbereich"))
                .Add(New Tuple(Of String, String, String)("rep_topcats", "Top x Kategorien", "Erstellt einen Bericht der die Kategorien mit den meisten Ausgaben oder Einnahmen in einer definierten Anzahl und Reihenfolge anzeigt"))

                If Me.SettingsCurrent.active_receiver = True Then
                    .Add(New Tuple(Of String, String, String)("rep_receiver", "Empfänger", "Erstellt einen Bericht über ausgewählte Empfänger in einem bestimmten Datumsbereich"))
                    .Add(New Tuple(Of String, String, String)("rep_topreceiver", "Top x Empfänger", "Erstellt einen Bericht der die Empfänger mit den meisten Ausgaben oder Einnahmen in einer definierten Anzahl und Reihenfolge anzeigt"))
                End If

                If Me.SettingsCurrent.active_person = True Then
                    .Add(New Tuple(Of String, String, String)("rep_person", "Personen", "Erstellt einen Bericht über ausgewählte Personen in einem bestimmten Datumsbereich"))
                    .Add(New Tuple(Of String, String, String)("rep_topperson", "Top x Personen", "Erstellt einen Bericht der die Personen mit den meisten Ausgaben oder Einnahmen in einer definierten Anzahl und Reihenfolge anzeigt"))
                End If

            End With

        End Sub

        Private Sub ReportAdd()
            Dim win As New frm_report_add With {.WindowStartupLocation = WindowStartupLocation.CenterScreen}
            Dim newrep As New report_base_v01
            win.DataContext = newrep
            win.ShowDialog()

            If win.DialogResult = True AndAlso newrep.IsValid Then
                ' The report is added to the view and the context only when the dialog returns
                ' True and the report is valid.
                Me.Reports.AddNewItem(newrep)
                Me.Reports.CommitNew()
                dbo.SaveChanges()
            Else
                newrep = Nothing
            End If


        End Sub

        ''' <summary>
        ''' Sets GlobalBusy for the duration of the build and dispatches on the report's type key;
        ''' an unknown key is only logged, and the report is left untouched.
        ''' </summary>
        Private Sub ReportDo(v_rep As report_base_v01)

            If v_rep Is Nothing Then
                Exit Sub
            End If

            Me.GlobalBusy = True

            Select Case v_rep.type
                Case "rep_capital"
                    RepCapitalDo(v_rep)
                Case "rep_foldertrans"
                    RepFoldertransDo(v_rep)
                Case "rep_einaus"
                    RepEinausDo(v_rep)
                Case "rep_cats"
                    RepCatsDo(v_rep)
                Case "rep_topcats"
                    RepTopCatsDo(v_rep)
                Case "rep_receiver"
                    RepReceiverDo(v_rep)
                Case "rep_topreceiver"
                    RepTopReceiverDo(v_rep)
                Case "rep_person"
                    RepPersonDo(v_rep)
                Case "rep_topperson"
                    RepTopPersonDo(v_rep)
                Case "rep_periods"
                    RepPeriodsDo(v_rep)
                Case Else
                    cls_logger.v_logger.Error("Not able to retrieve Report Typ at ReportDo")
            End Select

            Me.GlobalBusy = False
        End Sub


        ''' <summary>
        ''' Builds one chart column per selected account, showing its total for the report's date
        ''' range.
        ''' </summary>
        Private Sub RepCapitalDo(v_rep As report_base_v01)

            ' Nothing happens for a null report or an empty ID string, so the earlier results stay
            ' as they were.
            If v_rep IsNot Nothing AndAlso Not String.IsNullOrEmpty(v_rep.selected_konto_ids) Then
                With v_rep
                    .clear_report()
                    Dim ser As New ColumnSeries With {.Title = "Konto Wert"}
                    Dim chartval As New ChartValues(Of Double)
                    ' selected_konto_ids is a semicolon-separated list of account IDs; for
                    ' example, "3;7" gives two lookups, and an ID with no matching account in
                    ' __konten is skipped without a row.
                    Dim ids As String() = StringX.Split(v_rep.selected_konto_ids, ";", StringSplitOptions.None)

                    For n As Integer = 0 To ids.Count - 1
                        Dim tmp As konto_v01
                        tmp = (From k In Me.__konten Where k.kto_id = CInt(ids(n))).FirstOrDefault
                        If tmp IsNot Nothing Then
                            ' Each row holds the folder name, the account name and the account's
                            ' total from TotalamountTimeFrame over date_start to date_end, with
                            ' the positive flag passed through.
                            .ResultCapital.Add(New Tuple(Of String, String, Decimal)(tmp.nv_folder_2_konto_back.bezeichnung, tmp.bezeichnung, tmp.TotalamountTimeFrame(v_rep.date_start, v_rep.date_end, v_rep.positive)))
                        End If
                    Next
                    ' Labels and values are added in the same loop, so label n always belongs to
                    ' chart value n. Labels read "Folder-Account", and the end sum adds up every
                    ' row; for example, totals of 100 and -40 give 60.
                    For Each erg As Tuple(Of String, String, Decimal) In .ResultCapital
                        .Chart_Labels.Add(erg.Item1 & "-" & erg.Item2)
                        chartval.Add(Convert.ToDouble(erg.Item3))
                        .ResultCapitalEndsum += erg.Item3
                    Next

                    ser.Values = chartval
                    .Chart_Series.Add(ser)
                End With
            End If

        End Sub

        ''' <summary>
        ''' Same pattern as RepCapitalDo, but over the semicolon-separated folder IDs: each found
        ''' folder gives one row with its name and its total for the date range.
        ''' </summary>
        Private Sub RepFoldertransDo(v_rep As report_base_v01)

            If v_rep IsNot Nothing AndAlso Not String.IsNullOrEmpty(v_rep.selected_folder_ids) Then
                With v_rep
                    .clear_report()
                    Dim ser As New ColumnSeries With {.Title = "Ordner Wert"}
                    Dim chartval As New ChartValues(Of Double)
                    Dim ids As String() = StringX.Split(v_rep.selected_folder_ids, ";", StringSplitOptions.None)

                    For n As Integer = 0 To ids.Count - 1
                        Dim tmp As folder_v01
                        tmp = (From k In Me.__folders Where k.fol_id = CInt(ids(n))).FirstOrDefault
                        If tmp IsNot Nothing Then
                            .ResultFolderTrans.Add(New Tuple(Of String, Decimal)(tmp.bezeichnung, tmp.TotalamountTimeFrame(v_rep.date_start, v_rep.date_end)))
                        End If
                    Next
                    For Each erg As Tuple(Of String, Decimal) In .ResultFolderTrans
                        .Chart_Labels.Add(erg.Item1)
                        chartval.Add(Convert.ToDouble(erg.Item2))
                        ' The folder totals are summed into ResultCapitalEndsum, the same end-sum
                        ' property the capital report uses.
                        .ResultCapitalEndsum += erg.Item2
                    Next

                    ser.Values = chartval
                    .Chart_Series.Add(ser)
                End With
            End If

        End Sub

        ''' <summary>
        ''' Compares income and spending over the report's date range as two single-value column
        ''' series, coloured with the configured positive and negative brushes.
        ''' </summary>
        Private Sub RepEinausDo(v_rep As report_base_v01)
            If v_rep IsNot Nothing Then
                With v_rep
                    .clear_report()

                    Dim chartval_pos As New ChartValues(Of Double)
                    Dim chartval_neg As New ChartValues(Of Double)
                    Dim positiv As Decimal = 0
                    Dim negativ As Decimal = 0

                    ' Income is every transaction whose type adds (multiplier 1), and spending is
                    ' every one whose type subtracts (multiplier -1). A transfer between two accounts
                    ' (multiplier 0) counts in neither. Both date bounds are inclusive, and an empty
                    ' match sums to 0.
                    positiv = (From t In Me.__transactions Where t.nv_transtyp_trans_back.multiplier = 1 AndAlso t.datum >= .date_start AndAlso t.datum <= .date_end).Sum(Function(x) x.real_totamount)
                    ' Both sums use real_totamount as it is stored, with no sign change, so the
                    ' spending column shows whatever sign those amounts carry.
                    negativ = (From t In Me.__transactions Where t.nv_transtyp_trans_back.multiplier = -1 AndAlso t.datum >= .date_start AndAlso t.datum <= .date_end).Sum(Function(x) x.real_totamount)

                    chartval_pos.Add(Convert.ToDouble(positiv))
                    chartval_neg.Add(Convert.ToDouble(negativ))

                    Dim serie_pos As New ColumnSeries With {.Title = "Einnahmen", .Values = chartval_pos, .Fill = Me.SettingsCurrent.color_pos_value_brush}
                    Dim Serie_neg As New ColumnSeries With {.Title = "Ausgaben", .Values = chartval_neg, .Fill = Me.SettingsCurrent.color_neg_value_brush}

                    .Chart_Series.Add(serie_pos)
                    .Chart_Series.Add(Serie_neg)

                    ' The same two totals also go into ResultFolderTrans as labelled rows, so the
                    ' table and the chart show matching figures.
                    .ResultFolderTrans.Add(New Tuple(Of String, Decimal)("Einnahmen", positiv))
                    .ResultFolderTrans.Add(New Tuple(Of String, Decimal)("Ausgaben", negativ))
                End With
            End If

        End Sub

#End Region

    End Class

End Namespace
