' Test helper, not WPF: only the type names of PresentationCore that the tested classes mention; no behaviour.
Namespace System.Windows.Media
    Public MustInherit Class Brush
    End Class

    Public NotInheritable Class SolidColorBrush
        Inherits Brush
    End Class
End Namespace
