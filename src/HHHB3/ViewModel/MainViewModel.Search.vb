Imports System.Collections.Specialized
Imports System.ComponentModel

Namespace HHHB3.ViewModel

    Partial Public Class MainViewModel

        Private Sub SearchesLoad()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub SearchExecute(p As searchdefinition_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub SearchSave(p As searchdefinition_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub SearchImage(p As searchdefinition_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub SearchItemAdd(p As searchdefinition_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub SearchItemCopy(p As Object())
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub SearchItemDelete(p As Object())
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function SearchItemDeleteCopyCanExecute(p As Object()) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub SearchTransactionEdit(p As searchdefinition_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub SearchStatistikRibbon(p As searchdefinition_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function SearchStatistikRibbonCanExecute(p As searchdefinition_v01) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub CreateSearchReport(p As searchdefinition_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub RepPeriodsDo(v_rep As report_base_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub ReportPrint(p As report_base_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function ReportPrintCanExecute(p As report_base_v01) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Function ReportSaveCanExecute(p As report_base_v01) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub BudgetsLoad()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub __budgets_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub BudgetAdd()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function BudgetAddCanExecute() As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub BudgetArchive(p As budget_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub BudgetDelete(p As budget_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub BudgetEdit(p As budget_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub BudgetImage(p As budget_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub BudgetPrint(p As budget_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub BudgetDoReport(p As budget_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub BudgetKatIncomeAdd(p As budget_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub BudgetKatExpendAdd(p As budget_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function BudgetKatIncomeExpendAddCanExecute(p As budget_v01) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Function BudgetBudCatEditCanExecute(p As budget_2_cat_v01) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Function BudgetCategorySetDividedAllCanExecute(p As budget_2_cat_v01) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub BudgetCategorySearch(p As budget2cat_2_value_v01)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub SetBudgetShouldAmount(v_b2c As budget_2_cat_v01, v_income As Boolean, v_divided As Boolean)
        Throw New NotImplementedException("PENDING")
        End Sub

        Public Property Budgets_InAktiv As ListCollectionView

    End Class

End Namespace
