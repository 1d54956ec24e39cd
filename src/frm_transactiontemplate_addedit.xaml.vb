Imports System.Windows

''' <summary>
''' Adds or edits a booking template; the DataContext is the transactions_template_v01.
''' </summary>
Public Class frm_transactiontemplate_addedit
    ''' <summary>
    ''' Closing as accepted works only when this window was opened with ShowDialog.
    ''' </summary>
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = True
    End Sub

End Class
