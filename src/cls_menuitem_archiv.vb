''' <summary>
''' Menu entry whose only own member is its fixed display label.
''' </summary>
Public Class cls_menuitem_archiv
    Inherits avalon_menuitem_base
    Public Overrides ReadOnly Property bezeichnung As String
        Get
            Return "Archiv"
        End Get
    End Property

End Class
