' Restores archived folders, accounts and budgets to active use. The user confirms a list of the
' selected items first. Each confirmed item then has aktiv set to True inside a BeginEdit/EndEdit
' pair and is saved through dbo. The matching collection-changed handler is then called so the
' dependent lists rebuild.
Imports System.Collections.ObjectModel
Imports System.Data.Entity
Imports System.Text
Imports System.Windows
Imports GalaSoft.MvvmLight.Command
Imports HHHB3.DataModel
Imports HHHB3.DataModel.konto_v01
Imports MahApps.Metro.Controls.Dialogs
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports NLog
Imports NLog.Fluent

Imports Xceed.Wpf.AvalonDock
Namespace HHHB3.ViewModel
Partial Public Class MainViewModel
    Inherits GalaSoft.MvvmLight.ViewModelBase


#Region "Public Data Properties"


#Region "Konto"



#End Region
#Region " Transaction"


#End Region

#End Region

#Region "ArchivCommands"

    ''' <summary>
    ''' Async Sub, so callers cannot await it. A Nothing or empty ArchivSelectedItems makes the
    ''' whole method a no-op.
    ''' </summary>
    Private Async Sub ArchivRestoreElement()
        If ArchivSelectedItems IsNot Nothing AndAlso ArchivSelectedItems.Count <> 0 Then
            Dim sb = New StringBuilder
            sb.AppendLine("Wollen Sie folgenden Elemente wieder aktivieren?")
            For Each k In ArchivSelectedItems
                ' Select Case True takes the first case whose TypeOf test holds. Other types are
                ' only listed as unknown and are not restored in the loop below.
                Select Case True
                    Case TypeOf (k) Is folder_v01
                        sb.AppendLine("Ordner - " & CType(k, folder_v01).bezeichnung)
                    Case TypeOf (k) Is konto_v01
                        sb.AppendLine("Konto - " & CType(k, konto_v01).bezeichnung)
                    Case TypeOf (k) Is budget_v01
                        sb.AppendLine("Budget - " & CType(k, budget_v01).bezeichnung)
                    Case Else
                        sb.AppendLine("unbekanntes Element")
                End Select
            Next

            Dim mySettings = New MetroDialogSettings() With {
                                .AffirmativeButtonText = "Ja",
                                .NegativeButtonText = "Nein"
                }

            ' Any answer other than Affirmative, such as Nein or closing the dialog, leaves every
            ' item unchanged.
            Dim result = Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Objekte aktivieren", sb.ToString(), MessageDialogStyle.AffirmativeAndNegative, mySettings)
            If result = MessageDialogResult.Affirmative Then
                ' Walks the selection from the last index down to zero, so removing entries at or
                ' after the current index cannot shift the indices still to be visited.
                For i = ArchivSelectedItems.Count - 1 To 0 Step -1

                    Select Case True
                        Case TypeOf (ArchivSelectedItems(i)) Is folder_v01
                            Dim ok = CType(ArchivSelectedItems(i), folder_v01)
                            With ok
                                .BeginEdit()
                                .aktiv = New Boolean?(True)
                                .EndEdit()
                            End With
                            ' The edit is also committed through Folders after the entity's own
                            ' EndEdit. The handler runs before saving, whereas accounts and
                            ' budgets save first.
                            Folders.EditItem(ok)
                            Folders.CommitEdit()
                            __folders_CollectionChanged(Me, Nothing)
                            ' Saving per item means items restored earlier stay persisted if a
                            ' later SaveChanges throws.
                            Me.dbo.SaveChanges()
                        Case TypeOf (ArchivSelectedItems(i)) Is konto_v01
                            CType(ArchivSelectedItems(i), konto_v01).aktiv = True
                            Dim konto = CType(ArchivSelectedItems(i), konto_v01)
                            With konto
                                .BeginEdit()
                                .aktiv = New Boolean?(True)
                                .EndEdit()
                            End With

                            Me.dbo.SaveChanges()
                            __konten_CollectionChanged(Me, Nothing)
                            ' Only an account linked to a folder gets that folder's account filter
                            ' refreshed, so the restored account shows up there.
                            If konto.nv_folder_2_konto_back IsNot Nothing Then
                                konto.nv_folder_2_konto_back.refresh_konto_filter()
                            End If

                        Case TypeOf (ArchivSelectedItems(i)) Is budget_v01
                            Dim b = CType(ArchivSelectedItems(i), budget_v01)
                            With b
                                .BeginEdit()
                                .aktiv = New Boolean?(True)
                                .EndEdit()
                            End With

                            Me.dbo.SaveChanges()
                            __budgets_CollectionChanged(Me, Nothing)
                    End Select

                Next

            End If
            ' Runs on every path with a non-empty selection, even when the user declined.
            dbo.ChangeTracker.DetectChanges()

        End If

    End Sub


#End Region
End Class
End Namespace
