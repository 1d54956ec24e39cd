Imports System.Windows

''' <summary>
''' Asks which fields of the selected bookings are to be overwritten, and with which values; the
''' DataContext is a cls_multiedit_definition.
''' </summary>
Public Class frm_multiedit
    ''' <summary>
    ''' Closing as accepted works only when this window was opened with ShowDialog.
    ''' </summary>
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = True
    End Sub

End Class
