Public Class TableGatewayTests
    Inherits TempFiles

    <Fact>
    Public Sub HiddenTableAndSelectLoadNoColumnsAndAddNothing()
        MakeTable()
        ' As the importer uses it: table name, select and column names are all hidden strings.
        Dim gateway As New TableGateway(DatabaseKind.SQLite, "Data Source=" & m_path, String.Empty)
        Assert.True(gateway.LoadTable(String.Empty))
        Assert.Equal(0, gateway.GetTable().Columns.Count)
        Assert.False(gateway.AddRow(Enumerable.Repeat(String.Empty, 13).ToArray(), New Object(12) {}, False))
        ' A row with no columns is added, and its empty INSERT writes nothing.
        Assert.True(gateway.AddRow({}, {}, True))
        Assert.True(gateway.SaveAdded())
        Assert.Equal(1L, CountRows())
    End Sub

    <Fact>
    Public Sub RealTableStopsAtTheHiddenSchemaQuery()
        MakeTable()
        Dim gateway As New TableGateway(DatabaseKind.SQLite, "Data Source=" & m_path, "t")
        ' The schema query is the hidden prefix plus "t"; its failure ends the load with False.
        Assert.False(gateway.LoadTable("SELECT * FROM t"))
        Assert.False(gateway.AddRow({"name"}, {"b"}, True))
        Assert.True(gateway.SaveAdded())
        Assert.Equal(1L, CountRows())
    End Sub

    <Fact>
    Public Sub AddRowWithMismatchedLengthsThrows()
        Dim gateway As New TableGateway(DatabaseKind.SQLite, "Data Source=" & m_path, String.Empty)
        Assert.Throws(Of Exception)(Function() gateway.AddRow({"name"}, {}, False))
    End Sub

End Class
