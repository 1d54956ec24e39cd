' Stand-in for Microsoft.WindowsAPICodePack.Dialogs.CommonOpenFileDialog and CommonFileDialogResult
' (Windows API Code Pack, shell library). Hands on to the Windows Forms dialogs: FolderBrowserDialog
' when IsFolderPicker is set, OpenFileDialog otherwise.

Namespace Global.Microsoft.WindowsAPICodePack.Dialogs

    ''' <summary>How the user closed the dialog.</summary>
    Public Enum CommonFileDialogResult
        None = 0
        Ok = 1
        Cancel = 2
    End Enum

    ''' <summary>Lets the user pick one file, or one folder when IsFolderPicker is set.</summary>
    Public Class CommonOpenFileDialog

        ''' <summary>True: pick a folder instead of a file.</summary>
        Public Property IsFolderPicker As Boolean

        ''' <summary>The folder the dialog opens in.</summary>
        Public Property DefaultDirectory As String

        ''' <summary>The full path of the picked file or folder, after ShowDialog returned Ok.</summary>
        Public Property FileName As String

        ''' <summary>Shows the dialog; Ok when the user picked something (then FileName holds it), Cancel otherwise.</summary>
        Public Function ShowDialog() As CommonFileDialogResult
            If IsFolderPicker Then
                Using dialog As New System.Windows.Forms.FolderBrowserDialog()
                    If Not String.IsNullOrEmpty(DefaultDirectory) Then dialog.SelectedPath = DefaultDirectory
                    If dialog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return CommonFileDialogResult.Cancel
                    FileName = dialog.SelectedPath
                    Return CommonFileDialogResult.Ok
                End Using
            End If

            Using dialog As New System.Windows.Forms.OpenFileDialog()
                dialog.Multiselect = False
                If Not String.IsNullOrEmpty(DefaultDirectory) Then dialog.InitialDirectory = DefaultDirectory
                If dialog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return CommonFileDialogResult.Cancel
                FileName = dialog.FileName
                Return CommonFileDialogResult.Ok
            End Using
        End Function

    End Class

End Namespace
