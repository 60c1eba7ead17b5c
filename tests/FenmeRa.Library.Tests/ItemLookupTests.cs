using System;
using System.IO;
using Xunit;

public class ItemLookupTests : IDisposable
{
    private readonly string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".db");

    public void Dispose()
    {
        File.Delete(path);
    }

    [Fact]
    public void BlankConnectionStringIsNotReadyAndSearchByCodeGivesNull()
    {
        ItemLookup lookup = new ItemLookup(DatabaseKind.SQLite, "  ");
        Assert.False(lookup.IsReady());
        // SearchByCode checks readiness before the term, so a blank and a real code both end here.
        Assert.Null(lookup.SearchByCode("1000001"));
        Assert.Null(lookup.SearchByCode("   ", 3));
    }

    [Fact]
    public void DatabaseFailingItsCheckIsNotReadyAndLeavesNoErrorMessage()
    {
        // The check's statement is a hidden (empty) string: SQLite runs it without error and
        // returns no row, so Rows[0] throws and is caught. Nothing failed on the lookup's own
        // DbAccess, so its last failure message stays empty.
        ItemLookup lookup = new ItemLookup(DatabaseKind.SQLite, "Data Source=" + path);
        Assert.False(lookup.IsReady());
        Assert.Equal(string.Empty, lookup.GetErrorMessage());
    }

    [Fact]
    public void ConnectionStringTheProviderRejectsIsNotReadyAndGivesItsCause()
    {
        const string text = "not a connection string";
        Exception cause = Assert.ThrowsAny<Exception>(() => new DbAccess(DatabaseKind.SqlServer, text));
        ItemLookup lookup = new ItemLookup(DatabaseKind.SqlServer, text);
        Assert.False(lookup.IsReady());
        Assert.Equal(cause.Message, lookup.GetErrorMessage());
    }

    [Theory]
    [InlineData("prefix")]
    [InlineData("name")]
    [InlineData("alias")]
    [InlineData("keyword")]
    public void TextSearchesThrowInRemoveSymbolsBeforeAnyCheck(string search)
    {
        // RemoveSymbols runs first and replaces hidden (empty) strings, which string.Replace
        // refuses, whatever the term and readiness.
        ItemLookup lookup = new ItemLookup(DatabaseKind.SQLite, "");
        Func<string, AddressRecord[]> run;
        switch (search)
        {
            case "prefix": run = value => lookup.SearchByPrefix(value); break;
            case "name": run = value => lookup.SearchByName(value); break;
            case "alias": run = value => lookup.SearchByAlias(value); break;
            default: run = value => lookup.SearchByKeyword(value); break;
        }
        Assert.Throws<ArgumentException>(() => run("  "));
        Assert.Throws<ArgumentException>(() => run("abc"));
    }

    [Theory]
    [InlineData("345", "123", "12345")]  // the overlap "3" ends the base
    [InlineData("25", " 123 ", "1235")]  // the overlap "2" is inside the base
    [InlineData("678", "123", "123678")] // no overlap: all of the value is appended
    [InlineData("  ", " 123 ", "123")]   // empty value: the trimmed base
    public void CompleteCodeAppendsWhatFollowsTheLongestOverlap(string value, string baseCode, string expected)
    {
        Assert.Equal(expected, new ItemLookup(DatabaseKind.SQLite, "").CompleteCode(value, baseCode));
    }
}
