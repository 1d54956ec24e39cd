' Tests of the rules the dashboard jobs rest on: a saving target's progress and validation (saving targets,
' target gauge) and the validation of widget rows (dashboard).
Public Class DashboardTests

    <Fact>
    Public Sub SavingTargetProgressIsCurrentOverTarget()
        ' With target_value 1000 and no current_value set, the share is 0.
        Dim target As New savingtargets_v01 With {.target_value = 1000}
        Assert.Equal(0D, target.current_value_perc)
        target.current_value = 250
        ' The share is current_value divided by target_value, here 250 / 1000 = 0.25.
        Assert.Equal(0.25D, target.current_value_perc)
        target.current_value = 1500
        ' The share is not capped at 1: 1500 / 1000 gives 1.5.
        Assert.Equal(1.5D, target.current_value_perc)
        ' A zero target gives 0 rather than a division by zero.
        target.target_value = 0
        Assert.Equal(0D, target.current_value_perc)

        ' track_income is set before target_value, and the 400 is stored as -400 (see the -300
        ' below), so -100 / -400 = 0.25.
        Dim spending As New savingtargets_v01 With {.track_income = False, .target_value = 400, .current_value = -100}
        Assert.Equal(0.25D, spending.current_value_perc)
        ' Turning an income target into a spending target re-signs the stored target.
        Dim switched As New savingtargets_v01 With {.target_value = 400, .current_value = -100}
        ' Setting track_income after the target flips the stored 400 to -400, which gives the same
        ' 0.25 as the case above.
        switched.track_income = False
        Assert.Equal(-400D, switched.target_value)
        Assert.Equal(0.25D, switched.current_value_perc)
    End Sub

    <Fact>
    Public Sub SavingTargetNeedsNameAccountAndPeriodAndMayBeASpendingTarget()
        Dim target As New savingtargets_v01
        ' A new target fails IsValid, and its name rule reports the message shown.
        Assert.False(target.IsValid())
        Assert.Equal("Bezeichnung darf nicht leer sein", target.GetPropertyValidationError("bezeichnung"))

        ' Saving checks every attribute, the ranges too.
        target.bezeichnung = "Urlaub"
        ' IsValid already passes with only the name set, yet the full attribute check below still
        ' reports two messages.
        Assert.True(target.IsValid())
        Assert.Equal({"Konto muss ausgewählt sein", "Zeitraum muss angegeben sein"}, AttributeErrors(target))

        ' The account and period rules are met by kto_id and scope being 1.
        target.kto_id = 1
        target.scope = 1
        Assert.Empty(AttributeErrors(target))

        ' The sign-flipped target of -300 still passes every attribute rule.
        target.track_income = False
        target.target_value = 300
        Assert.Equal(-300D, target.target_value)
        Assert.Empty(AttributeErrors(target))
    End Sub

    ''' <summary>
    ''' Runs the DataAnnotations Validator with validateAllProperties True, so range rules are
    ''' checked as well as required ones. The messages are sorted so the tests can compare them in a
    ''' fixed order.
    ''' </summary>
    Private Shared Function AttributeErrors(v_entity As Object) As String()
        Dim results As New List(Of ComponentModel.DataAnnotations.ValidationResult)
        ComponentModel.DataAnnotations.Validator.TryValidateObject(v_entity, New ComponentModel.DataAnnotations.ValidationContext(v_entity, Nothing, Nothing), results, True)
        Return results.Select(Function(x) x.ErrorMessage).OrderBy(Function(x) x).ToArray
    End Function

    <Fact>
    Public Sub WidgetRowNeedsTypeAndSortorder()
        ' The widget indexer returns the message for the named column, and hasErrors is True while
        ' any rule fails.
        Dim widget As New widgets_v01
        Assert.Equal("Widgettype darf nicht leer sein", widget("widgettype_str"))
        Assert.True(widget.hasErrors)
        Assert.Equal("Sortierung muss angegeben werden", widget("sortorder"))

        widget.widgettype_str = "cls_home_einaus"
        widget.sortorder = 1
        ' A valid column yields an empty string, not Nothing.
        Assert.Equal("", widget("widgettype_str"))
        Assert.Equal("", widget("sortorder"))
        Assert.False(widget.hasErrors)
    End Sub

End Class
