''' <summary>
''' Tests that DbFactory turns an SQLite connection string into a database object for a single file,
''' and that DbAccess runs statements against that file. Each test instance gets its own temporary
''' file path, and Dispose deletes the file afterwards. The DbAccess tests open and close the
''' connection explicitly with needConnect False, then pass True to later calls, which still succeed
''' after Close.
''' </summary>
Public Class DatabaseTests
    Implements IDisposable

    ''' <summary>
    ''' Formatting the GUID with "N" gives 32 hex digits and no dashes, so each instance gets a
    ''' distinct file in the temp folder.
    ''' </summary>
    Private ReadOnly m_path As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db")

    Public Sub Dispose() Implements IDisposable.Dispose
        ' File.Delete does not throw for a missing file, so tests that never create it still
        ' dispose cleanly.
        File.Delete(m_path)
    End Sub

    <Fact>
    Public Sub SQLiteDatabaseActsOnTheFileOfItsConnectionString()
        Dim database As DatabaseBase = DbFactory.CreateDatabase(AwDatabaseType.SQLite, "Data Source=" & m_path & ";Version=3")
        Assert.IsType(Of SQLiteDatabase)(database)
        ' ConnectionString reports only the path: the text after "Data Source=" up to the
        ' semicolon, so ";Version=3" is dropped.
        Assert.Equal(m_path, database.ConnectionString)
        Assert.False(database.Exists())
        Assert.True(database.CreateDatabaseFile())
        Assert.True(database.Exists())
        ' A second create on an existing file reports False rather than overwriting it.
        Assert.False(database.CreateDatabaseFile())
        Assert.True(database.CanConnect())
        Assert.True(database.DeleteDatabaseFile())
        Assert.False(database.Exists())
    End Sub

    <Fact>
    Public Sub PathWithoutSemicolonIsTakenWhole()
        Assert.Equal(m_path, DbFactory.CreateDatabase(AwDatabaseType.SQLite, "Data Source=" & m_path).ConnectionString)
        ' Without a Data Source key the path comes back empty, not Nothing.
        Assert.Equal(String.Empty, DbFactory.CreateDatabase(AwDatabaseType.SQLite, "Version=3").ConnectionString)
    End Sub

    <Fact>
    Public Sub OtherDatabaseTypesAndTheStringOverloadThrow()
        ' Only SQLite is accepted; the provider-name string overload and DbAccess with another
        ' type throw as well.
        Assert.Throws(Of Exception)(Function() DbFactory.CreateDatabase(AwDatabaseType.SqlServer, "x"))
        Assert.Throws(Of Exception)(Function() DbFactory.CreateDatabase(AwDatabaseType.SqlServerCompact, "x"))
        Assert.Throws(Of Exception)(Function() DbFactory.CreateDatabase(AwDatabaseType.JetDatabase, "x"))
        Assert.Throws(Of Exception)(Function() DbFactory.CreateDatabase("System.Data.SQLite", "x"))
        Assert.Throws(Of Exception)(Function() New DbAccess(AwDatabaseType.SqlServer, "x"))
    End Sub

    <Fact>
    Public Sub DbAccessRunsStatementsOnSQLite()
        Dim access As New DbAccess(AwDatabaseType.SQLite, "Data Source=" & m_path)
        Assert.True(access.Open())
        Assert.True(access.ExecuteNonQuery("CREATE TABLE t (id INTEGER PRIMARY KEY, name TEXT)", False))
        Assert.True(access.ExecuteNonQuery("INSERT INTO t (name) VALUES ('a'), ('b')", False))
        Assert.True(access.Close())

        ' SQLite returns COUNT(*) as a 64-bit integer, hence the Long literal 2L.
        Assert.Equal(2L, access.ExecuteScalar("SELECT COUNT(*) FROM t", True))
        Dim table As New DataTable
        Assert.True(access.FillDataTable(table, "SELECT * FROM t", True))
        Assert.Equal(2, table.Rows.Count)
        Dim schema As New DataTable
        Assert.True(access.FillSchemaTable(schema, "SELECT * FROM t", True))
        ' A schema fill yields columns and the primary key but no data rows.
        Assert.Equal(0, schema.Rows.Count)
        Assert.Equal("id", schema.PrimaryKey(0).ColumnName)
        Dim dataSet As New DataSet
        Assert.True(access.FillDataSet(dataSet, "names", "SELECT * FROM t", True))
        Assert.Equal(2, dataSet.Tables("names").Rows.Count)
        ' "main" is SQLite's name for the primary attached database.
        Assert.Equal("main", access.GetDatabaseName())
    End Sub

    <Fact>
    Public Sub DbAccessGivesFalseOrNothingForABadStatement()
        Dim access As New DbAccess(AwDatabaseType.SQLite, "Data Source=" & m_path)
        ' Bad SQL is reported as False or Nothing rather than as an exception.
        Assert.False(access.ExecuteNonQuery("NOT SQL", True))
        Assert.Null(access.ExecuteScalar("NOT SQL", True))
        Assert.False(access.FillDataTable(New DataTable, "NOT SQL", True))
        Assert.False(access.FillSchemaTable(New DataTable, "NOT SQL", True))
        Assert.False(access.FillDataSet(New DataSet, "t", "NOT SQL", True))
        ' With needConnect False the closed connection makes the command fail.
        Assert.False(access.ExecuteNonQuery("SELECT 1", False))
    End Sub

End Class
