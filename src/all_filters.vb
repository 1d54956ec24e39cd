Namespace HHHB3.Filters

    ''' <summary>
    ''' Filter predicates for the collection views. Each takes the view's item and answers
    ''' whether it is shown. Items are bound late, so one predicate serves every class that has
    ''' the property it reads.
    ''' </summary>
    Public Class all_filters

        ''' <summary>Active objects (aktiv = True): accounts, persons, receivers, tags, states.</summary>
        Public Function ObjAktiv(item As Object) As Boolean
            Return item IsNot Nothing AndAlso CBool(If(item.aktiv, False))
        End Function

        Public Function CatsAktiv(item As Object) As Boolean
            Return ObjAktiv(item)
        End Function

        ''' <summary>Main categories, i.e. categories without a parent.</summary>
        Public Function MainCatsAll(item As Object) As Boolean
            Dim v_cat = TryCast(item, category_v01)
            Return v_cat IsNot Nothing AndAlso v_cat.parent_cat_id Is Nothing
        End Function

        Public Function MainCatsAktiv(item As Object) As Boolean
            Return MainCatsAll(item) AndAlso ObjAktiv(item)
        End Function

        Public Function FoldersAktiv(item As Object) As Boolean
            Return ObjAktiv(item)
        End Function

        Public Function FoldersInAktiv(item As Object) As Boolean
            Return item IsNot Nothing AndAlso Not ObjAktiv(item)
        End Function

        Public Function MessagesUnread(item As Object) As Boolean
            Dim v_msg = TryCast(item, message_v01)
            Return v_msg IsNot Nothing AndAlso Not v_msg.isread.GetValueOrDefault()
        End Function

        ''' <summary>Objects whose last calculated totamount_timespan is positive.</summary>
        Public Function TotAmountTimespanBiggerZero(item As Object) As Boolean
            Return item IsNot Nothing AndAlso item.totamount_timespan > 0
        End Function

        Public Function TotAmountTimespanSmallerZero(item As Object) As Boolean
            Return item IsNot Nothing AndAlso item.totamount_timespan < 0
        End Function

        ''' <summary>
        ''' Recurring bookings that still have an event to run and are due within the next month
        ''' (or overdue).
        ''' </summary>
        Public Function TransRepUpcoming(item As Object) As Boolean
            Dim v_rep = TryCast(item, transactions_repeat_v01)
            If v_rep Is Nothing Then Return False
            If v_rep.rep_count_infinite = False AndAlso v_rep.rep_act_count >= v_rep.rep_max_count Then Return False
            Return v_rep.faelligkeit <= Date.Today.AddMonths(1)
        End Function

    End Class

End Namespace
