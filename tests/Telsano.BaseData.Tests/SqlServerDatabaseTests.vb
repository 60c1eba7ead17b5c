''' <summary>SqlServerDatabase against the SQL Server stand-in that the test script starts.</summary>
Public Class SqlServerDatabaseTests

    ''' <summary>
    ''' Builds a connection string to the local server, taking the port from the SQLSERVER_STUB_PORT
    ''' environment variable. Only the catalog varies, so one test can address both master and a new
    ''' database.
    ''' </summary>
    Private Shared Function Server(ByVal catalog As String) As String
        Return "Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("SQLSERVER_STUB_PORT") & ";Initial Catalog=" & catalog & ";User ID=sa;Password=x;Connect Timeout=5"
    End Function

    <Fact>
    Public Sub CreateCompactAndDeleteRunOnTheServer()
        ' A GUID suffix gives each run a database name that no earlier run has used.
        Dim name As String = "Zip" & Guid.NewGuid().ToString("N")
        ' The catalog of the second string becomes the database name, and DataSource is the server
        ' and port part.
        Dim database As New SqlServerDatabase(Server("master"), Server(name))
        Assert.Equal(name, database.GetDatabaseName())
        Assert.Equal("127.0.0.1," & Environment.GetEnvironmentVariable("SQLSERVER_STUB_PORT"), database.DataSource)
        Assert.False(database.ExistsDatabase)
        Assert.False(database.CanConnect())
        Assert.False(database.Compact())
        Assert.True(database.Create())
        Assert.True(database.ExistsDatabase)
        Assert.True(database.CanConnect())
        ' A second Create fails because the database now exists. Likewise, after Delete a second
        ' Delete fails.
        Assert.False(database.Create())
        Assert.True(database.Compact())
        Assert.True(database.Delete())
        Assert.False(database.ExistsDatabase)
        Assert.False(database.Delete())
    End Sub

    <Fact>
    Public Sub UnreachableServerOrBadStringFails()
        ' Port 1 with a one-second timeout makes the connection fail, so ExistsDatabase and Create
        ' give False rather than throwing.
        Dim database As New SqlServerDatabase("Data Source=127.0.0.1,1;Initial Catalog=master;Connect Timeout=1", Server("Zip"))
        Assert.False(database.ExistsDatabase)
        Assert.False(database.Create())
        Assert.Throws(Of Exception)(Function() New SqlServerDatabase("Bogus Key=1", Server("Zip")))
    End Sub

End Class
