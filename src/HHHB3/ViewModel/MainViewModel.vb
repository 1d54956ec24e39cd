' Builds printable account statements and search-result reports as WPF FlowDocuments, prints them,
' and fills per-status totals for accounts. CreateKontoReport writes the heading paragraphs, one
' header grid and then one grid per booking taken from the account's or the search's
' ListCollectionView. It stores the document in a cls_menuitem_kontoreport and passes that to
' MenuAdd. KontoReportPrint later takes such an item, sizes a print ticket from the document's
' page size and writes it through a DocumentPaginatorWrapper. Konto_set_stati_all calls
' Konto_set_stati for each account, which queues Konto_set_stati_do on the UI dispatcher; the
' SettingsCurrent flags active_status, active_receiver and active_person shape the report columns.
Imports System.Collections.ObjectModel
Imports System.Printing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Documents
Imports System.Windows.Xps
Imports GalaSoft.MvvmLight
Imports Brushes = System.Windows.Media.Brushes

Namespace HHHB3.ViewModel

    Partial Public Class MainViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' Declared WithEvents so that handlers in this partial class can attach to the
        ''' collection's events with Handles clauses.
        ''' </summary>
        Private WithEvents __menucollection As ObservableCollection(Of Object) = New ObservableCollection(Of Object)

        ''' <summary>
        ''' Produces either an account statement, when v_konto is set, or a search-result report,
        ''' when v_konto is Nothing and v_searchdefinition is used instead. If both are passed, the
        ''' account wins at every branch below. If both are Nothing, nothing is built. v_konto is
        ''' only read here, never reassigned, even though it is passed ByRef.
        ''' </summary>
        Private Sub CreateKontoReport(ByRef v_konto As konto_v01, Optional v_searchdefinition As searchdefinition_v01 = Nothing)
            'Erstellung von Reports
            If v_konto Is Nothing AndAlso v_searchdefinition Is Nothing Then Return
            ' The menu caption uses the same choice as the rest of the method: the search name
            ' only when there is no account, otherwise the account name.
            Dim l_report As New cls_menuitem_kontoreport 'report item
            If v_konto Is Nothing Then
                l_report.PublicName = v_searchdefinition.search_bezeichnung
            Else
                l_report.PublicName = v_konto.bezeichnung
            End If

            ' 1104 x 768 device-independent units (1/96 inch) is a landscape page of 11.5 x 8
            ' inches. ColumnWidth equals PageWidth, so the content flows in a single column.
            ' KontoReportPrint reads PageWidth and PageHeight from this document, and its wrapper
            ' repeats 1104 x 768, so change these values together.
            Dim oFd = New FlowDocument With {.PageWidth = 1104, 'New flow Document
                                                          .ColumnGap = 0,
                                                          .IsColumnWidthFlexible = True,
                                                          .PageHeight = 768,
                                                          .ColumnWidth = 1104
                                                          }
            'Drucken vorbereiten - Styles
            Dim l_row_count As Integer = 1
            ' The stripe brushes are read once before the loop. Each row then picks the odd or the
            ' even brush from l_row_count.
            Dim l_colorbrush_oddrow = SettingsCurrent.color_background_oddrow_brush
            Dim l_colorbrush_justrow = SettingsCurrent.color_background_justrow_brush
            Dim l_colorbrush_headerrow = SettingsCurrent.color_background_header_brush
            With oFd
                'Vorbereiten
                Dim l_fontsize_header = SettingsCurrent.header_fontsize
                ' l_fontsize_row is reused for every data cell, the date line and the search
                ' conditions, so one setting scales the whole body of the report.
                Dim l_fontsize_row = SettingsCurrent.row_fontsize
                .Blocks.Clear() 'alles löschen
                If v_konto Is Nothing Then
                    'Suchergebnis
                    .Blocks.Add(New Paragraph(New Run($"Ergebnis für Suche: {v_searchdefinition.search_bezeichnung}") With {.FontSize = l_fontsize_header})) 'Überschrift
                    ' The creation date uses the current culture's short date format, so its look
                    ' depends on the machine that builds the report.
                    .Blocks.Add(New Paragraph(New Run($"Erstellt am {DateTime.Now.ToShortDateString}") With {.FontSize = l_fontsize_row}) With {.TextAlignment = TextAlignment.Right})
                    ' The "Suchdefinition" subheading is two points smaller than the header, but
                    ' only when the header size is above 3. For example, a header size of 14 gives
                    ' 12, while a size of 3 stays 3, which keeps the size positive.
                    .Blocks.Add(New Paragraph(New Run("Suchdefinition") With {.FontSize = If(l_fontsize_header > 3, l_fontsize_header - 2, l_fontsize_header)}))
                    'Suchdefinition anzeigen
                    If v_searchdefinition.nv_search_2_searchitem IsNot Nothing AndAlso
                        v_searchdefinition.nv_search_2_searchitem.Count > 0 Then
                        ' MarkerStyle None shows each search condition as a plain line without
                        ' bullets. Each line joins the opening parenthesis, field, comparer,
                        ' display value, closing parenthesis and link text in that order,
                        ' separated by spaces.
                        Dim l_list As New System.Windows.Documents.List() With {.MarkerStyle = TextMarkerStyle.None}
                        For Each li In v_searchdefinition.nv_search_2_searchitem
                            Dim ls_text = $"{li.left_parenthesis} {li.entity_str} {li.comparer} {li.search_value_display} {li.right_parenthesis} {li.link}"
                            l_list.ListItems.Add(New ListItem(New Paragraph(New Run(ls_text) With {.FontSize = l_fontsize_row})))
                        Next
                        .Blocks.Add(l_list)
                    Else 'Query anzeigen, weil vrmtl. gedeckelt
                        ' With no stored search items, the report shows the SQL condition instead.
                        ' It takes everything after "HAVING" plus one character, since 7 is the
                        ' length of "HAVING" plus the following space. For example, "... HAVING
                        ' SUM(x) > 0" yields "SUM(x) > 0".
                        Dim ls_text As String = v_searchdefinition.SQLQuery.Substring(v_searchdefinition.SQLQuery.IndexOf("HAVING") + 7)
                        ' The query text is used as a format string, so a "{0}" inside it is
                        ' replaced by today's short date. Any other literal brace in the query
                        ' would make String.Format throw a FormatException.
                        .Blocks.Add(New Paragraph(New Run(String.Format(ls_text, DateTime.Now.ToShortDateString)) With {.FontSize = l_fontsize_row}) With {.TextAlignment = TextAlignment.Left})
                    End If
                Else
                    .Blocks.Add(New Paragraph(New Run($"Kontoauszug für {v_konto.bezeichnung}") With {.FontSize = l_fontsize_header})) 'Überschrift
                    .Blocks.Add(New Paragraph(New Run($"Erstellt am {DateTime.Now.ToShortDateString}") With {.FontSize = l_fontsize_row}) With {.TextAlignment = TextAlignment.Right})
                    ' ShowFrom and ShowTo are inserted with their default string conversion. Their
                    ' format therefore follows their type and the current culture.
                    .Blocks.Add(New Paragraph(New Run($"Buchungen von {v_konto.ShowFrom} bis {v_konto.ShowTo}") With {.FontSize = l_fontsize_row})) 'Überschrift
                End If

                ' Keys are the header captions and values are star weights for the column widths.
                ' With all ten columns the weights add up to 180, so "Bemerkung" gets 40/180,
                ' about 22% of the width. Without Person, Empfänger and Status the total is 128.
                ' The row loop places cells by position in this same order, so the insertion order
                ' here must match the cell order below.
                Dim l_columns As New Dictionary(Of String, Integer) 'Header für grid erstellen
                Call l_columns.Add("Typ", 8)
                Call l_columns.Add("Link", 10)
                Call l_columns.Add("Status", 12)
                Call l_columns.Add("Datum", 15)
                Call l_columns.Add("Betrag", 15)
                Call l_columns.Add("Kategorie", 20)
                Call l_columns.Add("Empfänger", 20)
                Call l_columns.Add("zu Konto", 20)
                Call l_columns.Add("Person", 20)
                Call l_columns.Add("Bemerkung", 40)
                'when not applied remove column definition
                With l_columns
                    ' Removing a key drops that column from the header and from every row grid.
                    ' The row code checks the same three flags to skip the cell and not advance
                    ' column_index, which keeps cells and columns aligned.
                    If Not SettingsCurrent.active_person Then .Remove("Person")
                    If Not SettingsCurrent.active_receiver Then .Remove("Empfänger")
                    If Not SettingsCurrent.active_status Then .Remove("Status")
                End With

                'Kopfzeilen erstellen---------------------------------------------------------------------------------------
                Dim lo_grid_header = New Grid With {.ShowGridLines = False}
                With lo_grid_header
                    .RowDefinitions.Add(New RowDefinition())
                    ' Each pass first adds a column definition and then puts the caption into the
                    ' newest column (Count - 1). The header therefore follows the dictionary's
                    ' enumeration order.
                    For Each k In l_columns
                        .ColumnDefinitions.Add(New ColumnDefinition() With {.Width = New GridLength(k.Value, GridUnitType.Star)})
                        Dim lbo_border = New System.Windows.Controls.Border() With {.BorderBrush = Brushes.Black,
                                                                                     .BorderThickness = New Thickness(1, 1, 1, 1),
                                                                                     .Padding = New Thickness(3),
                                                                                     .Background = l_colorbrush_headerrow}
                        Dim lbo_label = New System.Windows.Controls.Label() With {.Content = k.Key,
                                                                                   .VerticalAlignment = VerticalAlignment.Center,
                                                                                   .HorizontalAlignment = HorizontalAlignment.Center}
                        lbo_border.Child = lbo_label
                        Grid.SetColumn(lbo_border, .ColumnDefinitions.Count - 1) 'Grid-Element platzieren
                        Grid.SetRow(lbo_border, 0)
                        .Children.Add(lbo_border)
                        ' This only clears the local variable. The label stays in the grid as the
                        ' border's child.
                        lbo_label = Nothing
                    Next
                End With
                'Header hinzufügen
                .Blocks.Add(New BlockUIContainer(lo_grid_header))

                ' Enumerating a ListCollectionView follows its current sort and filter, so the
                ' report lists bookings as the view presents them. The For Each casts every item
                ' to transactions_v01, so an item of another type would raise an
                ' InvalidCastException.
                Dim lcv_elements As ListCollectionView
                If v_konto Is Nothing Then
                    lcv_elements = v_searchdefinition.SearchResults
                Else
                    lcv_elements = v_konto.cvMixedChildren
                End If
                'Übersicht aufbauen
                For Each li As transactions_v01 In lcv_elements
                    ' Each booking gets its own grid in its own BlockUIContainer, so pagination
                    ' can break between bookings but not inside one. The column definitions repeat
                    ' the header's star weights, which keeps the cells aligned under the captions.
                    Dim lo_grid = New Grid
                    With lo_grid
                        For Each kv In l_columns
                            .ColumnDefinitions.Add(New ColumnDefinition() With {.Width = New GridLength(kv.Value, GridUnitType.Star)})
                        Next
                        .RowDefinitions.Add(New RowDefinition())
                        ' Counts the grid column for the next cell. It advances after every cell
                        ' except the optional ones whose display is switched off.
                        Dim column_index = 0 'Zähler für grid-Spalten
                        Dim lo_border As System.Windows.Controls.Border
                        Dim lo_image As System.Windows.Controls.Image
                        Dim lo_text As System.Windows.Controls.TextBlock
                        'Typ
                        lo_border = New System.Windows.Controls.Border() With {.BorderBrush = Brushes.Black,
                                                                                                       .BorderThickness = New Thickness(1, 1, 1, 1),
                                                                                                       .Padding = New Thickness(3),
                                                                                                       .Background = If(l_row_count Mod 2 = 0, l_colorbrush_justrow, l_colorbrush_oddrow)}
                        ' The type icon comes from the booking's transaction type through
                        ' ConvertImageBytetoBitmapImage and is drawn at 16 x 16. A booking whose
                        ' nv_transtyp_trans_back is Nothing makes this line throw a
                        ' NullReferenceException.
                        lo_image = New System.Windows.Controls.Image() With {
                                .Source = ConvertImageBytetoBitmapImage(li.nv_transtyp_trans_back.symbol_ever),
                                .Width = 16,
                                .Height = 16,
                                 .VerticalAlignment = VerticalAlignment.Center,
                                .HorizontalAlignment = HorizontalAlignment.Center
                                }
                        lo_border.Child = lo_image
                        Grid.SetColumn(lo_border, column_index) 'Grid-Element platzieren
                        Grid.SetRow(lo_border, .RowDefinitions.Count - 1)
                        .Children.Add(lo_border)
                        lo_image = Nothing
                        lo_border = Nothing
                        column_index += 1
                        'Typ
                        'Link-Status
                        lo_border = New System.Windows.Controls.Border() With {.BorderBrush = Brushes.Black,
                                                                                                       .BorderThickness = New Thickness(1, 1, 1, 1),
                                                                                                       .Padding = New Thickness(3),
                                                                                                       .Background = If(l_row_count Mod 2 = 0, l_colorbrush_justrow, l_colorbrush_oddrow)}
                        ' The link-status icon is always shown, since there is no setting for it
                        ' and the "Link" column is never removed.
                        lo_image = New System.Windows.Controls.Image() With {
                                .Source = ConvertImageBytetoBitmapImage(li.link_status_image),
                                .Width = 16,
                                .Height = 16,
                                 .VerticalAlignment = VerticalAlignment.Center,
                                .HorizontalAlignment = HorizontalAlignment.Center
                                }
                        lo_border.Child = lo_image
                        Grid.SetColumn(lo_border, column_index) 'Grid-Element platzieren
                        Grid.SetRow(lo_border, .RowDefinitions.Count - 1)
                        .Children.Add(lo_border)
                        lo_image = Nothing
                        lo_border = Nothing
                        column_index += 1
                        'Link-Status
                        'Status
                        lo_border = New System.Windows.Controls.Border() With {.BorderBrush = Brushes.Black,
                                                                                                       .BorderThickness = New Thickness(1, 1, 1, 1),
                                                                                                       .Padding = New Thickness(3),
                                                                                                       .Background = If(l_row_count Mod 2 = 0, l_colorbrush_justrow, l_colorbrush_oddrow)}
                        ' This border is added even when the booking has no status. When status
                        ' display is off the column is removed, so no cell is added and the
                        ' following cells keep matching the column definitions.
                        Grid.SetColumn(lo_border, column_index)
                        Grid.SetRow(lo_border, .RowDefinitions.Count - 1)
                        ' The status icon is only set when the booking has a status and status
                        ' display is on. Otherwise the cell stays an empty bordered box.
                        If li.nv_transstatus_trans_back IsNot Nothing Then
                            If SettingsCurrent.active_status Then
                                lo_image = New System.Windows.Controls.Image() With {
                                   .Source = ConvertImageBytetoBitmapImage(li.nv_transstatus_trans_back.symbol_ever),
                                   .Width = 16,
                                   .Height = 16,
                                   .VerticalAlignment = VerticalAlignment.Center,
                                   .HorizontalAlignment = HorizontalAlignment.Center
                                  }
                                lo_border.Child = lo_image
                                lo_image = Nothing
                            End If
                        End If
                        If SettingsCurrent.active_status Then .Children.Add(lo_border)
                        If SettingsCurrent.active_status Then column_index += 1
                        lo_border = Nothing
                        'Status
                        'Datum
                        lo_border = New System.Windows.Controls.Border() With {.BorderBrush = Brushes.Black,
                                                                                .BorderThickness = New Thickness(1, 1, 1, 1),
                                                                                .Padding = New Thickness(3),
                                                                                .Background = If(l_row_count Mod 2 = 0, l_colorbrush_justrow, l_colorbrush_oddrow)}


                        ' The date uses the current culture's short date format and is centred in
                        ' its cell.
                        lo_text = New System.Windows.Controls.TextBlock() With {
                               .Text = li.datum.ToShortDateString,
                               .VerticalAlignment = VerticalAlignment.Center,
                               .FontSize = l_fontsize_row,
                               .HorizontalAlignment = HorizontalAlignment.Center
                           }
                        lo_border.Child = lo_text
                        Grid.SetColumn(lo_border, column_index) 'Grid-Element platzieren
                        Grid.SetRow(lo_border, .RowDefinitions.Count - 1)
                        .Children.Add(lo_border)
                        lo_text = Nothing
                        lo_border = Nothing
                        column_index += 1
                        'Datum
                        'Betrag (Summe-Anzeigeinhalt)
                        lo_border = New System.Windows.Controls.Border() With {.BorderBrush = Brushes.Black,
                                                                                .BorderThickness = New Thickness(1, 1, 1, 1),
                                                                                .Padding = New Thickness(3),
                                                                                .Background = If(l_row_count Mod 2 = 0, l_colorbrush_justrow, l_colorbrush_oddrow)}
                        ' Search results show the booking's totamount. An account statement
                        ' instead shows get_transfer_totamount for this account's kto_id, so the
                        ' same booking can show a different amount depending on the account it is
                        ' listed under.
                        Dim la_transaction_dec As Decimal = 0 'Betrag
                        If v_konto Is Nothing Then
                            la_transaction_dec = li.totamount
                        Else
                            la_transaction_dec = li.get_transfer_totamount(v_konto.kto_id)
                        End If
                        'Brush abhängig vom Vorzeichen
                        Dim la_cl_brush As System.Windows.Media.Brush = Brushes.Black
                        ' Positive amounts use color_pos_value and negative ones use
                        ' color_neg_value. Zero matches neither case and stays black.
                        ' BrushConverter accepts color names or hex strings, and a setting it
                        ' cannot parse makes the report fail here.
                        Select Case la_transaction_dec
                            Case Is > 0
                                la_cl_brush = New System.Windows.Media.BrushConverter().ConvertFromString(SettingsCurrent.color_pos_value)
                            Case Is < 0
                                la_cl_brush = New System.Windows.Media.BrushConverter().ConvertFromString(SettingsCurrent.color_neg_value)
                        End Select
                        ' Decimal.ToString uses the current culture and keeps the value's stored
                        ' scale. For example, 12.5 shows as "12,5" under a German culture, while
                        ' 12.50 shows as "12,50".
                        lo_text = New System.Windows.Controls.TextBlock() With {
                               .Text = la_transaction_dec.ToString,
                               .VerticalAlignment = VerticalAlignment.Center,
                               .HorizontalAlignment = HorizontalAlignment.Right,
                               .Foreground = la_cl_brush,
                               .FontSize = l_fontsize_row
                              }
                        lo_border.Child = lo_text
                        Grid.SetColumn(lo_border, column_index) 'Grid-Element platzieren
                        Grid.SetRow(lo_border, .RowDefinitions.Count - 1)
                        .Children.Add(lo_border)
                        lo_text = Nothing
                        lo_border = Nothing
                        column_index += 1
                        'Betrag
                        'Kategorie
                        lo_border = New System.Windows.Controls.Border() With {.BorderBrush = Brushes.Black,
                                                                                .BorderThickness = New Thickness(1, 1, 1, 1),
                                                                                .Padding = New Thickness(3),
                                                                                .Background = If(l_row_count Mod 2 = 0, l_colorbrush_justrow, l_colorbrush_oddrow)}


                        ' The category marker is written as plain text with no alignment override,
                        ' so it sits at the left of its cell.
                        lo_text = New System.Windows.Controls.TextBlock() With {
                               .Text = li.single_category_marker,
                               .VerticalAlignment = VerticalAlignment.Center,
                               .FontSize = l_fontsize_row
                           }
                        lo_border.Child = lo_text
                        Grid.SetColumn(lo_border, column_index) 'Grid-Element platzieren
                        Grid.SetRow(lo_border, .RowDefinitions.Count - 1)
                        .Children.Add(lo_border)
                        lo_text = Nothing
                        lo_border = Nothing
                        column_index += 1
                        'Kategorie
                        'Empfänger
                        lo_border = New System.Windows.Controls.Border() With {.BorderBrush = Brushes.Black,
                                                                                .BorderThickness = New Thickness(1, 1, 1, 1),
                                                                                .Padding = New Thickness(3),
                                                                                .Background = If(l_row_count Mod 2 = 0, l_colorbrush_justrow, l_colorbrush_oddrow)}
                        ' The receiver name is shown only when the booking has a receiver and
                        ' receiver display is on.
                        Grid.SetColumn(lo_border, column_index) 'Grid-Element platzieren
                        Grid.SetRow(lo_border, .RowDefinitions.Count - 1)
                        ' As with Status, the empty bordered cell is still added when there is no
                        ' receiver, but not when receivers are switched off.
                        If li.nv_receiver_trans_back IsNot Nothing Then
                            If SettingsCurrent.active_receiver Then
                                lo_text = New System.Windows.Controls.TextBlock() With {
                                     .Text = li.nv_receiver_trans_back.bezeichnung,
                                     .VerticalAlignment = VerticalAlignment.Center,
                                     .FontSize = l_fontsize_row
                                 }
                                lo_border.Child = lo_text
                                lo_text = Nothing
                            End If
                        End If
                        If SettingsCurrent.active_receiver Then .Children.Add(lo_border)
                        lo_border = Nothing
                        If SettingsCurrent.active_receiver Then column_index += 1
                        'Empfänger
                        'zu Konto
                        lo_border = New System.Windows.Controls.Border() With {.BorderBrush = Brushes.Black,
                                                                                              .BorderThickness = New Thickness(1, 1, 1, 1),
                                                                                              .Padding = New Thickness(3),
                                                                                              .Background = If(l_row_count Mod 2 = 0, l_colorbrush_justrow, l_colorbrush_oddrow)}
                        ' "zu Konto" has no setting and is never removed, so this cell is always
                        ' added and always advances the column. It is empty when the booking has
                        ' no transfer account.
                        Grid.SetColumn(lo_border, column_index) 'Grid-Element platzieren
                        Grid.SetRow(lo_border, .RowDefinitions.Count - 1)
                        If li.nv_kto_2_trans_transfer_back IsNot Nothing Then
                            lo_text = New System.Windows.Controls.TextBlock() With {
                                .Text = li.nv_kto_2_trans_transfer_back.bezeichnung,
                                .VerticalAlignment = VerticalAlignment.Center,
                                .FontSize = l_fontsize_row
                            }
                            lo_border.Child = lo_text
                            lo_text = Nothing
                        End If
                        .Children.Add(lo_border)
                        lo_border = Nothing
                        column_index += 1
                        'zu Konto
                        'Person
                        lo_border = New System.Windows.Controls.Border() With {.BorderBrush = Brushes.Black,
                                                                                              .BorderThickness = New Thickness(1, 1, 1, 1),
                                                                                              .Padding = New Thickness(3),
                                                                                              .Background = If(l_row_count Mod 2 = 0, l_colorbrush_justrow, l_colorbrush_oddrow)}
                        Grid.SetColumn(lo_border, column_index) 'Grid-Element platzieren
                        Grid.SetRow(lo_border, .RowDefinitions.Count - 1)
                        ' The person name is shown only when the booking has a person and person
                        ' display is on. The cell and column_index then follow the same flag rule
                        ' as Status and Empfänger.
                        If li.nv_person_trans_back IsNot Nothing Then
                            If SettingsCurrent.active_person Then
                                lo_text = New System.Windows.Controls.TextBlock() With {
                                     .Text = li.nv_person_trans_back.bezeichnung,
                                     .VerticalAlignment = VerticalAlignment.Center,
                                     .FontSize = l_fontsize_row
                                     }
                                lo_border.Child = lo_text
                                lo_text = Nothing
                            End If
                        End If
                        If SettingsCurrent.active_person Then .Children.Add(lo_border)
                        lo_border = Nothing
                        If SettingsCurrent.active_person Then column_index += 1
                        'Person
                        'Kommentar (Summe-Contentanzeige)
                        lo_border = New System.Windows.Controls.Border() With {.BorderBrush = Brushes.Black,
                                                                                               .BorderThickness = New Thickness(1, 1, 1, 1),
                                                                                               .Padding = New Thickness(3),
                                                                                               .Background = If(l_row_count Mod 2 = 0, l_colorbrush_justrow, l_colorbrush_oddrow)
                                                                                 }
                        ' The comment text wraps, so a long comment makes this booking's row
                        ' taller instead of being cut off. The column's weight of 40 is the
                        ' largest of all columns.
                        lo_text = New System.Windows.Controls.TextBlock() With {
                                                .Text = li.short_comment,
                                                .VerticalAlignment = VerticalAlignment.Center,
                                                .TextWrapping = TextWrapping.Wrap,
                                                .FontSize = l_fontsize_row
                                                }
                        lo_border.Child = lo_text
                        Grid.SetColumn(lo_border, column_index) 'Grid-Element platzieren
                        Grid.SetRow(lo_border, .RowDefinitions.Count - 1)
                        .Children.Add(lo_border)
                        lo_text = Nothing
                        lo_border = Nothing
                        'Kommentar
                        column_index = 0
                        ' Advances the stripe counter, so with a start value of 1 the first
                        ' booking uses the odd-row brush and the second uses the even-row brush.
                        l_row_count += 1
                    End With
                    ' Wrapping the grid in a BlockUIContainer lets a UI element sit among
                    ' FlowDocument blocks.
                    .Blocks.Add(New BlockUIContainer(lo_grid))
                    lo_grid = Nothing
                Next
                'Erstellung des Reports-Inhaltes
                l_report.ReportDocument = oFd
                'Hinzufügen zum Menu
                Call MenuAdd(l_report) 'neues Menuitem hinzufügen bzw. currentview umschalten
            End With
        End Sub

        ''' <summary>
        ''' Prints a report item built by CreateKontoReport. It does nothing when the item or its
        ''' document is Nothing. After a print attempt, including a cancelled one, it closes the
        ''' report item and disposes the print server objects.
        ''' </summary>
        Private Sub KontoReportPrint(ByVal v_report As cls_menuitem_kontoreport)
            If v_report Is Nothing Then Exit Sub
            If v_report.ReportDocument Is Nothing Then Exit Sub
            Dim dialog As New PrintDialog 'Druckdialog

            'via Printserver
            Dim prtserver As New LocalPrintServer
            ' The queue's UserPrintTicket is modified in place. Its media size is set to the
            ' document's page size and its orientation to landscape before the ticket is passed to
            ' the writer.
            Dim PrtQueue = prtserver.DefaultPrintQueue
            Dim PrtTicket = PrtQueue.UserPrintTicket
            ' PageMediaSize is measured in 1/96 inch, so 1104 x 768 gives 11.5 x 8 inches,
            ' matching the FlowDocument's page.
            Dim pageSize As New PageMediaSize(v_report.ReportDocument.PageWidth, v_report.ReportDocument.PageHeight)
            PrtTicket.PageMediaSize = pageSize
            PrtTicket.PageOrientation = PageOrientation.Landscape
            'go threrough vie DocumentPaginator
            Dim idpSource = TryCast(v_report.ReportDocument, IDocumentPaginatorSource)
            ' FlowDocument implements IDocumentPaginatorSource, so this branch runs only if the
            ' document is of another type. It logs the failure and then closes and disposes in the
            ' same way as the normal path.
            If idpSource Is Nothing Then
                cls_logger.v_logger.Error("Umwandlung von v_report.ReportDocument in Paginator failed")
                v_report.cmdClose.Execute(Nothing)
                PrtQueue.Dispose()
                prtserver.Dispose()
                Exit Sub
            End If
            Dim myPrintableArea As PrintDocumentImageableArea = Nothing
            ' This overload shows the system print dialog. When the user cancels, it returns
            ' Nothing and leaves myPrintableArea as Nothing, which is why the write below is
            ' guarded on both values.
            Dim xpsdw As XpsDocumentWriter = PrintQueue.CreateXpsDocumentWriter(myPrintableArea)
            ' Paginates the whole document now, so the paginator's page count is complete before
            ' the wrapper is created.
            idpSource.DocumentPaginator.ComputePageCount() 'Erforderlich für totalpagecoount
            'Page Info for individual pagenr printing 1 to X
            Dim dp As DocumentPaginator = New DocumentPaginatorWrapper(idpSource.DocumentPaginator, New System.Windows.Size(1104, 768), New System.Windows.Size(20, 45))

            If xpsdw IsNot Nothing AndAlso myPrintableArea IsNot Nothing Then
                ' Writing only happens when the dialog was confirmed. A cancel skips straight to
                ' closing the report.
                xpsdw.Write(dp, PrtTicket)
            End If
            v_report.cmdClose.Execute(Nothing)
            PrtQueue.Dispose()
            prtserver.Dispose()

        End Sub

        ''' <summary>
        ''' Queues one update per account and returns without waiting, so StatusAmounts may still be
        ''' filling after this returns.
        ''' </summary>
        Private Sub Konto_set_stati_all()

            ' Each account is only queued here, so on the UI thread the updates run after this
            ' method and its caller have returned.
            For Each k In __konten
                Call Konto_set_stati(k)
            Next

        End Sub

        ''' <summary>
        ''' Returns False for Nothing, for an account with no entries in cvMixedChildren, and when
        ''' anything inside the loop throws, which is logged. Otherwise it returns True. Existing
        ''' StatusAmounts are cleared first, also for an account without entries, so a rerun replaces
        ''' the list rather than adding to it or keeping old sums.
        ''' </summary>
        Private Function Konto_set_stati_do(ByVal v_konto As konto_v01) As Boolean
            If v_konto Is Nothing Then Return False
            'Lädt die Statistik-Werte für ein Konto
            If v_konto.StatusAmounts IsNot Nothing Then v_konto.StatusAmounts.Clear()
            ' An account whose view is empty keeps its just-cleared StatusAmounts and gets no
            ' totals.
            If v_konto.cvMixedChildren.Count = 0 Then Return False
            Try
                ' Goes through every transaction status. Each status's sum covers that status's
                ' own booking collection, not cvMixedChildren, and EffectiveAmountForKonto decides
                ' each booking's amount for this account.
                For Each statu As trans_status_v01 In TransStatus
                    If statu.nv_transstatus_trans IsNot Nothing AndAlso statu.nv_transstatus_trans.Count > 0 Then
                        Dim l_dc_transstatus_amount As Decimal = 0
                        ' Bookings whose effective amount for this account is Nothing are filtered
                        ' out before summing. For example, amounts of 50, -20 and Nothing give a
                        ' total of 30.
                        l_dc_transstatus_amount = statu.nv_transstatus_trans.Where(Function(k) k.EffectiveAmountForKonto(v_konto) IsNot Nothing).
                                                                               Sum(Function(k) k.EffectiveAmountForKonto(v_konto))
                        ' Statuses whose amounts cancel out, such as +50 and -50, are left out of
                        ' StatusAmounts. Statuses with no bookings are also skipped by the check
                        ' above.
                        If l_dc_transstatus_amount <> 0 Then
                            ' Each entry carries the status id and name, the sum and the account's
                            ' start_value. If StatusAmounts is Nothing, Add throws, and the Catch
                            ' below logs the error and returns False.
                            v_konto.StatusAmounts.Add(New cls_statusamount(statu.status_id, statu.bezeichnung, l_dc_transstatus_amount, v_konto.start_value))
                        End If
                    End If
                Next
                Return True
            Catch ex As Exception
                cls_logger.v_logger.Error("Konto_set_stati_do failed: " & ex.Message)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' The statistics are queued on the UI thread's dispatcher so the caller is not held up.
        ''' StatusAmounts is bound to the account page and the context is not thread-safe, so both are
        ''' only touched on the UI thread. The Boolean result is discarded, so a failure shows only in
        ''' the log.
        ''' </summary>
        Private Sub Konto_set_stati(ByVal v_konto As konto_v01)
            'Lädt die Statistik-Werte für ein Konto
            System.Windows.Application.Current.Dispatcher.BeginInvoke(New Action(Sub() Konto_set_stati_do(v_konto)))
        End Sub

    End Class
End Namespace
