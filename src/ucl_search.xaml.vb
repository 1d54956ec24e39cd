Imports System.Windows.Controls

''' <summary>
''' View of a stored search: criteria, the extended search rows and the results.
''' </summary>
Public Class ucl_search

    ''' <summary>
    ''' The search commands act on the search's SelectedObject, so the selected result rows are
    ''' handed to it; an empty selection gives an empty list.
    ''' </summary>
    Private Sub dg_results_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles dg_results.SelectionChanged
        Dim v_search = TryCast(Me.DataContext, searchdefinition_v01)
        If v_search IsNot Nothing Then
            v_search.SelectedObject = dg_results.SelectedItems.OfType(Of transactions_v01).ToList()
        End If
    End Sub

End Class
