' Tests of the rules the booking-journal jobs rest on: the import state a journal holds (reset_import after an import
' or a cancel) and the shown dates of the journal filter.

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

End Class
