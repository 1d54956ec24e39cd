''' <summary>
''' Imports a bank statement (CSV) into a booking journal; the DataContext is the bookjournal_v01.
''' The import itself closes this window when it is done.
''' </summary>
Public Class frm_bookjournal_import

End Class
