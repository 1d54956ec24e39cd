' Stand-in for MahApps.Metro's ProgressDialogController: drives a small window with a message, a progress bar and, when cancelable, a cancel button.
Namespace MahApps.Metro.Controls.Dialogs

    Public Class ProgressDialogController

        Private ReadOnly _window As Window
        Private ReadOnly _owner As Window
        Private ReadOnly _message As TextBlock
        Private ReadOnly _bar As ProgressBar
        Private _closing As Boolean

        ''' <summary>Raised when the user presses the cancel button (or closes the window of a cancelable dialog). The dialog stays open.</summary>
        Public Event Canceled(sender As Object, e As EventArgs)

        ''' <summary>Builds and shows the dialog, owned by owner (may be Nothing). The owner cannot be used while it is open.</summary>
        Friend Sub New(owner As Window, title As String, message As String, isCancelable As Boolean, settings As MetroDialogSettings)
            If settings Is Nothing Then settings = New MetroDialogSettings()
            _owner = owner
            _message = New TextBlock With {.Text = message, .TextWrapping = TextWrapping.Wrap, .Margin = New Thickness(15, 15, 15, 5)}
            _bar = New ProgressBar With {.Height = 16, .Minimum = 0, .Maximum = 1, .Margin = New Thickness(15, 5, 15, 10)}
            Dim panel As New DockPanel
            If isCancelable Then
                Dim cancelButton As New Button With {.Content = settings.NegativeButtonText, .MinWidth = 80, .Padding = New Thickness(8, 3, 8, 3),
                                               .HorizontalAlignment = HorizontalAlignment.Right, .Margin = New Thickness(0, 0, 15, 10)}
                AddHandler cancelButton.Click, Sub() Cancel()
                DockPanel.SetDock(cancelButton, Dock.Bottom)
                panel.Children.Add(cancelButton)
            End If
            DockPanel.SetDock(_bar, Dock.Bottom)
            panel.Children.Add(_bar)
            panel.Children.Add(New ScrollViewer With {.Content = _message, .MaxHeight = 450, .VerticalScrollBarVisibility = ScrollBarVisibility.Auto})

            _window = New Window With {.Title = title, .Content = panel, .Width = 450, .SizeToContent = SizeToContent.Height,
                                       .ResizeMode = ResizeMode.NoResize, .ShowInTaskbar = False}
            MetroWindow.UseThemeBrushes(_window)
            DialogManager.SetOwner(_window, owner)
            ' Only CloseAsync closes the dialog; the user's close counts as cancel, as the button does.
            AddHandler _window.Closing, Sub(s, e)
                                            If _closing Then Return
                                            e.Cancel = True
                                            If isCancelable Then Cancel()
                                        End Sub
            AddHandler _window.Closed, Sub()
                                           If _owner IsNot Nothing Then _owner.IsEnabled = True
                                       End Sub
            If _owner IsNot Nothing Then _owner.IsEnabled = False
            _window.Show()
        End Sub

        Private Sub Cancel()
            RaiseEvent Canceled(Me, EventArgs.Empty)
        End Sub

        Public Sub SetMessage(message As String)
            _window.Dispatcher.Invoke(Sub() _message.Text = message)
        End Sub

        ''' <summary>Shows the bar at value (between Minimum and Maximum).</summary>
        Public Sub SetProgress(value As Double)
            _window.Dispatcher.Invoke(Sub()
                                          _bar.IsIndeterminate = False
                                          _bar.Value = value
                                      End Sub)
        End Sub

        ''' <summary>Shows a running bar without a value.</summary>
        Public Sub SetIndeterminate()
            _window.Dispatcher.Invoke(Sub() _bar.IsIndeterminate = True)
        End Sub

        Public Property Minimum As Double
            Get
                Return _window.Dispatcher.Invoke(Function() _bar.Minimum)
            End Get
            Set(value As Double)
                _window.Dispatcher.Invoke(Sub() _bar.Minimum = value)
            End Set
        End Property

        Public Property Maximum As Double
            Get
                Return _window.Dispatcher.Invoke(Function() _bar.Maximum)
            End Get
            Set(value As Double)
                _window.Dispatcher.Invoke(Sub() _bar.Maximum = value)
            End Set
        End Property

        ''' <summary>Closes the dialog and gives the owner back; a second call does nothing.</summary>
        Public Function CloseAsync() As Task
            _window.Dispatcher.Invoke(Sub()
                                          If _closing Then Return
                                          _closing = True
                                          _window.Close()
                                      End Sub)
            Return Task.CompletedTask
        End Function

    End Class

End Namespace
