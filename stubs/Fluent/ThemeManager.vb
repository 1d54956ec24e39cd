' Stand-in for Fluent.Ribbon's ThemeManager (old 6.x API): the ribbon takes the same accent and theme as the MahApps.Metro windows.
' It hands on to the MahApps.Metro stand-in, so both apply the same dictionaries to the application (a second apply changes nothing).
Imports MahApps.Metro

Namespace Fluent

    Public NotInheritable Class ThemeManager

        Private Sub New()
        End Sub

        ''' <summary>The accent of that name (case is ignored), or Nothing.</summary>
        Public Shared Function GetAccent(accentName As String) As Accent
            Return MahApps.Metro.ThemeManager.GetAccent(accentName)
        End Function

        ''' <summary>The theme of that name (case is ignored), or Nothing.</summary>
        Public Shared Function GetAppTheme(appThemeName As String) As AppTheme
            Return MahApps.Metro.ThemeManager.GetAppTheme(appThemeName)
        End Function

        Public Shared Sub ChangeAppStyle(app As Application, newAccent As Accent, newTheme As AppTheme)
            MahApps.Metro.ThemeManager.ChangeAppStyle(app, newAccent, newTheme)
        End Sub

        Public Shared Sub ChangeAppTheme(app As Application, themeName As String)
            MahApps.Metro.ThemeManager.ChangeAppTheme(app, themeName)
        End Sub

    End Class

End Namespace
