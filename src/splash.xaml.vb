' Ends the whole process with exit code zero when the button is clicked.
Imports System.Windows

Public Class splash
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        System.Environment.Exit(0)
    End Sub
End Class
