Imports System.Collections.Specialized
Imports System.ComponentModel

Namespace HHHB3.ViewModel

    Partial Public Class MainViewModel

        Private Sub KontoAdd(p As folder_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub KontoAddDirect()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function KontoCanAdd(p As folder_v01) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Function KontoCanDelete(p As konto_v01) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub KontoEdit(p As konto_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub KontoImage(p As konto_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub KontoFilterView(p As konto_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub FilterKontoViewExtended(p As konto_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub KontoStatistikRibbon(p As konto_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function KontoStatistikRibbonCanExecute(p As konto_v01) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub TransactionEdit(p As transactions_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub TransactionRepeatAdd(p As Object())
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub TransactionRepeatCatDelete(p As Object())
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub TransactionRepeatEdit(p As transactions_repeat_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub TransactionRepeatEditIndirect()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub TransactionRepeatSaveChanges(p As transactions_repeat_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub TransactionsRepeatDelete()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub TransactionsRepeatDuplicate()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub TransactionTemplateCatDelete(p As Object())
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub TransactionTemplateDuplicate()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub TransactionTemplateEditIndirect()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub TransactionTemplateSaveChanges(p As transactions_template_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub TransactionsTemplateDelete()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub TransactionsStackExecute()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub TransactionsStackReset()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function check_status(selectedItem As Object, text As String) As Task(Of Integer)
        Throw New NotImplementedException("PENDING")
        End Function

        Private Function check_person(selectedItem As Object, text As String) As Task(Of Integer)
        Throw New NotImplementedException("PENDING")
        End Function

        Private Function check_receiver(selectedItem As Object, text As String) As Task(Of Integer)
        Throw New NotImplementedException("PENDING")
        End Function


    End Class

End Namespace
