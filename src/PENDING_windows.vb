' PENDING: placeholders so that the program compiles while the real windows are written
' (start issue: MainWindow; views issue: the dialogs). This file goes away with them.
Public Class MainWindow : Inherits MahApps.Metro.Controls.MetroWindow
End Class
Public Class frm_folder_addedit : Inherits Window
End Class
Public Class frm_report_add : Inherits Window
End Class
Public Class frm_messages : Inherits Window
End Class
Public Class frm_budcat_edit : Inherits Window
End Class
Public Class frm_multiedit : Inherits Window
End Class
Public Class frm_widget_selector : Inherits Window
    Public Property SelectedItem As Tuple(Of String, String, String)
End Class
Public Class frm_transactiontemplate_addedit : Inherits Window
    Public cmb_status, cmb_person, cmb_empf As New ComboBox
End Class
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
Namespace HHHB3.ViewModel
    ' start issue: the locator behind the "Locator" resource; here only so that the converters and views compile.
    Public Class ViewModelLocator
        Public ReadOnly Property MainModel As MainViewModel
            Get
                Throw New NotImplementedException("PENDING")
            End Get
        End Property
    End Class
End Namespace
