''' <summary>
''' Menu entry that supplies only its fixed display label.
''' </summary>
Public Class cls_menuitem_documents
    Inherits avalon_menuitem_base
    Public Overrides ReadOnly Property bezeichnung As String
        Get
            Return "Dokumente"
        End Get
    End Property

End Class
