' Builds the table and chart data of a report from the view model's categories, receivers and
' persons. Each builder clears the given report and gathers rows of name and amount over the
' report's date range. Category rows go into ResultCapital with the parent's name, and receiver
' and person rows go into ResultFolderTrans. A single pass over those rows then fills
' Chart_Labels, one column series, one pie series per row and the running total
' ResultCapitalEndsum. The plain builders take their rows from a semicolon-separated id list,
' while the Top builders rank items by amount through a ListCollectionView and keep the first
' count of them.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Data

Imports GalaSoft.MvvmLight
Imports HHHB3.HHHB3.Multilang
Imports HHHB3.HHHB3.SuperClasses

Imports LiveCharts
Imports LiveCharts.Wpf

Namespace HHHB3.ViewModel


    Partial Public Class MainViewModel
        Inherits ViewModelBase

#Region "method"


        ''' <summary>
        ''' Builds a category report from the chosen ids, and a null report is left untouched. Each
        ''' row holds the parent category's name (empty when there is none), the category's name and
        ''' its total between date_start and date_end.
        ''' </summary>
        Private Sub RepCatsDo(ByVal v_rep As report_base_v01)

            If v_rep Is Nothing Then Exit Sub
            With v_rep
                .clear_report()
                ' A positive report gets color_pos_value_brush and any other gets
                ' color_neg_value_brush, and the one column series carries all rows.
                Dim __columnseries As New ColumnSeries() With {.Title = "Kategorie Wert",
                                     .Fill = If(v_rep.positive = True, SettingsCurrent.color_pos_value_brush, SettingsCurrent.color_neg_value_brush)}
                Dim __values As New ChartValues(Of Double)
                ' The ids are separated by semicolons. Ids that match no category are skipped, and
                ' rows keep the order of the list. For example, "3;7;12" gives at most three rows,
                ' in that order.
                Dim arr_cat = v_rep.selected_category_ids.Split({";"}, StringSplitOptions.None)
                For i = 0 To arr_cat.Count - 1
                    Dim v_cat = (From c In __categories
                                 Where c.cat_id = arr_cat(i) Select c).FirstOrDefault

                    If v_cat IsNot Nothing Then .ResultCapital.Add(New Tuple(Of String, String, Decimal)(If(v_cat.nv_subcats_back Is Nothing, "", v_cat.nv_subcats_back.bezeichnung), v_cat.bezeichnung, v_cat.totamount_timespan_caluclator(v_rep.date_start, v_rep.date_end)))

                Next
                ' The rows are walked once, so Chart_Labels, the column values and the pie series
                ' share one index order: label n belongs to column value n. Amounts become Double
                ' for LiveCharts, while the end sum stays Decimal. Example: rows of 120.50 and 30
                ' give two labels, column values 120.5 and 30, two pie series and an end sum of
                ' 150.50.
                For Each itm In .ResultCapital
                    .Chart_Labels.Add(itm.Item2)
                    __values.Add(Convert.ToDouble(itm.Item3))
                    .ResultCapitalEndsum += itm.Item3
                    ' Each row becomes its own PieSeries holding a single value, so the pie shows
                    ' one slice per row, titled with the row's name.
                    Dim _pieseries As New PieSeries() With {.Title = itm.Item2}
                    _pieseries.Values = New ChartValues(Of Double) From {Convert.ToDouble(itm.Item3)}
                    .PieChart_Series.Add(_pieseries)

                Next

                __columnseries.Values = __values
                .Chart_Series.Add(__columnseries)
            End With
        End Sub
        ''' <summary>
        ''' Ranks categories by their total in the date range and keeps the first count of them. A
        ''' positive report sorts descending (largest first), and any other sorts ascending (most
        ''' negative first). A count of zero returns before clear_report, so the report keeps what
        ''' it held.
        ''' </summary>
        Private Sub RepTopCatsDo(ByVal v_rep As report_base_v01)
            If v_rep Is Nothing Then Exit Sub
            If v_rep.count = 0 Then Exit Sub
            If v_rep.count = 0 Then Exit Sub
            With v_rep
                .clear_report()
                Dim __columnseries As New ColumnSeries() With {.Title = "Kategorie Wert",
                                                              .Fill = If(v_rep.positive = False, SettingsCurrent.color_neg_value_brush, SettingsCurrent.color_pos_value_brush)}
                Dim __values As New ChartValues(Of Double)
                ' The filter and sort apply to this view only; the order of __categories itself is
                ' not changed.
                Dim v_view As New ListCollectionView(__categories)
                v_view.Filter = AddressOf Filters.CatsAktiv
                ' The calculator's return value is not kept here; the call runs on each active
                ' category before the amount filter and sort below, which read totamount_timespan.
                For Each itm As category_v01 In v_view
                    itm.totamount_timespan_caluclator(v_rep.date_start, v_rep.date_end)
                Next
                ' Assigning Filter replaces CatsAktiv, so from here on the sign of
                ' totamount_timespan alone decides which categories the view holds.
                If v_rep.positive = True Then
                    v_view.Filter = AddressOf Filters.TotAmountTimespanBiggerZero
                    v_view.SortDescriptions.Add(New ComponentModel.SortDescription() With {.PropertyName = "totamount_timespan", .Direction = ListSortDirection.Descending})
                Else
                    v_view.Filter = AddressOf Filters.TotAmountTimespanSmallerZero
                    v_view.SortDescriptions.Add(New ComponentModel.SortDescription() With {.PropertyName = "totamount_timespan", .Direction = ListSortDirection.Ascending})
                End If
                ' Refresh applies the new filter and sort before the current position is set to
                ' the first item.
                v_view.Refresh()
                v_view.MoveCurrentToFirst()

                ' Takes at most count items in sorted order. On an empty view MoveCurrentToFirst
                ' leaves the position before the first item and the loop stops at once, and with
                ' fewer items than count IsCurrentAfterLast ends it early. Example: totals 50, 20
                ' and 80 with count 2 on a positive report give 80, then 50.
                For i = 0 To v_rep.count - 1
                    If v_view.IsCurrentBeforeFirst Then Exit For
                    Dim v_cat = CType(v_view.CurrentItem, category_v01)
                    ' The row's amount comes from a fresh calculator call over the same dates, not
                    ' from the property the view sorted by.
                    .ResultCapital.Add(New Tuple(Of String, String, Decimal)(If(v_cat.nv_subcats_back Is Nothing, "", v_cat.nv_subcats_back.bezeichnung), v_cat.bezeichnung, v_cat.totamount_timespan_caluclator(v_rep.date_start, v_rep.date_end)))
                    v_view.MoveCurrentToNext()
                    If v_view.IsCurrentAfterLast Then Exit For
                Next
                v_view = Nothing
                For Each itm In .ResultCapital
                    .Chart_Labels.Add(itm.Item2)
                    __values.Add(Convert.ToDouble(itm.Item3))
                    .ResultCapitalEndsum += itm.Item3
                    Dim _pieseries As PieSeries
                    _pieseries = New PieSeries() With {.Title = itm.Item2}
                    _pieseries.Values = New ChartValues(Of Double) From {Convert.ToDouble(itm.Item3)}
                    .PieChart_Series.Add(_pieseries)

                Next

                __columnseries.Values = __values
                .Chart_Series.Add(__columnseries)
            End With
        End Sub


        ''' <summary>
        ''' Works like RepCatsDo but for receivers named in selected_receiver_ids; rows carry no
        ''' parent name and go into ResultFolderTrans, while their sum still goes into
        ''' ResultCapitalEndsum.
        ''' </summary>
        Private Sub RepReceiverDo(ByVal v_rep As report_base_v01)
            If v_rep Is Nothing Then Exit Sub
            With v_rep
                .clear_report()
                Dim __columnseries As New ColumnSeries() With {.Title = "Empfänger Wert",
                                     .Fill = If(v_rep.positive = True, SettingsCurrent.color_pos_value_brush, SettingsCurrent.color_neg_value_brush)}
                Dim __values As New ChartValues(Of Double)
                ' Split on semicolons as for categories, so unmatched ids are skipped and rows
                ' keep the list's order.
                Dim arr_recv = v_rep.selected_receiver_ids.Split({";"}, StringSplitOptions.None)
                For i = 0 To arr_recv.Count - 1
                    Dim v_receiv = (From c In __reveicer
                                    Where c.rec_id = arr_recv(i) Select c).FirstOrDefault

                    If v_receiv IsNot Nothing Then .ResultFolderTrans.Add(New Tuple(Of String, Decimal)(v_receiv.bezeichnung, v_receiv.totamount_timespan_caluclator(v_rep.date_start, v_rep.date_end)))

                Next
                For Each itm In .ResultFolderTrans
                    .Chart_Labels.Add(itm.Item1)
                    __values.Add(Convert.ToDouble(itm.Item2))
                    .ResultCapitalEndsum += itm.Item2
                    Dim _pieseries As New PieSeries() With {.Title = itm.Item1}
                    _pieseries.Values = New ChartValues(Of Double) From {Convert.ToDouble(itm.Item2)}
                    .PieChart_Series.Add(_pieseries)

                Next

                __columnseries.Values = __values
                .Chart_Series.Add(__columnseries)
            End With
        End Sub


        ''' <summary>
        ''' Top variant for receivers: ObjAktiv picks the receivers whose totals are worked out
        ''' first, and then the same sign filter, sort and bounded walk as in RepTopCatsDo are
        ''' applied.
        ''' </summary>
        Private Sub RepTopReceiverDo(ByVal v_rep As report_base_v01)
            If v_rep Is Nothing Then Exit Sub
            If v_rep.count = 0 Then Exit Sub
            If v_rep.count = 0 Then Exit Sub
            With v_rep
                .clear_report()
                Dim __columnseries As New ColumnSeries() With {.Title = "Empfänger Wert",
                                                              .Fill = If(v_rep.positive = False, SettingsCurrent.color_neg_value_brush, SettingsCurrent.color_pos_value_brush)}
                Dim __values As New ChartValues(Of Double)
                Dim v_view As New ListCollectionView(__reveicer)
                v_view.Filter = AddressOf Filters.ObjAktiv
                For Each itm As receiver_v01 In v_view
                    itm.totamount_timespan_caluclator(v_rep.date_start, v_rep.date_end)
                Next
                If v_rep.positive = True Then
                    v_view.Filter = AddressOf Filters.TotAmountTimespanBiggerZero
                    v_view.SortDescriptions.Add(New ComponentModel.SortDescription() With {.PropertyName = "totamount_timespan", .Direction = ListSortDirection.Descending})
                Else
                    v_view.Filter = AddressOf Filters.TotAmountTimespanSmallerZero
                    v_view.SortDescriptions.Add(New ComponentModel.SortDescription() With {.PropertyName = "totamount_timespan", .Direction = ListSortDirection.Ascending})
                End If
                For Each itm As receiver_v01 In v_view

                Next
                v_view.Refresh()
                v_view.MoveCurrentToFirst()

                ' Stops when the view is empty or runs out before count rows, as in the category
                ' ranking.
                For i = 0 To v_rep.count - 1
                    If v_view.IsCurrentBeforeFirst Then Exit For
                    Dim v_rec = CType(v_view.CurrentItem, receiver_v01)

                    .ResultFolderTrans.Add(New Tuple(Of String, Decimal)(v_rec.bezeichnung, v_rec.totamount_timespan_caluclator(v_rep.date_start, v_rep.date_end)))
                    v_view.MoveCurrentToNext()
                    If v_view.IsCurrentAfterLast Then Exit For
                Next
                v_view = Nothing
                For Each itm In .ResultFolderTrans
                    .Chart_Labels.Add(itm.Item1)
                    __values.Add(Convert.ToDouble(itm.Item2))
                    .ResultCapitalEndsum += itm.Item2
                    Dim _pieseries As PieSeries
                    _pieseries = New PieSeries() With {.Title = itm.Item1}
                    _pieseries.Values = New ChartValues(Of Double) From {Convert.ToDouble(itm.Item2)}
                    .PieChart_Series.Add(_pieseries)

                Next

                ' The column series gets its values only after all rows are read, so it holds them
                ' in row order.
                __columnseries.Values = __values
                .Chart_Series.Add(__columnseries)
            End With
        End Sub


        ''' <summary>
        ''' Person report from selected_person_ids; the calculator gets a third argument, 1 as a
        ''' Short for a positive report and -1 otherwise, besides the date range.
        ''' </summary>
        Private Sub RepPersonDo(ByVal v_rep As report_base_v01)
            If v_rep Is Nothing Then Exit Sub
            With v_rep
                .clear_report()
                Dim __columnseries As New ColumnSeries() With {.Title = "Personen Wert",
                                     .Fill = If(v_rep.positive = True, SettingsCurrent.color_pos_value_brush, SettingsCurrent.color_neg_value_brush)}
                Dim __values As New ChartValues(Of Double)
                Dim arr_persons = v_rep.selected_person_ids.Split({";"}, StringSplitOptions.None)
                For i = 0 To arr_persons.Count - 1
                    Dim v_person = (From c In __persons
                                    Where c.pers_id = arr_persons(i) Select c).FirstOrDefault

                    ' Persons whose id matches nothing in __persons are skipped, so fewer rows
                    ' than ids can result.
                    If v_person IsNot Nothing Then .ResultFolderTrans.Add(New Tuple(Of String, Decimal)(v_person.bezeichnung, v_person.totamount_timespan_caluclator(v_rep.date_start, v_rep.date_end, CShort(If(v_rep.positive = True, 1, -1)))))

                Next
                For Each itm In .ResultFolderTrans
                    .Chart_Labels.Add(itm.Item1)
                    __values.Add(Convert.ToDouble(itm.Item2))
                    .ResultCapitalEndsum += itm.Item2
                    Dim _pieseries As New PieSeries() With {.Title = itm.Item1}
                    _pieseries.Values = New ChartValues(Of Double) From {Convert.ToDouble(itm.Item2)}
                    .PieChart_Series.Add(_pieseries)

                Next

                __columnseries.Values = __values
                .Chart_Series.Add(__columnseries)
            End With
        End Sub


        ''' <summary>
        ''' Top variant for persons: the totals of the ObjAktiv persons are worked out with the same
        ''' sign argument as in RepPersonDo before the sign filter and sort are applied.
        ''' </summary>
        Private Sub RepTopPersonDo(ByVal v_rep As report_base_v01)
            If v_rep Is Nothing Then Exit Sub
            If v_rep.count = 0 Then Exit Sub
            If v_rep.count = 0 Then Exit Sub
            With v_rep
                .clear_report()
                Dim __columnseries As New ColumnSeries() With {.Title = "Person Wert",
                                                              .Fill = If(v_rep.positive = False, SettingsCurrent.color_neg_value_brush, SettingsCurrent.color_pos_value_brush)}
                Dim __values As New ChartValues(Of Double)
                Dim v_view As New ListCollectionView(__persons)
                v_view.Filter = AddressOf Filters.ObjAktiv
                For Each itm As person_v01 In v_view
                    itm.totamount_timespan_caluclator(v_rep.date_start, v_rep.date_end, CShort(If(v_rep.positive = True, 1, -1)))
                Next
                If v_rep.positive = True Then
                    v_view.Filter = AddressOf Filters.TotAmountTimespanBiggerZero
                    v_view.SortDescriptions.Add(New ComponentModel.SortDescription() With {.PropertyName = "totamount_timespan", .Direction = ListSortDirection.Descending})
                Else
                    v_view.Filter = AddressOf Filters.TotAmountTimespanSmallerZero
                    v_view.SortDescriptions.Add(New ComponentModel.SortDescription() With {.PropertyName = "totamount_timespan", .Direction = ListSortDirection.Ascending})
                End If
                v_view.Refresh()
                v_view.MoveCurrentToFirst()

                For i = 0 To v_rep.count - 1
                    If v_view.IsCurrentBeforeFirst Then Exit For
                    Dim v_pers = CType(v_view.CurrentItem, person_v01)

                    ' Reads totamount_timespan directly instead of calling the calculator again,
                    ' so the row shows the value the view sorted by.
                    .ResultFolderTrans.Add(New Tuple(Of String, Decimal)(v_pers.bezeichnung, v_pers.totamount_timespan))
                    v_view.MoveCurrentToNext()
                    If v_view.IsCurrentAfterLast Then Exit For
                Next
                v_view = Nothing
                ' Same single pass as in the other builders: labels, column values, one pie series
                ' per row and the Decimal end sum stay aligned by row index.
                For Each itm In .ResultFolderTrans
                    .Chart_Labels.Add(itm.Item1)
                    __values.Add(Convert.ToDouble(itm.Item2))
                    .ResultCapitalEndsum += itm.Item2
                    Dim _pieseries As PieSeries
                    _pieseries = New PieSeries() With {.Title = itm.Item1}
                    _pieseries.Values = New ChartValues(Of Double) From {Convert.ToDouble(itm.Item2)}
                    .PieChart_Series.Add(_pieseries)

                Next
                ' The one column series is added last, after its values are complete.
                __columnseries.Values = __values
                .Chart_Series.Add(__columnseries)
            End With
        End Sub
#End Region
    End Class
End Namespace
