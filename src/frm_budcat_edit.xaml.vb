Imports System.Windows

''' <summary>
''' Edits a budget category and its should-amounts per period; the DataContext is the
''' budget_2_cat_v01.
''' </summary>
Public Class frm_budcat_edit
    ''' <summary>
    ''' Closing as accepted works only when this window was opened with ShowDialog.
    ''' </summary>
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = True
    End Sub

    ''' <summary>
    ''' The booked amounts (Ist) of the periods follow the category chosen.
    ''' </summary>
    Private Sub cmb_category_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs)
        For Each v_value In DirectCast(DataContext, budget_2_cat_v01).nv_budget2cat_2_value
            v_value.NotifyPropertyChanged("is_amount")
        Next
    End Sub

End Class
