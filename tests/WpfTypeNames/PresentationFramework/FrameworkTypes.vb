' Test helper, not WPF: only the type names of PresentationFramework that the tested classes mention; no behaviour.
' Mono has no PresentationFramework; EF reads every type of the program, so each WPF type that a program class (or a stand-in it
' uses) has as base or field type must exist here. A test failing with "expected class 'X' in assembly 'PresentationFramework'"
' names the next one.
Namespace System.Windows
    ''' <summary>The program's classes run inside its Application; this one has no resources, so every lookup finds nothing.</summary>
    Public Class Application
        Private Shared v_current As Application

        Public Sub New()
            v_current = Me
        End Sub

        Public Shared ReadOnly Property Current As Application
            Get
                Return v_current
            End Get
        End Property

        Public Function FindResource(resourceKey As Object) As Object
            Return Nothing
        End Function

        Public Property MainWindow As Window
    End Class

    Public Class Window
    End Class

    Public Class DataTemplate
    End Class

    Public Class ResourceDictionary
    End Class

    ''' <summary>transactions_v01 names it in an error path; the tests never reach it, and here there is no window to show.</summary>
    Public Class MessageBox
        Public Shared Function Show(messageBoxText As String) As MessageBoxResult
            Throw New NotSupportedException("Test helper: no WPF message box under Mono")
        End Function
    End Class

    Public Enum MessageBoxResult
        None = 0
        OK = 1
        Cancel = 2
        Yes = 6
        No = 7
    End Enum
End Namespace

Namespace System.Windows.Controls
    Public Class DataTemplateSelector
    End Class

    Public Class ComboBox
    End Class

    Public Class ContentPresenter
    End Class

    Public Class DataGrid
    End Class

    Public Class ProgressBar
    End Class

    Public Class TextBlock
    End Class

    Public Class TextBox
    End Class

    Public Class TreeView
    End Class

    Public Class UserControl
    End Class

    Public Class Expander
    End Class

    Public Class ListBox
    End Class

    Public Class TabControl
    End Class

    Public Class DataGridRow
    End Class
End Namespace

Namespace System.Windows.Shell
    Public Class JumpList
    End Class
End Namespace

Namespace System.Windows.Documents
    Public Class FlowDocument
    End Class
End Namespace

Namespace System.Windows.Data
    ''' <summary>The program's converters implement these; the members are there only so that their implementations load.</summary>
    Public Interface IValueConverter
        Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object
        Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object
    End Interface

    Public Interface IMultiValueConverter
        Function Convert(values As Object(), targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object
        Function ConvertBack(value As Object, targetTypes As Type(), parameter As Object, culture As Globalization.CultureInfo) As Object()
    End Interface

    Public Class CollectionView
        Implements Collections.Specialized.INotifyCollectionChanged

        ' A view is a collection the program's classes keep among their INotifyCollectionChanged (bookjournal_v01).
        Public Event CollectionChanged As Collections.Specialized.NotifyCollectionChangedEventHandler Implements Collections.Specialized.INotifyCollectionChanged.CollectionChanged

        Public Overridable Property Filter As Predicate(Of Object)

        Public Overridable Function MoveCurrentToFirst() As Boolean
            Return False
        End Function
    End Class

    Public Class ListCollectionView
        Inherits CollectionView

        Public Sub New(list As Collections.IList)
        End Sub

        Public ReadOnly Property LiveSortingProperties As New Collections.ObjectModel.ObservableCollection(Of String)
        Public Property IsLiveSorting As Boolean?
    End Class
End Namespace
