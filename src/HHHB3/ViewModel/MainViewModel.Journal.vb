Imports System.Collections.Specialized
Imports System.ComponentModel

Namespace HHHB3.ViewModel

    Partial Public Class MainViewModel

        Private Sub BookingJournalLoad()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub KontoBookingJournal(p As konto_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub ImportNew(p As bookjournal_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub ImportGetFile(p As bookjournal_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub ImportDoPreview(p As bookjournal_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function ImportDoPreviewCanExecute(p As bookjournal_v01) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub ImportDoValidation(p As bookjournal_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function ImportDoValidationCanExecute(p As bookjournal_v01) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub ImportDoAssigned(p As bookjournal_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function ImportDoAssignedCanExecute(p As bookjournal_v01) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Function ImportDoCanExecute(p As bookjournal_v01) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub ImportDefinitionSave(p As bookjournal_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function ImportDefinitionSaveCanExecute(p As bookjournal_v01) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub ImportDefinitionLoad(p As Object())
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function ImportDefinitionLoadCanExecute(p As Object()) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub SetBJImportColumns()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub JournalFilter(p As Object())
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function JournalFilterCanExecute(p As Object()) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub JournalSorter(v_obj As Object)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function JournalLinkCanExecute(p As bookjournal_v01) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub JournalLinkRemove(p As bookjournal_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub JournalOpenTransOrLinkTrans(p As bookjournal_entry_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function JournalOpenTransOrLinkTransCanExecute(p As bookjournal_entry_v01) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub JournalUnlink(p As transactions_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function JournalUnlinkCanExecute(p As transactions_v01) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Function JournalCreateTransactionCanExecute(p As bookjournal_v01) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub JournalCreateTransactionDo(v_entries As IList(Of bookjournal_entry_v01))
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub JournalCreateTransactionBulk(v_entries As List(Of bookjournal_entry_v01))
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub JournalEntriesDelete(p As bookjournal_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function JournalEntriesDeleteCanExecute(p As bookjournal_v01) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function


    End Class

End Namespace
