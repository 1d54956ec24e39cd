' Menu item whose single member returns a fixed caption by overriding bezeichnung.
Imports System.Data.Entity

Public Class cls_menuitem_transstack
    Inherits avalon_menuitem_base

    Public Overrides ReadOnly Property bezeichnung As String
        Get
            Return "Stapelbuchung"
        End Get
    End Property


End Class
