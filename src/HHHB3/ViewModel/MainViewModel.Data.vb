Imports System.Collections.Specialized
Imports System.ComponentModel

Namespace HHHB3.ViewModel

    Partial Public Class MainViewModel

        Private Sub BackupLoad()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub TimeFramesLoad()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub TimeFramesTargetLoad()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub TimeFramesViewLoad()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub KontenLoad()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub __konten_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub KontoSorterView(v_obj As Object)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub OpenDatabase(p As String)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub OpenDatabaseDirect(p As cls_lastdb)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub DatabaseSaveTo(p As String)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub RepairDB()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub save_lastdb_to_file()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub RecalculateAccounts()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub RecalculateAll()
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Sub SaveSettings(p As Boolean)
        Throw New NotImplementedException("PENDING")
        End Sub

        Private Function SaveSettingsCanExecute(p As Boolean) As Boolean
        Throw New NotImplementedException("PENDING")
        End Function

        Private Sub CancelSettings()
        Throw New NotImplementedException("PENDING")
        End Sub

        Public Property Konten_Aktiv As ListCollectionView
        Public Property Konten_Inaktiv As ListCollectionView
        Public Property SpecialFolders As ListCollectionView
        Public Property TimeFramesView As ICollectionView
        Public Property TimeFramesTarget As ICollectionView
        Public Property TimeFramesPeriodsReport As ICollectionView
        Public Enum DocTypes
            Doc
            DocWatch
            Backup
        End Enum

    End Class

End Namespace
