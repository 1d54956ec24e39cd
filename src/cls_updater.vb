' Wraps an updateSystemDotNet updateController for the application. The constructor configures the
' controller once, always including final releases and including beta or alpha releases only when
' requested. check_for_updates asks the controller whether an update exists, and do_update then
' runs the interactive update, allowing the controller to close the host application.
Imports System.Windows
Imports updateSystemDotNet

' In the namespace its callers name (Application.OnStartup: updateSystemDotNet.Controller.cls_updater).
Namespace updateSystemDotNet.Controller

Public Class cls_updater
    Private WithEvents updController As New updateController
    Sub New(Optional ByVal check_beta As Boolean = False, Optional ByVal check_alpha As Boolean = False)
        init_updater(check_beta, check_alpha)
    End Sub
    Private Sub init_updater(Optional ByVal check_beta As Boolean = False, Optional ByVal check_alpha As Boolean = False)
        With updController
            .updateUrl = "http://updates.example/hhhb3_updates"
            .projectId = "YOUR_PROJECT_ID"
            .publicKey = "YOUR_PUBLIC_KEY"
            .releaseFilter.checkForFinal = True
            .releaseFilter.checkForBeta = check_beta
            .releaseFilter.checkForAlpha = check_alpha
            .restartApplication = True
            .retrieveHostVersion = True
        End With

    End Sub

    Private _changetext As String = ""


    Public Function check_for_updates() As Boolean
        ' With _changetext empty, the check runs. Otherwise a busy download is cancelled and False
        ' is returned.
        If _changetext = String.Empty Then

            Try
                Return (updController.checkForUpdates())

            Catch ex As Exception
                ' Failures reach the user as a message box and go to the log, and they count as no
                ' update found.
                MessageBox.Show("Es ist ein Fehler bei der Suche nach Updates aufgetreten", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
                cls_logger.v_logger.Error("Fehler beim Updaten Message: " + ex.Message.ToString)
                Return False
            End Try


        Else
            If updController.isUpdateDownloaderBusy Then
                updController.cancelUpdateDownload()
            End If
        End If
        Return False
    End Function


    Public Sub do_update()
        updController.autoCloseHostApplication = True
        updController.updateInteractive()
    End Sub
End Class

End Namespace
