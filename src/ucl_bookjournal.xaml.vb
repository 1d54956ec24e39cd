Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' View of an account's booking journal: the entries and the linking commands; the import
''' runs in frm_bookjournal_import.
''' </summary>
Public Class ucl_bookjournal

    Private v_dragstart As Point

    ''' <summary>
    ''' The journal commands act on the journal's SelectedObjects, so the selected entries are
    ''' handed to it; an empty selection gives an empty list.
    ''' </summary>
    Private Sub dg_entries_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles dg_entries.SelectionChanged
        Dim v_journal = TryCast(Me.DataContext, bookjournal_v01)
        If v_journal IsNot Nothing Then
            v_journal.SelectedObjects = dg_entries.SelectedItems.OfType(Of bookjournal_entry_v01).ToList()
        End If
    End Sub

    Private Sub dg_entries_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles dg_entries.PreviewMouseLeftButtonDown
        v_dragstart = e.GetPosition(Nothing)
    End Sub

    ''' <summary>
    ''' Drags an unlinked entry as "dragData" onto a booking of the account view (ucl_konto links
    ''' the two on drop). The drag starts only after the mouse moved the system drag distance.
    ''' </summary>
    Private Sub dg_entries_PreviewMouseMove(sender As Object, e As MouseEventArgs) Handles dg_entries.PreviewMouseMove
        If e.LeftButton <> MouseButtonState.Pressed Then Exit Sub
        Dim v_diff = v_dragstart - e.GetPosition(Nothing)
        If Math.Abs(v_diff.X) < SystemParameters.MinimumHorizontalDragDistance AndAlso Math.Abs(v_diff.Y) < SystemParameters.MinimumVerticalDragDistance Then Exit Sub

        Dim v_entry = TryCast(dg_entries.SelectedItem, bookjournal_entry_v01)
        If v_entry IsNot Nothing AndAlso v_entry.nv_transaction Is Nothing Then
            DragDrop.DoDragDrop(dg_entries, New DataObject("dragData", v_entry), DragDropEffects.Link)
        End If
    End Sub

End Class
