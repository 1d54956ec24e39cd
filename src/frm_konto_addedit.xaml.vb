' Clicking the button sets DialogResult True, confirming and closing the dialog.
Imports System.Windows
Public Class frm_konto_addedit
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = True
    End Sub

End Class
