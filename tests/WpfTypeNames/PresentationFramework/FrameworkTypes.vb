' Test helper, not WPF: only the type names of PresentationFramework that the tested classes mention; no behaviour.
Namespace System.Windows.Documents
    Public Class FlowDocument
    End Class
End Namespace

Namespace System.Windows.Data
    Public Class ListCollectionView
        Public Sub New(list As Collections.IList)
        End Sub
    End Class
End Namespace
