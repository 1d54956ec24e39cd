' Stand-in for updateSystemDotNet.updateController (updateSystem.NET), as cls_updater uses it.
' There is no update server here: this controller contacts none and never offers an update.
' checkForUpdates returns False, so the program's start goes on; updateInteractive only says that
' no update is available. The settings are kept so callers can set and read them.

Namespace Global.updateSystemDotNet

    ''' <summary>Which kinds of releases an update check would offer.</summary>
    Public Class releaseFilterSettings
        Public Property checkForFinal As Boolean = True
        Public Property checkForBeta As Boolean
        Public Property checkForAlpha As Boolean
    End Class

    ''' <summary>Checks for and installs program updates; here: finds none.</summary>
    Public Class updateController

        Public Property updateUrl As String
        Public Property projectId As String
        Public Property publicKey As String
        Public ReadOnly Property releaseFilter As New releaseFilterSettings
        Public Property restartApplication As Boolean
        Public Property retrieveHostVersion As Boolean
        Public Property autoCloseHostApplication As Boolean

        ''' <summary>Always False: no update server is contacted, so no update is offered.</summary>
        Public Function checkForUpdates() As Boolean
            Return False
        End Function

        ''' <summary>Always False: nothing is ever downloaded.</summary>
        Public ReadOnly Property isUpdateDownloaderBusy As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>Nothing to cancel: nothing is ever downloaded.</summary>
        Public Sub cancelUpdateDownload()
        End Sub

        ''' <summary>Tells the user that no update is available; installs nothing and closes nothing.</summary>
        Public Sub updateInteractive()
            System.Windows.Forms.MessageBox.Show("Es ist kein Update verfügbar.", "Update",
                                                 System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
        End Sub

    End Class

End Namespace
