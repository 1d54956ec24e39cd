' Stand-in for MahApps.Metro's MessageDialogStyle, MessageDialogResult and MetroDialogSettings (1.x API).
Namespace MahApps.Metro.Controls.Dialogs

    ''' <summary>Which buttons a message dialog shows.</summary>
    Public Enum MessageDialogStyle
        Affirmative = 0
        AffirmativeAndNegative = 1
        AffirmativeAndNegativeAndSingleAuxiliary = 2
    End Enum

    ''' <summary>The button the user pressed.</summary>
    Public Enum MessageDialogResult
        Canceled = -1
        Negative = 0
        Affirmative = 1
        FirstAuxiliary = 2
    End Enum

    ''' <summary>The button texts of a dialog.</summary>
    Public Class MetroDialogSettings

        Public Property AffirmativeButtonText As String = "OK"
        Public Property NegativeButtonText As String = "Cancel"
        Public Property FirstAuxiliaryButtonText As String = "Cancel"

    End Class

End Namespace
