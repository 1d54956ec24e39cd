''' <summary>
''' PENDING (dashboard/documents area): Windows 10 style notification.
''' </summary>
Public Class cls_toaster_win10
    Public Property ToastEnabled As Boolean
    Public Sub define_toaster(v_title As String, v_text As String, v_sound As Boolean, v_image As String)
        Throw New NotImplementedException("PENDING")
    End Sub
End Class
