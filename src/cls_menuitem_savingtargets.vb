' Menu item whose only member overrides the base caption, bezeichnung, with a fixed string.
Imports System.Data.Entity

Public Class cls_menuitem_savingtargets
    Inherits avalon_menuitem_base

    Public Overrides ReadOnly Property bezeichnung As String
        Get
            Return "Zieldefinition"
        End Get
    End Property

End Class
