Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.IO
Imports System.Text
Imports LiveCharts
Imports LiveCharts.Wpf
Imports MahApps.Metro.Controls.Dialogs

Namespace HHHB3.ViewModel

    Partial Public Class MainViewModel

#Region "Dashboard"

        ''' <summary>
        ''' Lädt die gespeicherten Widgets (m_widgets_v01), baut daraus die Kacheln und füllt ihre
        ''' Diagramme.
        ''' </summary>
        Private Sub DashboardLoad()
            ' Detaching the handler from the previous Local collection before replacing it keeps a
            ' reload from wiring the handler twice. It also stops the old collection from changing
            ' Widgets afterwards.
            RemoveHandler __widgetsdb.CollectionChanged, AddressOf __widgetsdb_CollectionChanged
            ' Load pulls every widget row into the context. Local is the observable set of tracked
            ' rows, so rows added to or removed from it reach the database on the next
            ' SaveChanges.
            dbo.m_widgets_v01.Load()
            __widgetsdb = dbo.m_widgets_v01.Local
            ' From here on, every add, remove or reset of a widget row runs through
            ' __widgetsdb_CollectionChanged, which keeps Widgets in step with the rows.
            AddHandler __widgetsdb.CollectionChanged, AddressOf __widgetsdb_CollectionChanged

            ' The sort lives only in the view and leaves the order of __widgetsdb itself
            ' unchanged. GetWidgetsFromDBInfo therefore sorts again on its own.
            Dim lv_view As New ListCollectionView(__widgetsdb)
            lv_view.SortDescriptions.Add(New SortDescription("sortorder", ListSortDirection.Ascending))
            WidgetsDB = lv_view

            ' The tiles must exist before ChartsLoadAndUpdate runs, because it only fills the
            ' charts of tiles that are already in Widgets.
            GetWidgetsFromDBInfo()
            ChartsLoadAndUpdate()
        End Sub

        ''' <summary>
        ''' Baut Widgets neu aus den Widget-Zeilen, in der Reihenfolge von sortorder.
        ''' </summary>
        Private Sub GetWidgetsFromDBInfo()
            ' Widgets is rebuilt from scratch with one tile per row whose type resolves. Rows of
            ' an unknown type are logged in DashboardWidgetCreate and skipped, so Widgets can hold
            ' fewer entries than __widgetsdb.
            Widgets.Clear()
            ' LINQ OrderBy is stable, so rows with equal sortorder keep their order from the
            ' collection. ToList takes a snapshot before any tile is built.
            For Each lv_widget In __widgetsdb.OrderBy(Function(x) x.sortorder).ToList
                Dim lv_tile = DashboardWidgetCreate(lv_widget)
                If lv_tile IsNot Nothing Then Widgets.Add(lv_tile)
            Next
        End Sub

        ''' <summary>
        ''' Die Kachel zu einer Widget-Zeile: widgettype_str nennt die Klasse (cls_home_*), DBWidget
        ''' ist die Zeile. Nothing bei unbekanntem Typ.
        ''' </summary>
        Private Function DashboardWidgetCreate(v_widget As widgets_v01) As cls_dashboard_base
            If v_widget Is Nothing OrElse String.IsNullOrEmpty(v_widget.widgettype_str) Then Return Nothing
            ' The type is looked up only inside the assembly and namespace of cls_dashboard_base.
            ' For example, widgettype_str "cls_home_cats" resolves as that namespace followed by
            ' ".cls_home_cats". A name from another namespace or assembly yields Nothing.
            Dim lv_type = GetType(cls_dashboard_base).Assembly.GetType(GetType(cls_dashboard_base).Namespace & "." & v_widget.widgettype_str)
            ' Abstract types and types not derived from cls_dashboard_base are turned away here,
            ' so the CType below cannot fail on the cast. Such a row stays in the database but
            ' gets no tile.
            If lv_type Is Nothing OrElse lv_type.IsAbstract OrElse Not GetType(cls_dashboard_base).IsAssignableFrom(lv_type) Then
                cls_logger.v_logger.Error("Unbekannter Widgettyp: " & v_widget.widgettype_str)
                Return Nothing
            End If
            ' CreateInstance needs a public parameterless constructor. A tile type without one
            ' throws here, and this method does not catch that.
            Dim lv_tile = CType(Activator.CreateInstance(lv_type), cls_dashboard_base)
            ' The tile holds the row object itself. Edits made through DBWidget therefore change
            ' the tracked entity, and find_single_widget maps rows back to tiles by this
            ' reference.
            lv_tile.DBWidget = v_widget
            Return lv_tile
        End Function

        ''' <summary>
        ''' Hält Widgets zu den Widget-Zeilen passend: eine neue Zeile (WidgetsDB.AddNewItem) bekommt
        ''' sofort ihre Kachel, eine entfernte Zeile verliert sie.
        ''' </summary>
        Private Sub __widgetsdb_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            ' Only Add, Remove and Reset are handled. Any other action leaves Widgets as it is.
            Select Case e.Action
                Case NotifyCollectionChangedAction.Add
                    ' Defaults are set only for rows whose Id is still 0. Rows that already carry
                    ' an Id keep their stored parameters.
                    For Each lv_widget As widgets_v01 In e.NewItems
                        ' Neue Zeilen zeigen wie neue Berichte den laufenden Monat, Top-Listen 5 Einträge,
                        ' die Zielanzeige das erste Ziel.
                        If lv_widget.Id = 0 Then
                            ' The period runs from the first to the last day of the current month.
                            ' For example, in month 2 of a leap year, para_date2 is the first of
                            ' month 3 minus one day, which is day 29.
                            lv_widget.para_date1 = New Date(Date.Today.Year, Date.Today.Month, 1)
                            lv_widget.para_date2 = lv_widget.para_date1.AddMonths(1).AddDays(-1)
                            If lv_widget.widgettype_str = "cls_home_targetgauge" Then
                                ' The gauge starts on the first entry of __savingtargets. With no
                                ' targets it gets 0, which Chart_TargetGauge_Updater shows as
                                ' "kein Ziel gewählt".
                                lv_widget.para_int1 = If(__savingtargets.Count > 0, __savingtargets(0).Id, 0)
                            Else
                                ' For every other type, para_int1 becomes the count that
                                ' DashboardWidgetReport passes on as the length of a top list.
                                lv_widget.para_int1 = 5
                            End If
                        End If
                        ' A row that already has a tile, found by reference, gets no second tile.
                        If find_single_widget(lv_widget) Is Nothing Then
                            Dim lv_tile = DashboardWidgetCreate(lv_widget)
                            If lv_tile IsNot Nothing Then Widgets.Add(lv_tile)
                        End If
                    Next
                Case NotifyCollectionChangedAction.Remove
                    ' Each removed row loses its tile. A row that never had a tile because its
                    ' type was unknown is simply passed over.
                    For Each lv_widget As widgets_v01 In e.OldItems
                        Dim lv_tile = find_single_widget(lv_widget)
                        If lv_tile IsNot Nothing Then Widgets.Remove(lv_tile)
                    Next
                Case NotifyCollectionChangedAction.Reset
                    ' Reset carries no item lists, so the whole tile list is rebuilt from the
                    ' current rows. Charts are not refilled at this point.
                    GetWidgetsFromDBInfo()
            End Select
        End Sub

        ''' <summary>
        ''' Die Kachel in Widgets, deren DBWidget die übergebene Widget-Zeile ist, sonst Nothing.
        ''' </summary>
        Private Function find_single_widget(v_widget As Object) As Object
            ' Matching is by reference (Is), not by Id. Two unsaved rows that both have Id 0 still
            ' map to their own tiles. If one row somehow has two tiles, the first one wins.
            If v_widget Is Nothing Then Return Nothing
            Return Widgets.OfType(Of cls_dashboard_base).FirstOrDefault(Function(x) x.DBWidget Is v_widget)
        End Function

        ''' <summary>
        ''' Aktualisiert das Kontendiagramm und die Diagramme aller Kacheln. Ein Fehler in einer Kachel
        ''' wird protokolliert und hält die anderen nicht auf.
        ''' </summary>
        Private Sub ChartsLoadAndUpdate()
            ' The account chart has its own Try, so a failure there does not keep the tiles from
            ' being filled.
            Try
                Chart_Accounts_Updater()
            Catch ex As Exception
                cls_logger.v_logger.Error("Chart_Accounts_Updater failed: " & ex.Message)
            End Try

            ' ToList takes a snapshot of Widgets for the loop. Select Case True runs only the
            ' first TypeOf branch that matches. Tiles of any other type get no chart update, and a
            ' failure in one tile is caught inside the loop.
            For Each lv_tile In Widgets.ToList
                Try
                    Select Case True
                        Case TypeOf lv_tile Is cls_home_einaus
                            Chart_InOut_Updater(lv_tile)
                        Case TypeOf lv_tile Is cls_home_cats
                            Chart_Cats_Updater(lv_tile)
                        Case TypeOf lv_tile Is cls_home_topcats
                            Chart_TopCats_Updater(lv_tile)
                        Case TypeOf lv_tile Is cls_home_receivers
                            Chart_Receivers_Updater(lv_tile)
                        Case TypeOf lv_tile Is cls_home_topreceivers
                            Chart_TopReceivers_Updater(lv_tile)
                        Case TypeOf lv_tile Is cls_home_persons
                            Chart_Persons_Updater(lv_tile)
                        Case TypeOf lv_tile Is cls_home_toppersons
                            Chart_TopPersons_Updater(lv_tile)
                        Case TypeOf lv_tile Is cls_home_targetgauge
                            Chart_TargetGauge_Updater(lv_tile)
                    End Select
                Catch ex As Exception
                    cls_logger.v_logger.Error("ChartsLoadAndUpdate failed for " & lv_tile.GetType.Name & ": " & ex.Message)
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Kontostände der aktiven Konten als Säulen. Die Abschnitte reichen bis zum höchsten
        ''' Guthaben und bis zum tiefsten Minus.
        ''' </summary>
        Private Sub Chart_Accounts_Updater()
            ' Both bounds start at 0, so the positive one is never below 0 and the negative one
            ' never above 0. For example, balances 120, -30 and 50 give 120 and -30. All-positive
            ' balances leave the negative bound at 0.
            Chart_Accounts_Series.Clear()
            Chart_Accounts_Labels.Clear()
            v_chart_accounts_sectionposvalue = 0
            v_chart_accounts_sectionnegvalue = 0

            ' Without Konten_Aktiv, the series and labels stay empty and both bounds stay 0.
            If Konten_Aktiv IsNot Nothing Then
                Dim lv_values As New ChartValues(Of Double)
                ' OfType skips items that are not konto_v01. Labels and values are added in the
                ' same step, so label i always names column i.
                For Each lv_konto In Konten_Aktiv.OfType(Of konto_v01)
                    Dim lv_value = Convert.ToDouble(lv_konto.Totalamount)
                    Chart_Accounts_Labels.Add(lv_konto.bezeichnung)
                    lv_values.Add(lv_value)
                    v_chart_accounts_sectionposvalue = Math.Max(v_chart_accounts_sectionposvalue, lv_value)
                    v_chart_accounts_sectionnegvalue = Math.Min(v_chart_accounts_sectionnegvalue, lv_value)
                Next
                Chart_Accounts_Series.Add(New ColumnSeries With {.Title = "Kontostand", .Values = lv_values})
            End If

            ' Labels and bounds are announced by name only after the loop, so bindings read them
            ' once, with every value in place.
            RaisePropertyChanged("Chart_Accounts_Labels")
            RaisePropertyChanged("v_chart_accounts_sectionposvalue")
            RaisePropertyChanged("v_chart_accounts_sectionnegvalue")
        End Sub

        ''' <summary>
        ''' Ein Bericht mit den Parametern einer Kachel, so dass die Berichtsroutinen (Rep*Do) und der
        ''' Berichtsdialog die Kachel bedienen. Die Plätze der Widget-Zeile: para_date1/para_date2
        ''' Zeitraum, para_int1 Anzahl der Top-Listen, para_int2 0 = Einnahmen sonst Ausgaben,
        ''' para_str1 die gewählten Ids (";" getrennt). Für die Diagramme zählt der Endtag ganz.
        ''' </summary>
        Private Function DashboardWidgetReport(v_tile As cls_dashboard_base, v_type As String, v_forchart As Boolean) As report_base_v01
            ' The tile's row supplies every parameter. The tile must have a DBWidget, since this
            ' method reads it without a check.
            Dim lv_widget = v_tile.DBWidget
            ' With v_forchart, the end becomes the last tick of para_date2: day 31 gives
            ' 23:59:59.9999999 on day 31, so bookings later that day still count. For the dialog
            ' the end stays at midnight, so that plain date round-trips through
            ' DashboardWidgetSettingsDo.
            Dim lv_rep As New report_base_v01 With {
                .type = v_type,
                .rep_bezeichnung = v_tile.widget_bezeichnung,
                .date_start = lv_widget.para_date1.Date,
                .date_end = If(v_forchart, lv_widget.para_date2.Date.AddDays(1).AddTicks(-1), lv_widget.para_date2.Date),
                .count = lv_widget.para_int1,
                .positive = (lv_widget.para_int2 = 0)
            }
            ' Only the three selection report types get the ids from para_str1. The other types
            ' never see para_str1.
            Select Case v_type
                Case "rep_cats"
                    lv_rep.selected_category_ids = lv_widget.para_str1
                Case "rep_receiver"
                    lv_rep.selected_receiver_ids = lv_widget.para_str1
                Case "rep_person"
                    lv_rep.selected_person_ids = lv_widget.para_str1
            End Select
            Return lv_rep
        End Function

        ''' <summary>
        ''' Übernimmt Säulen (v_pie: die Kreisstücke, eins je Eintrag) und Beschriftungen eines
        ''' berechneten Berichts in eine Kachel. Die Beschriftungen sind eine neue Liste, damit die
        ''' Bindung sie neu liest.
        ''' </summary>
        Private Sub DashboardChartFill(v_tile As cls_dashboard_base, v_rep As report_base_v01, v_series As SeriesCollection, v_labelsproperty As String, Optional v_pie As Boolean = False)
            ' The tile's series collection is cleared and refilled with the report's own series
            ' objects. Without a report, the chart is left empty.
            v_series.Clear()
            If v_rep IsNot Nothing Then
                ' ToList copies the report's sequence before anything is added to the tile's
                ' collection.
                For Each lv_series In If(v_pie, v_rep.PieChart_Series, v_rep.Chart_Series).ToList
                    v_series.Add(lv_series)
                Next
            End If
            ' A new list is a new reference each time, so the binding reads the labels again.
            ' Without a report, the labels become an empty list rather than Nothing.
            Dim lv_labels = If(v_rep Is Nothing, New List(Of String), New List(Of String)(v_rep.Chart_Labels))
            ' Reflection sets the property whose name the caller passes. That name must match a
            ' public settable property of the tile's type, otherwise GetProperty returns Nothing
            ' and this call fails.
            v_tile.GetType.GetProperty(v_labelsproperty).SetValue(v_tile, lv_labels)
            v_tile.NotifyPropertyChanged(v_labelsproperty)
        End Sub

        ''' <summary>
        ''' Einnahmen und Ausgaben im Zeitraum als eine Säulenreihe, in der Reihenfolge der
        ''' Beschriftungen (Einnahmen, Ausgaben).
        ''' </summary>
        Private Sub Chart_InOut_Updater(p As cls_home_einaus)
            If p Is Nothing Then Exit Sub
            ' The chart end covers the whole last day. RepEinausDo then fills ResultFolderTrans.
            Dim lv_rep = DashboardWidgetReport(p, "rep_einaus", True)
            RepEinausDo(lv_rep)
            Dim lv_values As New ChartValues(Of Double)
            ' Each result row gives one column from Item2, in the rows' order, so the columns line
            ' up with the tile's labels (income, then expenses).
            For Each lv_row In lv_rep.ResultFolderTrans
                lv_values.Add(Convert.ToDouble(lv_row.Item2))
            Next
            p.Chart_InOut_Series.Clear()
            p.Chart_InOut_Series.Add(New ColumnSeries With {.Title = "Betrag", .Values = lv_values})
        End Sub

        Private Sub Chart_Cats_Updater(p As cls_home_cats)
            If p Is Nothing Then Exit Sub
            Dim lv_rep As report_base_v01 = Nothing
            ' With no categories chosen, no report is run. DashboardChartFill then clears the
            ' chart and sets empty labels, so the tile shows an empty chart.
            If Not String.IsNullOrEmpty(p.DBWidget.para_str1) Then
                lv_rep = DashboardWidgetReport(p, "rep_cats", True)
                RepCatsDo(lv_rep)
            End If
            DashboardChartFill(p, lv_rep, p.Chart_Cats_Series, "Chart_Cats_Labels")
        End Sub

        Private Sub Chart_TopCats_Updater(p As cls_home_topcats)
            If p Is Nothing Then Exit Sub
            ' Top lists need no selection. The report's count, taken from para_int1, is what the
            ' report routine gets for the number of entries.
            Dim lv_rep = DashboardWidgetReport(p, "rep_topcats", True)
            RepTopCatsDo(lv_rep)
            DashboardChartFill(p, lv_rep, p.Chart_TopCats_Series, "Chart_TopCats_Labels")
        End Sub

        Private Sub Chart_Receivers_Updater(p As cls_home_receivers)
            If p Is Nothing Then Exit Sub
            Dim lv_rep As report_base_v01 = Nothing
            If Not String.IsNullOrEmpty(p.DBWidget.para_str1) Then
                lv_rep = DashboardWidgetReport(p, "rep_receiver", True)
                RepReceiverDo(lv_rep)
            End If
            ' True selects PieChart_Series, so receivers appear as pie slices, one per entry,
            ' instead of columns.
            DashboardChartFill(p, lv_rep, p.Chart_Recs_Series, "Chart_Recs_Labels", True)
        End Sub

        Private Sub Chart_TopReceivers_Updater(p As cls_home_topreceivers)
            If p Is Nothing Then Exit Sub
            Dim lv_rep = DashboardWidgetReport(p, "rep_topreceiver", True)
            RepTopReceiverDo(lv_rep)
            DashboardChartFill(p, lv_rep, p.Chart_TopRecs_Series, "Chart_TopRecs_Labels")
        End Sub

        Private Sub Chart_Persons_Updater(p As cls_home_persons)
            If p Is Nothing Then Exit Sub
            Dim lv_rep As report_base_v01 = Nothing
            If Not String.IsNullOrEmpty(p.DBWidget.para_str1) Then
                lv_rep = DashboardWidgetReport(p, "rep_person", True)
                RepPersonDo(lv_rep)
            End If
            ' Persons, like receivers, are drawn from the pie series, and are left empty when no
            ' ids are chosen.
            DashboardChartFill(p, lv_rep, p.Chart_Pers_Series, "Chart_Pers_Labels", True)
        End Sub

        Private Sub Chart_TopPersons_Updater(p As cls_home_toppersons)
            If p Is Nothing Then Exit Sub
            Dim lv_rep = DashboardWidgetReport(p, "rep_topperson", True)
            RepTopPersonDo(lv_rep)
            DashboardChartFill(p, lv_rep, p.Chart_TopPers_Series, "Chart_TopPers_Labels")
        End Sub

        ''' <summary>
        ''' Die Zielanzeige liest ihre Werte aus der Widget-Zeile: para_int1 ist die Id des
        ''' Spar-/Ausgabenziels, para_str1 sein Name, para_dec3 bis para_dec1 die Skala (0 bis
        ''' Zielbetrag) und para_dec2 der erreichte Betrag, beide als Beträge ohne Vorzeichen.
        ''' </summary>
        Private Sub Chart_TargetGauge_Updater(p As cls_home_targetgauge)
            If p Is Nothing Then Exit Sub
            ' The target is found by Id. Id 0, or the Id of a target that no longer exists, finds
            ' nothing and takes the "kein Ziel gewählt" branch.
            Dim lv_target = __savingtargets.FirstOrDefault(Function(x) x.Id = p.DBWidget.para_int1)
            ' The gauge reads its numbers from the row's slots, so they are written into DBWidget,
            ' not into the tile. This method does not call SaveChanges.
            With p.DBWidget
                If lv_target Is Nothing Then
                    .para_str1 = "kein Ziel gewählt"
                    ' A scale maximum of 1 with a value of 0 keeps the gauge's range from
                    ' collapsing to 0 to 0 when no target is set.
                    .para_dec1 = 1
                    .para_dec2 = 0
                Else
                    ' Recalculating first makes current_value match today's period before it is
                    ' copied.
                    SavingTargetRecalculate(lv_target)
                    .para_str1 = lv_target.bezeichnung
                    ' A target_value of 0 becomes 1, and signs are dropped. For example, an
                    ' expense target of -200 with -150 spent shows 150 on a scale of 0 to 200.
                    .para_dec1 = If(lv_target.target_value = 0, 1, Math.Abs(lv_target.target_value))
                    .para_dec2 = Math.Abs(lv_target.current_value)
                End If
                .para_dec3 = 0
            End With
            ' DBWidget is still the same object, so this notice by name is what makes bindings
            ' read the changed slots again.
            p.NotifyPropertyChanged("DBWidget")
        End Sub

        ''' <summary>
        ''' Entfernt eine Kachel nach Rückfrage; ihre Widget-Zeile wird gelöscht.
        ''' </summary>
        Private Async Sub DashboardWidgetClose(p As Object)
            ' Only tiles derived from cls_dashboard_base are handled; any other parameter ends the
            ' command silently.
            Dim lv_tile = TryCast(p, cls_dashboard_base)
            If lv_tile Is Nothing Then Exit Sub

            Dim msgsetting As New MetroDialogSettings() With {
                .AffirmativeButtonText = "Ja",
                .NegativeButtonText = "Nein"
            }
            Dim myresult = Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Widget entfernen",
                                                               "Wollen Sie das Widget " & lv_tile.widget_bezeichnung & " vom Dashboard entfernen?",
                                                               MessageDialogStyle.AffirmativeAndNegative, msgsetting)
            ' Any answer other than "Ja", including closing the dialog, leaves both the tile and
            ' its row untouched.
            If myresult <> MessageDialogResult.Affirmative Then Exit Sub

            ' Die Kachel geht über __widgetsdb_CollectionChanged mit ihrer Zeile.
            If __widgetsdb.Contains(lv_tile.DBWidget) Then
                ' Removing the row from Local marks it deleted in the context, and SaveChanges
                ' then deletes it in the database.
                __widgetsdb.Remove(lv_tile.DBWidget)
                dbo.SaveChanges()
            End If
            ' If the handler has already taken the tile out, this Remove finds nothing and does no
            ' harm. It still removes a tile whose row was not in __widgetsdb.
            Widgets.Remove(lv_tile)
        End Sub

        ''' <summary>
        ''' Bearbeitet die Parameter einer Kachel im Berichtsdialog (frm_report_add) mit dem Bericht
        ''' der Kachel, speichert sie in der Widget-Zeile und gibt True zurück, wenn übernommen wurde.
        ''' </summary>
        Private Function DashboardWidgetSettingsDo(v_tile As cls_dashboard_base, v_type As String) As Boolean
            If v_tile Is Nothing Then Return False
            ' v_forchart is False here, so the dialog gets plain dates and para_date2 comes back
            ' unchanged if the user leaves it alone.
            Dim lv_rep = DashboardWidgetReport(v_tile, v_type, False)
            Dim lv_win As New frm_report_add With {
                .WindowStartupLocation = WindowStartupLocation.CenterScreen,
                .Title = "Widget einstellen - " & v_tile.widget_bezeichnung,
                .DataContext = lv_rep
            }
            ' ShowDialog blocks until the window closes. The window edits lv_rep through its
            ' DataContext, so the changes live only in the report until they are copied below.
            lv_win.ShowDialog()
            ' DialogResult is Nothing when the window closes without a result. GetValueOrDefault
            ' turns that into False, the same as cancelling.
            If Not lv_win.DialogResult.GetValueOrDefault Then Return False

            With v_tile.DBWidget
                .BeginEdit()
                ' Date strips any time of day the dialog may have set, so the stored period is
                ' always whole days.
                .para_date1 = lv_rep.date_start.Date
                .para_date2 = lv_rep.date_end.Date
                .para_int1 = lv_rep.count
                ' positive True is stored as 0, which matches DashboardWidgetReport, where
                ' para_int2 = 0 means positive.
                .para_int2 = If(lv_rep.positive, 0, 1)
                Select Case v_type
                    Case "rep_cats"
                        .para_str1 = lv_rep.selected_category_ids
                    Case "rep_receiver"
                        .para_str1 = lv_rep.selected_receiver_ids
                    Case "rep_person"
                        .para_str1 = lv_rep.selected_person_ids
                End Select
                .EndEdit()
            End With
            ' The row is the same object, so the tile is told by name that its DBWidget slots
            ' changed. The save follows.
            v_tile.NotifyPropertyChanged("DBWidget")
            dbo.SaveChanges()
            Return True
        End Function

        Private Sub DashboardWidgetSettingsEinAus(p As cls_home_einaus)
            If DashboardWidgetSettingsDo(p, "rep_einaus") Then
                ' These two tile properties are announced so that bindings read the period again
                ' after the dates change. The chart is redrawn right after.
                p.NotifyPropertyChanged("Chart_InOut_StartDate")
                p.NotifyPropertyChanged("Chart_InOut_EndDate")
                Chart_InOut_Updater(p)
            End If
        End Sub

        Private Sub DashboardWidgetSettingsCats(p As cls_home_cats)
            ' Each settings command opens the dialog with its own report type and redraws only its
            ' own tile, and only when the dialog was confirmed.
            If DashboardWidgetSettingsDo(p, "rep_cats") Then Chart_Cats_Updater(p)
        End Sub

        Private Sub DashboardWidgetSettingsTopCats(p As cls_home_topcats)
            If DashboardWidgetSettingsDo(p, "rep_topcats") Then Chart_TopCats_Updater(p)
        End Sub

        Private Sub DashboardWidgetSettingsReceivers(p As cls_home_receivers)
            If DashboardWidgetSettingsDo(p, "rep_receiver") Then Chart_Receivers_Updater(p)
        End Sub

        Private Sub DashboardWidgetSettingsTopReceivers(p As cls_home_topreceivers)
            If DashboardWidgetSettingsDo(p, "rep_topreceiver") Then Chart_TopReceivers_Updater(p)
        End Sub

        Private Sub DashboardWidgetSettingsPersons(p As cls_home_persons)
            If DashboardWidgetSettingsDo(p, "rep_person") Then Chart_Persons_Updater(p)
        End Sub

        Private Sub DashboardWidgetSettingsTopPersons(p As cls_home_toppersons)
            If DashboardWidgetSettingsDo(p, "rep_topperson") Then Chart_TopPersons_Updater(p)
        End Sub

        ''' <summary>
        ''' Wählt das Ziel der Zielanzeige: die Ziele werden der Reihe nach angeboten, beginnend beim
        ''' gewählten; "Übernehmen" speichert die Wahl.
        ''' </summary>
        Private Async Sub DashboardWidgetSettingsTargetGauge(p As cls_home_targetgauge)
            If p Is Nothing Then Exit Sub

            ' With no targets at all there is nothing to offer, so only a notice is shown and the
            ' row stays as it is.
            If __savingtargets.Count = 0 Then
                Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Zieldefinition", "Es ist noch kein Spar-/Ausgabenziel angelegt.")
                Exit Sub
            End If

            Dim msgsetting As New MetroDialogSettings() With {
                .AffirmativeButtonText = "Übernehmen",
                .NegativeButtonText = "Abbrechen",
                .FirstAuxiliaryButtonText = "Nächstes Ziel"
            }
            ' A snapshot of the targets, so the cycle keeps a fixed order while the dialog is
            ' open.
            Dim lv_targets = __savingtargets.ToList
            ' FindIndex returns -1 when the stored Id is not among the targets. Max turns that
            ' into 0, so the offer starts at the first target.
            Dim lv_index = Math.Max(0, lv_targets.FindIndex(Function(x) x.Id = p.DBWidget.para_int1))

            Do
                Dim myresult = Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Zieldefinition wählen",
                                                                   "Soll das Widget das Ziel """ & lv_targets(lv_index).bezeichnung & """ anzeigen?",
                                                                   MessageDialogStyle.AffirmativeAndNegativeAndSingleAuxiliary, msgsetting)
                Select Case myresult
                    Case MessageDialogResult.Affirmative
                        ' The Id is stored and saved first, then the gauge is redrawn, so the new
                        ' target shows at once.
                        p.DBWidget.para_int1 = lv_targets(lv_index).Id
                        dbo.SaveChanges()
                        Chart_TargetGauge_Updater(p)
                        Exit Do
                    Case MessageDialogResult.FirstAuxiliary
                        ' Mod wraps around: with 3 targets, the offers run 0, 1, 2, 0 and so on,
                        ' until the user accepts or cancels.
                        lv_index = (lv_index + 1) Mod lv_targets.Count
                    ' "Abbrechen" or closing the dialog ends the loop with no change to the row.
                    Case Else
                        Exit Do
                End Select
            Loop
        End Sub

        Private _WidgetsDB As ListCollectionView
        ''' <summary>
        ''' Die Widget-Zeilen nach sortorder; neue Widgets kommen über AddNewItem/CommitNew hinein.
        ''' </summary>
        Public Property WidgetsDB As ListCollectionView
            Get
                Return _WidgetsDB
            End Get
            Set(value As ListCollectionView)
                ' Each new view is announced so the bound list switches to it, for example after
                ' DashboardLoad runs again.
                _WidgetsDB = value
                RaisePropertyChanged("WidgetsDB")
            End Set
        End Property

#End Region

#Region "Spar- und Ausgabenziele"

        Private Sub SavingTargetsLoad()
            ' RealStartDate has not been set yet at load time, so RecalculateAllSavingTargets
            ' below counts as a first pass and raises no "reached" messages.
            dbo.m_savingtargets_v01.Load()
            __savingtargets = dbo.m_savingtargets_v01.Local
            SavingTargets = New ListCollectionView(__savingtargets)
            SavingTargetsSelectedItems = New List(Of savingtargets_v01)
            RecalculateAllSavingTargets()
        End Sub

        ''' <summary>
        ''' Legt ein Ziel für das aktuelle Konto und den aktuellen Zeitraum an. Bezeichnung, Betrag und
        ''' Zeitraum werden danach in der Liste geändert und mit "Bearbeiten" gespeichert.
        ''' </summary>
        Private Sub SavingTargetAdd()
            ' With no current account, the first active account is taken. If there is no active
            ' account at all, nothing is added.
            If Konten_Aktiv.CurrentItem Is Nothing Then Konten_Aktiv.MoveCurrentToFirst()
            Dim lv_konto = TryCast(Konten_Aktiv.CurrentItem, konto_v01)
            If lv_konto Is Nothing Then Exit Sub

            ' scope stays 0 when no timeframe is selected. SavingTargetSetPeriod then uses the
            ' free period, unless a timeframe with Id 0 exists.
            Dim lv_scope = 0
            Dim lv_timeframe = If(TimeFramesTarget Is Nothing, Nothing, TryCast(TimeFramesTarget.CurrentItem, cls_timeframe))
            If lv_timeframe IsNot Nothing Then lv_scope = lv_timeframe.Id

            Dim lv_target As New savingtargets_v01 With {
                .bezeichnung = "Neues Spar-/Ausgabenziel",
                .kto_id = lv_konto.kto_id,
                .nv_target_2_konto = lv_konto,
                .scope = lv_scope
            }
            ' AddNewItem and CommitNew put the target into __savingtargets, which is Local, so the
            ' context tracks it as Added even before any save.
            SavingTargets.AddNewItem(lv_target)
            SavingTargets.CommitNew()
            ' Ein unvollständiges Ziel bleibt ungespeichert, bis es mit "Bearbeiten" gültig gespeichert wird.
            If SavingTargetErrors(lv_target).Count = 0 Then dbo.SaveChanges()
            ' Making the new target current selects it for editing in the list. Recalculating
            ' gives it a period and an amount right away.
            SavingTargets.MoveCurrentTo(lv_target)
            SavingTargetRecalculate(lv_target)
        End Sub

        ''' <summary>
        ''' Speichert die in der Liste geänderten Angaben aller geänderten und neuen Ziele, wenn sie
        ''' gültig sind, und rechnet sie neu. Ungültige Angaben werden gemeldet.
        ''' </summary>
        Private Async Sub SavingTargetEdit()
            ' A grid edit that is still open is committed first, so its values are in the entity
            ' before changes are detected.
            If SavingTargets.IsEditingItem Then SavingTargets.CommitEdit()
            ' DetectChanges makes the tracker notice values set directly on properties, so edited
            ' targets show up as Modified below.
            dbo.ChangeTracker.DetectChanges()
            ' Only added and modified targets are checked. Deleted or unchanged ones are not in
            ' this list.
            Dim lv_targets = dbo.ChangeTracker.Entries(Of savingtargets_v01).Where(Function(x) x.State = EntityState.Added OrElse x.State = EntityState.Modified).Select(Function(x) x.Entity).ToList

            Dim sb As New StringBuilder
            For Each lv_target In lv_targets
                Dim lv_errors = SavingTargetErrors(lv_target)
                If lv_errors.Count = 0 Then Continue For
                sb.AppendLine("Das Ziel " & lv_target.bezeichnung & " kann nicht gespeichert werden:")
                For Each lv_error In lv_errors
                    sb.AppendLine(lv_error.ErrorMessage)
                Next
            Next
            ' A single error blocks the whole save, including the valid targets. The message lists
            ' the errors target by target, and nothing is saved.
            If sb.Length > 0 Then
                Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Spar-/Ausgabenziel bearbeiten", sb.ToString)
                Exit Sub
            End If

            For Each lv_target In lv_targets
                ' The navigation property is set again from kto_id, so a target whose account was
                ' changed in the grid points to the matching account. An unknown kto_id gives
                ' Nothing.
                If lv_target.isinEdit Then lv_target.EndEdit()
                lv_target.nv_target_2_konto = __konten.FirstOrDefault(Function(x) x.kto_id = lv_target.kto_id)
            Next
            dbo.SaveChanges()
            ' Each saved target is recalculated, so a changed account, scope or amount takes
            ' effect at once.
            lv_targets.ForEach(AddressOf SavingTargetRecalculate)
        End Sub

        ''' <summary>
        ''' Alle Regeln der Attribute (auch Range), wie sie das Speichern prüft; IsValid prüft nur
        ''' Required.
        ''' </summary>
        Private Function SavingTargetErrors(v_target As savingtargets_v01) As List(Of ComponentModel.DataAnnotations.ValidationResult)
            Dim lv_errors As New List(Of ComponentModel.DataAnnotations.ValidationResult)
            ' The last argument, True, checks every attribute and not just Required. Errors are
            ' gathered into the list rather than thrown.
            ComponentModel.DataAnnotations.Validator.TryValidateObject(v_target, New ComponentModel.DataAnnotations.ValidationContext(v_target, Nothing, Nothing), lv_errors, True)
            Return lv_errors
        End Function

        ''' <summary>
        ''' Löschen und Duplizieren brauchen eine Auswahl; eine Auswahl aus nur einem leeren Eintrag
        ''' zählt als keine.
        ''' </summary>
        Private Function SavingTargetCanDeleteDuplicate() As Boolean
            ' No list, or an empty one, means there is nothing to delete or duplicate.
            If SavingTargetsSelectedItems Is Nothing OrElse SavingTargetsSelectedItems.Count = 0 Then Return False
            If SavingTargetsSelectedItems.Count = 1 AndAlso SavingTargetsSelectedItems(0) Is Nothing Then Return False
            Return True
        End Function

        Private Sub SavingTargetRecalculateSelected()
            If SavingTargetsSelectedItems Is Nothing Then Exit Sub
            For Each lv_target In SavingTargetsSelectedItems.OfType(Of savingtargets_v01).ToList
                SavingTargetRecalculate(lv_target)
            Next
        End Sub

        Private Sub SavingTargetsSelectedItemsSelectionChanged(p As IList)
            ' Nothing becomes an empty list, so the selection property is never Nothing when
            ' commands read its Count.
            If p Is Nothing Then
                SavingTargetsSelectedItems = New List(Of savingtargets_v01)
            Else
                ' The grid's selection may hold its placeholder for new rows, which is no target.
                SavingTargetsSelectedItems = p.OfType(Of savingtargets_v01).ToList
            End If
        End Sub

        Private Sub RecalculateAllSavingTargets()
            If __savingtargets Is Nothing Then Exit Sub
            ' ToList takes a snapshot, so recalculating cannot disturb the loop over the targets.
            For Each lv_target In __savingtargets.ToList
                SavingTargetRecalculate(lv_target)
            Next
        End Sub

        ''' <summary>
        ''' Setzt den Zeitraum eines Ziels (RealStartDate/RealEndDate) und den erreichten Betrag: bei
        ''' track_income die Eingänge, sonst die Ausgänge des Kontos im Zeitraum (Umbuchungen
        ''' eingeschlossen, Ausgänge negativ). Wird ein Ziel mit notify_progress dabei erreicht, gibt es
        ''' eine Nachricht.
        ''' </summary>
        Private Sub SavingTargetRecalculate(v_target As savingtargets_v01)
            If v_target Is Nothing Then Exit Sub

            ' A target whose period was never set still has RealStartDate at MinValue. That marks
            ' the first calculation in this session.
            Dim lv_known = v_target.RealStartDate <> Date.MinValue
            ' This is whether the goal was already reached before the recalculation. A target that
            ' was already at 100% raises no new message.
            Dim lv_was_reached = v_target.current_value_perc >= 1

            ' The period must be set before summing, because the loop below filters on
            ' RealStartDate and RealEndDate.
            SavingTargetSetPeriod(v_target)

            Dim lv_sum As Decimal = 0
            ' A target whose account is not in __konten sums to 0.
            Dim lv_konto = __konten.FirstOrDefault(Function(x) x.kto_id = v_target.kto_id)
            If lv_konto IsNot Nothing Then
                ' The end is exclusive, one day after RealEndDate, so bookings at any time on the
                ' last day count. For example, RealEndDate on day 30 gives day 31 at 0:00.
                Dim lv_end = v_target.RealEndDate.AddDays(1)
                ' The account's own bookings and its transfer bookings are joined. Distinct drops
                ' a booking that appears in both lists, so it counts once.
                For Each lv_trans In lv_konto.nv_kto_2_trans.Concat(lv_konto.nv_kto_2_trans_transfer).Distinct
                    If lv_trans.datum < v_target.RealStartDate OrElse lv_trans.datum >= lv_end Then Continue For
                    ' This is the signed amount as seen from this account. Bookings without a
                    ' value are skipped.
                    Dim lv_amount = lv_trans.EffectiveAmountForKonto(lv_konto)
                    If Not lv_amount.HasValue Then Continue For
                    ' Income targets add only positive amounts, and expense targets only negative
                    ' ones. For example, -40 and -60 give -100. Zero amounts are never added.
                    If (v_target.track_income AndAlso lv_amount.Value > 0) OrElse (Not v_target.track_income AndAlso lv_amount.Value < 0) Then
                        lv_sum += lv_amount.Value
                    End If
                Next
            End If
            v_target.current_value = lv_sum

            ' Nur ein Erreichen während der Sitzung wird gemeldet, nicht schon beim Laden.
            If lv_known AndAlso Not lv_was_reached AndAlso v_target.notify_progress AndAlso v_target.current_value_perc >= 1 Then
                Dim head As String = "Spar-/Ausgabenziele"
                Dim content As String = If(v_target.track_income,
                                           "Das Sparziel " & v_target.bezeichnung & " wurde erreicht",
                                           "Das Ausgabenziel " & v_target.bezeichnung & " wurde erreicht")
                ' The toast depends on ToastEnabled, but the message is always added.
                If ctoast.ToastEnabled = True Then
                    ctoast.define_toaster(head, content, True, "")
                End If
                MessageAdd(New message_v01(head, content, False, 1, 0, False))
            End If
        End Sub

        ''' <summary>
        ''' Der laufende Zeitraum des Ziels nach seinem scope (Id in TimeFramesTarget): Monat, Quartal,
        ''' Halbjahr oder Jahr, in dem heute liegt; ein freier Zeitraum (oder ein unbekannter scope)
        ''' nimmt scope_free_start bis scope_free_end.
        ''' </summary>
        Private Sub SavingTargetSetPeriod(v_target As savingtargets_v01)
            Dim lv_today = Date.Today
            Dim lv_timeframe As cls_timeframe = Nothing
            If TimeFramesTarget IsNot Nothing Then
                ' The timeframe whose Id equals scope is used. None found means the free period.
                lv_timeframe = TimeFramesTarget.OfType(Of cls_timeframe).FirstOrDefault(Function(x) x.Id = v_target.scope)
            End If

            Dim lv_start = v_target.scope_free_start.Date
            Dim lv_end = v_target.scope_free_end.Date
            ' A timeframe with a user-defined count, a count of 0, or a scope letter other than D,
            ' M or Y keeps the free period.
            If lv_timeframe IsNot Nothing AndAlso Not lv_timeframe.userdef_count AndAlso lv_timeframe.count > 0 Then
                Select Case lv_timeframe.scope
                    Case "D"
                        ' D covers the last count days including today. Count 7 runs from today
                        ' minus 6 through today.
                        lv_start = lv_today.AddDays(1 - lv_timeframe.count)
                        lv_end = lv_today
                    Case "M"
                        ' Blöcke von count Monaten ab Januar, z.B. count 3: Quartale
                        lv_start = New Date(lv_today.Year, ((lv_today.Month - 1) \ lv_timeframe.count) * lv_timeframe.count + 1, 1)
                        ' The end is the day before the next block starts. For example, count 3 in
                        ' month 8 gives (7\3)*3+1 = 7, so the period runs from day 1 of month 7 to
                        ' the last day of month 9.
                        lv_end = lv_start.AddMonths(lv_timeframe.count).AddDays(-1)
                    Case "Y"
                        lv_start = New Date(lv_today.Year, 1, 1)
                        ' Y always starts on the first of January of this year. Count 2 ends on
                        ' the last day of next year.
                        lv_end = lv_start.AddYears(lv_timeframe.count).AddDays(-1)
                End Select
            End If

            ' Both dates are whole days. SavingTargetRecalculate adds one day to the end to make
            ' it exclusive.
            v_target.RealStartDate = lv_start
            v_target.RealEndDate = lv_end
        End Sub

        Private _SavingTargets As ListCollectionView
        Public Property SavingTargets As ListCollectionView
            Get
                Return _SavingTargets
            End Get
            Set(value As ListCollectionView)
                _SavingTargets = value
                RaisePropertyChanged("SavingTargets")
            End Set
        End Property

        ''' <summary>
        ''' Die im Raster gewählten Ziele; nie Nothing, damit die Befehle die Anzahl lesen können.
        ''' </summary>
        Public Property SavingTargetsSelectedItems As IList = New List(Of savingtargets_v01)

