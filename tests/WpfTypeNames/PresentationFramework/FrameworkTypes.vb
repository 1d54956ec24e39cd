' Test helper, not WPF: only the type names of PresentationFramework that the tested classes mention; no behaviour.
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
    End Class

    Public Class Window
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
    Public Class CollectionView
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
