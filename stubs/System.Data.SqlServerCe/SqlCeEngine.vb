' Stand-in for SQL Server Compact 4.0's SqlCeEngine (System.Data.SqlServerCe): checks and repairs the database file.
' The file ("Data Source=<file>.hhdb3") is a SQLite file, so the check is SQLite's integrity check and the repair
' rebuilds its indexes and the file itself.
Imports System.Data.SQLite

Namespace System.Data.SqlServerCe

    ''' <summary>How a repair treats damaged data; RecoverAllOrFail fails rather than lose rows.</summary>
    Public Enum RepairOption
        DeleteCorruptedRows = 0
        RecoverCorruptedRows = 1
        RecoverAllPossibleRows = 2
        RecoverAllOrFail = 3
    End Enum

    Public Class SqlCeEngine

        Public Property LocalConnectionString As String

        Public Sub New(connectionString As String)
            LocalConnectionString = connectionString
        End Sub

        ''' <summary>True when the file passes SQLite's integrity check.</summary>
        Public Function Verify() As Boolean
            Using con As New SQLiteConnection(LocalConnectionString)
                con.Open()
                Return IntegrityOk(con)
            End Using
        End Function

        ''' <summary>
        ''' Rebuilds every index and then the file, in place (the program passes Nothing as connection string).
        ''' RecoverAllOrFail throws when the result still fails the integrity check.
        ''' </summary>
        Public Sub Repair(connectionString As String, options As RepairOption)
            Using con As New SQLiteConnection(LocalConnectionString)
                con.Open()
                Using cmd As New SQLiteCommand("REINDEX", con)
                    cmd.ExecuteNonQuery()
                End Using
                Using cmd As New SQLiteCommand("VACUUM", con)
                    cmd.ExecuteNonQuery()
                End Using
                If options = RepairOption.RecoverAllOrFail AndAlso Not IntegrityOk(con) Then
                    Throw New InvalidOperationException("Die Datenbank konnte nicht ohne Datenverlust repariert werden.")
                End If
            End Using
        End Sub

        Private Shared Function IntegrityOk(con As SQLiteConnection) As Boolean
            Using cmd As New SQLiteCommand("PRAGMA integrity_check", con)
                Return String.Equals(CStr(cmd.ExecuteScalar()), "ok", StringComparison.OrdinalIgnoreCase)
            End Using
        End Function

    End Class

End Namespace
