' Tests of the rules that the reports and budgets rest on: a category's and a person's amount within a timespan, the
' planned/booked sums of a budget category and the cancel of its editor.

Public Class SearchTests

    Private Shared Function Booking(v_datum As Date, v_typ As String, v_amount As Decimal, v_cat As category_v01) As trans_2_kat
        Dim l_trans As New transactions_v01 With {.datum = v_datum, .totamount = v_amount,
                                                  .nv_transtyp_trans_back = New trans_typ_v01 With {.internal_name = v_typ, .multiplier = If(v_typ = "ein", 1S, -1S)}}
        Dim l_t2k As New trans_2_kat With {.amount = v_amount, .nv_trans_t2k_back = l_trans, .nv_cat_trans2kat_back = v_cat}
        v_cat.nv_cat_trans2kat.Add(l_t2k)
        Return l_t2k
    End Function

    <Fact>
    Public Sub CategoryAmountOfATimespanIsIncomeMinusExpense()
        Dim l_cat As New category_v01 With {.bezeichnung = "Lebensmittel"}
        Booking(New Date(2024, 1, 1), "ein", 100D, l_cat)
        Booking(New Date(2024, 1, 31), "aus", 30D, l_cat)
        Booking(New Date(2024, 2, 1), "aus", 50D, l_cat)

        ' Both bounds belong to the timespan.
        Assert.Equal(70D, l_cat.totamount_timespan_caluclator(New Date(2024, 1, 1), New Date(2024, 1, 31)))
        Assert.Equal(-50D, l_cat.totamount_timespan_caluclator(New Date(2024, 2, 1), New Date(2024, 2, 29)))
        ' An unset bound gives 0.
        Assert.Equal(0D, l_cat.totamount_timespan_caluclator(Nothing, New Date(2024, 2, 29)))
    End Sub

    <Fact>
    Public Sub PersonTotalOfATimespanIsResetWhenNoBookingIsLeft()
        Dim l_person As New person_v01 With {.bezeichnung = "Anna"}
        l_person.nv_person_trans.Add(New transactions_v01 With {.datum = New Date(2024, 1, 10), .totamount = 100D,
                                                                .nv_transtyp_trans_back = New trans_typ_v01 With {.multiplier = -1S}})
        Assert.Equal(-100D, l_person.totamount_timespan_caluclator(New Date(2024, 1, 1), New Date(2024, 1, 31), -1S))
        Assert.Equal(-100D, l_person.totamount_timespan)

        ' The top-persons report shows the stored total, so it must not keep the sum of deleted bookings.
        l_person.nv_person_trans.Clear()
        l_person.totamount_timespan_caluclator(New Date(2024, 1, 1), New Date(2024, 1, 31), -1S)
        Assert.Equal(0D, l_person.totamount_timespan)
    End Sub

    <Fact>
    Public Sub BudgetCategorySumsPlannedAndBookedPerPeriod()
        Dim l_cat As New category_v01 With {.bezeichnung = "Strom"}
        Booking(New Date(2024, 1, 10), "aus", 80D, l_cat)
        Booking(New Date(2024, 2, 10), "aus", 40D, l_cat)
        Dim l_b2c As New budget_2_cat_v01 With {.income = False, .nv_category_2_budcat_back = l_cat}
        Dim l_jan As New budget2cat_2_value_v01 With {.should_amount = 100D, .real_from = New Date(2024, 1, 1), .real_to = New Date(2024, 1, 31), .nv_budget_2_cat_back = l_b2c}
        Dim l_feb As New budget2cat_2_value_v01 With {.should_amount = 0D, .real_from = New Date(2024, 2, 1), .real_to = New Date(2024, 2, 29), .nv_budget_2_cat_back = l_b2c}
        Dim l_mar As New budget2cat_2_value_v01 With {.should_amount = 100D, .nv_budget_2_cat_back = l_b2c}
        l_b2c.nv_budget2cat_2_value.Add(l_jan)
        l_b2c.nv_budget2cat_2_value.Add(l_feb)
        l_b2c.nv_budget2cat_2_value.Add(l_mar)

        Assert.Equal(80D, l_jan.is_amount)
        Assert.Equal(20D, l_jan.delta_amount)
        ' Without a planned amount, or without bookings, there is no delta; unset period bounds book nothing.
        Assert.Equal(0D, l_feb.delta_amount)
        Assert.Equal(0D, l_mar.is_amount)
        Assert.Equal(0D, l_mar.delta_amount)

        Assert.Equal(200D, l_b2c.sum_soll)
        Assert.Equal(120D, l_b2c.sum_ist)
        ' Positive means better than planned: less spent, or more earned.
        Assert.Equal(80D, l_b2c.sum_delta)
        l_b2c.income = True
        Assert.Equal(-80D, l_b2c.sum_delta)
    End Sub

    <Fact>
    Public Sub CancelledBudgetLineEditRestoresThePlannedAmountsOfItsPeriods()
        Dim l_b2c As New budget_2_cat_v01 With {.should_amount_internal = 100D}
        Dim l_jan As New budget2cat_2_value_v01 With {.should_amount = 100D, .nv_budget_2_cat_back = l_b2c}
        l_b2c.nv_budget2cat_2_value.Add(l_jan)

        ' The line editor (frm_budcat_edit) edits the line; its grid edits and commits each period row.
        l_b2c.BeginEdit()
        l_b2c.should_amount_internal = 250D
        l_jan.BeginEdit()
        l_jan.should_amount = 250D
        l_jan.EndEdit()
        l_b2c.CancelEdit()
        Assert.Equal(100D, l_b2c.should_amount_internal)
        Assert.Equal(100D, l_jan.should_amount)
        Assert.Equal(100D, l_b2c.sum_soll)

        ' A confirmed edit stays.
        l_b2c.BeginEdit()
        l_jan.should_amount = 250D
        l_b2c.EndEdit()
        l_b2c.CancelEdit()
        Assert.Equal(250D, l_jan.should_amount)
    End Sub

End Class
