Imports System.Collections.Specialized
Imports System.ComponentModel

Namespace HHHB3.ViewModel

    Partial Public Class MainViewModel

        Private Sub DashboardLoad()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub ChartsLoadAndUpdate()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub Chart_Accounts_Updater()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub Chart_Cats_Updater(p As cls_home_cats)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub Chart_InOut_Updater(p As cls_home_einaus)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub Chart_Persons_Updater(p As cls_home_persons)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub Chart_Receivers_Updater(p As cls_home_receivers)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub Chart_TargetGauge_Updater(p As cls_home_targetgauge)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub Chart_TopCats_Updater(p As cls_home_topcats)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub Chart_TopPersons_Updater(p As cls_home_toppersons)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub Chart_TopReceivers_Updater(p As cls_home_topreceivers)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub DashboardWidgetClose(p As Object)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub DashboardWidgetSettingsCats(p As cls_home_cats)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub DashboardWidgetSettingsEinAus(p As cls_home_einaus)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub DashboardWidgetSettingsPersons(p As cls_home_persons)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub DashboardWidgetSettingsReceivers(p As cls_home_receivers)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub DashboardWidgetSettingsTargetGauge(p As cls_home_targetgauge)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub DashboardWidgetSettingsTopCats(p As cls_home_topcats)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub DashboardWidgetSettingsTopPersons(p As cls_home_toppersons)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub DashboardWidgetSettingsTopReceivers(p As cls_home_topreceivers)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function find_single_widget(v_widget As Object) As Object
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub GetWidgetsFromDBInfo()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub SavingTargetsLoad()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub SavingTargetAdd()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub SavingTargetEdit()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function SavingTargetCanDeleteDuplicate() As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub SavingTargetRecalculateSelected()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub SavingTargetsSelectedItemsSelectionChanged(p As IList)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub RecalculateAllSavingTargets()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub BalancerExecute()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function BalancerCanExecute() As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub BalancerPrint()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub DocumentsLoad()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub DocumentsFilterView(p As cls_timeframe)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub DocumentsSelectionChanged(p As IList)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function DocumentsShowCanExecute() As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Function DocumentsShowDeleteTrashCanExecute() As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub DocumentsShowFile()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub DocumentsShowTrash()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub DocWatcherOpenPath()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub InitDocWatcher()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function DocRepositoryManager(v_path As String, v_action As Dokmanager_action) As String
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub ArchivShowElement(p As String)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function ArchivShowElementCanExecute(p As String) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub ArchivSelectionChanged(p As IList)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function ArchivRestoreElementCanExecute() As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Public Property WidgetsDB As ListCollectionView
        Public Property SavingTargets As ListCollectionView
        Public Property SavingTargetsSelectedItems As IList
        Public Property DocumentList As ObservableCollection(Of documents_v01)
        Public Enum Dokmanager_action
            add
            delete
            open
        End Enum

    End Class

End Namespace
