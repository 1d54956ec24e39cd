' Menu item that only overrides bezeichnung, so it shows a fixed caption and otherwise behaves
' like its base class.
Imports System.Data.Entity

Public Class cls_menuitem_transtemp_overview
    Inherits avalon_menuitem_base

    Public Overrides ReadOnly Property bezeichnung As String
        Get
            Return "Vorlagebuchungen"
        End Get
    End Property


End Class
