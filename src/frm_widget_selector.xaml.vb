Imports System.Windows

''' <summary>
''' Lets the user pick a dashboard widget from MainViewModel.WidgetsAvailable.
''' </summary>
Public Class frm_widget_selector

    ''' <summary>
    ''' The chosen entry: Item1 the title, Item2 the widget class name, Item3 the description;
    ''' Nothing while none is chosen.
    ''' </summary>
    Public ReadOnly Property SelectedItem As Tuple(Of String, String, String)
        Get
            Return TryCast(lst_widgets.SelectedItem, Tuple(Of String, String, String))
        End Get
    End Property

    ''' <summary>
    ''' OK and a double click accept only with an entry chosen; closing as accepted works only
    ''' when this window was opened with ShowDialog.
    ''' </summary>
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        If Me.SelectedItem IsNot Nothing Then
            Me.DialogResult = True
        End If
    End Sub

End Class
