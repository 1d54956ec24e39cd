' Builds a printable WPF FlowDocument for a receiver or person report from a report object's
' result list, and puts it into that report's PrintDocument in place of what was there before. The
' single function first checks the report. It then writes a title, the current date and a
' description of the filter, and can embed a cartesian chart and a pie chart. After that it
' renders one header grid, followed by one single-row, two-column grid for each result entry.
' Colours and font sizes come from SettingsCurrent, and the chart series, labels and formatter
' must already be set on the report when print_diagram is True.
Imports System.ComponentModel
Imports System.Data.Entity
Imports HHHB3.HHHB3.Model
Imports HHHB3.BankStatement
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.CommandWpf
Imports GeneralHelpersVb.TaskHelper
Imports System.Windows
Imports System.Windows.Controls
Imports NLog
Imports GeneralHelpersVb
Imports System.Text
Imports GalaSoft.MvvmLight.Messaging
Imports Xceed.Wpf.AvalonDock.Layout
Imports HHHB3.View
Imports Xceed.Wpf.Toolkit
Imports System.Windows.Threading
Imports HHHB3.Clients
Imports System.Data.Entity.Validation
Imports System.Drawing.Printing
Imports System.Printing
Imports System.Drawing
Imports updateSystemDotNet.Controller

Namespace HHHB3.ViewModel
Partial Public Class MainViewModel
    Inherits ViewModelBase

