' Part of the main view model: commands that delete or archive folders, clear messages and delete
' reports. Each one first asks the user to confirm in a MahApps message dialog with "Ja"/"Nein"
' buttons, then changes the bound collections or entity flags, and then commits through
' dbo.SaveChanges. Deleting removes items from their collection, while archiving only sets aktiv
' to False on a folder and its accounts. The methods are Async Sub, so callers cannot await them,
' and control returns to the caller while the dialog is open.
Imports HHHB3.DlgService
Imports GalaSoft.MvvmLight.Messaging
Imports Microsoft.WindowsAPICodePack
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports System.Text
Imports System.Windows
Imports LiveCharts
Imports LiveCharts.Defaults
Imports GeneralHelpersVb
Imports GeneralHelpersVb.CsvHelper
Imports System.Windows.Threading
Imports Xceed.Wpf.AvalonDock.Layout
Imports LiveCharts.Wpf

Namespace HHHB3.ViewModel

    Partial Public Class MainViewModel
        Inherits GalaSoft.MvvmLight.ViewModelBase


#Region "Folder"
        ''' <summary>
        ''' A null folder returns silently; any result other than the affirmative button leaves the
        ''' collection and the database untouched.
        ''' </summary>
        Private Async Sub FolderDelete(v_folder As folder_v01)

            If IsNothing(v_folder) Then Exit Sub

            Dim msg As New StringBuilder
            msg.AppendLine($"Wollen Sie den Ordner {v_folder.bezeichnung} wirklich löschen?")
            msg.AppendLine($"Hinweis: Vorgang kann nicht rückgängig gemacht werden.")

            Dim mdSetting As New MahApps.Metro.Controls.Dialogs.MetroDialogSettings With {.AffirmativeButtonText = "Ja", .NegativeButtonText = "Nein"}
            Dim e1 = Await MahApps.Metro.Controls.Dialogs.DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Ordner löschen", msg.ToString, MahApps.Metro.Controls.Dialogs.MessageDialogStyle.AffirmativeAndNegative, mdSetting)
            If e1 = MahApps.Metro.Controls.Dialogs.MessageDialogResult.Affirmative Then

                __folders.Remove(v_folder)
                dbo.SaveChanges()

            End If

        End Sub

        Private Async Sub FolderArchive(v_folder As folder_v01)

            If IsNothing(v_folder) Then Exit Sub

            Dim msg As New StringBuilder
            msg.AppendLine($"Wollen Sie den Ordner {v_folder.bezeichnung} wirklich archivieren?")
            ' The prompt lists only linked accounts that are still active, but the loop below
            ' deactivates every linked account. For example, a folder with three accounts, one
            ' already inactive, names two in the dialog and ends with all three inactive.
            If v_folder.nv_folder_2_konto.Count > 0 Then
                msg.AppendLine($"Folgende Konten werden ebenfalls archiviert:")
                For Each k In v_folder.nv_folder_2_konto
                    If k.aktiv Then
                        msg.AppendLine(k.bezeichnung)
                    End If
                Next
            End If
            Dim mdSetting As New MahApps.Metro.Controls.Dialogs.MetroDialogSettings With {.AffirmativeButtonText = "Ja", .NegativeButtonText = "Nein"}
            Dim e1 = Await MahApps.Metro.Controls.Dialogs.DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Ordner archivieren", msg.ToString, MahApps.Metro.Controls.Dialogs.MessageDialogStyle.AffirmativeAndNegative, mdSetting)

            If e1 = MahApps.Metro.Controls.Dialogs.MessageDialogResult.Affirmative Then

                With v_folder
                    ' The folder is not removed, only flagged inactive inside BeginEdit/EndEdit.
                    ' Changing an item's property adds or removes nothing, so the
                    ' collection-changed handler is called by hand with Nothing as its event args,
                    ' and it must accept that.
                    .BeginEdit()
                    .aktiv = False
                    .EndEdit()
                    __folders_CollectionChanged(Me, Nothing)
                End With

                If v_folder.nv_folder_2_konto.Count > 0 Then
                    For Each konto In v_folder.nv_folder_2_konto
                        With konto
                            .BeginEdit()
                            .aktiv = False
                            .EndEdit()
                        End With
                    Next
                    ' The accounts handler runs once, after all accounts are updated, and only
                    ' when the folder has linked accounts.
                    __konten_CollectionChanged(Me, Nothing)
                End If

                ' A single save commits the folder and its accounts together.
                dbo.SaveChanges()

            End If

        End Sub

