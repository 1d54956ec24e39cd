Namespace HHHB3.ViewModel

    ''' <summary>An application theme as the theme menu shows it (ThemesLoad).</summary>
    Public Class AppThemeMenuData
        Public Property Name As String
        Public Property ColorBrush As Brush
        Public Property BorderColorBrush As Brush
    End Class

    ''' <summary>An accent colour as the accent menu shows it (ThemesLoad).</summary>
    Public Class AccentColorMenuData
        Public Property Name As String
        Public Property ColorBrush As Brush
    End Class

End Namespace