#Region "Receiver Person Top Print"

    ''' <summary>
    ''' checks the input and creates the flowdocument
    ''' </summary>
    Private Function RepReceiverPersonTopReceiverTopPersonPrintPrepare(ByVal v_rep As report_base_v01, ByVal v_bezeichnung As String, ByVal v_istop As Boolean) As Boolean

        ' A missing report returns False before anything is touched, so the caller can tell that
        ' no document was built.
        If v_rep Is Nothing Then
            Return False
        End If

        With v_rep

            ' A missing or empty result list also returns False, and the existing PrintDocument
            ' stays as it was, because the blocks are cleared only after this check.
            If .ResultFolderTrans Is Nothing OrElse
                .ResultFolderTrans.Count = 0 Then

                Return False

            End If

            '-----------------Settings--------------------
            Dim rownumber = 1
            Dim brush_oddrow = SettingsCurrent.color_background_oddrow_brush
            Dim brush_justrow = SettingsCurrent.color_background_justrow_brush
            Dim brush_header = SettingsCurrent.color_background_header_brush
            ' The table header labels are 10 points smaller than the title, and the row labels are
            ' 4 points smaller than the configured row size. For example, header_fontsize 30 and
            ' row_fontsize 16 give 20 and 12.
            Dim fontsize_header = SettingsCurrent.header_fontsize - 10
            Dim fontsize_row = SettingsCurrent.row_fontsize - 4
            '-----------------Settings--------------------

            .PrintDocument.Blocks.Clear()

            '----------------Table---------------------
            Dim myColumns_Dict As New Dictionary(Of String, Integer)
            ' Each key is a column header and each value is its star weight, so two weights of 20
            ' split the width in half. If v_bezeichnung is "Betrag", the second Add throws because
            ' the key is duplicated.
            myColumns_Dict.Add(v_bezeichnung, 20)
            myColumns_Dict.Add("Betrag", 20)

            Dim myColumns = myColumns_Dict

            '----------------Table---------------------
            '---------------------------Flow-Document-Create--------------------------------------
            Dim MyFlowDocument = .PrintDocument

            MyFlowDocument.Blocks.Clear()

            ' A top report puts "Top" in front of the title. For example, v_bezeichnung
            ' "Empfänger" with rep_bezeichnung "Q1" gives "Top Empfänger Bericht - Q1".
            If v_istop Then
                MyFlowDocument.Blocks.Add(New Documents.Paragraph(New Documents.Run($"Top {v_bezeichnung} Bericht - {v_rep.rep_bezeichnung}")) With {
                        .FontSize = SettingsCurrent.header_fontsize
                        })
            Else
                MyFlowDocument.Blocks.Add(New Documents.Paragraph(New Documents.Run($"{v_bezeichnung} Bericht - {v_rep.rep_bezeichnung}")) With {
                        .FontSize = SettingsCurrent.header_fontsize
                        })
            End If



            ' This is the date the document is built, not a date from the report range.
            MyFlowDocument.Blocks.Add(New Documents.Paragraph(New Documents.Run(DateTime.Now.ToShortDateString)) With {
            .FontSize = 12,
            .TextAlignment = TextAlignment.Right
            })

            '----------------------Description of Filter----------------------------
            MyFlowDocument.Blocks.Add(New Documents.Paragraph(New Documents.Run($"Kriterien")))

            MyFlowDocument.Blocks.Add(New Documents.Paragraph(New Documents.Run($"Datumsbereich von {v_rep.date_start.ToShortDateString} bis {v_rep.date_end.ToShortDateString}")) With {
                .FontSize = 12,
                .TextAlignment = TextAlignment.Left
                })

            ' A top report shows only its maximum count. Otherwise every included Item1 is listed,
            ' and each one is followed by "; ". For example, entries A and B give "Berücksichtigte
            ' Empfänger:A; B; " with a trailing separator.
            If v_istop Then
                MyFlowDocument.Blocks.Add(New Documents.Paragraph(New Documents.Run($"max Anzahl: {v_rep.count.ToString}")) With {
                    .FontSize = 12,
                    .TextAlignment = TextAlignment.Left
                    })
            Else
                Dim MyStringbuilder As New System.Text.StringBuilder

                MyStringbuilder.Append($"Berücksichtigte {v_bezeichnung}:")

                For Each i In v_rep.ResultFolderTrans
                    MyStringbuilder.Append(i.Item1 & "; ")
                Next

                MyFlowDocument.Blocks.Add(New Documents.Paragraph(New Documents.Run(MyStringbuilder.ToString)) With {
                    .FontSize = 12,
                    .TextAlignment = TextAlignment.Left
                    })

                MyStringbuilder = Nothing
            End If


            '----------------------Description of Filter----------------------------

            If v_rep.print_diagram = True Then

                MyFlowDocument.Blocks.Add(New Documents.Paragraph(New Documents.Run($"Grafische Übersicht")))

                ' The chart has a fixed size of 700 by 200 and uses the report's prepared series.
                ' Animations are off, so the drawn state is final and is not caught halfway
                ' through when it is printed.
                Dim myChart As New LiveCharts.Wpf.CartesianChart With {
                    .LegendLocation = LiveCharts.LegendLocation.Top,
                    .Series = v_rep.Chart_Series,
                    .Height = 200,
                    .Width = 700,
                    .HorizontalAlignment = HorizontalAlignment.Center,
                    .DisableAnimations = True
                }


                myChart.AxisX.Add(New LiveCharts.Wpf.Axis() With {
                    .Title = "Beträge",
                    .Labels = v_rep.Chart_Labels
                })

                myChart.AxisY.Add(New LiveCharts.Wpf.Axis() With {
                    .Title = "Wert (€)",
                    .LabelFormatter = v_rep.Chart_Formatter
                })

                'Marshalling to bypass that an object cant reside in 2 visual trees
                Dim MyViewbox = New Viewbox With {
                    .Child = myChart
                }

                ' The viewbox is not hosted in any window, so its measure and arrange passes are
                ' run by hand here. Without them the chart would have no layout before it is
                ' placed in the document.
                MyViewbox.Measure(myChart.RenderSize)
                MyViewbox.Arrange(New Rect(New Windows.Point(0, 0), myChart.RenderSize))
                myChart.Update(True, True) 'force chart redraw
                MyViewbox.UpdateLayout()

                MyFlowDocument.Blocks.Add(New Documents.BlockUIContainer(MyViewbox))

                ' The pie chart follows the same build-and-layout steps as the cartesian chart,
                ' and it is not hoverable because it only appears in print.
                Dim myPieChart As New LiveCharts.Wpf.PieChart With {
                    .LegendLocation = LiveCharts.LegendLocation.Top,
                    .Hoverable = False,
                    .Series = v_rep.PieChart_Series,
                    .Height = 200,
                    .Width = 700,
                    .HorizontalAlignment = HorizontalAlignment.Center,
                    .DisableAnimations = True
                }

                Dim MyViewbox_Pie As New Viewbox With {
                    .Child = myPieChart
                }

                MyViewbox_Pie.Measure(myPieChart.RenderSize)
                MyViewbox_Pie.Arrange(New Rect(New Windows.Point(0, 0), myPieChart.RenderSize))
                myPieChart.Update(True, True) 'force chart redraw
                MyViewbox_Pie.UpdateLayout()

                ' This empty paragraph adds vertical space between the two charts.
                MyFlowDocument.Blocks.Add(New Documents.Paragraph(New Documents.Run()))

                MyFlowDocument.Blocks.Add(New Documents.BlockUIContainer(MyViewbox_Pie))

            End If


            MyFlowDocument.Blocks.Add(New Documents.Paragraph(New Documents.Run($"Übersicht")))

            ' The header grid has one row with one column per dictionary entry. Each header cell
            ' is placed at ColumnDefinitions.Count - 1, which is the column just added, so the
            ' first entry lands in column 0 and the second in column 1.
            Dim MyGrid = New Grid With {
                    .ShowGridLines = False
                    }


            With MyGrid
                .RowDefinitions.Add(New RowDefinition())

                ' The header background and the reduced header font size are applied to every
                ' header cell.
                For Each entry In myColumns
                    .ColumnDefinitions.Add(New ColumnDefinition With {
                        .Width = New GridLength(entry.Value, GridUnitType.Star)
                        })



                    Dim myBorder As New Border With {
                    .BorderBrush = Media.Brushes.Black,
                    .BorderThickness = New Thickness(1, 1, 1, 1),
                    .Padding = New Thickness(3),
                    .Background = brush_header
                    }

                    Dim myLabel As New Label With {
                        .Content = entry.Key,
                        .VerticalAlignment = VerticalAlignment.Center,
                        .HorizontalAlignment = HorizontalAlignment.Center,
                        .FontSize = fontsize_header
                                        }

                    myBorder.Child = myLabel
                    Grid.SetColumn(myBorder, .ColumnDefinitions.Count - 1)
                    Grid.SetRow(myBorder, 0)
                    .Children.Add(myBorder)

                Next

            End With

            MyFlowDocument.Blocks.Add(New Documents.BlockUIContainer(MyGrid))

            'Add Rows

            For Each i In v_rep.ResultFolderTrans

                ' Each result gets its own grid, using the same star weights as the header grid.
                ' This keeps the columns lined up, even though every row is a separate block in
                ' the document.
                Dim MyGrid1 = New Grid With {
                    .ShowGridLines = False
                }

                With MyGrid1
                    .RowDefinitions.Add(New RowDefinition())

                    For Each entry In myColumns
                        .ColumnDefinitions.Add(New ColumnDefinition With {
                                        .Width = New GridLength(entry.Value, GridUnitType.Star)
                                        })
                    Next


                    ' rownumber starts at 1, so the first data row uses the odd-row brush and the
                    ' second uses the even-row brush, and the two keep alternating. Both cells in
                    ' a row share the same brush.
                    Dim myBorder1 As New Border With {
                        .BorderBrush = Media.Brushes.Black,
                        .BorderThickness = New Thickness(1, 1, 1, 1),
                        .Padding = New Thickness(3),
                        .Background = If(rownumber Mod 2 <> 0, brush_oddrow, brush_justrow)
                    }

                    Dim myLabel1 As New Label With {
                        .Content = i.Item1,
                        .VerticalAlignment = VerticalAlignment.Center,
                        .HorizontalAlignment = HorizontalAlignment.Center,
                        .FontSize = fontsize_row
                    }


                    myBorder1.Child = myLabel1
                    ' The column indices are fixed at 0 and 1. The name goes in the first column
                    ' and the amount in the second, which matches the two dictionary entries.
                    Grid.SetColumn(myBorder1, 0)
                    Grid.SetRow(myBorder1, 0)
                    .Children.Add(myBorder1)


                    Dim myBorder2 As New Border With {
                        .BorderBrush = Media.Brushes.Black,
                        .BorderThickness = New Thickness(1, 1, 1, 1),
                        .Padding = New Thickness(3),
                        .Background = If(rownumber Mod 2 <> 0, brush_oddrow, brush_justrow)
                    }


                    ' The "C" format uses the current culture's currency pattern. For example,
                    ' 12.5 is shown as "12,50 €" under a German culture.
                    Dim myLabel2 As New Label With {
                        .Content = i.Item2.ToString("C"),
                        .VerticalAlignment = VerticalAlignment.Center,
                        .HorizontalAlignment = HorizontalAlignment.Center,
                        .FontSize = fontsize_row
                        }

                    myBorder2.Child = myLabel2
                    Grid.SetColumn(myBorder2, 1)
                    Grid.SetRow(myBorder2, 0)
                    .Children.Add(myBorder2)



                End With

                MyFlowDocument.Blocks.Add(New Documents.BlockUIContainer(MyGrid1))

                MyGrid1 = Nothing
                ' The counter moves forward only after a row has been added, which drives the
                ' alternating shading.
                rownumber += 1
            Next


            '---------------------------Flow-Document-Create--------------------------------------
        End With

        ' True means the document content was rebuilt. This function only prepares the document
        ' and does not print it.
        Return True


    End Function


#End Region


End Class

End Namespace
