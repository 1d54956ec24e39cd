' Tests of the rules the start-and-data jobs rest on: the list of last used databases (its file and its two views),
' the check of a database path, and the totals that the recalculation recomputes.
Imports System.Collections.ObjectModel

Public Class DataTests

    <Fact>
    Public Sub LastUsedDatabasesAreWrittenAndReadBack()
        ' Each run gets its own folder, named by a GUID in "N" form, so runs do not collide. The
        ' Finally block deletes it even when an assertion fails.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "hhhb3-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            Dim xml As New cls_xml_handler
            Dim dbs As New ObservableCollection(Of cls_lastdb) From {
                New cls_lastdb With {.dbname = "haushalt", .pfad = "/daten/haushalt.hhdb3", .pinned = True},
                New cls_lastdb With {.dbname = "alt", .pfad = "/daten/alt.hhdb3", .pinned = False}}
            ' The folder is passed ending in the directory separator, and a valid list returns
            ' e_status.ok.
            Assert.Equal(cls_xml_handler.e_status.ok, xml.create_new_xml_config_file("lastuseddb.xml", dir & Path.DirectorySeparatorChar, dbs))

            ' Reading back keeps the entries' order and each pinned flag.
            Dim read As List(Of cls_lastdb) = xml.read_config_file(Path.Combine(dir, "lastuseddb.xml"))
            Assert.Equal({"/daten/haushalt.hhdb3", "/daten/alt.hhdb3"}, read.Select(Function(x) x.pfad))
            Assert.Equal({True, False}, read.Select(Function(x) x.pinned))

            ' No name or no folder writes nothing; a file of another root or without entries gives no list.
            Assert.Equal(cls_xml_handler.e_status.nok, xml.create_new_xml_config_file("", dir & Path.DirectorySeparatorChar, dbs))
            ' An empty folder argument gives nok, and reading an empty path gives Nothing.
            Assert.Equal(cls_xml_handler.e_status.nok, xml.create_new_xml_config_file("lastuseddb.xml", "", dbs))
            Assert.Null(xml.read_config_file(""))
            File.WriteAllText(Path.Combine(dir, "other.xml"), "<Settings><Database Path=""x"" /></Settings>")
            ' A file with another root element gives Nothing, not an empty list.
            Assert.Null(xml.read_config_file(Path.Combine(dir, "other.xml")))
            ' An empty collection is written with status ok but reads back as Nothing, so callers
            ' must handle Nothing even for a file this class wrote.
            Assert.Equal(cls_xml_handler.e_status.ok, xml.create_new_xml_config_file("empty.xml", dir & Path.DirectorySeparatorChar, New ObservableCollection(Of cls_lastdb)))
            Assert.Null(xml.read_config_file(Path.Combine(dir, "empty.xml")))
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub PinnedAndUnpinnedDatabasesAreSeparated()
        ' The predicates take any object: Nothing, or a value that is not a cls_lastdb such as a
        ' plain path string, gives False from both.
        Dim fil As New cls_filter_lastuseddb
        Dim pinned As New cls_lastdb("/daten/a.hhdb3", True)
        Dim unpinned As New cls_lastdb("/daten/b.hhdb3", False)
        Assert.True(fil.PinnedDBs(pinned))
        Assert.False(fil.PinnedDBs(unpinned))
        Assert.True(fil.UnPinnedDBs(unpinned))
        Assert.False(fil.UnPinnedDBs(pinned))
        Assert.False(fil.PinnedDBs(Nothing))
        Assert.False(fil.UnPinnedDBs(Nothing))
        Assert.False(fil.UnPinnedDBs("/daten/b.hhdb3"))
    End Sub

    <Fact>
    Public Sub OnlyAnExistingFileIsADatabasePath()
        ' GetTempFileName creates the empty file, so check_db sees an existing path; it is removed
        ' in Finally.
        Dim file_path As String = Path.GetTempFileName()
        Try
            Assert.True(mod_dbhelper.check_db(file_path))
            ' Both an empty path and a missing file are rejected.
            Assert.False(mod_dbhelper.check_db(""))
            Assert.False(mod_dbhelper.check_db(file_path & ".fehlt"))
        Finally
            File.Delete(file_path)
        End Try
    End Sub

    <Fact>
    Public Sub AccountBalanceIsStartValuePlusIncomeAndTransfersInMinusOutgoings()
        ' The multiplier marks the kind of booking: 1 is income, -1 is spending, and 0 is
        ' transfer.
        Dim income As New trans_typ_v01 With {.multiplier = 1}
        Dim spending As New trans_typ_v01 With {.multiplier = -1}
        Dim transfer As New trans_typ_v01 With {.multiplier = 0}
        Dim konto As New konto_v01 With {.start_value = 100}
        konto.nv_kto_2_trans.Add(New transactions_v01 With {.totamount = 50, .datum = #2024-01-10#, .nv_transtyp_trans_back = income})
        konto.nv_kto_2_trans.Add(New transactions_v01 With {.totamount = 20, .datum = #2024-02-10#, .nv_transtyp_trans_back = spending})
        konto.nv_kto_2_trans.Add(New transactions_v01 With {.totamount = 30, .datum = #2024-03-10#, .nv_transtyp_trans_back = transfer})
        ' nv_kto_2_trans_transfer holds transfers into this account, while the transfer in
        ' nv_kto_2_trans goes out.
        konto.nv_kto_2_trans_transfer.Add(New transactions_v01 With {.totamount = 10, .datum = #2024-02-20#, .nv_transtyp_trans_back = transfer})

        ' Totalamount is set by this call: 100 + 50 - 20 - 30 (transfer out) + 10 (transfer in) =
        ' 110.
        konto.Totalamount_Calculate()
        Assert.Equal(110D, konto.Totalamount)

        ' February only: -20 spent, +10 transferred in; with the start value 90. Unset bounds give 0.
        Assert.Equal(-10D, konto.TotalamountTimeFrame(#2024-02-01#, #2024-02-29#, False))
        ' True adds the start value to the February sum: 100 + (-10) = 90.
        Assert.Equal(90D, konto.TotalamountTimeFrame(#2024-02-01#, #2024-02-29#, True))
        Assert.Equal(0D, konto.TotalamountTimeFrame(Nothing, #2024-02-29#, True))
    End Sub

End Class
