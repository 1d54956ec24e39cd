''' <summary>
''' The main window. Its DataContext is the MainViewModel the locator hands out (MainModel): the menu
''' offers the program-wide commands, and each open menu item (MenuCollection) is one tab.
''' </summary>
Class MainWindow

    ''' <summary>
    ''' Once the window is shown, the recurring bookings that are due are booked; their progress
    ''' dialog needs the shown window.
    ''' </summary>
    Private Sub MainWindow_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Dim v_model = TryCast(DataContext, HHHB3.ViewModel.MainViewModel)
        If v_model IsNot Nothing Then v_model.Transactions_RepExecute()
    End Sub

End Class
