/*
 * Checks that SqlDatabase rejects a malformed connection string in either argument by throwing an
 * Exception with an empty message.
 */
using System;
using Xunit;

public class SqlDatabaseTests
{
    [Theory]
    [InlineData("malformed", "Server=127.0.0.1;Database=zip")]
    [InlineData("Server=127.0.0.1;Database=master", "malformed")]
    public void MalformedSettingsStringThrowsWithTheTableMessage(string master, string database)
    {
        // Assert.Throws needs exactly Exception, so a derived exception type would fail this test.
        Exception error = Assert.Throws<Exception>(() => new SqlDatabase(master, database));
        Assert.Equal(string.Empty, error.Message);
    }
}
