' Tests of the rules the account, recurring-booking and template jobs rest on: the amount of a booking as seen from
' an account (account view, statistics), the extended filter of an account's bookings, and the totals of recurring
' bookings and templates and of the booking made from a recurring one, and clearing their receiver, person and state.

Public Class AccountsTests

    ''' <summary>
    ''' Each type differs only in multiplier, which signs an amount: spending turns a total of 20
    ''' into -20. The transfer's 0 does not zero a transfer, because the move booking below still
    ''' gives -50 and +50 by account.
    ''' </summary>
    Private ReadOnly income As New trans_typ_v01 With {.multiplier = 1}
    Private ReadOnly spending As New trans_typ_v01 With {.multiplier = -1}
    Private ReadOnly transfer As New trans_typ_v01 With {.multiplier = 0}

    <Fact>
    Public Sub BookingAmountIsSignedAsSeenFromTheAccount()
        Dim giro As New konto_v01 With {.kto_id = 1}
        Dim spar As New konto_v01 With {.kto_id = 2}
        Dim other As New konto_v01 With {.kto_id = 3}

        ' The booking's konto_id 1 matches giro's kto_id 1, so the account view shows the same
        ' signed amount as real_totamount: 20 times -1 gives -20.
        Dim pay As New transactions_v01 With {.konto_id = 1, .totamount = 20, .nv_transtyp_trans_back = spending}
        Assert.Equal(-20D, pay.real_totamount)
        Assert.Equal(-20D, pay.EffectiveAmountForKonto(giro))

        ' A transfer is negative for the account it leaves and positive for its target account.
        Dim move As New transactions_v01 With {.konto_id = 1, .to_konto_id = 2, .totamount = 50, .nv_transtyp_trans_back = transfer}
        ' The sign comes from the account side, not the multiplier: giro (1) is the source and
        ' gets -50, spar (2) is the target and gets +50.
        Assert.Equal(-50D, move.EffectiveAmountForKonto(giro))
        Assert.Equal(50D, move.EffectiveAmountForKonto(spar))
        Assert.Equal(50D, move.get_transfer_totamount(2))

        ' A booking of another account, no account and account id 0 give nothing.
        Assert.Null(move.EffectiveAmountForKonto(other))
        ' A missing account gives Nothing rather than 0, so callers can tell "not this account"
        ' apart from a zero amount.
        Assert.Null(move.EffectiveAmountForKonto(Nothing))
        ' Unlike EffectiveAmountForKonto, get_transfer_totamount gives 0 rather than Nothing for
        ' an id that is no target.
        Assert.Equal(0D, move.get_transfer_totamount(0))
        ' Without a loaded type there is no sign.
        Assert.Equal(0D, New transactions_v01 With {.totamount = 5}.real_totamount)
    End Sub

    <Fact>
    Public Sub ExtendedFilterPassesOnlyBookingsMatchingEverySetCriterion()
        Dim trans As New transactions_v01 With {.person_id = 4, .receiver_id = 5, .transstatus_id = 6, .totamount = 30, .comment = "Miete Januar"}
        trans.nv_trans_t2k.Add(New trans_2_kat With {.category_id = 7, .amount = 30})

        ' A filter with no criterion set passes any booking.
        Assert.True(New cls_filter_extended().Matches(trans))
        ' The bounds are inclusive, since 30 to 30 passes a total of 30. The comment matches
        ' case-blind on part of the text, since "miete" finds "Miete Januar". Category 7 is found
        ' through the split line, not the booking itself.
        Assert.True(New cls_filter_extended With {.category_id = 7, .person_id = 4, .receiver_id = 5, .status_id = 6,
                                                  .value_from = 30, .value_to = 30, .comment = "miete"}.Matches(trans))

        Assert.False(New cls_filter_extended With {.category_id = 8}.Matches(trans))
        Assert.False(New cls_filter_extended With {.person_id = 1}.Matches(trans))
        ' These bounds lie just 0.01 outside the total of 30 on either side, so each one alone
        ' rejects the booking.
        Assert.False(New cls_filter_extended With {.value_from = 30.01D}.Matches(trans))
        Assert.False(New cls_filter_extended With {.value_to = 29.99D}.Matches(trans))
        Assert.False(New cls_filter_extended With {.comment = "Strom"}.Matches(trans))
        ' A booking without a comment fails any comment criterion.
        Assert.False(New cls_filter_extended With {.comment = "Miete"}.Matches(New transactions_v01))
        Assert.False(New cls_filter_extended().Matches(Nothing))
        ' Matches takes any object, and anything that is no booking fails.
        Assert.False(New cls_filter_extended().Matches("keine Buchung"))
    End Sub

    <Fact>
    Public Sub RecurringBookingTotalsAndTheBookingMadeFromIt()
        Dim rep As New transactions_repeat_v01 With {.konto_id = 1, .transtyp_id = 2, .person_id = 3, .comment = "Miete",
                                                     .faelligkeit = #2026-03-01#, .datum = #2026-01-01#}
        rep.categories_amount.Add(New transrep_2_kat With {.amount = 30, .category_id = 7})
        rep.categories_amount.Add(New transrep_2_kat With {.amount = 12.5D, .category_id = 8})
        rep.tags.Add(New transrep_tag_v01 With {.tagid = 9})

        ' The neutral total is the sum of the split lines, 30 + 12.5 = 42.5. Without a transtyp
        ' there is no sign, so real_totamount is 0 until spending makes it -42.5.
        Assert.Equal(42.5D, rep.neutral_totamount)
        Assert.Equal(0D, rep.real_totamount)
        rep.transtyp = spending
        Assert.Equal(-42.5D, rep.real_totamount)

        ' The booking is dated on the due date and carries new split and tag lines of its own.
        Dim booking As New transactions_v01(rep)
        ' The booking takes the due date (faelligkeit), not the recurring booking's own datum of
        ' 2026-01-01.
        Assert.Equal(#2026-03-01#, booking.datum)
        Assert.Equal(1, booking.konto_id)
        Assert.Equal(3, booking.person_id)
        ' The booking's total is the neutral 42.5, unsigned, even though rep's type is spending at
        ' this point.
        Assert.Equal(42.5D, booking.totamount)
        ' The split lines keep their order, 7 then 8.
        Assert.Equal({7, 8}, booking.nv_trans_t2k.Select(Function(x) x.category_id))
        Assert.Equal(9, booking.nv_trans_transtag.Single().tagid)
    End Sub

    <Fact>
    Public Sub TemplateTotalsComeFromItsCategoryLines()
        Dim temp As New transactions_template_v01 With {.bezeichnung = "Einkauf"}
        Assert.Equal(0D, temp.neutral_totamount)
        ' With no type or account loaded, both tooltip lines are empty after their labels.
        Assert.StartsWith("Typ: " & Environment.NewLine & "für Konto: " & Environment.NewLine, temp.ToolTipRibbon)
        temp.nv_transtemp_2_kat.Add(New transtemp_2_kat With {.amount = 20, .category_id = 1})
        temp.nv_transtemp_2_kat.Add(New transtemp_2_kat With {.amount = 5, .category_id = 2})
        Assert.Equal(25D, temp.neutral_totamount)
        Assert.Equal(0D, temp.real_totamount)
        ' real_totamount is read from the current type on each call, so swapping the type flips 25
        ' to -25 with no other step.
        temp.nv_transtyp_2_transtemp_back = income
        Assert.Equal(25D, temp.real_totamount)
        temp.nv_transtyp_2_transtemp_back = spending
        Assert.Equal(-25D, temp.real_totamount)
    End Sub

    <Fact>
    Public Sub ReceiverPersonAndStateCanBeClearedAgain()
        Dim booking As New transactions_v01 With {.receiver_id = 2, .person_id = 3, .transstatus_id = 4}
        booking.receiver_id = Nothing
        booking.person_id = Nothing
        booking.transstatus_id = Nothing
        ' Each id is nullable, so setting Nothing clears it rather than storing 0.
        Assert.Equal({Nothing, Nothing, Nothing}, {booking.receiver_id, booking.person_id, booking.transstatus_id})

        Dim rep As New transactions_repeat_v01 With {.receiver_id = 2, .person_id = 3, .transstatus_id = 4}
        rep.receiver_id = Nothing
        rep.person_id = Nothing
        rep.transstatus_id = Nothing
        Assert.Equal({Nothing, Nothing, Nothing}, {rep.receiver_id, rep.person_id, rep.transstatus_id})

        Dim temp As New transactions_template_v01 With {.receiver_id = 2, .person_id = 3, .transstatus_id = 4}
        temp.receiver_id = Nothing
        temp.person_id = Nothing
        temp.transstatus_id = Nothing
        Assert.Equal({Nothing, Nothing, Nothing}, {temp.receiver_id, temp.person_id, temp.transstatus_id})
    End Sub

    <Fact>
    Public Sub BookingDatesAreCheckedUnderAnyCulture()
        ' The thread's culture is kept and restored in Finally, so a failing assert cannot leave
        ' en-US in place for later tests on the same thread.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' Saving checks every attribute; the date range must read the same on an English system.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            ' A date, account and type are set, so these bookings pass every attribute check.
            Dim trans As New transactions_v01 With {.datum = #2024-05-31#, .konto_id = 1, .transtyp_id = 1}
            Dim rep As New transactions_repeat_v01 With {.datum = #2024-05-31#, .konto_id = 1, .transtyp_id = 1}
            Assert.Empty(AttributeErrors(trans))
            Assert.Empty(AttributeErrors(rep))
            ' This date lies outside the accepted range, and the date message is then the only
            ' error reported.
            trans.datum = #1899-12-31#
            rep.datum = #1899-12-31#
            Assert.Equal({"Datum ist nicht gewählt oder ungültig"}, AttributeErrors(trans))
            Assert.Equal({"Datum ist nicht gewählt oder ungültig"}, AttributeErrors(rep))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    ''' <summary>
    ''' Passing True to TryValidateObject checks all attributes of each property, not only Required.
    ''' An empty array means the entity is valid, and the messages come back in the order the
    ''' validator reports them.
    ''' </summary>
    Private Shared Function AttributeErrors(v_entity As Object) As String()
        Dim results As New List(Of ComponentModel.DataAnnotations.ValidationResult)
        ComponentModel.DataAnnotations.Validator.TryValidateObject(v_entity, New ComponentModel.DataAnnotations.ValidationContext(v_entity, Nothing, Nothing), results, True)
        Return results.Select(Function(x) x.ErrorMessage).ToArray
    End Function

End Class
