using System;
using Xunit;

/// <summary>SqlDatabase against the SQL Server stand-in that the test script starts.</summary>
public class SqlDatabaseServerTests
{
    private static string Server(string catalog)
    {
        return "Data Source=127.0.0.1," + Environment.GetEnvironmentVariable("SQLSERVER_STUB_PORT") + ";Initial Catalog=" + catalog + ";User ID=sa;Password=x;Connect Timeout=5";
    }

    [Fact]
    public void CallsReachTheServerAndStopAtTheHiddenStatements()
    {
        string name = "Zip" + Guid.NewGuid().ToString("N");
        SqlDatabase database = new SqlDatabase(Server("master"), Server(name));
        Assert.Equal("127.0.0.1," + Environment.GetEnvironmentVariable("SQLSERVER_STUB_PORT"), database.GetServerName());
        Assert.Equal(name, database.GetDatabaseName());
        // Each statement is the database name between hidden (empty) strings, which the server
        // refuses, so every call gives false and nothing is made.
        Assert.False(database.CreateDatabase());
        Assert.False(database.DatabaseExists());
        Assert.False(database.DetachDatabase());
        Assert.False(database.DropDatabase());
        Assert.False(new SqlServerDatabase(Server("master"), Server(name)).ExistsDatabase);
    }
}
