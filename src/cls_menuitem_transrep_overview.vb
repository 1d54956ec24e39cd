' Menu item that adds nothing to its base class except a fixed caption through the bezeichnung
' override.
Imports System.Data.Entity

Public Class cls_menuitem_transrep_overview
    Inherits avalon_menuitem_base

    Public Overrides ReadOnly Property bezeichnung As String
        Get
            Return "Wiederholungsbuchungen"
        End Get
    End Property


End Class
