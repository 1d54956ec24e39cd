' PENDING: placeholders so that the program compiles while the real windows are written
' (start issue: MainWindow; views issue: the dialogs). This file goes away with them.
Public Class DocumentPaginatorWrapper : Inherits DocumentPaginator
    Public Sub New(v_paginator As DocumentPaginator, v_pagesize As Size, v_margin As Size)
        Throw New NotImplementedException("PENDING")
    End Sub
    Public Overrides Function GetPage(pageNumber As Integer) As DocumentPage
        Throw New NotImplementedException("PENDING")
    End Function
    Public Overrides ReadOnly Property IsPageCountValid As Boolean
    Public Overrides ReadOnly Property PageCount As Integer
    Public Overrides Property PageSize As Size
    Public Overrides ReadOnly Property Source As IDocumentPaginatorSource
End Class
