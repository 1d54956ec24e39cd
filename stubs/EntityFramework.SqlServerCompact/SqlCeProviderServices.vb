' Stand-in for EntityFramework.SqlServerCompact's SqlCeProviderServices (the EF6 provider of SQL Server Compact 4.0).
' The database file ("Data Source=<file>.hhdb3") is a SQLite file: queries and commands are made by SQLite's own
' EF6 provider; this class adds what that provider lacks here (its manifest, creating/finding/deleting the file
' with all tables, and the SQL function last_rows_affected()).
Imports System.Data.Common
Imports System.Data.Entity.Core.Common
Imports System.Data.Entity.Core.Common.CommandTrees
Imports System.Data.Entity.Core.Metadata.Edm
Imports System.Data.SQLite
Imports System.Data.SQLite.EF6
Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Xml

Namespace System.Data.Entity.SqlServerCompact

    Public NotInheritable Class SqlCeProviderServices
        Inherits DbProviderServices

        ' SQLite's provider services are not public, but its factory hands them out.
        Private Shared ReadOnly v_sqlite As DbProviderServices =
            DirectCast(DirectCast(SQLiteProviderFactory.Instance, IServiceProvider).GetService(GetType(DbProviderServices)), DbProviderServices)
        Private Shared ReadOnly v_manifest As DbProviderManifest = create_manifest()

        Public Shared ReadOnly Instance As New SqlCeProviderServices()

        ''' <summary>
        ''' SQLite's manifest reads its options from the token with a method System.Data.SQLite 2 no longer has;
        ''' it is built here with its own type list and the default options (ISO8601 dates).
        ''' </summary>
        Private Shared Function create_manifest() As DbProviderManifest
            Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Static Or BindingFlags.Instance
            Dim manifest_type As Type = v_sqlite.GetType().Assembly.GetType("System.Data.SQLite.EF6.SQLiteProviderManifest", True)
            Dim manifest As Object = FormatterServices.GetUninitializedObject(manifest_type)
            Dim xml As XmlReader = manifest_type.GetMethod("GetProviderManifest", flags).Invoke(Nothing, Nothing)
            GetType(DbXmlEnabledProviderManifest).GetConstructor(flags, Nothing, {GetType(XmlReader)}, Nothing).Invoke(manifest, {xml})
            manifest_type.GetMethod("SetFromOptions", flags).Invoke(manifest, {Nothing})
            Return manifest
        End Function

        Protected Overrides Function GetDbProviderManifestToken(connection As DbConnection) As String
            Return "ISO8601"
        End Function

        Protected Overrides Function GetDbProviderManifest(manifestToken As String) As DbProviderManifest
            Return v_manifest
        End Function

        Protected Overrides Function CreateDbCommandDefinition(providerManifest As DbProviderManifest, commandTree As DbCommandTree) As DbCommandDefinition
            Dim cmd As DbCommand = v_sqlite.CreateCommandDefinition(providerManifest, commandTree).CreateCommand()
            ' last_rows_affected() exists only in SQLite's own native interop; core SQLite calls it changes().
            cmd.CommandText = cmd.CommandText.Replace("last_rows_affected()", "changes()")
            Return CreateCommandDefinition(cmd)
        End Function

        Private Shared Function file_of(connection As DbConnection) As String
            Return New SQLiteConnectionStringBuilder(connection.ConnectionString).DataSource
        End Function

        Protected Overrides Function DbDatabaseExists(connection As DbConnection, commandTimeout As Integer?, storeItemCollection As StoreItemCollection) As Boolean
            Return File.Exists(file_of(connection))
        End Function

        Protected Overrides Sub DbDeleteDatabase(connection As DbConnection, commandTimeout As Integer?, storeItemCollection As StoreItemCollection)
            connection.Close()
            File.Delete(file_of(connection))
        End Sub

        ''' <summary>Opening the connection creates the file; then every table of the model is created in it.</summary>
        Protected Overrides Sub DbCreateDatabase(connection As DbConnection, commandTimeout As Integer?, storeItemCollection As StoreItemCollection)
            Dim was_closed As Boolean = connection.State = ConnectionState.Closed
            If was_closed Then connection.Open()
            Try
                Using cmd As DbCommand = connection.CreateCommand()
                    cmd.CommandText = DbCreateDatabaseScript(Nothing, storeItemCollection)
                    If commandTimeout.HasValue Then cmd.CommandTimeout = commandTimeout.Value
                    cmd.ExecuteNonQuery()
                End Using
            Finally
                If was_closed Then connection.Close()
            End Try
        End Sub

        ''' <summary>
        ''' One CREATE TABLE per entity set: identity keys become INTEGER PRIMARY KEY AUTOINCREMENT, other keys a
        ''' PRIMARY KEY clause; NOT NULL and the foreign keys of the associations come with it.
        ''' </summary>
        Protected Overrides Function DbCreateDatabaseScript(providerManifestToken As String, storeItemCollection As StoreItemCollection) As String
            Dim script As New Text.StringBuilder()
            For Each container As EntityContainer In storeItemCollection.GetItems(Of EntityContainer)()
                Dim sets As List(Of EntitySet) = container.BaseEntitySets.OfType(Of EntitySet)().ToList()
                Dim constraints = From aset In container.BaseEntitySets.OfType(Of AssociationSet)()
                                  From rc In aset.ElementType.ReferentialConstraints
                                  Select aset, rc

                For Each es As EntitySet In sets
                    Dim parts As New List(Of String)
                    Dim keys As List(Of EdmMember) = es.ElementType.KeyMembers.ToList()
                    Dim identity_key As Boolean = False

                    For Each p As EdmProperty In es.ElementType.Properties
                        If keys.Count = 1 AndAlso keys(0) Is p AndAlso p.StoreGeneratedPattern = StoreGeneratedPattern.Identity Then
                            parts.Add(quote(p.Name) & " INTEGER PRIMARY KEY AUTOINCREMENT")
                            identity_key = True
                        Else
                            parts.Add(quote(p.Name) & " " & p.TypeUsage.EdmType.Name & If(p.Nullable, "", " NOT NULL"))
                        End If
                    Next
                    If Not identity_key AndAlso keys.Count > 0 Then
                        parts.Add("PRIMARY KEY (" & String.Join(", ", keys.Select(Function(k) quote(k.Name))) & ")")
                    End If

                    For Each c In constraints.Where(Function(x) x.aset.AssociationSetEnds(x.rc.ToRole.Name).EntitySet Is es)
                        Dim principal As EntitySet = c.aset.AssociationSetEnds(c.rc.FromRole.Name).EntitySet
                        parts.Add("FOREIGN KEY (" & String.Join(", ", c.rc.ToProperties.Select(Function(k) quote(k.Name))) & ") REFERENCES " &
                                  quote(table_of(principal)) & " (" & String.Join(", ", c.rc.FromProperties.Select(Function(k) quote(k.Name))) & ")" &
                                  If(c.rc.FromRole.DeleteBehavior = OperationAction.Cascade, " ON DELETE CASCADE", ""))
                    Next

                    script.AppendLine("CREATE TABLE " & quote(table_of(es)) & " (" & String.Join(", ", parts) & ");")
                Next
            Next
            Return script.ToString()
        End Function

        Private Shared Function table_of(es As EntitySet) As String
            Return If(String.IsNullOrEmpty(es.Table), es.Name, es.Table)
        End Function

        Private Shared Function quote(name As String) As String
            Return """" & name.Replace("""", """""") & """"
        End Function

    End Class

End Namespace
