''' <summary>
''' The main window. Its DataContext is the MainViewModel the locator hands out (MainModel): the menu
''' offers the program-wide commands, and each open menu item (MenuCollection) is one tab.
''' </summary>
Class MainWindow

End Class
