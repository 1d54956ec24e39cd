''' <summary>
''' Extended filter of an account's bookings (konto_v01.filter_ext_definition). Every criterion
''' that is set must match; criteria left empty are not checked.
''' </summary>
Public Class cls_filter_extended

    Public Property category_id As Integer?
    Public Property person_id As Integer?
    Public Property receiver_id As Integer?
    Public Property status_id As Integer?
    Public Property value_from As Decimal?
    Public Property value_to As Decimal?
    Public Property comment As String

    ''' <summary>The view filter: True when the booking passes every set criterion.</summary>
    Public Function Matches(item As Object) As Boolean
        Dim v_trans = TryCast(item, transactions_v01)
        If v_trans Is Nothing Then Return False
        With v_trans
            If category_id.HasValue AndAlso Not .nv_trans_t2k.Any(Function(x) x.category_id = category_id.Value) Then Return False
            If person_id.HasValue AndAlso Not Nullable.Equals(.person_id, person_id) Then Return False
            If receiver_id.HasValue AndAlso Not Nullable.Equals(.receiver_id, receiver_id) Then Return False
            If status_id.HasValue AndAlso Not Nullable.Equals(.transstatus_id, status_id) Then Return False
            If value_from.HasValue AndAlso .totamount < value_from.Value Then Return False
            If value_to.HasValue AndAlso .totamount > value_to.Value Then Return False
            If Not String.IsNullOrEmpty(comment) AndAlso (.comment Is Nothing OrElse .comment.IndexOf(comment, StringComparison.CurrentCultureIgnoreCase) < 0) Then Return False
        End With
        Return True
    End Function

End Class
