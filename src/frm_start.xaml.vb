' A start dialog in which the user either chooses a path for a new database file or picks an
' existing one to open. The chosen path is stored in db_path, which the caller reads after the
' window closes. Each handler ends by setting DialogResult, which closes the window with True on
' success and False on cancel. The file dialogs are the WinForms ones, so their results are
' compared with Forms.DialogResult.
Imports System.Security.Permissions
Imports System.Windows
Imports System.Windows.Forms

Class frm_start
    ''' <summary>
    ''' Starts empty, so db_path reads "" until a file has been chosen.
    ''' </summary>
    Private v_dbpath As String = ""

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        ' Closes with True without touching db_path, so the caller gets whatever path was set
        ' before, or "".
        Me.DialogResult = True
    End Sub

    Private Sub cmd_new_Click(sender As Object, e As RoutedEventArgs)

        Dim dia As New SaveFileDialog

        dia.Filter = "HHHB3 Datenbank (*.hhdb3)|*.hhdb3"
        dia.Title = "Datenbank speichern"

        ' Cancelling the save dialog shows an error box and closes this window with False.
        If dia.ShowDialog = Forms.DialogResult.OK Then
            If dia.FileName <> "" Then
                Me.db_path = dia.FileName
                Me.DialogResult = True
            Else
                Me.DialogResult = False
            End If


        Else
            System.Windows.MessageBox.Show("Anlegen wurden abgebrochen", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
            Me.DialogResult = False
        End If


    End Sub

    Private Sub cmd_open_Click(sender As Object, e As RoutedEventArgs)

        ' Any runtime error in this handler is skipped, and execution goes on with the next
        ' statement.
        On Error Resume Next

        Dim dia As New OpenFileDialog
        Dim res As Forms.DialogResult

        With dia
            .DefaultExt = ".hhdb3"
            ' DefaultExt is appended when the user types a file name without an extension.
            .Filter = "HHHB Datenbank (*.hhdb3)|*.hhdb3|Generische Datenbank (*.sdf)|*.sdf"
        End With

        res = dia.ShowDialog()

        If res = Forms.DialogResult.OK Then
            GetValueFromRegistryKey("db_lastused")

            Me.db_path = dia.FileName
            Me.DialogResult = True
        Else
            System.Windows.MessageBox.Show("Datenbank konnte nicht gefunden werden", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error)
            Me.DialogResult = False

        End If

    End Sub

    Public Property db_path As String
        Get
            Return v_dbpath
        End Get
        Set(value As String)
            v_dbpath = value
        End Set
    End Property
End Class
