Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Adds a report; the DataContext is the new report (report_base_v01). The type is the Item1 of
''' MainViewModel.ReportsAvailable, and each selection list is stored as its ids joined by ";".
''' </summary>
Public Class frm_report_add

    ''' <summary>
    ''' Closing as accepted works only when this window was opened with ShowDialog.
    ''' </summary>
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Me.DialogResult = True
    End Sub

    ''' <summary>
    ''' The has_* visibilities are read from type and raise nothing themselves, so they are
    ''' announced when the type changes.
    ''' </summary>
    Private Sub cmb_type_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim v_rep = TryCast(Me.DataContext, report_base_v01)
        If v_rep Is Nothing Then Exit Sub
        For Each v_name In {"has_amount", "has_positive", "has_konto_selection", "has_folder_selection", "has_category_selection",
                            "has_period_selections", "has_period_selections_invert", "has_receiver_selection", "has_person_selection", "has_capital_selection"}
            v_rep.NotifyPropertyChanged(v_name)
        Next
    End Sub

    ''' <summary>
    ''' Writes the ids of the list's selected entries, e.g. "3;7;12", into the matching selection
    ''' of the report.
    ''' </summary>
    Private Sub lst_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Dim v_rep = TryCast(Me.DataContext, report_base_v01)
        If v_rep Is Nothing Then Exit Sub
        Dim v_list = DirectCast(sender, ListBox)

        Select Case True
            Case v_list Is lst_konten
                v_rep.selected_konto_ids = String.Join(";", v_list.SelectedItems.OfType(Of konto_v01).Select(Function(x) x.kto_id))
            Case v_list Is lst_folders
                v_rep.selected_folder_ids = String.Join(";", v_list.SelectedItems.OfType(Of folder_v01).Select(Function(x) x.fol_id))
            Case v_list Is lst_categories, v_list Is lst_period_pos
                v_rep.selected_category_ids = String.Join(";", v_list.SelectedItems.OfType(Of category_v01).Select(Function(x) x.cat_id))
            Case v_list Is lst_period_neg
                v_rep.selected_period_negative_category_ids = String.Join(";", v_list.SelectedItems.OfType(Of category_v01).Select(Function(x) x.cat_id))
            Case v_list Is lst_receivers
                v_rep.selected_receiver_ids = String.Join(";", v_list.SelectedItems.OfType(Of receiver_v01).Select(Function(x) x.rec_id))
            Case v_list Is lst_persons
                v_rep.selected_person_ids = String.Join(";", v_list.SelectedItems.OfType(Of person_v01).Select(Function(x) x.pers_id))
        End Select
    End Sub

End Class
