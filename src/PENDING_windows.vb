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
