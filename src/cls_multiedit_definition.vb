''' <summary>
''' What frm_multiedit asks for when several bookings are edited at once: each field whose
''' *_active flag is set is written to every selected booking.
''' </summary>
Public Class cls_multiedit_definition

    Public Property Datum_active As Boolean = False
    Public Property Datum As Date = Date.Today
    Public Property Person_active As Boolean = False
    Public Property PersonId As Integer?
    Public Property Receiver_active As Boolean = False
    Public Property ReceiverId As Integer?
    Public Property Status_active As Boolean = False
    Public Property StatusId As Integer?

End Class
