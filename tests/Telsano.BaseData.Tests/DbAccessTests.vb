''' <summary>
''' Exercises DbAccess against SQLite and SQL Server Compact files at the TempFiles path, each test
''' building its own DbAccess. The openClose flag on each call decides who handles the connection.
''' With False the caller must Open before and Close after; with True the call opens and closes
''' around itself. Failures come back as False or Nothing, while the provider's message is kept for
''' GetErrorMessage. A missing .sdf file makes Open fail without creating the file.
''' </summary>
Public Class DbAccessTests
    Inherits TempFiles

    ' SQL Server Compact opens only a file that is there; SQLite takes the empty file as a database.
    Private Function MakeAccess(ByVal kind As DatabaseKind) As DbAccess
        File.WriteAllBytes(m_path, New Byte() {})
        Return New DbAccess(kind, "Data Source=" & m_path)
    End Function

    <Theory>
    <InlineData(DatabaseKind.SQLite)>
    <InlineData(DatabaseKind.SqlServerCompact)>
    Public Sub RunsStatementsAndFills(ByVal kind As DatabaseKind)
        Dim access As DbAccess = MakeAccess(kind)
        ' Open is required here because the next two statements pass False and therefore run on a
        ' connection that is already open.
        Assert.True(access.Open())
        Assert.True(access.ExecuteCommand("CREATE TABLE t (id INTEGER PRIMARY KEY, name TEXT)", False))
        Assert.True(access.ExecuteCommand("INSERT INTO t (name) VALUES ('a'), ('b')", False))
        Assert.True(access.Close())

        ' After Close, every call passes True. Both providers return COUNT(*) as a Long, here 2
        ' for the two inserted rows.
        Assert.Equal(2L, access.QueryScalar("SELECT COUNT(*) FROM t", True))
        Dim table As New DataTable
        Assert.True(access.FillDataTable(table, "SELECT * FROM t", True))
        Assert.Equal({"a", "b"}, From row As DataRow In table.Rows Select CStr(row("name")))
        Dim schema As New DataTable
        ' FillTableSchema loads the columns and the primary key but no rows, which gives 0 rows
        ' with id as the key.
        Assert.True(access.FillTableSchema(schema, "SELECT * FROM t", True))
        Assert.Equal(0, schema.Rows.Count)
        Assert.Equal("id", schema.PrimaryKey(0).ColumnName)
        Dim dataSet As New DataSet
        Assert.True(access.FillDataSet(dataSet, "names", "SELECT * FROM t", True))
        ' A second fill merges on the key rather than adding the rows twice.
        Assert.True(access.FillDataSet(dataSet, "names", "SELECT * FROM t", True))
        Assert.Equal(2, dataSet.Tables("names").Rows.Count)
        ' No call so far has failed, so the message is still the empty string.
        Assert.Equal(String.Empty, access.GetErrorMessage())
    End Sub

    <Theory>
    <InlineData(DatabaseKind.SQLite)>
    <InlineData(DatabaseKind.SqlServerCompact)>
    Public Sub BadStatementGivesFalseOrNothingAndKeepsItsMessage(ByVal kind As DatabaseKind)
        Dim access As DbAccess = MakeAccess(kind)
        ' With True the call opens the connection itself, so this failure comes from the
        ' statement, and the kept message names the syntax error.
        Assert.False(access.ExecuteCommand("NOT SQL", True))
        Assert.Contains("syntax error", access.GetErrorMessage())
        Assert.Null(access.QueryScalar("NOT SQL", True))
        Assert.False(access.FillDataTable(New DataTable, "NOT SQL", True))
        Assert.False(access.FillTableSchema(New DataTable, "NOT SQL", True))
        Assert.False(access.FillDataSet(New DataSet, "t", "NOT SQL", True))
        Assert.Contains("syntax error", access.GetErrorMessage())
        ' With openClose False the closed connection makes the command fail, with its own message.
        Assert.False(access.ExecuteCommand("SELECT 1", False))
        Assert.Contains("not open", access.GetErrorMessage())
    End Sub

    <Fact>
    Public Sub OpenGivesFalseWhenTheSdfFileIsMissing()
        Dim access As New DbAccess(DatabaseKind.SqlServerCompact, "Data Source=" & m_path)
        Assert.False(access.Open())
        Assert.NotEqual(String.Empty, access.GetErrorMessage())
        Assert.False(File.Exists(m_path))
    End Sub

End Class