#End Region

#Region "Abrechnung (Balancer)"

        ''' <summary>
        ''' Was jede gewählte Person im Zeitraum von den gewählten Konten ausgegeben hat, der
        ''' Durchschnitt je Person und die Abweichung davon (positiv: hat mehr als ihren Anteil
        ''' bezahlt).
        ''' </summary>
        Private Sub BalancerExecute()
            With MenuBalancer
                ' Old results are cleared first, so a new run replaces the previous rows.
                .Results.Clear()
                Dim lv_konto_ids = .Selected_Kontos.OfType(Of konto_v01).Select(Function(x) x.kto_id).ToList
                Dim lv_start = .Start_date.Date
                ' The end is exclusive, the day after End_date, so bookings at any time on the
                ' last day count.
                Dim lv_end = .End_date.Date.AddDays(1)

                Dim lv_rows As New List(Of person_v01_balance)
                For Each lv_person In .Selected_Persons.OfType(Of person_v01)
                    Dim lv_person_id = lv_person.pers_id
                    ' Only bookings that have a person, sit on a chosen account, fall inside the
                    ' period and whose booking type has multiplier -1 count. A person with no such
                    ' bookings gets 0.
                    Dim lv_amount = __transactions.Where(Function(t) t.person_id.HasValue AndAlso t.person_id.Value = lv_person_id AndAlso
                                                             lv_konto_ids.Contains(t.konto_id) AndAlso
                                                             t.datum >= lv_start AndAlso t.datum < lv_end AndAlso
                                                             t.nv_transtyp_trans_back IsNot Nothing AndAlso t.nv_transtyp_trans_back.multiplier = -1).
                                                   Sum(Function(t) t.totamount)
                    lv_rows.Add(New person_v01_balance With {.person = lv_person, .amount = lv_amount})
                Next

                .TotAmount = lv_rows.Sum(Function(x) x.amount)
                ' The average is rounded to 2 places. For example, payments of 100, 0 and 0 give
                ' an average of 33.33 and differences of 66.67, -33.33 and -33.33. No persons
                ' gives 0 instead of a division.
                .Average = If(lv_rows.Count = 0, 0D, Math.Round(.TotAmount / lv_rows.Count, 2))
                For Each lv_row In lv_rows
                    lv_row.difference = lv_row.amount - .Average
                    .Results.Add(lv_row)
                Next
            End With
        End Sub

        Private Function BalancerCanExecute() As Boolean
            If MenuBalancer Is Nothing Then Return False
            With MenuBalancer
                ' Running the balance needs at least one person, at least one account and a start
                ' no later than the end.
                Return .Selected_Persons.Count > 0 AndAlso .Selected_Kontos.Count > 0 AndAlso .Start_date <= .End_date
            End With
        End Function

        ''' <summary>
        ''' Druckt die Abrechnung als Tabelle mit Zeitraum, Konten, Summe und Durchschnitt.
        ''' </summary>
        Private Sub BalancerPrint()
            ' Without results there is nothing to print, and the print dialog is not even shown.
            If MenuBalancer Is Nothing OrElse MenuBalancer.Results.Count = 0 Then Exit Sub

            Dim lv_dialog As New PrintDialog
            If Not lv_dialog.ShowDialog().GetValueOrDefault Then Exit Sub

            Dim lv_pagesize As New Size(lv_dialog.PrintableAreaWidth, lv_dialog.PrintableAreaHeight)
            Dim lv_margin As New Size(20, 45)
            ' Page and column width match the printable area, so the text runs as one column
            ' across the page.
            Dim lv_doc As New FlowDocument With {.PageWidth = lv_pagesize.Width,
                                                 .PageHeight = lv_pagesize.Height,
                                                 .ColumnWidth = lv_pagesize.Width,
                                                 .ColumnGap = 0,
                                                 .IsColumnWidthFlexible = True}
            Dim lv_fontsize_row = SettingsCurrent.row_fontsize

            With MenuBalancer
                lv_doc.Blocks.Add(New Paragraph(New Run("Abrechnung") With {.FontSize = SettingsCurrent.header_fontsize}))
                lv_doc.Blocks.Add(New Paragraph(New Run($"Erstellt am {DateTime.Now.ToShortDateString}") With {.FontSize = lv_fontsize_row}) With {.TextAlignment = TextAlignment.Right})
                lv_doc.Blocks.Add(New Paragraph(New Run($"Zeitraum von {.Start_date.ToShortDateString} bis {.End_date.ToShortDateString}") With {.FontSize = lv_fontsize_row}))
                lv_doc.Blocks.Add(New Paragraph(New Run("Konten: " & String.Join("; ", .Selected_Kontos.OfType(Of konto_v01).Select(Function(x) x.bezeichnung))) With {.FontSize = lv_fontsize_row}))

                Dim lv_table As New Table With {.CellSpacing = 0}
                For i = 1 To 3
                    lv_table.Columns.Add(New TableColumn)
                Next
                Dim lv_group As New TableRowGroup
                lv_table.RowGroups.Add(lv_group)

                BalancerPrintRow(lv_group, {"Person", "Bezahlt", "Differenz"}, SettingsCurrent.color_background_header_brush, True)
                ' Row colors alternate, starting with oddrow for the first person and justrow for
                ' the second.
                Dim lv_rownr = 1
                For Each lv_result In .Results
                    BalancerPrintRow(lv_group, {lv_result.person.bezeichnung, FormatCurrency(lv_result.amount, 2), FormatCurrency(lv_result.difference, 2)},
                              If(lv_rownr Mod 2 = 0, SettingsCurrent.color_background_justrow_brush, SettingsCurrent.color_background_oddrow_brush), False)
                    lv_rownr += 1
                Next
                ' The total and average rows reuse the header look, with the difference column
                ' left blank.
                BalancerPrintRow(lv_group, {"Gesamt", FormatCurrency(.TotAmount, 2), ""}, SettingsCurrent.color_background_header_brush, True)
                BalancerPrintRow(lv_group, {"Durchschnitt", FormatCurrency(.Average, 2), ""}, SettingsCurrent.color_background_header_brush, True)
                lv_doc.Blocks.Add(lv_table)
            End With

            ' The flow document is handed to the wrapper with the page size and margin (20, 45)
            ' for printing.
            Dim lv_paginator As New DocumentPaginatorWrapper(CType(lv_doc, IDocumentPaginatorSource).DocumentPaginator, lv_pagesize, lv_margin)
            lv_dialog.PrintDocument(lv_paginator, "Abrechnung")
        End Sub

        Private Sub BalancerPrintRow(v_group As TableRowGroup, v_texts As String(), v_background As Brush, v_bold As Boolean)
            ' Every cell of a row shares one background and one font weight. The font size always
            ' comes from SettingsCurrent.row_fontsize.
            Dim lv_row As New TableRow With {.Background = v_background}
            For Each lv_text In v_texts
                lv_row.Cells.Add(New TableCell(New Paragraph(New Run(lv_text))) With {
                                 .FontSize = SettingsCurrent.row_fontsize,
                                 .FontWeight = If(v_bold, FontWeights.Bold, FontWeights.Normal)})
            Next
            v_group.Rows.Add(lv_row)
        End Sub

