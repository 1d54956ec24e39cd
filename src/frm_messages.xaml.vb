Imports System.Windows

''' <summary>
''' Shows the program's messages, the unread ones and all of them.
''' </summary>
Public Class frm_messages

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = True
    End Sub

End Class
