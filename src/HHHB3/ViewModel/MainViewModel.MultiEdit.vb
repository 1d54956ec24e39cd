Imports HHHB3.ZS.Templates
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.CommandWpf
Imports System.Data.Entity
Imports HHHB3.HHHB3.Model
Imports GalaSoft.MvvmLight.Command
Imports MahApps.Metro.Controls.Dialogs
Imports LiveCharts
Imports LiveCharts.Wpf
Imports System.Data.Entity.Core.Objects
Imports System.IO
Imports System.Data.Entity.Validation
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports updateSystemDotNet.Controller
Imports System.Text
Imports System.Threading.Tasks
Imports MahApps.Metro.Controls
Imports System.Windows

Namespace HHHB3.ViewModel
Partial Public Class MainViewModel
    Inherits ViewModelBase

#Region "Commands"

    ''' <summary>
    ''' Changes the status of selected Transactions
    ''' </summary>
    Private Async Sub TransactionsChangeStatus(v_obj() As Object)
        'cancels if nothing is selected
        If v_obj Is Nothing Then Exit Sub
        'gets selected konto and status, from the combobox-contentpresentor
        Dim content As ContentPresenter = v_obj(1)
        ' v_obj(0) is the pressed key, the status's shortcut_key. The Content of v_obj(1) must be
        ' a konto_v01, or the cast fails.
        Dim t_status_key As String = v_obj(0).ToString
        Dim konto As konto_v01 = content.Content
        'gets selected status
        Dim t_status = (From x In __status Where String.Equals(x.shortcut_key, t_status_key, StringComparison.OrdinalIgnoreCase)).FirstOrDefault
        'Nothing found or no booking selected yet, cancel
        If t_status Is Nothing OrElse konto.SelectedObject Is Nothing Then Exit Sub
        'Create Dialog
        Dim vdialog As String = "Wollen Sie den Status der gewählten Buchung in {0} ändern?"
        ' Singular text with one placeholder for a single booking. Otherwise the plural text puts
        ' the count first, e.g. 3 and "offen".
        If konto.SelectedObject.Count = 1 Then
            vdialog = String.Format(vdialog, t_status.bezeichnung)
        Else
            vdialog = "Wollen Sie den Status der gewählten {0} Buchungen in {1} ändern?"
            vdialog = String.Format(vdialog, konto.SelectedObject.Count.ToString, t_status.bezeichnung)
        End If
        'Create a Settings Object for DialogManager and change Labels
        Dim dialoganswerd As New MetroDialogSettings
        With dialoganswerd
            .AffirmativeButtonText = "Ja"
            .NegativeButtonText = "Nein"
        End With
        'Open Dialog
        Dim messresult = Await DialogManager.ShowMessageAsync(CType(System.Windows.Application.Current.MainWindow, MainWindow), "Statusänderung bestätigen", vdialog, MessageDialogStyle.AffirmativeAndNegative, dialoganswerd)
        ' Anything other than Ja leaves the bookings unchanged, but the status totals are reloaded
        ' in either case.
        If messresult = MessageDialogResult.Affirmative Then
            For Each entry In konto.SelectedObject
                entry.BeginEdit()
                entry.transstatus_id = t_status.status_id
                entry.EndEdit()
            Next
            'Save
            dbo.SaveChanges()
        End If
        'load stati
        Konto_set_stati_all()
    End Sub

    ''' <summary>
    ''' Multi editing the selected items
    ''' </summary>
    Private Async Sub TransactionsMultiEdit(v_konto As konto_v01)
        If v_konto Is Nothing Then Exit Sub
        If v_konto.SelectedObject Is Nothing Then Exit Sub
        If v_konto.SelectedObject.Count = 0 Then Exit Sub
        Dim app = Await MultiEditDefinitionandDialog()
        ' Item1 is False if the edit window was not confirmed or the question was answered with
        ' Nein; Item2 is then Nothing.
        If Not app.Item1 Then Exit Sub
        For Each entry In v_konto.SelectedObject
            entry.BeginEdit()
            With app.Item2
                ' Only fields whose active flag is set are overwritten; all other fields keep
                ' their current values.
                If .Datum_active = True Then entry.datum = .Datum
                If .Person_active = True Then entry.person_id = .PersonId
                If .Receiver_active = True Then entry.receiver_id = .ReceiverId
                If .Status_active = True Then entry.transstatus_id = .StatusId
            End With
            entry.EndEdit()
        Next
        ' Save first, so the charts, status totals and saving targets below are rebuilt from the
        ' saved values.
        dbo.SaveChanges()
        dbo.ChangeTracker.DetectChanges()
        ChartsLoadAndUpdate()
        Konto_set_stati_all()
        RecalculateAllSavingTargets()
    End Sub

    ''' <summary>
    ''' Opens the Dialog and returns true and the edited objekt for changes, and if no changes were made (x, nothing)
    ''' </summary>
    Private Async Function MultiEditDefinitionandDialog() As Task(Of Tuple(Of Boolean, cls_multiedit_definition))
        Dim vdefinition = New cls_multiedit_definition
        Dim vwindow As New frm_multiedit With {
           .DataContext = vdefinition,
           .WindowStartupLocation = WindowStartupLocation.CenterScreen}
        ' ShowDialog blocks until the window closes. A DialogResult of Nothing counts as False in
        ' the If.
        vwindow.ShowDialog()
        'if nothing is changed result is nothing
        If vwindow.DialogResult Then
            'DialogManager displays a Messagebox to message the changes. If yes Charts are being loaded and updated.
            Dim vstringbuilder As New StringBuilder
            ' One line for each active field, so the user sees exactly which fields will be
            ' overwritten.
            vstringbuilder.AppendLine("Wollen Sie folgende Bearbeitungen an den selektieren Buchungen durchführen?")
            With vdefinition
                If .Datum_active = True Then vstringbuilder.AppendLine("Datum")
                If .Person_active = True Then vstringbuilder.AppendLine("Person")
                If .Receiver_active = True Then vstringbuilder.AppendLine("Empfänger")
                If .Status_active = True Then vstringbuilder.AppendLine("Status")
            End With
            'Create a Settings Object for DialogManager and change Labels
            Dim dialoganswerd As New MetroDialogSettings
            With dialoganswerd
                .AffirmativeButtonText = "Ja"
                .NegativeButtonText = "Nein"
            End With
            Dim messresult = Await DialogManager.ShowMessageAsync(System.Windows.Application.Current.MainWindow, "Mehrfachbearbeitung durchführen", vstringbuilder.ToString, MessageDialogStyle.AffirmativeAndNegative, dialoganswerd)
            If messresult = MessageDialogResult.Affirmative Then
                Return New Tuple(Of Boolean, cls_multiedit_definition)(True, vdefinition)
            End If
        End If
        Return New Tuple(Of Boolean, cls_multiedit_definition)(False, Nothing)
    End Function

    ''' <summary>
    ''' Delete selected transaction category relation(s). Therefore the selected category relations and a selected transaction is submitted via the command parameter.
    ''' </summary>
    Private Async Sub TransactionCatDelete(v_obj() As Object)
        If v_obj Is Nothing Then Exit Sub
        Dim vtrans As transactions_v01 = v_obj(0)
        ' Each selected element is cast to trans_2_kat when the query is enumerated, so any other
        ' element type throws there.
        Dim vtrans2kat = From x As trans_2_kat In CType(v_obj(1), IList)
        Dim vdialog As String = "Wollen Sie die folgenden Kategorien innerhalb der Buchung löschen?"
        Dim mystring As New StringBuilder
        mystring.AppendLine(vdialog)
        For Each item In vtrans2kat
            ' If the category navigation is not loaded, the name is looked up by category_id
            ' instead.
            If item.nv_cat_trans2kat_back Is Nothing Then
                mystring.AppendLine(getCatBezeichnungById(item.category_id))
            Else
                mystring.AppendLine(item.nv_cat_trans2kat_back.bezeichnung)
            End If
        Next
        'Create a Settings Object for DialogManager and change Labels
        Dim dialoganswerd As New MetroDialogSettings
        With dialoganswerd
            .AffirmativeButtonText = "Ja"
            .NegativeButtonText = "Nein"
        End With
        'Open Dialog
        Dim messresult = Await DialogManager.ShowMessageAsync((From x In System.Windows.Application.Current.Windows.OfType(Of Window) Where x.IsActive).SingleOrDefault(), "Eintrag löschen", mystring.ToString, MessageDialogStyle.AffirmativeAndNegative, dialoganswerd)
        If messresult = MessageDialogResult.Affirmative Then
            ' The query over the passed list is re-run on every Count and First, so this loop only
            ' ends if each removal below also takes the item out of that list.
            While vtrans2kat.Count > 0
                ' If the relation is not in __t2k, Remove returns False and it is taken out of the
                ' transaction's own relation collection instead.
                If Not __t2k.Remove(vtrans2kat.First) Then vtrans.nv_trans_t2k.Remove(vtrans2kat.First)
            End While
            vtrans.notify_value_changed()
            dbo.SaveChanges()
            ' Once the removed lines are gone from the booking, its total and the balances of its
            ' accounts are recalculated and stored.
            vtrans.TotAmountCalc()
            KontenCalculate({vtrans.konto_id, vtrans.to_konto_id})
            dbo.SaveChanges()
        End If
    End Sub

    ''' <summary>
    ''' Delete selected transaction document relation(s). Therefore the selected document relations and a selected transaction is submitted via the command parameter. Deletes the physical Dokument/file in your documentfolder
    ''' </summary>
    Private Async Sub TransactionDocDelete(v_obj() As Object)
        If v_obj Is Nothing Then Exit Sub
        Dim vtrans As transactions_v01 = v_obj(0)
        Dim vtrans2doc = From x As documents_v01 In CType(v_obj(1), IList)
        Dim mystringbuilder As New StringBuilder
        ' Singular or plural wording for one or several documents.
        If vtrans2doc.Count = 1 Then
            mystringbuilder.AppendLine("Wollen Sie das folgende Dokument innerhalb der Buchung löschen?")
        Else
            mystringbuilder.AppendLine("Wollen Sie die folgenden Dokumente innerhalb der Buchung löschen?")
        End If
        For Each item In vtrans2doc
            mystringbuilder.AppendLine(item.bezeichnung)
        Next
        ' The files are deleted from disk, so a database rollback would not bring them back.
        mystringbuilder.AppendLine("Achtung: Vorgang kann nicht rückgängig gemacht werden!")
        Dim dialoganswerd As New MetroDialogSettings
        With dialoganswerd
            .AffirmativeButtonText = "Ja"
            .NegativeButtonText = "Nein"
        End With
        'Open Dialog
        Dim messresult = Await DialogManager.ShowMessageAsync((From x In System.Windows.Application.Current.Windows.OfType(Of Window) Where x.IsActive).SingleOrDefault(), "Eintrag löschen", mystringbuilder.ToString, MessageDialogStyle.AffirmativeAndNegative, dialoganswerd)
        If messresult = MessageDialogResult.Affirmative Then
            ' A copy, as the passed selection shrinks while entries leave the booking. A document
            ' of a booking not saved yet is not in DocumentList; it is taken out of the booking.
            For Each item In vtrans2doc.ToList
                ' The file is removed from the document folder before its entry is removed from
                ' the list.
                DocRepositoryManager(item.path, Dokmanager_action.delete)
                If Not DocumentList.Remove(item) Then vtrans.nv_trans_2_doc.Remove(item)
            Next
            dbo.SaveChanges()
        End If
    End Sub

    ''' <summary>
    ''' Delete selected category.
    ''' </summary>
    Private Async Sub CategoryDelete(v_cat As category_v01)
        If v_cat Is Nothing Then Exit Sub
        Dim dialoganswerd As New MetroDialogSettings
        With dialoganswerd
            .AffirmativeButtonText = "Ja"
            .NegativeButtonText = "Nein"
        End With
        Dim messresult = Await DialogManager.ShowMessageAsync((From x In System.Windows.Application.Current.Windows.OfType(Of Window) Where x.IsActive).SingleOrDefault(), "Frage", String.Format("Soll die Kategorie {0} wirklich gelöscht werden?", v_cat.bezeichnung), MessageDialogStyle.AffirmativeAndNegative, dialoganswerd)
        ' The category is removed from __categories, and the removal reaches the database only
        ' through the following SaveChanges.
        If messresult = MessageDialogResult.Affirmative Then
            __categories.Remove(v_cat)
            dbo.SaveChanges()
        End If
    End Sub


#End Region

End Class
End Namespace