#End Region

#Region "Messages"

        ''' <summary>
        ''' An empty message list does nothing and skips the save. With no unread messages,
        ''' everything is cleared without asking. Otherwise the prompt lists unread headers: "Ja"
        ''' clears all, and any other result removes only read ones. For example, five messages with
        ''' two unread and a "Nein" answer removes three and keeps two.
        ''' </summary>
        Private Async Sub MessagesDeleteAll()

            'If Messages set as has-read then delete
            If __messages.Count > 0 Then
                If __messages.Where(Function(x) x.isread = False).Count > 0 Then
                    Dim msg As New StringBuilder
                    msg.AppendLine($"Wollen Sie alle ungelesenen Nachrichten ebenfalls löschen?")
                    __messages.Where(Function(x) x.isread = False).ForEach(Sub(x) msg.AppendLine($"{x.header}"))
                    Dim mdSetting As New MahApps.Metro.Controls.Dialogs.MetroDialogSettings With {.AffirmativeButtonText = "Ja", .NegativeButtonText = "Nein"}
                    Dim e1 As MahApps.Metro.Controls.Dialogs.MessageDialogResult
                    ' The dialog is attached to the active MetroWindow when there is one, falling
                    ' back to the main window otherwise.
                    Dim activeWindow = Application.Current.Windows.OfType(Of MahApps.Metro.Controls.MetroWindow).SingleOrDefault(Function(x) x.IsActive = True)
                    If activeWindow Is Nothing Then
                        e1 = Await MahApps.Metro.Controls.Dialogs.DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Nachrichten löschen", msg.ToString, MahApps.Metro.Controls.Dialogs.MessageDialogStyle.AffirmativeAndNegative, mdSetting)
                    Else
                        e1 = Await MahApps.Metro.Controls.Dialogs.DialogManager.ShowMessageAsync(activeWindow, "Nachrichten löschen", msg.ToString, MahApps.Metro.Controls.Dialogs.MessageDialogStyle.AffirmativeAndNegative, mdSetting)
                    End If
                    If e1 = MahApps.Metro.Controls.Dialogs.MessageDialogResult.Affirmative Then
                        __messages.Clear()
                    Else
                        'only delete read ones
                        Dim lst = __messages.Where(Function(x) x.isread = True).ToList
                        If lst.Count > 0 Then
                            For Each i In lst
                                __messages.Remove(i)
                            Next
                        End If
                    End If

                Else
                    __messages.Clear()
                End If

                ' One save covers whichever branch ran.
                dbo.SaveChanges()

            End If
        End Sub

#End Region

#Region "Reports"

        ''' <summary>
        ''' Same confirm-then-remove pattern as folder deletion, but the item is removed through the
        ''' Reports property and the prompt text is built inline.
        ''' </summary>
        Private Async Sub ReportDelete(v_rep As report_base_v01)

            If IsNothing(v_rep) Then Exit Sub

            Dim mdSetting As New MahApps.Metro.Controls.Dialogs.MetroDialogSettings With {.AffirmativeButtonText = "Ja", .NegativeButtonText = "Nein"}
            Dim e1 = Await MahApps.Metro.Controls.Dialogs.DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Bericht löschen", $"Wollen Sie den Bericht {v_rep.rep_bezeichnung} wirklich löschen?", MahApps.Metro.Controls.Dialogs.MessageDialogStyle.AffirmativeAndNegative, mdSetting)

            If e1 = MahApps.Metro.Controls.Dialogs.MessageDialogResult.Affirmative Then
                Reports.Remove(v_rep)
                dbo.SaveChanges()

            End If

        End Sub

#End Region


    End Class

End Namespace
