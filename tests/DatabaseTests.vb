' Tests of the program's database: a new .hhdb3 file made by HHHB3CreateDatabaseIfNotExists, data kept by
' hhhb3_model, and the file chosen through mod_dbhelper.set_db.
Imports System.Configuration
Imports System.Data.Entity.Core.Metadata.Edm
Imports System.Data.Entity.Infrastructure

''' <summary>
''' xUnit creates one DatabaseFixture before this class's first test and disposes it after the last,
''' so every test here shares one database file.
''' </summary>
Public Class DatabaseTests
    Implements IClassFixture(Of DatabaseFixture)

    Private ReadOnly fx As DatabaseFixture

    Public Sub New(fixture As DatabaseFixture)
        fx = fixture
    End Sub

    <Fact>
    Public Sub NewFileHoldsEveryTableAndTheSeedRows()
        Using db As New hhhb3_model
            ' Initialize(False) runs the database initializer only if it has not run yet, which
            ' creates the file at the fixture's path.
            db.Database.Initialize(False)
            Assert.True(File.Exists(fx.DbPath))

            ' Table names come from the SQLite catalog and from the model's store space. Except
            ' leaves any model table that is missing from the file.
            Dim tables As List(Of String) = db.Database.SqlQuery(Of String)("SELECT name FROM sqlite_master WHERE type = 'table'").ToList()
            Dim model_tables = DirectCast(db, IObjectContextAdapter).ObjectContext.MetadataWorkspace.
                GetItems(Of EntityContainer)(DataSpace.SSpace).Single().BaseEntitySets.OfType(Of EntitySet)().Select(Function(s) s.Table)
            Assert.Empty(model_tables.Except(tables))

            ' The seed rows hold "---" placeholders, folder 1 "Neuer Ordner" and an account placed
            ' in folder 1.
            Assert.True(db.m_person_v01.Any(Function(x) x.bezeichnung = "---"))
            Assert.True(db.m_receiver_v01.Any(Function(x) x.bezeichnung = "---"))
            Assert.True(db.m_trans_status_v01.Any(Function(x) x.bezeichnung = "---"))
            Assert.Equal("Neuer Ordner", db.m_folder_v01.Single(Function(x) x.fol_id = 1).bezeichnung)
            Assert.Equal(1, db.m_konto_v01.Single(Function(x) x.bezeichnung = "Neues Konto").parent_folder_id)
        End Using
    End Sub

    <Fact>
    Public Sub SavedDataIsThereWhenTheFileIsOpenedAgain()
        Using db As New hhhb3_model
            db.m_person_v01.Add(New person_v01 With {.bezeichnung = "Anna", .aktiv = True})
            db.SaveChanges()
        End Using

        ' A second context reads from the file, not from the first context's tracked entities. The
        ' count of 1 holds only while no other test here adds an "Anna".
        Using db As New hhhb3_model
            Assert.Equal(1, db.m_person_v01.Count(Function(x) x.bezeichnung = "Anna"))
        End Using
    End Sub

    <Fact>
    Public Sub SetDbTakesThePathStoredAsDbLastused()
        Dim other As String = DatabaseFixture.NewDbPath()
        Try
            mod_help.SetValueFromRegistryKey("db_lastused", other)
            ' A changed db_lastused writes a new connection string and returns set_new_restart.
            ' Calling again with the same path returns was_set.
            Assert.Equal(mod_dbhelper.set_db_results.set_new_restart, mod_dbhelper.set_db())
            Assert.Equal("Data Source=" & other, ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).
                         ConnectionStrings.ConnectionStrings("hhhb3_model").ConnectionString)
            Assert.Equal(mod_dbhelper.set_db_results.was_set, mod_dbhelper.set_db())
        Finally
            ' Restoring the fixture's path keeps the later tests of this class on the fixture's
            ' file.
            mod_help.SetValueFromRegistryKey("db_lastused", fx.DbPath)
            mod_dbhelper.set_db()
            Directory.Delete(Path.GetDirectoryName(other), True)
        End Try
    End Sub
End Class
