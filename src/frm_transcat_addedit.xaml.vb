' A dialog that assigns a category to a link record. Picking a node in the category tree writes
' that node's cat_id into whichever of the three link types is the DataContext. The button then
' closes the dialog with True.
Imports System.Windows

Class frm_transcat_addedit

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = True
    End Sub

    Private Sub trv_kats_SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles trv_kats.SelectedItemChanged

        ' Select Case True runs the first Case whose TypeOf test holds.
        Select Case True

            Case TypeOf (Me.DataContext) Is trans_2_kat

                ' The selected tree item is cast to category_v01, so the tree must contain only
                ' category nodes.
                DirectCast(Me.DataContext, trans_2_kat).category_id = DirectCast(Me.trv_kats.SelectedItem, category_v01).cat_id

            Case TypeOf (Me.DataContext) Is transrep_2_kat

                DirectCast(Me.DataContext, transrep_2_kat).category_id = DirectCast(Me.trv_kats.SelectedItem, category_v01).cat_id

            Case TypeOf (Me.DataContext) Is transtemp_2_kat

                DirectCast(Me.DataContext, transtemp_2_kat).category_id = DirectCast(Me.trv_kats.SelectedItem, category_v01).cat_id

            ' Any other DataContext is logged and then raises NotImplementedException.
            Case Else
                cls_logger.v_logger.Error("frm_transcat_add_edit Datacontext not recognized")

                Throw New NotImplementedException
        End Select

    End Sub


End Class
