' Runs three dialog-driven workflows on a booking journal: importing staged entries, linking
' selected entries to existing transactions, and creating transactions for selected entries. Each
' handler returns early if the journal is missing or the selection is empty. It then asks a yes/no
' question through the MahApps DialogManager and does its work only after the affirmative answer,
' behind a progress dialog that cannot be cancelled. State travels on the journal object itself:
' import moves entries from BookjournalEntriesTemp into bookjournal_entries. Linking first marks
' entries with possible_link and possible_link_id and reads those marks again in a second pass,
' with changes persisted through the shared dbo context.
Imports HHHB3.HHHB3.Controller
Imports HHHB3.HHHB3.Model
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.Command
Imports LiveCharts
Imports LiveCharts.Wpf
Imports LiveCharts.Configurations
Imports System.Windows.Threading
Imports System.Data.Entity
Imports System.Data
Imports System.Drawing.Printing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports Microsoft
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports System.Text
Imports MahApps.Metro.Controls.Dialogs

Namespace HHHB3.ViewModel

  Partial Public Class MainViewModel
    Inherits ViewModelBase

#Region "Command ausführen - Sub"

    'Einzelne Funktionen bei Import ausführen
    Private Async Sub ImportDo(v_journal As bookjournal_v01)
      If v_journal Is Nothing Then
        Exit Sub
      End If


      Dim mySettingsMessageDialog As New MetroDialogSettings With {
                  .AffirmativeButtonText = "Ja",
                  .NegativeButtonText = "Nein"
                  }

      'Array dereferenzieren und an Async Function übergeben
      Dim mysb As New StringBuilder()
      mysb.AppendLine($"Wollen Sie {v_journal.BookjournalEntriesTemp.Count} neue Einträge dem Buchungsjournal hinzufügen?")
      ' The dialogs are hosted by whichever MetroWindow is currently active, not necessarily the
      ' main window, and that same window is closed after a successful import.
      Dim myWindow = Application.Current.Windows.OfType(Of MahApps.Metro.Controls.MetroWindow).FirstOrDefault(Function(x) x.IsActive)
      Dim result = Await DialogManager.ShowMessageAsync(myWindow, "Import durchführen", mysb.ToString(), MessageDialogStyle.AffirmativeAndNegative, mySettingsMessageDialog)

      Select Case result

        Case MessageDialogResult.Affirmative

          Dim controller As ProgressDialogController = Await DialogManager.ShowProgressAsync(myWindow, "Import durchführen", "Import wird durchgeführt...", False, Nothing)

          With controller
            Dim myPosition As Integer = 0
            .Minimum = 0
            ' Progress runs from 0 to the number of staged entries and advances one step per
            ' entry, whether or not the entry is taken.
            .Maximum = v_journal.BookjournalEntriesTemp.Count
            .SetProgress(myPosition)
            For Each myEntry As bookjournal_entry_v01 In v_journal.BookjournalEntriesTemp
              ' Only two statuses are imported: 3 always, and 1 only when
              ' ignore_duplicates_possible is False; every other status is skipped. Example:
              ' entries with statuses 3, 1 and 2 and the flag True add just the first entry.
              If myEntry.validation_status = 3 Then
                v_journal.bookjournal_entries.Add(myEntry)
              ElseIf myEntry.validation_status = 1 AndAlso v_journal.ignore_duplicates_possible = False Then
                v_journal.bookjournal_entries.Add(myEntry)
              End If
              myPosition += 1
              .SetProgress(myPosition)
            Next
            Await .CloseAsync
          End With

          ' reset_import runs after the entries have been copied and before SaveChanges, so the
          ' added entries and whatever reset_import changes are saved by the same call.
          v_journal.reset_import()
          dbo.SaveChanges()

          myWindow.Close()

        Case MessageDialogResult.Negative
      End Select

      Exit Sub
    End Sub

    'Einzelne Funktionen bei Import ausführen
    Private Async Sub JournalLink(v_journal As bookjournal_v01)
      If v_journal Is Nothing OrElse v_journal.SelectedObjects Is Nothing OrElse v_journal.SelectedObjects.Count = 0 Then
        Exit Sub
      End If

      Dim myWindow As MainWindow = Application.Current.MainWindow

      'Bei mehr als einem gewählten Element, warnen, falls manche schon verknüpft sind
      Dim myDoneCount = v_journal.SelectedObjects.Where(Function(x) x.nv_transaction Is Nothing).Count
      ' myDoneCount counts the selected entries that still have no nv_transaction, which are the
      ' ones to link; zero means everything selected is already linked, and only an error message
      ' follows. Example: 5 selected with 2 linked gives 3, shown as "3 von 5".
      If myDoneCount = 0 Then

        'Keins der gewählen Elemente noch nicht verknüfpt
        Await DialogManager.ShowMessageAsync(myWindow, "Fehler", "Alle gewählten Elemente sind bereits verknüpft.", MessageDialogStyle.Affirmative)

      Else

        'Mindestens 1 der gewählten Elemente noch nicht verknüpft
        Dim mySb As New StringBuilder()
        If v_journal.SelectedObjects.Count = 1 Then
          mySb.AppendLine($"Sollen für das gewählte Element die Verknüpfung zu einer bestehenden Buchung hergestellt werden?")
        Else
          mySb.AppendLine($"Es sind {myDoneCount} von {v_journal.SelectedObjects.Count} gewählte Einträge nicht verknüpft.")
          mySb.AppendLine($"Sollen für diese Elemente die Verknüpfungen zu bestehenden Buchungen hergestellt werden?")
        End If

        Dim mySettingsMessageDialog As New MetroDialogSettings With {
        .AffirmativeButtonText = "Ja",
        .NegativeButtonText = "Nein"
        }
        Dim msgResult = Await DialogManager.ShowMessageAsync(myWindow, "Verknüpfen", mySb.ToString(), MessageDialogStyle.AffirmativeAndNegative, mySettingsMessageDialog)

        ' Kept as Double so it can be passed straight to SetProgress.
        Dim myCounter As Double = 0
        Dim myPossibleLinks As Integer = 0
        Dim myNewButtons As Integer = 0

        Select Case msgResult

          Case MessageDialogResult.Affirmative

            Dim controller As ProgressDialogController = Await DialogManager.ShowProgressAsync(myWindow, "Journal verknüpfen", "Mögliche Verknüpfungen werden ermittelt.", False, Nothing)

            With controller

              .Maximum = v_journal.SelectedObjects.Count
              .Minimum = 0

              ' Candidate transactions are taken only from the account reached through
              ' nv_konto_back, so entries are matched against that account's transactions alone.
              Dim myTransactions = v_journal.nv_konto_back.nv_kto_2_trans
              For Each myEntry As bookjournal_entry_v01 In v_journal.SelectedObjects
                If myEntry.nv_transaction Is Nothing Then

                  ' A link is proposed only when exactly one transaction has the same date, a
                  ' real_totamount equal to the entry's value, and no journal yet. Example: two
                  ' unlinked transactions on the same day with equal amounts give 2, so the entry
                  ' is counted as a new booking instead.
                  Dim myFound = myTransactions.Where(Function(x) x.datum = myEntry.datum And x.real_totamount = myEntry.value And x.nv_journal Is Nothing).Count
                  If myFound = 1 Then

                    myEntry.possible_link_id = myTransactions.Where(Function(x) x.datum = myEntry.datum And x.real_totamount = myEntry.value And x.nv_journal Is Nothing).First.trans_id
                    myEntry.possible_link = True
                    myPossibleLinks += 1

                  Else

                    myEntry.possible_link = False
                    myNewButtons += 1

                  End If

                End If
                ' The counter also advances for entries that are already linked, so progress
                ' reaches Maximum after the last selected entry.
                myCounter += 1
                .SetProgress(myCounter)
              Next
              Await .CloseAsync

            End With

        End Select

        ' A negative or dismissed first dialog ends the handler here, before the summary of found
        ' links is shown.
        If msgResult <> MessageDialogResult.Affirmative Then
          Exit Sub
        End If

        'Sagen wieviele gefunden wurden und nachfragen, ob die direkt übernommen werden sollen
        Dim msgResult2 = Await DialogManager.ShowMessageAsync(myWindow, "Prüfungsergebnis", $"Prüfung abgeschlossen. Es wurden {myPossibleLinks} mögliche Verknüpfungen und {myNewButtons} neue Buchungen gefunden", MessageDialogStyle.AffirmativeAndNegative, mySettingsMessageDialog)

        ' The counter is reset so the second progress pass over the same selection starts again at
        ' zero.
        myCounter = 0
        Dim myNewTransactionsCreate As New List(Of bookjournal_entry_v01)

        'Abhängig von der Antwort Objekte mit gefundenen Verknüpfungen verknüpfen
        Select Case msgResult2

          Case MessageDialogResult.Affirmative

            Dim controller2 As ProgressDialogController = Await DialogManager.ShowProgressAsync(myWindow, "Journal verknüpfen", "Ermittelte Buchungen werden verknüpft oder es wird eine neue Buchung erstellt.", False, Nothing)

            With controller2

              .Maximum = v_journal.SelectedObjects.Count
              .Minimum = 0

              For Each myEntry As bookjournal_entry_v01 In v_journal.SelectedObjects
                If myEntry.nv_transaction Is Nothing Then
                  If myEntry.possible_link = True Then
                    ' The proposed transaction is looked up again by id in __transactions; if it
                    ' is not found there, the entry is neither linked nor queued for creation.
                    Dim myLinkTransaction = __transactions.Where(Function(x) x.trans_id = myEntry.possible_link_id).FirstOrDefault
                    If myLinkTransaction IsNot Nothing Then
                      ' The link is set from both sides: the transaction gets the navigation and
                      ' journal_id, and the entry gets trans_id. DetectChanges makes the context
                      ' see these edits, so each link is saved as soon as it is made.
                      myLinkTransaction.BeginEdit()
                      myLinkTransaction.nv_journal = myEntry
                      myLinkTransaction.journal_id = myEntry.bje_id
                      myLinkTransaction.EndEdit()
                      myEntry.trans_id = myLinkTransaction.trans_id
                      dbo.ChangeTracker.DetectChanges()
                      dbo.SaveChanges()
                    End If
                  Else
                    ' Entries without a unique match are collected and handed over together after
                    ' the loop, while the progress dialog is still open.
                    myNewTransactionsCreate.Add(myEntry)
                  End If
                End If
                myCounter += 1
                .SetProgress(myCounter)
              Next

              If myNewTransactionsCreate IsNot Nothing AndAlso myNewTransactionsCreate.Count > 0 Then
                JournalCreateTransactionBulk(myNewTransactionsCreate)
              End If

              Await .CloseAsync

            End With

            'Journal verknüpft

          Case MessageDialogResult.Negative
        End Select

      End If

      Exit Sub
    End Sub

    'Einzelne Funktionen bei Import ausführen
    Private Async Sub JournalCreateTransaction(v_journal As bookjournal_v01)

      If v_journal Is Nothing OrElse v_journal.SelectedObjects Is Nothing OrElse v_journal.SelectedObjects.Count = 0 Then
        Exit Sub
      End If

      Dim mySb As New StringBuilder()
      'Array dereferenzieren und an Async Function übergeben
      mySb.AppendLine($"Wollen Sie für folgende Journaleinträge Buchungen anlegen?")
      mySb.AppendLine($"Aktion / Datum / Betrag")
      ' Each selected entry is listed with the action it will get, "Anlegen" if unlinked and
      ' "Ignorieren" if it already has a transaction, so the user sees the split before
      ' confirming.
      For Each myEntry As bookjournal_entry_v01 In v_journal.SelectedObjects
        Dim myAction As String
        If myEntry.nv_transaction Is Nothing Then
          myAction = "Anlegen"
        Else
          myAction = "Ignorieren"
        End If
        ' C2 formats the value as currency with two decimals in the current culture; the date uses
        ' the short date pattern.
        mySb.AppendLine($"{myAction} / {myEntry.datum.ToShortDateString} / {String.Format("{0:C2}", myEntry.value)}")
      Next


      Dim mySettingsMessageDialog As New MetroDialogSettings With {
        .AffirmativeButtonText = "Ja",
        .NegativeButtonText = "Nein"
        }
      Dim msgResult = Await DialogManager.ShowMessageAsync(CType(Application.Current.MainWindow, MainWindow), "Buchungen anlegen", mySb.ToString(), MessageDialogStyle.AffirmativeAndNegative, mySettingsMessageDialog)
      Select Case msgResult

        Case MessageDialogResult.Affirmative
          ' On yes, the whole selection is handed to JournalCreateTransactionDo, including entries
          ' listed as "Ignorieren"; a negative answer does nothing.
          JournalCreateTransactionDo(v_journal.SelectedObjects)
        Case MessageDialogResult.Negative
      End Select

      Exit Sub
    End Sub

#End Region

  End Class


End Namespace
