' Code-behind for an account view. Its transaction grid forwards the selected rows to the account
' object and binds Ctrl+key shortcuts to the main view model's status-change command. A journal
' entry dropped onto a transaction row links the two after a yes/no dialog. The shortcuts are
' built in the constructor and again whenever the DataContext changes, because each binding
' carries the DataContext of that moment in its parameter. The shared helpers walk up the visual
' and content trees to find the row under the drop point.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Runtime.InteropServices
Imports System.Text
Imports MahApps.Metro.Controls.Dialogs

''' <summary>
''' Interaktionslogik für ucl_konto.xaml
''' </summary>
Partial Public Class ucl_konto

    Private Sub dg_transactions_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles dg_transactions.SelectionChanged

        Dim die_entry As transactions_v01 = TryCast(dg_transactions.CurrentItem, transactions_v01)

        ' CurrentItem is the focused row, not the selection. For the new-item placeholder or an
        ' empty grid, TryCast yields Nothing and no edit starts.
        If Not die_entry Is Nothing Then die_entry.BeginEdit()

        ' The DataContext is the ContentPresenter of the open page. The main window shows every
        ' page in the same presenter, so when another page is chosen its Content is no longer an
        ' account while this grid empties; then nothing is handed on. SelectedObject gets every
        ' selected row as a list, which is empty when nothing is selected.
        Dim v_konto = TryCast(TryCast(Me.DataContext, ContentPresenter)?.Content, konto_v01)
        If v_konto IsNot Nothing Then v_konto.SelectedObject = dg_transactions.SelectedItems.Cast(Of transactions_v01).ToList()
    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Runs after InitializeComponent because dg_transactions exists only from then on.
        Me.SetCommands()

    End Sub

    Private Sub SetCommands()

        ' Fetches the main view model from the MvvmLight container. Its shortcut_keys list
        ' supplies one letter per shortcut.
        Dim vm_main = GalaSoft.MvvmLight.Ioc.SimpleIoc.Default.GetInstance(Of HHHB3.ViewModel.MainViewModel)()

        If Not vm_main Is Nothing Then
            For Each tmp_key As String In vm_main.shortcut_keys
                ' Entries that are Nothing, empty or a single space are skipped; every other entry
                ' becomes a Ctrl+key binding.
                If Not (tmp_key Is Nothing OrElse tmp_key = "" OrElse tmp_key = String.Empty OrElse tmp_key = " ") Then
                    ' The parameter array pairs the key text with the current DataContext, so the
                    ' command knows which key was pressed and which account it applies to.
                    Me.dg_transactions.InputBindings.Add(New KeyBinding With _
                        {
                        .Modifiers = ModifierKeys.Control,
                        .Key = KeyFromString(tmp_key),
                        .Command = vm_main.cmdTransactionsChangeStatus,
                        .CommandParameter = New Object() {tmp_key, Me.DataContext}
                        }
                        )
                End If
            Next
        End If
    End Sub


    Public Function KeyFromString(theKey As String) As Key

        Dim KeyConverter As KeyConverter = New KeyConverter

        ' Lower-cases the text and lets WPF's KeyConverter parse it, so "S" becomes Key.S.
        Return CType(KeyConverter.ConvertFrom(theKey.ToLower), Key)

    End Function


    Private Sub ucl_konto_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        ' Builds the bindings again so their parameter carries the new DataContext.
        Call Me.SetCommands()
    End Sub

    Private Sub dg_transactions_DragEnter(sender As Object, e As DragEventArgs) Handles dg_transactions.DragEnter
        ' Shows the link cursor for any drag over the grid. The actual data check happens on drop.
        e.Effects = DragDropEffects.Link
    End Sub

    Private Async Sub dg_transactions_Drop(sender As Object, e As DragEventArgs) Handles dg_transactions.Drop

        ' Only data stored under the "dragData" format is handled; any other drop is ignored.
        If e.Data.GetDataPresent("dragData") = True Then
            Dim selectedDataGridRow As DataGridRow

            ' The drop point is taken relative to the grid and hit-tested. The walk then goes up
            ' to the enclosing row, and a drop on empty space yields Nothing.
            selectedDataGridRow = TryFindFromPoint(Of DataGridRow)(DirectCast(sender, UIElement), e.GetPosition(dg_transactions))

            If selectedDataGridRow Is Nothing Then Exit Sub

            Dim selected_trans As transactions_v01 = DirectCast(selectedDataGridRow.DataContext, transactions_v01)
            Dim dragged_entre As bookjournal_entry_v01 = TryCast(e.Data.GetData("dragData"), bookjournal_entry_v01)

            If selected_trans Is Nothing OrElse dragged_entre Is Nothing Then
                Exit Sub
            Else
                ' A transaction can hold only one journal link, so an existing link is reported
                ' instead of replaced.
                If selected_trans.nv_journal Is Nothing Then
                    Dim messagetext As Text.StringBuilder = New Text.StringBuilder
                    messagetext.AppendLine("Wollen Sie die Verknüpfung zwischen den beiden Elementen herstellen?")

                    Dim metrosettings As MetroDialogSettings = New MetroDialogSettings With {.AffirmativeButtonText = "Ja", .NegativeButtonText = "Nein"}

                    ' The handler waits for the answer to the MahApps dialog on the main window
                    ' without blocking the UI thread.
                    Select Case Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Verknüpfung anlegen", messagetext.ToString, MessageDialogStyle.AffirmativeAndNegative, metrosettings)
                        Case MessageDialogResult.Affirmative

                            ' Both sides are updated inside edit scopes. The transaction gets the
                            ' navigation object and the journal id, and the journal entry gets the
                            ' transaction id.
                            selected_trans.BeginEdit()
                            selected_trans.nv_journal = dragged_entre
                            selected_trans.journal_id = dragged_entre.bje_id
                            dragged_entre.BeginEdit()
                            dragged_entre.trans_id = selected_trans.trans_id
                            dragged_entre.EndEdit()
                            selected_trans.EndEdit()
                            ' Runs the main model's save-all command, reached through the
                            ' "Locator" application resource, so the new link is written at once.
                            CType(Application.Current.Resources("Locator"), HHHB3.ViewModel.ViewModelLocator).MainModel.cmdSaveAll.Execute(Nothing)
                        Case Else
                    End Select

                Else
                    Await DialogManager.ShowMessageAsync(Application.Current.MainWindow, "Verknüpfungsfehler", "Die selektierte Buchung ist bereits verknüpft.")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' InputHitTest returns the topmost element at the point. If that element is already a T, it is
    ''' returned; otherwise the search climbs its ancestors.
    ''' </summary>
    Public Shared Function TryFindFromPoint(Of T As DependencyObject)(reference As UIElement, point As Point) As T
        Dim element As DependencyObject = TryCast(reference.InputHitTest(point), DependencyObject)

        If element Is Nothing Then
            Return Nothing
        ElseIf TypeOf element Is T Then
            Return DirectCast(element, T)
        Else
            Return TryFindParent(Of T)(element)
        End If
    End Function

    ''' <summary>
    ''' Recurses one parent at a time until an ancestor is a T or the root is passed, in which case
    ''' it returns Nothing.
    ''' </summary>
    Public Shared Function TryFindParent(Of T As DependencyObject)(child As DependencyObject) As T
        Dim parentObject As DependencyObject = GetParentObject(child)

        If parentObject Is Nothing Then
            Return Nothing
        Else
            Dim parent As T = TryCast(parentObject, T)

            If parent IsNot Nothing Then
                Return parent
            Else
                Return TryFindParent(Of T)(parentObject)
            End If
        End If
    End Function

    Public Shared Function GetParentObject(child As DependencyObject) As DependencyObject
        If child Is Nothing Then
            Return Nothing
        End If

        ' Content elements such as text runs are not visuals, so VisualTreeHelper cannot be used
        ' on them. ContentOperations is tried first, then the logical Parent.
        Dim contentElement As ContentElement = TryCast(child, ContentElement)
        If contentElement IsNot Nothing Then
            Dim parent As DependencyObject = ContentOperations.GetParent(contentElement)

            If parent IsNot Nothing Then
                Return parent
            End If

            Dim fce As FrameworkContentElement = TryCast(contentElement, FrameworkContentElement)

            Return If(fce IsNot Nothing, fce.Parent, Nothing)
        End If

        ' Ordinary visuals climb the visual tree, which also reaches template parts such as a cell
        ' inside a DataGridRow.
        Return VisualTreeHelper.GetParent(child)
    End Function

End Class
