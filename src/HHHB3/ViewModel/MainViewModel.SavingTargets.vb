' Handles saving a report and the duplicate and delete commands for saving targets and saved
' searches, each asking the user through a MahApps dialog on the main window before it changes
' data. All of them work on the shared dbo context and end with SaveChanges, so what the user
' confirms is written to the database at once. The saving-target commands read
' SavingTargetsSelectedItems and copy its Ids into a list before changing any entity. The methods
' are Async Sub, so callers cannot await them and the code after each Await runs once the dialog
' closes.
Imports GalaSoft.MvvmLight
Imports NLog
Imports Microsoft.WindowsAPICodePack.Dialogs

Imports System.Data.Entity

Imports System.Text
Imports updateSystemDotNet.Controller
Imports GeneralHelpersVb
Imports GeneralHelpersVb.Helper
Imports HHHB3.HHHB3.Datenarbeit
Imports HHHB3.HHHB3.Model
Imports MahApps.Metro.Controls.Dialogs
Imports HHHB3.HHHB3.Controller
Imports System.Windows.Controls.DataVisualization.Charting
Imports System.Data.Entity.SqlServerCompact
Imports System.Data.SqlServerCe
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Globalization.CultureInfo
Namespace HHHB3.ViewModel
    Partial Public Class MainViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' An invalid or missing report is never saved; an invalid one keeps its edits unless the
        ''' user picks the negative button.
        ''' </summary>
        Private Async Sub ReportSave(v_rep As report_base_v01)
            If v_rep Is Nothing OrElse Not v_rep.IsValid Then
                Dim mySettings = New MetroDialogSettings() With {.NegativeButtonText = "Änderungen verwerfen"}
                Dim r As MahApps.Metro.Controls.Dialogs.MessageDialogResult = Await MahApps.Metro.Controls.Dialogs.DialogManager.ShowMessageAsync(DirectCast(Application.Current.MainWindow, MainWindow), "Änderungen können nicht gespeichert werden", "Die Einstellungen des Berichts sind fehlerhaft, speichern nicht möglich", MahApps.Metro.Controls.Dialogs.MessageDialogStyle.AffirmativeAndNegative, mySettings)
                ' Only the negative button ("Änderungen verwerfen") discards: CancelEdit drops the
                ' pending changes and BeginEdit reopens edit mode. The affirmative button leaves
                ' the edits pending in the open report. The IsNot Nothing test is needed because
                ' the first branch is also taken for a Nothing report.
                If Not r = MahApps.Metro.Controls.Dialogs.MessageDialogResult.Affirmative AndAlso v_rep IsNot Nothing Then
                    v_rep.CancelEdit()
                    v_rep.BeginEdit()
                End If
            Else
                ' EndEdit commits the pending edits to the entity before SaveChanges writes them
                ' to the database; the open report stays in edit, so later edits can be saved too.
                v_rep.EndEdit()
                dbo.SaveChanges()
                v_rep.BeginEdit()

            End If
        End Sub