#End Region

#Region "Dokumentenablage"

        Private Sub DocumentsLoad()
            dbo.m_documents_v01.Load()
            __documents = dbo.m_documents_v01.Local
            ' DocumentList and DocumentsView share the same Local collection. Removing from
            ' DocumentList therefore also changes the view.
            DocumentList = __documents
            Dim lv_view As New ListCollectionView(__documents)
            ' Newest doc_id first.
            lv_view.SortDescriptions.Add(New SortDescription("doc_id", ListSortDirection.Descending))
            DocumentsView = lv_view
            DocumentsSelectedItems = New List(Of documents_v01)
        End Sub

        ''' <summary>
        ''' Zeigt die Dokumente, deren Buchung im Zeitraum (von heute count Einheiten zurück) liegt;
        ''' ohne Grenze (count 0) alle.
        ''' </summary>
        Private Sub DocumentsFilterView(p As cls_timeframe)
            If p Is Nothing OrElse DocumentsView Is Nothing Then Exit Sub
            ' Die Ansicht gehört dem UI-Thread; ein Aufruf von einem anderen Thread wird dorthin gegeben.
            If Not DocumentsView.Dispatcher.CheckAccess Then
                ' Invoke waits until the UI thread has applied the filter, so the caller continues
                ' only once the view is updated.
                DocumentsView.Dispatcher.Invoke(Sub() DocumentsFilterView(p))
                Exit Sub
            End If

            Dim lv_from As Date? = Nothing
            ' A count of 0 or an unknown scope letter leaves no start date, so the filter is
            ' removed and every document shows. Unlike period D for targets, this goes back a full
            ' count: count 7 gives today minus 7.
            If p.count > 0 Then
                Select Case p.scope
                    Case "D"
                        lv_from = Date.Today.AddDays(-p.count)
                    Case "M"
                        lv_from = Date.Today.AddMonths(-p.count)
                    Case "Y"
                        lv_from = Date.Today.AddYears(-p.count)
                End Select
            End If

            If lv_from.HasValue Then
                Dim lv_start = lv_from.Value
                ' The lambda captures a fixed start. While a filter is active, documents without a
                ' booking are hidden.
                DocumentsView.Filter = Function(o)
                                           Dim lv_trans = CType(o, documents_v01).nv_trans_2_doc_back
                                           Return lv_trans IsNot Nothing AndAlso lv_trans.datum >= lv_start
                                       End Function
                m_docshowfrom = lv_start.ToShortDateString
                m_docshowto = Date.Today.ToShortDateString
            Else
                DocumentsView.Filter = Nothing
                m_docshowfrom = "-"
                m_docshowto = "-"
            End If
            ' The shown range is announced by name after both fields are set.
            RaisePropertyChanged("m_docshowfrom")
            RaisePropertyChanged("m_docshowto")
        End Sub

        Private Sub DocumentsSelectionChanged(p As IList)
            If p Is Nothing Then
                DocumentsSelectedItems = New List(Of documents_v01)
            Else
                DocumentsSelectedItems = p.OfType(Of documents_v01).ToList
            End If
        End Sub

        Private Function DocumentsShowCanExecute() As Boolean
            ' Opening a document needs at least one selected document.
            Return DocumentsSelectedItems IsNot Nothing AndAlso DocumentsSelectedItems.Count > 0
        End Function

        ''' <summary>
        ''' Der Papierkorb ist der Ordner wastebin in der Dokumentenablage; er muss bestehen.
        ''' </summary>
        Private Function DocumentsShowDeleteTrashCanExecute() As Boolean
            If SettingsCurrent Is Nothing OrElse String.IsNullOrEmpty(SettingsCurrent.doc_path) Then Return False
            ' The trash is only available when a repository path is set and its wastebin folder
            ' already exists.
            Return Directory.Exists(IO.Path.Combine(SettingsCurrent.doc_path, "wastebin"))
        End Function

        Private Sub DocumentsShowFile()
            If DocumentsSelectedItems Is Nothing Then Exit Sub
            For Each lv_doc In DocumentsSelectedItems.OfType(Of documents_v01).ToList
                ' Each selected document opens in turn. The returned path is not used for open.
                DocRepositoryManager(lv_doc.path, Dokmanager_action.open)
            Next
        End Sub

        ''' <summary>
        ''' Öffnet den Papierkorb der Dokumentenablage im Explorer.
        ''' </summary>
        Private Sub DocumentsShowTrash()
            If Not DocumentsShowDeleteTrashCanExecute() Then Exit Sub
            DocumentsOpenFolder(IO.Path.Combine(SettingsCurrent.doc_path, "wastebin"))
        End Sub

        ''' <summary>
        ''' Öffnet den überwachten Ordner im Explorer.
        ''' </summary>
        Private Sub DocWatcherOpenPath()
            If String.IsNullOrEmpty(SettingsCurrent.doc_watcher_path) Then Exit Sub
            DocumentsOpenFolder(SettingsCurrent.doc_watcher_path)
        End Sub

        Private Sub DocumentsOpenFolder(v_folder As String)
            Try
                If Not Directory.Exists(v_folder) Then
                    ' The message is not awaited, so the method returns at once.
                    DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Ordner öffnen", "Der Ordner wurde nicht gefunden:" & Environment.NewLine & v_folder)
                    Exit Sub
                End If
                ' UseShellExecute lets the shell open the folder in the Explorer.
                Process.Start(New ProcessStartInfo(v_folder) With {.UseShellExecute = True})
            Catch ex As Exception
                cls_logger.v_logger.Error("Ordner konnte nicht geöffnet werden: " & v_folder & " " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Überwacht SettingsCurrent.doc_watcher_path auf neue Dateien; jede meldet sich über den
        ''' Hinweis (CheckToasterLambda) und eine Nachricht.
        ''' </summary>
        Private Sub InitDocWatcher()
            ' Monitoring is switched off and the state reset first, so an empty path, a missing
            ' path or a failure leaves it off.
            doc_watcher.EnableRaisingEvents = False
            v_docwatcherstate = False
            Dim lv_path = SettingsCurrent.doc_watcher_path
            If String.IsNullOrEmpty(lv_path) OrElse Not Directory.Exists(lv_path) Then
                cls_logger.v_logger.Warn("Dokumentenüberwachung: Ordner nicht vorhanden: " & lv_path)
                Exit Sub
            End If
            Try
                With doc_watcher
                    .Path = lv_path
                    .Filter = "*.*"
                    .IncludeSubdirectories = False
                    ' Events come only from the top folder and only for name changes, which covers
                    ' new files for the Created event.
                    .NotifyFilter = NotifyFilters.FileName
                    .EnableRaisingEvents = True
                End With
                ' The path and the state are only set once the watcher has started without an
                ' error.
                v_docwatcher = lv_path
                v_docwatcherstate = True
            Catch ex As Exception
                cls_logger.v_logger.Error("Dokumentenüberwachung konnte nicht gestartet werden: " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Läuft im Thread des Watchers; Hinweis und Nachricht gehen an den UI-Thread.
        ''' </summary>
        Private Sub doc_watcher_Created(sender As Object, e As FileSystemEventArgs) Handles doc_watcher.Created
            ' During shutdown Application.Current can be Nothing, and the event is then dropped.
            If Application.Current Is Nothing Then Exit Sub
            ' BeginInvoke queues the work without waiting, so the watcher thread does not block on
            ' UI work.
            Application.Current.Dispatcher.BeginInvoke(New Action(Sub()
                                                                      CheckToasterLambda()
                                                                      MessageAdd(New message_v01("Dokumentenüberwachung", "Neues Dokument wurde gefunden: " & e.Name, False, 1, 0, False))
                                                                  End Sub))
        End Sub

        ''' <summary>
        ''' Verwaltet die Dateien der Dokumentenablage (SettingsCurrent.doc_path):
        ''' add kopiert die Datei in die Ablage und gibt den neuen Pfad zurück (eine Datei, die schon in
        ''' der Ablage liegt, bleibt wie sie ist); delete verschiebt eine Datei der Ablage in deren
        ''' Papierkorb wastebin und gibt den Pfad dort zurück; open öffnet die Datei mit dem
        ''' zugeordneten Programm. Bei einem Fehler bleibt der Pfad, wie er war.
        ''' </summary>
        Private Function DocRepositoryManager(v_path As String, v_action As Dokmanager_action) As String
            ' An empty path is returned unchanged for every action.
            If String.IsNullOrEmpty(v_path) Then Return v_path
            Try
                Select Case v_action
                    Case Dokmanager_action.add
                        If String.IsNullOrEmpty(SettingsCurrent.doc_path) Then
                            cls_logger.v_logger.Warn("Keine Dokumentenablage festgelegt, Dokument bleibt an seinem Ort: " & v_path)
                            Return v_path
                        End If
                        ' A file that already lies directly in the repository is not copied again.
                        If DocRepositoryContains(v_path, SettingsCurrent.doc_path) Then Return v_path
                        Directory.CreateDirectory(SettingsCurrent.doc_path)
                        ' A free name avoids overwriting. For example, if bill.pdf exists, the
                        ' copy becomes bill_1.pdf, then bill_2.pdf.
                        Dim lv_target = DocRepositoryFreeName(SettingsCurrent.doc_path, IO.Path.GetFileName(v_path))
                        ' Copy leaves the original in place. The caller gets the new path in the
                        ' repository.
                        File.Copy(v_path, lv_target)
                        Return lv_target

                    Case Dokmanager_action.delete
                        ' Dateien außerhalb der Ablage gehören nicht dem Programm und bleiben liegen.
                        If Not File.Exists(v_path) OrElse String.IsNullOrEmpty(SettingsCurrent.doc_path) OrElse
                           Not DocRepositoryContains(v_path, SettingsCurrent.doc_path) Then Return v_path
                        Dim lv_trash = IO.Path.Combine(SettingsCurrent.doc_path, "wastebin")
                        Directory.CreateDirectory(lv_trash)
                        Dim lv_target = DocRepositoryFreeName(lv_trash, IO.Path.GetFileName(v_path))
                        ' Move takes the file out of the repository, so the old path is no longer
                        ' valid afterwards.
                        File.Move(v_path, lv_target)
                        Return lv_target

                    Case Dokmanager_action.open
                        If Not File.Exists(v_path) Then
                            DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Dokument öffnen", "Das Dokument wurde nicht gefunden:" & Environment.NewLine & v_path)
                            Return v_path
                        End If
                        ' The file opens with the program the shell assigns to it.
                        Process.Start(New ProcessStartInfo(v_path) With {.UseShellExecute = True})
                        Return v_path
                End Select
            Catch ex As Exception
                ' Any failure is logged, and the original path is returned below.
                cls_logger.v_logger.Error("DocRepositoryManager " & v_action.ToString & " fehlgeschlagen für " & v_path & ": " & ex.Message)
            End Try
            Return v_path
        End Function

        ''' <summary>
        ''' True, wenn die Datei unmittelbar im Ordner v_folder liegt.
        ''' </summary>
        Private Function DocRepositoryContains(v_path As String, v_folder As String) As Boolean
            ' Only the direct folder counts, so a file in a subfolder such as wastebin is not
            ' contained. The comparison ignores case and a trailing separator on the folder.
            Dim lv_dir = IO.Path.GetDirectoryName(IO.Path.GetFullPath(v_path))
            Dim lv_folder = IO.Path.GetFullPath(v_folder).TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar)
            Return String.Equals(lv_dir, lv_folder, StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' Ein freier Dateiname im Ordner: der alte Name, sonst mit _1, _2, ... davor der Endung.
        ''' </summary>
        Private Function DocRepositoryFreeName(v_folder As String, v_filename As String) As String
            Dim lv_target = IO.Path.Combine(v_folder, v_filename)
            Dim lv_nr = 1
            ' Each try builds on the original name, so suffixes never pile up: bill_1 is followed
            ' by bill_2, not bill_1_1.
            Do While File.Exists(lv_target)
                lv_target = IO.Path.Combine(v_folder, IO.Path.GetFileNameWithoutExtension(v_filename) & "_" & lv_nr & IO.Path.GetExtension(v_filename))
                lv_nr += 1
            Loop
            Return lv_target
        End Function

        Private _DocumentList As ObservableCollection(Of documents_v01)
        ''' <summary>
        ''' Alle Dokumente (Local der Datenbank): Entfernen löscht den Eintrag beim nächsten Speichern.
        ''' </summary>
        Public Property DocumentList As ObservableCollection(Of documents_v01)
            Get
                Return _DocumentList
            End Get
            Set(value As ObservableCollection(Of documents_v01))
                _DocumentList = value
                RaisePropertyChanged("DocumentList")
            End Set
        End Property

        Private _DocumentsView As ListCollectionView
        ''' <summary>
        ''' Die Dokumente der Ansicht, gefiltert nach dem Zeitraum von DocumentsFilterView.
        ''' </summary>
        Public Property DocumentsView As ListCollectionView
            Get
                Return _DocumentsView
            End Get
            Set(value As ListCollectionView)
                _DocumentsView = value
                RaisePropertyChanged("DocumentsView")
            End Set
        End Property

        ''' <summary>
        ''' These are the actions DocRepositoryManager handles.
        ''' </summary>
        Public Enum Dokmanager_action
            add
            delete
            open
        End Enum

#End Region

#Region "Archiv"

        ''' <summary>
        ''' The backing field for ArchivElement, announced by name when set.
        ''' </summary>
        Private v_archivelement As String
        ''' <summary>
        ''' Welche archivierten Elemente die Archivseite zeigt: "Ordner", "Konten" oder "Budgets"
        ''' (leer: alle).
        ''' </summary>
        Public Property ArchivElement As String
            Get
                Return v_archivelement
            End Get
            Set(value As String)
                v_archivelement = value
                RaisePropertyChanged("ArchivElement")
            End Set
        End Property

        ''' <summary>
        ''' Öffnet die Archivseite (archivierte, also inaktive Ordner, Konten und Budgets) aus dem
        ''' Anwendungsmenü und stellt ein, welche Elemente sie zeigt.
        ''' </summary>
        Private Sub ArchivShowElement(p As String)
            ' ArchivElement is set before the page opens, so the page sees the chosen kind at
            ' once.
            ArchivElement = p
            MenuAdd(MenuArchiv)
        End Sub

        ''' <summary>
        ''' Eine Art Elemente lässt sich nur zeigen, wenn davon etwas archiviert ist; ohne Angabe gilt
        ''' die Regel der Archivseite (MenuAddCanExecute).
        ''' </summary>
        Private Function ArchivShowElementCanExecute(p As String) As Boolean
            ' Each kind of element can be shown only when its inactive list holds at least one
            ' item.
            Select Case p
                Case "Ordner"
                    Return Folders_Inaktiv IsNot Nothing AndAlso Folders_Inaktiv.Count > 0
                Case "Konten"
                    Return Konten_Inaktiv IsNot Nothing AndAlso Konten_Inaktiv.Count > 0
                Case "Budgets"
                    Return Budgets_InAktiv IsNot Nothing AndAlso Budgets_InAktiv.Count > 0
                Case Else
                    Return MenuAddCanExecute(MenuArchiv)
            End Select
        End Function

        Private Sub ArchivSelectionChanged(p As IList)
            If p Is Nothing Then
                ' This is Nothing rather than an empty list. ArchivRestoreElementCanExecute treats
                ' both as no selection.
                ArchivSelectedItems = Nothing
            Else
                ' Cast(Of Object) keeps every selected item of any type, unlike the OfType filters
                ' used for the other selections.
                ArchivSelectedItems = p.Cast(Of Object).ToList
            End If
        End Sub

        Private Function ArchivRestoreElementCanExecute() As Boolean
            ' Restoring needs at least one selected archived item.
            Return ArchivSelectedItems IsNot Nothing AndAlso ArchivSelectedItems.Count > 0
        End Function

#End Region

    End Class

End Namespace
