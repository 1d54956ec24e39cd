' Stand-in for MahApps.Metro's DialogManager (1.x API): message and progress dialogs over a window, also callable as extension methods of it.
Imports System.Runtime.CompilerServices
Imports System.Windows.Interop

Namespace MahApps.Metro.Controls.Dialogs

    Public Module DialogManager

        ''' <summary>
        ''' Asks the user in a modal dialog over window and answers the button pressed. Called on the window's
        ''' thread, the dialog is shown at once and the task is complete when this returns; from another
        ''' thread, the dialog is queued on the window's dispatcher.
        ''' </summary>
        <Extension>
        Public Function ShowMessageAsync(window As Window, title As String, message As String, Optional style As MessageDialogStyle = MessageDialogStyle.Affirmative, Optional settings As MetroDialogSettings = Nothing) As Task(Of MessageDialogResult)
            Dim answer As New TaskCompletionSource(Of MessageDialogResult)
            Dim ask As Action = Sub()
                                    Try
                                        answer.SetResult(ShowModalMessageExternal(window, title, message, style, settings))
                                    Catch ex As Exception
                                        answer.SetException(ex)
                                    End Try
                                End Sub
            Dim d = DispatcherOf(window)
            If d.CheckAccess() Then ask() Else d.BeginInvoke(ask)
            Return answer.Task
        End Function

        ''' <summary>Asks the user in a modal dialog over window and waits for the answer.</summary>
        <Extension>
        Public Function ShowModalMessageExternal(window As Window, title As String, message As String, Optional style As MessageDialogStyle = MessageDialogStyle.Affirmative, Optional settings As MetroDialogSettings = Nothing) As MessageDialogResult
            Return DispatcherOf(window).Invoke(Function()
                                                   Dim dialog As New MessageDialogWindow(title, message, style, settings)
                                                   SetOwner(dialog, window)
                                                   dialog.ShowDialog()
                                                   Return dialog.Result
                                               End Function)
        End Function

        ''' <summary>
        ''' Shows a progress dialog over window and hands back its controller once the dialog has been drawn.
        ''' The window cannot be used until the controller's CloseAsync.
        ''' </summary>
        <Extension>
        Public Function ShowProgressAsync(window As Window, title As String, message As String, Optional isCancelable As Boolean = False, Optional settings As MetroDialogSettings = Nothing) As Task(Of ProgressDialogController)
            Dim shown As New TaskCompletionSource(Of ProgressDialogController)
            Dim d = DispatcherOf(window)
            d.BeginInvoke(New Action(Sub()
                                         Try
                                             Dim controller As New ProgressDialogController(window, title, message, isCancelable, settings)
                                             ' Background comes after rendering, so the caller goes on with a visible dialog.
                                             d.BeginInvoke(DispatcherPriority.Background, New Action(Sub() shown.SetResult(controller)))
                                         Catch ex As Exception
                                             shown.SetException(ex)
                                         End Try
                                     End Sub))
            Return shown.Task
        End Function

        Private Function DispatcherOf(window As Window) As Dispatcher
            Return If(window IsNot Nothing, window.Dispatcher, Application.Current.Dispatcher)
        End Function

        ''' <summary>Centres the dialog over owner, when owner has been shown; otherwise over the screen.</summary>
        Friend Sub SetOwner(dialog As Window, owner As Window)
            If owner IsNot Nothing AndAlso New WindowInteropHelper(owner).Handle <> IntPtr.Zero Then
                dialog.Owner = owner
                dialog.WindowStartupLocation = WindowStartupLocation.CenterOwner
            Else
                dialog.WindowStartupLocation = WindowStartupLocation.CenterScreen
            End If
        End Sub

    End Module

End Namespace
