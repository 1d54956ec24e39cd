' Tests of the rules the booking-journal jobs rest on: the import state a journal holds (reset_import after an import
' or a cancel), the shown dates of the journal filter, the link state of an entry, and what an import definition
' needs to be stored.

Public Class JournalTests

    <Fact>
    Public Sub ResetImportDropsTheStagedImportAndKeepsTheJournal()
        Dim journal As New bookjournal_v01 With {.bj_id = 3, .FilePath = "/daten/umsatz.csv", .csv_limiter = ",", .csv_groupseparator = ",",
                                                 .can_import_start = True, .ignore_duplicates_possible = False}
        Dim kept As New bookjournal_entry_v01 With {.datum = New Date(2024, 1, 31), .value = 1500D}
        journal.bookjournal_entries.Add(kept)
        journal.RawData.Add("""01.02.2024"";""-12,50""")
        journal.RawData_Columns.Add(New cls_search_column_helper With {.ColnameImport = "Buchungstag", .ColnameSelected = "datum"})
        journal.BookjournalEntriesTemp.Add(New bookjournal_entry_v01 With {.validation_status = 3})
        Dim raw_data = journal.RawData

        journal.reset_import()

        Assert.Empty(journal.RawData)
        Assert.Same(raw_data, journal.RawData)
        Assert.Empty(journal.RawData_Columns)
        Assert.Empty(journal.BookjournalEntriesTemp)
        Assert.Equal("", journal.FilePath)
        Assert.False(journal.can_import_start)
        Assert.True(journal.ignore_duplicates_possible)
        ' The reading settings and the entries already in the journal stay.
        Assert.Equal(",", journal.csv_limiter)
        Assert.Equal(",", journal.csv_groupseparator)
        Assert.Equal({kept}, journal.bookjournal_entries)
    End Sub

    <Fact>
    Public Sub ShownDatesMarkAnOpenEndWithADash()
        Dim journal As New bookjournal_v01
        journal.SetShowDates("01.02.2024", "")
        Assert.Equal("01.02.2024", journal.ShowFrom)
        Assert.Equal("-", journal.ShowTo)
        journal.SetShowDates(Nothing, Nothing)
        Assert.Equal("-", journal.ShowFrom)
        Assert.Equal("-", journal.ShowTo)
    End Sub

    <Fact>
    Public Sub EntryIsLinkedWhileItHasABooking()
        Dim entry As New bookjournal_entry_v01 With {.datum = New Date(2024, 2, 1), .value = -12.5D}
        ' Not checked by an import yet, and not linked.
        Assert.Equal(0, entry.validation_status)
        Assert.False(entry.linked)

        Dim changed As New List(Of String)
        AddHandler entry.PropertyChanged, Sub(s, e) changed.Add(e.PropertyName)
        entry.nv_transaction = New transactions_v01 With {.datum = entry.datum, .totamount = 12.5D}
        Assert.True(entry.linked)
        Assert.Contains("linked", changed)

        entry.nv_transaction = Nothing
        Assert.False(entry.linked)
    End Sub

    <Fact>
    Public Sub ImportDefinitionNeedsANameAndEachMappingASourceColumn()
        Dim definition As New bookjournal_import_definition_v01
        Assert.False(definition.IsValid("bezeichnung"))
        Assert.Equal("Bezeichnung darf nicht leer sein", definition.GetPropertyValidationError("bezeichnung"))
        definition.bezeichnung = "Girokonto CSV"
        Assert.True(definition.IsValid())

        Dim mapping As New bookjournal_import_definition_entry_v01 With {.name_import = "", .name_selected = "datum"}
        Assert.False(mapping.IsValid("name_import"))
        mapping.name_import = "Buchungstag"
        Assert.True(mapping.IsValid())
    End Sub

End Class
