Imports System.Windows.Threading

''' <summary>
''' Hinweisfenster im Stil der Windows 10 Benachrichtigungen: ein kleines Fenster unten rechts über
''' der Taskleiste, das sich nach einigen Sekunden selbst schließt.
''' </summary>
Public Class cls_toaster_win10

    ''' <summary>
    ''' Eingeschaltet, sobald das Objekt besteht; die Aufrufer prüfen den Schalter vor jedem
    ''' define_toaster, so dass er die Hinweise abschaltet.
    ''' </summary>
    Public Property ToastEnabled As Boolean = True

    ''' <summary>
    ''' Anzeigedauer eines Hinweises.
    ''' </summary>
    Private Const toast_seconds As Integer = 5

    Public Sub define_toaster(v_title As String, v_text As String, v_sound As Boolean, v_image As String)
        If Application.Current Is Nothing Then Exit Sub
        ' Fenster gehören dem UI-Thread; Aufrufe aus anderen Threads (Dateiüberwachung) werden
        ' dorthin weitergereicht.
        If Not Application.Current.Dispatcher.CheckAccess Then
            Application.Current.Dispatcher.BeginInvoke(New Action(Sub() define_toaster(v_title, v_text, v_sound, v_image)))
            Exit Sub
        End If

        Dim lv_texts As New StackPanel With {.Width = 300}
        lv_texts.Children.Add(New TextBlock With {.Text = v_title, .FontWeight = FontWeights.Bold, .FontSize = 14, .Foreground = Brushes.White, .TextWrapping = TextWrapping.Wrap})
        lv_texts.Children.Add(New TextBlock With {.Text = v_text, .FontSize = 12, .Foreground = Brushes.Gainsboro, .TextWrapping = TextWrapping.Wrap, .Margin = New Thickness(0, 4, 0, 0)})

        Dim lv_toast As New Window With {
            .WindowStyle = WindowStyle.None,
            .ResizeMode = ResizeMode.NoResize,
            .ShowInTaskbar = False,
            .ShowActivated = False,
            .Topmost = True,
            .SizeToContent = SizeToContent.WidthAndHeight,
            .Background = New SolidColorBrush(Color.FromRgb(&H1F, &H1F, &H1F)),
            .BorderBrush = Brushes.DimGray,
            .BorderThickness = New Thickness(1),
            .Content = New Border With {.Padding = New Thickness(16), .Child = lv_texts},
            .Left = SystemParameters.WorkArea.Right,
            .Top = SystemParameters.WorkArea.Bottom
        }

        Dim lv_timer As New DispatcherTimer With {.Interval = TimeSpan.FromSeconds(toast_seconds)}
        AddHandler lv_timer.Tick, Sub()
                                      lv_timer.Stop()
                                      lv_toast.Close()
                                  End Sub
        ' Die Größe steht erst nach dem Anzeigen fest, erst dann wird der Platz unten rechts bestimmt.
        AddHandler lv_toast.ContentRendered, Sub()
                                                 lv_toast.Left = SystemParameters.WorkArea.Right - lv_toast.ActualWidth - 8
                                                 lv_toast.Top = SystemParameters.WorkArea.Bottom - lv_toast.ActualHeight - 8
                                             End Sub

        lv_toast.Show()
        lv_timer.Start()

        If v_sound Then System.Media.SystemSounds.Asterisk.Play()
    End Sub

End Class
