' PENDING: placeholders so that the program compiles while the real windows are written
' (start issue: MainWindow; views issue: the dialogs). This file goes away with them.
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
' The import of a bank statement (DataContext bookjournal_v01; a MetroWindow, ImportDo closes the active one).
Public Class frm_bookjournal_import : Inherits MahApps.Metro.Controls.MetroWindow
End Class
