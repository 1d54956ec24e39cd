' Tests of the rules that editing and the collection views rest on: model_base's validation and edit
' snapshot, and the filter predicates of all_filters.
Imports HHHB3.HHHB3.Filters

Public Class ModelTests

    <Fact>
    Public Sub IsValidFollowsTheRequiredAttributes()
        Dim folder As New folder_v01
        Assert.False(folder.IsValid())
        Assert.False(folder.IsValid("bezeichnung"))
        Assert.Equal("Bezeichnung darf nicht leer sein", folder.GetPropertyValidationError("bezeichnung"))

        folder.bezeichnung = "Haushalt"
        Assert.True(folder.IsValid())
        Assert.Null(folder.GetPropertyValidationError("bezeichnung"))
    End Sub

    <Fact>
    Public Sub CancelEditRestoresTheValuesOfBeginEdit()
        Dim folder As New folder_v01 With {.bezeichnung = "Haushalt", .aktiv = True}
        folder.BeginEdit()
        Assert.True(folder.isinEdit)
        folder.bezeichnung = "Urlaub"
        folder.aktiv = False
        folder.CancelEdit()
        Assert.False(folder.isinEdit)
        Assert.Equal("Haushalt", folder.bezeichnung)
        Assert.True(folder.aktiv)

        folder.BeginEdit()
        folder.bezeichnung = "Urlaub"
        folder.EndEdit()
        folder.CancelEdit()
        Assert.Equal("Urlaub", folder.bezeichnung)
    End Sub

    <Fact>
    Public Sub FiltersTellActiveMainAndUnreadItems()
        Dim filters As New all_filters
        Assert.True(filters.ObjAktiv(New person_v01 With {.aktiv = True}))
        Assert.False(filters.ObjAktiv(New person_v01 With {.aktiv = False}))
        Assert.False(filters.ObjAktiv(New person_v01 With {.aktiv = Nothing}))
        Assert.False(filters.ObjAktiv(Nothing))
        Assert.True(filters.FoldersInAktiv(New tags_v01 With {.aktiv = Nothing}))

        Dim main_cat As New category_v01 With {.aktiv = True}
        Dim sub_cat As New category_v01 With {.aktiv = True, .parent_cat_id = 1}
        Assert.True(filters.MainCatsAktiv(main_cat))
        Assert.False(filters.MainCatsAll(sub_cat))
        Assert.True(filters.CatsAktiv(sub_cat))
        main_cat.aktiv = False
        Assert.True(filters.MainCatsAll(main_cat))
        Assert.False(filters.MainCatsAktiv(main_cat))

        Dim message As New message_v01 With {.isread = Nothing}
        Assert.True(filters.MessagesUnread(message))
        message.isread = True
        Assert.False(filters.MessagesUnread(message))
    End Sub

    <Fact>
    Public Sub UpcomingRecurringBookingsAreDueSoonAndNotUsedUp()
        Dim filters As New all_filters
        Dim rep As New transactions_repeat_v01 With {.faelligkeit = Date.Today.AddDays(3), .rep_count_infinite = False, .rep_max_count = 2, .rep_act_count = 1}
        Assert.True(filters.TransRepUpcoming(rep))
        rep.rep_act_count = 2
        Assert.False(filters.TransRepUpcoming(rep))
        rep.rep_count_infinite = True
        Assert.True(filters.TransRepUpcoming(rep))
        rep.faelligkeit = Date.Today.AddMonths(2)
        Assert.False(filters.TransRepUpcoming(rep))
    End Sub

End Class
