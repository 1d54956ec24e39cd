' Test helper, not WPF: only the type names of PresentationCore that the tested classes mention; no behaviour.
' Mono has no PresentationCore; EF reads every type of the program, so each WPF type that a program class (or a stand-in it
' uses) has as base or field type must exist here. A test failing with "expected class 'X' in assembly 'PresentationCore'"
' names the next one.
Namespace System.Windows
    Public Enum Visibility
        Visible
        Hidden
        Collapsed
    End Enum
End Namespace

Namespace System.Windows.Documents
    Public MustInherit Class DocumentPaginator
    End Class

    Public Interface IDocumentPaginatorSource
    End Interface
End Namespace

Namespace System.Windows.Media
    Public Structure Color
        Private v_argb As Integer
    End Structure

    Public NotInheritable Class Colors
        Public Shared ReadOnly Property Black As Color
    End Class

    Public MustInherit Class Brush
    End Class

    Public NotInheritable Class SolidColorBrush
        Inherits Brush

        Public Sub New(color As Color)
        End Sub
    End Class
End Namespace

Namespace System.Windows.Media.Imaging
    Public Class BitmapImage
    End Class
End Namespace

Namespace System.Windows
    ''' <summary>The views' drop handler (ucl_konto) keeps its event arguments in its async state.</summary>
    Public Class DragEventArgs
    End Class
End Namespace

Namespace System.Windows.Input
    ''' <summary>The grids' delete handlers (ucl_verwaltung_*) keep their event arguments in their async state.</summary>
    Public Class ExecutedRoutedEventArgs
    End Class
End Namespace
