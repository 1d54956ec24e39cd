' Clicking the button confirms the dialog, and the tag grid's Delete command is handed to the
' shared main view model's tag-delete command.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Public Class frm_transaction_addedit
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = True
    End Sub

    Private Sub dg_tags_PreviewExecuted(sender As Object, e As ExecutedRoutedEventArgs)
        ' Only the grid's Delete command is intercepted here.
        If e.Command Is DataGrid.DeleteCommand Then
            Dim theDataGrid As DataGrid = DirectCast(sender, DataGrid)
            Dim vm As Global.HHHB3.HHHB3.ViewModel.MainViewModel = GalaSoft.MvvmLight.Ioc.SimpleIoc.Default.GetInstance(Of Global.HHHB3.HHHB3.ViewModel.MainViewModel)()
            ' Marking it handled stops the grid from removing the row itself.
            If vm Is Nothing Then
                cls_logger.v_logger.Error("dg_tags in frm_transaction_addedit could not retrieve Mainmodel")
                e.Handled = True
                Return
            End If
            ' Handled stays False here, so the grid's own delete still runs.
            vm.cmdTransactionTagDelete.Execute(Me.dg_tags.SelectedItem)
        End If
    End Sub
End Class
