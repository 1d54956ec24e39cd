' Methods of the main view model that ask the user to confirm with MahApps Metro message dialogs
' before they change data: adding a dashboard widget, opening the transactions linked to the
' selected documents, emptying the document wastebin folder, and deleting or archiving an account.
' Each one is an Async Sub that awaits the dialog and leaves with nothing changed when the answer
' is not affirmative. Changes to the tracked collections are written with dbo.SaveChanges. Adding
' a widget then reloads the widget info and the charts.
Imports GalaSoft.MvvmLight.CommandWpf
Imports System.Data.Entity
Imports HHHB3.HHHB3
Imports GeneralHelpersVB
Imports HHHB3.HHHB3.client
Imports MahApps.Metro
Imports MahApps.Metro.Controls.Dialogs
Imports System.Windows
Imports System.Windows.Controls
Imports System.Data.Entity.Core.Objects
Imports LiveCharts
Imports LiveCharts.Wpf
Imports LiveCharts.Defaults
Imports System.Text
Imports System.IO

Namespace HHHB3.ViewModel
    Partial Public Class MainViewModel
        Inherits GalaSoft.MvvmLight.ViewModelBase

        ''' <summary>
        ''' Asks for confirmation only when many widgets exist, then lets the user pick a widget
        ''' type in a modal selector window and stores it as a new row sorted last.
        ''' </summary>
        Private Async Sub DashboardWidgetAdd()

            Dim msgtxt As String
            Dim msgtxt1 As New Text.StringBuilder
            Dim msgsetting As MetroDialogSettings
            Dim myresult As MessageDialogResult

            ' The warning starts at 10 stored widgets. With 9 or fewer there is no dialog, and the
            ' selector opens at once.
            If __widgetsdb.Count >= 10 Then

                msgtxt1.AppendLine("Es sind mehrere Widgets dem Dashboard hinzugefügt")
                msgtxt1.AppendLine("eine hohe Anzahl an Widgets kann zu Performance einbußen führen")

                msgtxt = msgtxt1.ToString


                msgsetting = New MetroDialogSettings() With {
                .AffirmativeButtonText = "Ja",
                .NegativeButtonText = "Nein"
                }

                myresult = Await DialogManager.ShowMessageAsync(Application.Current.MainWindow,
                                                                                         "Widget hinzufügen", msgtxt,
                                                                                         MessageDialogStyle.AffirmativeAndNegative, msgsetting)

            Else
                ' Presetting Affirmative lets the single check below handle both the warning path
                ' and the path without a warning.
                myresult = MessageDialogResult.Affirmative
            End If

            If myresult <> MessageDialogResult.Affirmative Then Exit Sub

            Dim frm_widgetselect As frm_widget_selector
            frm_widgetselect = New frm_widget_selector

            frm_widgetselect.ShowDialog()

            ' DialogResult is a nullable Boolean, so Nothing (window closed) is treated like False
            ' and nothing is added.
            If frm_widgetselect.DialogResult Then

                If frm_widgetselect.SelectedItem Is Nothing Then Exit Sub

                'get the new widget from the menue
                Dim new_widget = frm_widgetselect.SelectedItem

                'neues Widget einfügen
                If new_widget IsNot Nothing Then

                    'sort Order erhöhen
                    Dim new_sortorder = 1
                    ' The guard is needed because Max throws on an empty sequence. For example,
                    ' sort orders 1, 3 and 7 give 8, and no widgets gives 1.
                    If __widgetsdb.Count > 0 Then

                        new_sortorder += __widgetsdb.Max(Function(x) x.sortorder)

                    End If

                    ' Item2 of the selected entry supplies the widget type string saved in
                    ' widgettype_str.
                    WidgetsDB.AddNewItem(New widgets_v01 With {.widgettype_str = new_widget.Item2, .sortorder = new_sortorder})

                    ' The object returned for the pending item must expose a public writable
                    ' property named DBWidget. If it does not, GetProperty returns Nothing and the
                    ' SetValue call fails.
                    Dim del = find_single_widget(WidgetsDB.CurrentAddItem)

                    del.GetType.GetProperty("DBWidget").SetValue(del, CType(WidgetsDB.CurrentAddItem, widgets_v01))

                    ' The pending item is committed to the collection before dbo.SaveChanges
                    ' persists it.
                    WidgetsDB.CommitNew()

                    'save and update

                    dbo.SaveChanges()

                    new_widget = Nothing

                    del = Nothing

                    'add the result info then a charts as a long_task_managed
                    GetWidgetsFromDBInfo()
                    ' The widget info is reloaded before the charts, after the save, so both
                    ' reflect the new row.
                    ChartsLoadAndUpdate()

                End If

            End If

            frm_widgetselect = Nothing

        End Sub

        ''' <summary>
        ''' Opens the transaction editor for the transaction linked to each selected document. An
        ''' empty or missing selection does nothing.
        ''' </summary>
        Private Async Sub DocumentsShowTransactions()

            Dim msgtxt As String
            Dim msgsetting As MetroDialogSettings
            Dim myresult As MessageDialogResult


            If DocumentsSelectedItems Is Nothing OrElse DocumentsSelectedItems.Count = 0 Then Exit Sub

            If DocumentsSelectedItems.Count > 1 Then

                Dim msgtxt1 As New Text.StringBuilder

                msgtxt1.AppendLine("Hinweis: Es werden der Reihe nach {0} Buchungen angezeigt.")
                msgtxt1.AppendLine("Wollen Sie fortfahren?")

                ' The {0} placeholder gets the selection count, so three selected documents
                ' produce "3 Buchungen".
                msgtxt = String.Format(msgtxt1.ToString, DocumentsSelectedItems.Count.ToString)

                msgsetting = New MetroDialogSettings() With {
                .AffirmativeButtonText = "Ja",
                .NegativeButtonText = "Nein"
                }

                myresult = Await DialogManager.ShowMessageAsync(Application.Current.MainWindow,
                                                                                                 "Buchungen anzeigen", msgtxt,
                                                                                                 MessageDialogStyle.AffirmativeAndNegative, msgsetting)

                If myresult <> MessageDialogResult.Affirmative Then Exit Sub

                ' TransactionEdit is called in selection order, and Nothing entries are skipped.
                For Each item As documents_v01 In DocumentsSelectedItems

                    If item IsNot Nothing Then

                        TransactionEdit(item.nv_trans_2_doc_back)

                    End If

                Next

            Else

                ' A single selection opens directly, with no confirmation dialog.
                TransactionEdit(DocumentsSelectedItems(0).nv_trans_2_doc_back)

            End If

        End Sub

        ''' <summary>
        ''' Empties the wastebin folder under the configured document path by deleting it
        ''' recursively and creating it again, so it exists but is empty afterwards.
        ''' </summary>
        Private Async Sub DocumentsDeleteTrash()

            Dim msgtxt As String
            Dim msgsetting As MetroDialogSettings
            Dim myresult As MessageDialogResult

            Dim sttg_path As String = SettingsCurrent.doc_path

            ' Adds a trailing backslash so the concatenation below gives a proper subfolder, for
            ' example C:\Docs becomes C:\Docs\wastebin.
            If Not sttg_path.EndsWith("\") Then

                sttg_path &= "\"

            End If

            ' If the folder does not exist, no dialog is shown and nothing is created.
            If Directory.Exists(sttg_path & "wastebin") = True Then

                msgtxt = "Wollen Sie den Dokumentenpapierkorb von HHHB3 löschen?"

                msgsetting = New MetroDialogSettings() With {
                       .AffirmativeButtonText = "Ja",
                       .NegativeButtonText = "Nein"
                       }

                myresult = Await DialogManager.ShowMessageAsync(Application.Current.MainWindow,
                                                                                         "Papierkorb leeren", msgtxt,
                                                                                         MessageDialogStyle.AffirmativeAndNegative, msgsetting)

                If myresult <> MessageDialogResult.Affirmative Then Exit Sub

                ' Delete a directory and everything in it.
                Directory.Delete(sttg_path & "wastebin", True)

                'recreate the directory folder

                Directory.CreateDirectory(sttg_path & "wastebin")


            End If

        End Sub

        ''' <summary>
        ''' Removes the account from the account collection after confirmation and saves. Passing
        ''' Nothing does nothing.
        ''' </summary>
        Private Async Sub KontoDelete(v_konto As konto_v01)

            If v_konto Is Nothing Then Exit Sub

            Dim msgtxt As String
            Dim msgsetting As MetroDialogSettings
            Dim myresult As MessageDialogResult

            msgtxt = "Wollen Sie das Konto " & v_konto.bezeichnung & " wirklich gelöscht werden?"

            msgsetting = New MetroDialogSettings() With {
                      .AffirmativeButtonText = "Ja",
                      .NegativeButtonText = "Nein"
                      }

            myresult = Await DialogManager.ShowMessageAsync(Application.Current.MainWindow,
                                                                                        "Frage", msgtxt,
                                                                                        MessageDialogStyle.AffirmativeAndNegative, msgsetting)

            ' Only the affirmative button continues. Closing or declining the dialog keeps the
            ' account.
            If myresult <> MessageDialogResult.Affirmative Then Exit Sub

            'was selected for deletion

            __konten.Remove(v_konto)

            'save
            dbo.SaveChanges()

        End Sub

        ''' <summary>
        ''' Archives the account by setting its aktiv flag to False after confirmation, then
        ''' refreshes the account handling and saves.
        ''' </summary>
        Private Async Sub KontoArchive(v_konto As konto_v01)

            If v_konto Is Nothing Then Exit Sub

            Dim msgtxt As String
            Dim msgsetting As MetroDialogSettings
            Dim myresult As MessageDialogResult

            Dim msgtxt1 As New Text.StringBuilder

            msgtxt1.AppendLine("Wollen Sie das Konto " & v_konto.bezeichnung & " wirklich archivieren?")

            msgtxt = msgtxt1.ToString

            msgsetting = New MetroDialogSettings() With {
                      .AffirmativeButtonText = "Ja",
                      .NegativeButtonText = "Nein"
                      }

            myresult = Await DialogManager.ShowMessageAsync(Application.Current.MainWindow,
                                                                                        "Konto archivieren", msgtxt,
                                                                                        MessageDialogStyle.AffirmativeAndNegative, msgsetting)

            If myresult <> MessageDialogResult.Affirmative Then Exit Sub

            With v_konto

                ' The flag change is wrapped in BeginEdit and EndEdit so the object treats it as
                ' one completed edit.
                .BeginEdit()
                .aktiv = False
                .EndEdit()

            End With

            ' The collection-changed handler is called directly with Nothing as event arguments,
            ' so its logic runs after the flag change. The handler must therefore accept Nothing
            ' arguments.
            __konten_CollectionChanged(Me, Nothing)

            'save

            dbo.SaveChanges()

        End Sub

    End Class

End Namespace
