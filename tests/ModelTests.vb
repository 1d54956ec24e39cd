' Tests of the rules that editing and the collection views rest on: model_base's validation and edit
' snapshot, the settings page's shown values and its closing, and the filter predicates of all_filters.
Imports HHHB3.HHHB3.Filters

Public Class ModelTests

    <Fact>
    Public Sub IsValidFollowsTheRequiredAttributes()
        Dim folder As New folder_v01
        Assert.False(folder.IsValid())
        ' The overload with a property name checks only that property.
        Assert.False(folder.IsValid("bezeichnung"))
        Assert.Equal("Bezeichnung darf nicht leer sein", folder.GetPropertyValidationError("bezeichnung"))

        folder.bezeichnung = "Haushalt"
        Assert.True(folder.IsValid())
        ' For a valid property the message is Nothing, unlike the widget indexer's empty string.
        Assert.Null(folder.GetPropertyValidationError("bezeichnung"))
    End Sub

    <Fact>
    Public Sub CancelEditRestoresTheValuesOfBeginEdit()
        Dim folder As New folder_v01 With {.bezeichnung = "Haushalt", .aktiv = True}
        ' BeginEdit takes a snapshot, and CancelEdit writes back every changed value and clears
        ' isinEdit.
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
        ' EndEdit commits the edit, so a later CancelEdit without a new BeginEdit leaves the
        ' values as they are.
        folder.EndEdit()
        folder.CancelEdit()
        Assert.Equal("Urlaub", folder.bezeichnung)
    End Sub

    <Fact>
    Public Sub SettingsShowEachChangeAndTheDiscardedValues()
        Dim setting As New settings With {.doc_path = "/daten/belege"}
        setting.BeginEdit()
        Dim changed As New List(Of String)
        ' The handler is attached after BeginEdit, so it records only the changes below.
        AddHandler setting.PropertyChanged, Sub(s, e) changed.Add(e.PropertyName)

        ' A folder chosen with "..." and a colour typed in are shown at once, the colour's preview too.
        setting.doc_path = "/daten/neu"
        setting.color_pos_value = "Blue"
        ' Setting the colour also raises a change for its brush, right after the colour's own
        ' notification.
        Assert.Equal({"doc_path", "color_pos_value", "color_pos_value_brush"}, changed)

        ' "Verwerfen" shows the values from before the edit again.
        changed.Clear()
        setting.CancelEdit()
        Assert.Equal("/daten/belege", setting.doc_path)
        ' The colour was never set before BeginEdit, so it returns to the default of a new
        ' settings object, which the test expects to be "Green".
        Assert.Equal("Green", setting.color_pos_value)
        Assert.Contains("doc_path", changed)
        Assert.Contains("color_pos_value_brush", changed)
        ' Cancelling names each reverted property rather than raising one notification with no
        ' property name.
        Assert.DoesNotContain(Nothing, changed)
    End Sub

    <Fact>
    Public Sub ClosingTheSettingsPageDiscardsItsEdits()
        Dim setting As New settings With {.backup_count = 5}
        setting.BeginEdit()
        setting.backup_count = 9
        Dim changed As New List(Of String)
        AddHandler setting.PropertyChanged, Sub(s, e) changed.Add(e.PropertyName)

        ' cmdClose reverts the open edit (9 back to 5), leaves edit mode, and raises IsClosed as
        ' its last notification.
        setting.cmdClose.Execute(Nothing)
        Assert.Equal(5, setting.backup_count)
        Assert.False(setting.isinEdit)
        Assert.Equal("IsClosed", changed.Last())
    End Sub

    <Fact>
    Public Sub FiltersTellActiveMainAndUnreadItems()
        Dim filters As New all_filters
        Assert.True(filters.ObjAktiv(New person_v01 With {.aktiv = True}))
        Assert.False(filters.ObjAktiv(New person_v01 With {.aktiv = False}))
        ' An unset aktiv counts as not active, and a Nothing object is rejected.
        Assert.False(filters.ObjAktiv(New person_v01 With {.aktiv = Nothing}))
        Assert.False(filters.ObjAktiv(Nothing))
        ' For tags, an unset aktiv counts as inactive.
        Assert.True(filters.FoldersInAktiv(New tags_v01 With {.aktiv = Nothing}))

        Dim main_cat As New category_v01 With {.aktiv = True}
        Dim sub_cat As New category_v01 With {.aktiv = True, .parent_cat_id = 1}
        ' A category without parent_cat_id is a main category. MainCatsAll takes main categories
        ' whether active or not and excludes sub-categories, while CatsAktiv also accepts active
        ' sub-categories.
        Assert.True(filters.MainCatsAktiv(main_cat))
        Assert.False(filters.MainCatsAll(sub_cat))
        Assert.True(filters.CatsAktiv(sub_cat))
        main_cat.aktiv = False
        Assert.True(filters.MainCatsAll(main_cat))
        Assert.False(filters.MainCatsAktiv(main_cat))

        ' An unset isread counts as unread.
        Dim message As New message_v01 With {.isread = Nothing}
        Assert.True(filters.MessagesUnread(message))
        message.isread = True
        Assert.False(filters.MessagesUnread(message))
    End Sub

    <Fact>
    Public Sub UpcomingRecurringBookingsAreDueSoonAndNotUsedUp()
        Dim filters As New all_filters
        Dim rep As New transactions_repeat_v01 With {.faelligkeit = Date.Today.AddDays(3), .rep_count_infinite = False, .rep_max_count = 2, .rep_act_count = 1}
        ' This case is due in three days with 1 of 2 repetitions used, so it is upcoming. At 2 of
        ' 2 it is used up unless rep_count_infinite is set, and a due date two months ahead is not
        ' upcoming.
        Assert.True(filters.TransRepUpcoming(rep))
        rep.rep_act_count = 2
        Assert.False(filters.TransRepUpcoming(rep))
        rep.rep_count_infinite = True
        Assert.True(filters.TransRepUpcoming(rep))
        rep.faelligkeit = Date.Today.AddMonths(2)
        Assert.False(filters.TransRepUpcoming(rep))
    End Sub

End Class
