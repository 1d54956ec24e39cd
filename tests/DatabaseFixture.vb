' Test fixture: a new database file for the run, chosen as the program does at its start (db_lastused, then set_db).
Imports System.Configuration
Imports System.Reflection

Public Class DatabaseFixture
    Implements IDisposable

    Public ReadOnly DbPath As String = NewDbPath()

    Public Sub New()
        ' The program's classes run inside its WPF Application (theme colours are looked up there).
        If Windows.Application.Current Is Nothing Then
            Dim app As New Windows.Application()
        End If
        mod_help.SetValueFromRegistryKey("db_lastused", DbPath)
        mod_dbhelper.set_db()
        ConfigReread()
    End Sub

    ''' <summary>A path in a new temporary folder; the file itself does not exist yet.</summary>
    Public Shared Function NewDbPath() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "hhhb3-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return Path.Combine(dir, "haushalt.hhdb3")
    End Function

    ''' <summary>
    ''' Mono's ConfigurationManager.RefreshSection does nothing (.NET Framework rereads the saved section there);
    ''' dropping Mono's cached configuration lets EF read the connection string set_db saved.
    ''' </summary>
    Private Shared Sub ConfigReread()
        Dim config_system As Object = GetType(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static)?.GetValue(Nothing)
        config_system?.GetType().GetField("cfg", BindingFlags.NonPublic Or BindingFlags.Instance)?.SetValue(config_system, Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Path.GetDirectoryName(DbPath), True)
    End Sub
End Class
