''' <summary>
''' Menu item whose only member overrides the base caption, bezeichnung, with a fixed string.
''' </summary>
Public Class cls_menuitem_home
    Inherits avalon_menuitem_base

    Public Overrides ReadOnly Property bezeichnung As String
        Get
            Return "Übersicht"
        End Get
    End Property
End Class
