' Starts the WPF application. It runs an optional self-update, opens a splash window on its own
' STA thread, writes default theme values to the registry, applies the culture and theme, and then
' works out the database path from the registry or the first command-line argument. When that path
' is new or changed, the process restarts itself. The main window is then shown, and it closes the
' splash once its content has rendered. The shared _Splash reference and the isRestart flag tie
' startup, restart and cleanup together; unhandled dispatcher exceptions are either swallowed or
' end the process, and exit cleans up the view model locator.
Imports System.IO
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Threading
Imports System.Threading.Thread
Imports System.Windows.Threading
Imports System.Globalization
Imports Xceed.Wpf.Toolkit
Imports HHHB3.mod_dbhelper
Imports Microsoft.Win32
Imports System.Windows.Markup
Imports MahApps.Metro
Imports MahApps.Metro.Controls
Imports MahApps.Metro.Controls.Dialogs
Imports MahApps.Metro.IconPacks
Imports HHHB3.mod_help
Imports HHHB3.HHHB3.Model
Imports Xceed.Wpf.AvalonDock.Layout.Serialization
Imports Xceed.Wpf.AvalonDock
Imports LiveCharts
Imports LiveCharts.Configurations
Imports LiveCharts.Wpf
Imports LiveCharts.Definitions

Class Application

    ''' <summary>
    ''' Handles the Startup event of the Application control.
    ''' </summary>
    ''' <param name="e">The <see cref="StartupEventArgs"/> instance containing the event data.</param>
    Protected Overrides Sub OnStartup(e As StartupEventArgs)

        ' The base call raises the Startup event before any custom startup work runs.
        MyBase.OnStartup(e)

        'V1.0.0.35 Autoupdater
        Dim v_updater As New updateSystemDotNet.Controller.cls_updater(False, False)

        ' The update check runs before the splash thread exists, and do_update is only called when
        ' check_for_updates reports True.
        If v_updater.check_for_updates = True Then
            'do updates
            TrySplashMessage("Updates werden gesucht...")
            v_updater.do_update()
        End If

        ' The splash runs on its own thread so it keeps repainting while the rest of startup
        ' blocks the UI thread.
        StartSplash()
        TrySplashMessage("HHHB3 wird gestartet...")

        'check first installation settings
        If check_firstinstallation_themesettings() = True Then
            cls_logger.v_logger.Info("First Installation Theme Settings have been written to registry")
        Else
            ' When writing the theme defaults fails, the process ends with exit code 0 before any
            ' theme or database work.
            cls_logger.v_logger.Error("First Installation Theme Settings write failed!")
            System.Windows.MessageBox.Show("Theme Settings konnten nicht erstellt werden, Programm wird beendet", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
            Environment.Exit(0)
        End If

        '      Set the application's language.
        TrySplashMessage("Kultur setzen")

        ' V1.0.0.33 Kultur Check
        Dim v_ci_cult As CultureInfo = CultureInfo.CurrentUICulture
        If v_ci_cult.Name.Equals("de-AT") = False OrElse v_ci_cult.Name.Equals("de-DE") = True Then
            CultureInfo.DefaultThreadCurrentUICulture = New CultureInfo("de-DE")
            cls_logger.v_logger.Info("Kultur gesetzt")
        End If

        ' Makes WPF format dates and numbers with the current culture instead of its en-US
        ' default; this has to happen before the main window creates any elements.
        FrameworkElement.LanguageProperty.OverrideMetadata(GetType(FrameworkElement), New FrameworkPropertyMetadata(XmlLanguage.GetLanguage(CultureInfo.CurrentCulture.IetfLanguageTag)))

        'Set theme
        TrySplashMessage("Theme setzen")

        ' The registry values read here are non-empty at this point, because
        ' check_firstinstallation_themesettings filled any empty key earlier.
        Dim v_theme As String = GetValueFromRegistryKey("metro_theme")
        Dim v_accent As String = GetValueFromRegistryKey("metro_accent")
        ThemeManager.ChangeAppStyle(Application.Current, ThemeManager.GetAccent(v_accent), ThemeManager.GetAppTheme(v_theme))
        ' The same accent and theme are applied to the Fluent controls so they match the Metro
        ' styling.
        Fluent.ThemeManager.ChangeAppStyle(Application.Current, Fluent.ThemeManager.GetAccent(v_accent), Fluent.ThemeManager.GetAppTheme(v_theme))
        v_theme = Nothing
        v_accent = Nothing

        Dim v_dblastused As String = GetValueFromRegistryKey("db_lastused")
        cls_logger.v_logger.Info("Startup dblastused: " & v_dblastused)

        ' V1.0.0.7 Startparameter auswerten, wenn die Anwendung gestartet/neu gestartet wird
        If e.Args.Count > 0 Then
            ' Restart Eigenschaft setzen aber nicht starten, wenn bereits neu gestartet, ansonsten endlos Restart
            If e.Args(0) = "-isrestart" Then
                ' Marks this process as a restart, so ShutdownOrRestartApp ends it instead of
                ' spawning yet another instance.
                isRestart = True
            Else
                isRestart = False
                ' DB Path checken und gegebenenfalls neu starten
                If v_dblastused.Equals(e.Args(0).ToString) = False Then
                    ' If the stored path is A and the argument is B, the registry is set to B and
                    ' the process restarts so that startup reads B.
                    SetValueFromRegistryKey("db_lastused", e.Args(0).ToString)
                    cls_logger.v_logger.Info("DB ausgetauscht, neu starten: " & e.Args(0).ToString)
                    ' ShutdownOrRestartApp always ends in Environment.Exit, so nothing after this
                    ' call runs in this process.
                    ShutdownOrRestartApp(True)
                End If
            End If
        End If

        TrySplashMessage("Datenbank wird geprüft...")
        cls_logger.v_logger.Info("Datenbank wird geprüft")

        '  V1.0.0.3 Use Exception handling when startup fails due to database path not correct
        ' handle Invalidate Registry settings first startup

        If String.IsNullOrEmpty(v_dblastused) Then
            ' An empty db_lastused is treated as a first start. Cancelling the dialog exits, while
            ' accepting it saves the path and restarts.
            If AskDBPath() = False Then
                ShutdownOrRestartApp(False)
            Else
                'Settings saved, restart
                ShutdownOrRestartApp(True)
            End If
        End If

        'call Dbhelper
        Dim ret As set_db_results = set_db()

        ' set_db can ask for a restart after it changes the database setting.
        If ret = set_db_results.set_new_restart Then
            cls_logger.v_logger.Info("set_db returned with set_new_restart perform restart")
            ShutdownOrRestartApp(True)
        End If

        TrySplashMessage("Daten laden...")
        ' ------------------------------------------ MainWindow Creation
        ' MainWindow erstellen und starten
        Dim newmain = New MainWindow()
        ' Splash cleanup is posted to the splash's own dispatcher, because that window belongs to
        ' another thread, and it only happens once the main window has rendered.
        AddHandler newmain.ContentRendered, Sub(s, cre)
                                                _Splash.Dispatcher.BeginInvoke(New Action(AddressOf mod_help.CleanUpSplash))
                                            End Sub
        ' The window is registered as the application's main window before it is shown.
        Me.MainWindow = newmain
        newmain.ShowActivated = True 'V1.0.0.9 trying force focusstealing
        newmain.Show()
        newmain.Activate()

        ' show Window
        newmain.BringIntoView()

    End Sub

    ''' <summary>
    ''' Only empty keys get defaults, so choices already stored survive. Any exception during
    ''' registry access makes the function return False.
    ''' </summary>
    Public Function check_firstinstallation_themesettings() As Boolean
        Try
            If String.IsNullOrEmpty(GetValueFromRegistryKey("used_icons")) Then
                SetValueFromRegistryKey("used_icons", "win10")
                cls_logger.v_logger.Info("used_icons preset set in registry")
            End If
            If String.IsNullOrEmpty(GetValueFromRegistryKey("metro_accent")) Then
                SetValueFromRegistryKey("metro_accent", "Blue")
                cls_logger.v_logger.Info("metro_accent preset set in registry")
            End If
            If String.IsNullOrEmpty(GetValueFromRegistryKey("metro_theme")) Then
                SetValueFromRegistryKey("metro_theme", "BaseLight")
                cls_logger.v_logger.Info("metro_theme preset set in registry")
            End If
        Catch ex As Exception
            cls_logger.v_logger.Error("check_firstinstallation_themesettings failed with: " & ex.Message)
            Return False
        End Try
        Return True
    End Function

    Private Sub StartSplash()
        ' ShowDialog runs the splash's own message loop and keeps this thread alive until that
        ' loop ends.
        Dim newsplash As New Thread(Sub()
                                        _Splash = New splash()
                                        _Splash.ShowDialog()
                                    End Sub)
        newsplash.Name = "hhhb3_splash"
        newsplash.Priority = ThreadPriority.Highest
        ' WPF windows need an STA thread, so this has to be set before Start.
        newsplash.SetApartmentState(System.Threading.ApartmentState.STA)
        newsplash.Start()
    End Sub

    ''' <summary>
    ''' Returns True only when the dialog is accepted, and it stores the chosen path as db_lastused
    ''' first.
    ''' </summary>
    Private Function AskDBPath() As Boolean

        'Show ask dbpath form
        Dim dbform As New frm_start
        dbform.ShowDialog()

        If dbform.DialogResult = True Then
            SetValueFromRegistryKey("db_lastused", dbform.db_path)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Shutdowns the or restart application.
    ''' </summary>
    Private Sub ShutdownOrRestartApp(v_restart As Boolean)

        Try
            ' If _Splash is Nothing, the resulting exception is only logged, and the shutdown
            ' continues.
            _Splash.Dispatcher.BeginInvoke(New Action(AddressOf mod_help.CleanUpSplash))
        Catch ex As Exception
            cls_logger.v_logger.Error(String.Format("ShutdownOrRestartApp with Parameter {0} failed with: {1}", v_restart.ToString(), ex.Message))
        End Try

        ' A restart happens only when one is requested and this process is not itself a restart;
        ' in every case the process exits with code 0.
        If v_restart = True AndAlso isRestart = False Then
            'endprozess warten
            While Not _Splash Is Nothing AndAlso Not _Splash.Dispatcher.HasShutdownFinished
            End While

            'V1.0.0.3 Restart without Exit
            'V1.0.0.15 Neu start nicht bei installation
            Process.Start(Application.ResourceAssembly.Location)
            ' The new instance is started from the entry assembly's location with no arguments,
            ' and then this process ends.
            Environment.Exit(0)
        Else
            Environment.Exit(0)
        End If
    End Sub

    Private Sub Application_DispatcherUnhandledException(sender As Object, e As DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        ' V1.0.0.19 WindowsBase Fehler abfangen und Anwendung weiterlaufen lassen
        If e.Exception.Source = "WindowsBase" Then
            cls_logger.v_logger.Info("WindowsBase Error detected AVALON")
            e.Handled = True
        Else
            System.Windows.MessageBox.Show("Ein Fehler ist aufgetreten: " & e.Exception.ToString & Environment.NewLine & "Anwendung wird beendet", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
            cls_logger.v_logger.Error("Dispatcher:" + e.Exception.ToString)
            Environment.Exit(99999)
        End If

    End Sub

    ''' <summary>
    ''' Runs when the application exits normally and releases the view models through the locator.
    ''' </summary>
    Private Sub Application_Exit(sender As Object, e As ExitEventArgs) Handles Me.[Exit]
        'V1.0.0.14 MVM light change
        Global.HHHB3.HHHB3.ViewModel.ViewModelLocator.Cleanup()
        cls_logger.v_logger.Info("Viewmodel Cleanup done")
    End Sub

End Class
