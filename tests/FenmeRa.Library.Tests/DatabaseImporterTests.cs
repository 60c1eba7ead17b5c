/*
 * Tests DatabaseImporter: how each AwDatabaseType maps to its private kind field, how other values
 * are rejected, and how BuildDatabase reports progress and failure for SQLite, SQL Server Compact
 * and Jet targets. Listen attaches a handler that records every status text in order and checks
 * that the sender is the importer itself, so tests can count and compare the events a build
 * raises. Each build uses a temp path as its database file and derives the two import file paths
 * from it with suffixes the tests never create.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Text;
using Telsano.Data;
using Xunit;

public class DatabaseImporterTests : IDisposable
{
    private readonly string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));

    public void Dispose()
    {
        File.Delete(path);
    }

    /// <summary>
    /// The list is returned empty and fills as events arrive, so callers inspect it only after
    /// BuildDatabase returns.
    /// </summary>
    private static List<string> Listen(DatabaseImporter importer)
    {
        List<string> statuses = new List<string>();
        importer.AddStatusHandler((sender, e) =>
        {
            Assert.Same(importer, sender);
            statuses.Add(e.Status());
        });
        return statuses;
    }

    [Theory]
    [InlineData(AwDatabaseType.SQLite, DatabaseKind.SQLite)]
    [InlineData(AwDatabaseType.SqlServer, DatabaseKind.SqlServer)]
    [InlineData(AwDatabaseType.SqlServerCompact, DatabaseKind.SqlServerCompact)]
    [InlineData(AwDatabaseType.JetDatabase, DatabaseKind.JetDatabase)]
    public void EachDatabaseTypeMapsToItsKind(AwDatabaseType type, DatabaseKind kind)
    {
        DatabaseImporter importer = new DatabaseImporter(type, "", "", "", "");
        // The kind field is private and is reached by reflection; if it is renamed, GetField
        // returns null and the test fails on GetValue.
        FieldInfo field = typeof(DatabaseImporter).GetField("kind", BindingFlags.NonPublic | BindingFlags.Instance);
        Assert.Equal(kind, (DatabaseKind)field.GetValue(importer));
    }

    [Fact]
    public void AnyOtherTypeThrows()
    {
        // 4 is outside the four values mapped above; Assert.Throws requires exactly Exception, not
        // a subclass, with an empty message.
        Exception error = Assert.Throws<Exception>(() => new DatabaseImporter((AwDatabaseType)4, "", "", "", ""));
        Assert.Equal(string.Empty, error.Message);
    }

    [Fact]
    public void SQLiteBuildStopsAfterOpeningBecauseTheProviderCannotCreateItsFile()
    {
        // The provider's path pattern is a hidden string, so its path is empty and Create fails;
        // DbAccess still opens the connection string's file, and the build then reports false.
        DatabaseImporter importer = new DatabaseImporter(AwDatabaseType.SQLite, "", "Data Source=" + path, path + ".area", path + ".office");
        List<string> statuses = Listen(importer);

        Assert.False(importer.BuildDatabase());
        Assert.True(File.Exists(path));
        Assert.Equal(new[] { "", "" }, statuses);
    }

    [Fact]
    public void CompactBuildRecreatesTheFileRunsBothImportsAndFailsOnMissingFiles()
    {
        // Writing old content first lets the test show that the build replaces the file instead of
        // opening what was there.
        File.WriteAllText(path, "old content");
        DatabaseImporter importer = new DatabaseImporter(AwDatabaseType.SqlServerCompact, "", "Data Source=" + path, path + ".area", path + ".office");
        List<string> statuses = Listen(importer);

        Assert.False(importer.BuildDatabase());
        // The old file was deleted and a new database made in its place (the stand-in is SQLite).
        byte[] head = new byte[15];
        using (FileStream stream = File.OpenRead(path))
        {
            stream.Read(head, 0, head.Length);
        }
        // The header text checks that a real database file now sits at the path, not the old text.
        Assert.Equal("SQLite format 3", Encoding.ASCII.GetString(head));
        // start, schema done, area import, office import, compaction, done
        Assert.Equal(6, statuses.Count);
        Assert.All(statuses, status => Assert.Equal(string.Empty, status));
    }

    [Fact]
    public void JetBuildEndsFalseAtTheProviderAndTellsOnlyTheHandlersStillAdded()
    {
        // Under Mono, AccessDatabase's OleDbConnection throws; BuildDatabase catches it.
        DatabaseImporter importer = new DatabaseImporter(AwDatabaseType.JetDatabase, "", "Data Source=" + path, path, path);
        int first = 0, second = 0, third = 0;
        DatabaseImporter.StatusChangedHandler removed = (sender, e) => second++;
        importer.AddStatusHandler((sender, e) => first++);
        // Removing the middle handler checks that removal drops only that delegate instance and
        // leaves the others attached in place.
        importer.AddStatusHandler(removed);
        importer.AddStatusHandler((sender, e) => third++);
        importer.RemoveStatusHandler(removed);

        Assert.False(importer.BuildDatabase());
        // One call each for the remaining handlers means a single status event fired before the
        // failure ended the build.
        Assert.Equal(1, first);
        Assert.Equal(0, second);
        Assert.Equal(1, third);
        // Unlike the SQLite and Compact builds, the Jet build leaves no file at the path.
        Assert.False(File.Exists(path));
    }
}
