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

End Class
