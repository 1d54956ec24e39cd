' Stand-in for MahApps.Metro's Accent and AppTheme: a named resource dictionary of an accent colour or a light/dark theme.
Namespace MahApps.Metro

    ''' <summary>An accent colour: its name and the dictionary with its colours and brushes (e.g. "AccentColorBrush").</summary>
    Public Class Accent

        Public Property Name As String
        Public Property Resources As ResourceDictionary

        Public Sub New(name As String, resources As ResourceDictionary)
            Me.Name = name
            Me.Resources = resources
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function

    End Class

    ''' <summary>A base theme: its name and the dictionary with its colours and brushes (e.g. "BlackColorBrush").</summary>
    Public Class AppTheme

        Public Property Name As String
        Public Property Resources As ResourceDictionary

        Public Sub New(name As String, resources As ResourceDictionary)
            Me.Name = name
            Me.Resources = resources
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function

    End Class

End Namespace