#Region "Saving Targets"
        ''' <summary>
        ''' Does nothing when the selection is Nothing or empty, so no dialog appears.
        ''' </summary>
        Private Async Sub SavingTargetsDuplicate()
            ' Einen Dialog mit der Anzahl der Selected Items anzeigen
            If Me.SavingTargetsSelectedItems Is Nothing OrElse Me.SavingTargetsSelectedItems.Count = 0 Then
                Exit Sub
            End If
            ' The {0} slot takes "" or "e" for singular or plural; with 3 selected items the title
            ' becomes "Spar-Ausgabenziele duplizieren" and the text names 3 targets.
            Dim selstr = "Spar-Ausgabenziel{0} duplizieren"

            'test auf Anzahl der Items
            Dim dlgtxt = ""
            If Me.SavingTargetsSelectedItems.Count = 1 Then
                dlgtxt = "Wollen Sie das gewählte Spar-Ausgabenziel duplizieren?"
                selstr = String.Format(selstr, "")
            Else
                dlgtxt = "Wollen Sie die gewählten {0} Spar-Ausgabenziele duplizieren?"
                dlgtxt = String.Format(dlgtxt, Me.SavingTargetsSelectedItems.Count.ToString)
                selstr = String.Format(selstr, "e")
            End If
            Dim mySettings = New MetroDialogSettings() With {.AffirmativeButtonText = "Ja",
                    .NegativeButtonText = "Nein"}

            Dim r As MahApps.Metro.Controls.Dialogs.MessageDialogResult = Await MahApps.Metro.Controls.Dialogs.DialogManager.ShowMessageAsync(DirectCast(Application.Current.MainWindow, MainWindow), selstr, dlgtxt, MahApps.Metro.Controls.Dialogs.MessageDialogStyle.AffirmativeAndNegative, mySettings)
            If r = MahApps.Metro.Controls.Dialogs.MessageDialogResult.Affirmative Then
                'ablauf: 
                ' 1. Liste bauen
                ' 2. duplizieren und in der db ablegen

                Dim duplist As New List(Of Integer)

                ' Collecting the Ids first means the loop below does not iterate the selection
                ' while entities are being added and saved.
                For Each itm In Me.SavingTargetsSelectedItems
                    duplist.Add(itm.Id)
                Next itm
                For Each Id In duplist
                    Dim itmcopy As savingtargets_v01
                    Me.dbo.m_savingtargets_v01.First(Function(x) x.Id = Id)
                    ' AsNoTracking yields an entity the context does not track, so Add marks it as
                    ' Added and SaveChanges writes it as an insert rather than as an update of the
                    ' loaded row.
                    itmcopy = Me.dbo.m_savingtargets_v01.AsNoTracking.First(Function(e) e.Id = Id)
                    Me.dbo.m_savingtargets_v01.Add(itmcopy)
                    ' Saving inside the loop writes each copy before SavingTargetRecalculate is
                    ' called with it; one copy's save and recalculation finish before the next Id
                    ' is read.
                    Me.dbo.SaveChanges()
                    Me.dbo.ChangeTracker.DetectChanges()
                    SavingTargetRecalculate(itmcopy)
                Next
                ' Moves the current position of the SavingTargets view to its last item once every
                ' copy is written.
                Me.SavingTargets.MoveCurrentToLast()
            End If
        End Sub

        ''' <summary>
        ''' Same guard as the duplicate command: with no selection there is no dialog and no change.
        ''' </summary>
        Private Async Sub SavingTargetsDelete()
            ' Einen Dialog mit der Anzahl der Selected Items anzeigen
            If Me.SavingTargetsSelectedItems Is Nothing OrElse Me.SavingTargetsSelectedItems.Count = 0 Then
                Exit Sub
            End If
            Dim selstr = "Spar-Ausgabenziel{0} löschen"

            'test auf Anzahl der Items
            Dim dlgtxt = ""
            If Me.SavingTargetsSelectedItems.Count = 1 Then
                dlgtxt = "Wollen Sie das gewählte Spar-Ausgabenziel löschen?"
                selstr = String.Format(selstr, "")
            Else
                dlgtxt = "Wollen Sie die gewählten {0} Spar-Ausgabenziele löschen?"
                dlgtxt = String.Format(dlgtxt, Me.SavingTargetsSelectedItems.Count.ToString)
                selstr = String.Format(selstr, "e")
            End If
            Dim mySettings = New MetroDialogSettings() With {.AffirmativeButtonText = "Ja",
                    .NegativeButtonText = "Nein"}

            Dim r As MahApps.Metro.Controls.Dialogs.MessageDialogResult = Await MahApps.Metro.Controls.Dialogs.DialogManager.ShowMessageAsync(DirectCast(Application.Current.MainWindow, MainWindow), selstr, dlgtxt, MahApps.Metro.Controls.Dialogs.MessageDialogStyle.AffirmativeAndNegative, mySettings)
            If r = MahApps.Metro.Controls.Dialogs.MessageDialogResult.Affirmative Then
                'Eine Liste aus den zu löschenden Elementen bauen und dann entfernen
                'ablauf: 
                ' 1. Liste bauen
                ' 2. durchlaufen 
                ' 3. suchen welche mit der Id übereinstimmt
                ' 4. entfernen und dbo.savechanges()

                Dim dellist As New List(Of Integer)
                ' Ids are copied before any removal, because removing an entity from
                ' __savingtargets can change the selection that this loop reads by index.
                For i = 0 To Me.SavingTargetsSelectedItems.Count - 1 Step 1
                    dellist.Add(Me.SavingTargetsSelectedItems.Item(i).Id)
                Next
                For x = 0 To dellist.Count - 1 Step 1
                    ' First throws if no entry in __savingtargets has the Id, which ends the
                    ' method before SaveChanges is reached.
                    Me.__savingtargets.Remove(Me.__savingtargets.Where(Function(y) y.Id = dellist(x)).First)
                Next
                ' One SaveChanges after the loop writes all removals together.
                Me.dbo.SaveChanges()
            End If
        End Sub
#End Region

#Region "Searches"

        Private Async Sub SearchDelete(ByVal v_searchitem As searchdefinition_v01)
            ' A Nothing search returns before any dialog is shown.
            If v_searchitem Is Nothing Then Exit Sub
            Dim sb As New StringBuilder
            sb.AppendLine("Wollen Sie die gespeicherte Suche " & v_searchitem.search_bezeichnung & " löschen?")
            'Datensatz löschen und speichern
            Dim mySettings = New MetroDialogSettings() With {.AffirmativeButtonText = "Ja",
                                                             .NegativeButtonText = "Nein"}
            Dim r As MessageDialogResult = Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Suche löschen", sb.ToString, MessageDialogStyle.AffirmativeAndNegative, mySettings)
            If r = MessageDialogResult.Affirmative Then
                ' The search is removed and the change is saved only after the user confirms with
                ' "Ja".
                Me.__searches.Remove(v_searchitem)
                Me.dbo.SaveChanges()
            End If
        End Sub

#End Region

    End Class
End Namespace
