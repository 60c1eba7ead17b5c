/*
 * Tests the static application state and SettingsStore, which writes an AppSettings object to an
 * XML file and reads it back. xUnit creates a new instance of the class for each test case, so
 * each test, including each theory row, gets its own random file in the temp folder. Dispose
 * removes that file. The static test only reads AppState members and compares them with the
 * start-up folder and the default values.
 */
using System;
using System.IO;
using System.Windows.Forms;
using FenmeRa;
using Telsano.BaseData;
using Telsano.Data;
using Xunit;

public class AppStateTests : IDisposable
{
    /// <summary>
    /// A fresh GUID per instance keeps tests from reading each other's settings file.
    /// </summary>
    private readonly string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".xml");

    public void Dispose()
    {
        // File.Delete does not throw for a missing file, so cleanup also works for tests that
        // never write one, such as the null row and the failed save.
        File.Delete(path);
    }

    [Fact]
    public void StaticSetUpTakesThePathsFromTheStartupFolderAndTheTable()
    {
        // Every path is the start-up folder followed by a hidden (empty) name.
        Assert.Equal(Application.StartupPath, AppState.SQLitePath);
        Assert.Equal(Application.StartupPath, AppState.SqlCompactPath);
        Assert.Equal(Application.StartupPath, AppState.JetPath);
        Assert.Equal(Application.StartupPath, AppState.CreateMaterialPath);
        Assert.Equal(Application.StartupPath, AppState.CreateQueryPath);
        Assert.Equal(DatabaseKind.SQLite, AppState.DatabaseKind);
        Assert.Equal(string.Empty, AppState.ConnectionString);
        Assert.IsType<AppSettings>(AppState.Settings);
        Assert.NotNull(AppState.SettingStore);
    }

    [Fact]
    public void SavedSettingsComeBackWithTheTypeAndBothConnectionStrings()
    {
        SettingsStore store = new SettingsStore(typeof(AppSettings), path);
        AppSettings settings = new AppSettings
        {
            DatabaseType = AwDatabaseType.SqlServerCompact,
            SqlSysDatabaseConnectionString = "Server=s;Database=master",
            SqlYubinDatabaseConnectionString = "Server=s;Database=zip",
        };
        Assert.True(store.SaveAppSetting(settings));

        // Reading through a second store shows the values came back from the file, independent of
        // anything the first store holds.
        AppSettings loaded = Assert.IsType<AppSettings>(new SettingsStore(typeof(AppSettings), path).GetAppSetting());
        Assert.Equal(AwDatabaseType.SqlServerCompact, loaded.DatabaseType);
        Assert.Equal("Server=s;Database=master", loaded.SqlSysDatabaseConnectionString);
        Assert.Equal("Server=s;Database=zip", loaded.SqlYubinDatabaseConnectionString);
    }

    [Theory]
    [InlineData(null)]
    [InlineData("not xml")]
    public void MissingOrUnreadableFileGivesNull(string content)
    {
        // With null no file is written, which covers the missing-file case; "not xml" covers a
        // file that exists but cannot be parsed, and both must give null rather than throw.
        if (content != null)
        {
            File.WriteAllText(path, content);
        }
        Assert.Null(new SettingsStore(typeof(AppSettings), path).GetAppSetting());
    }

    [Fact]
    public void SavingAnotherTypeFails()
    {
        // The store was built for AppSettings, so handing it a string must report false instead of
        // writing.
        Assert.False(new SettingsStore(typeof(AppSettings), path).SaveAppSetting("text"));
    }
}
