' Stand-in for MahApps.Metro's message dialog: a small window with the title, the message and the buttons of a MessageDialogStyle.
Namespace MahApps.Metro.Controls.Dialogs

    ''' <summary>
    ''' A window of its own, as MahApps shows for ShowModalMessageExternal. In MahApps,
    ''' ShowMessageAsync instead draws its dialog as an overlay inside the MetroWindow, and this
    ''' stub uses this window for both.
    ''' </summary>
    Friend Class MessageDialogWindow
        Inherits Window

        ''' <summary>
        ''' The button pressed. Closing the window (Escape, the close box) answers as Escape does in the library:
        ''' Negative, or Affirmative when that is the only button.
        ''' </summary>
        Friend Property Result As MessageDialogResult

        Friend Sub New(title As String, message As String, style As MessageDialogStyle, settings As MetroDialogSettings)
            If settings Is Nothing Then settings = New MetroDialogSettings()
            Me.Title = title
            Width = 450
            SizeToContent = SizeToContent.Height
            ResizeMode = ResizeMode.NoResize
            ShowInTaskbar = False
            MetroWindow.UseThemeBrushes(Me)
            Result = If(style = MessageDialogStyle.Affirmative, MessageDialogResult.Affirmative, MessageDialogResult.Negative)

            Dim buttons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right, .Margin = New Thickness(10, 0, 10, 10)}
            AddButton(buttons, settings.AffirmativeButtonText, MessageDialogResult.Affirmative).IsDefault = True
            If style <> MessageDialogStyle.Affirmative Then AddButton(buttons, settings.NegativeButtonText, MessageDialogResult.Negative)
            If style = MessageDialogStyle.AffirmativeAndNegativeAndSingleAuxiliary Then AddButton(buttons, settings.FirstAuxiliaryButtonText, MessageDialogResult.FirstAuxiliary)

            Dim text As New TextBlock With {.Text = message, .TextWrapping = TextWrapping.Wrap, .Margin = New Thickness(15)}
            Dim panel As New DockPanel
            DockPanel.SetDock(buttons, Dock.Bottom)
            panel.Children.Add(buttons)
            panel.Children.Add(New ScrollViewer With {.Content = text, .MaxHeight = 450, .VerticalScrollBarVisibility = ScrollBarVisibility.Auto})
            Content = panel
        End Sub

        Private Function AddButton(panel As Panel, text As String, answer As MessageDialogResult) As Button
            Dim b As New Button With {.Content = text, .MinWidth = 80, .Margin = New Thickness(5, 0, 0, 0), .Padding = New Thickness(8, 3, 8, 3)}
            AddHandler b.Click, Sub()
                                    Result = answer
                                    Close()
                                End Sub
            panel.Children.Add(b)
            Return b
        End Function

        Protected Overrides Sub OnPreviewKeyDown(e As KeyEventArgs)
            MyBase.OnPreviewKeyDown(e)
            If e.Key = Key.Escape Then
                e.Handled = True
                Close()
            End If
        End Sub

    End Class

End Namespace
