using Telsano.Data;
using FenmeRa;
using System.Windows.Forms;
using Telsano.BaseData;

public static class AppConfig
{
	public static SettingsStore ConfigStore;

	public static AppSettings CurrentSettings;

	public static DatabaseKind SelectedKind;

	public static string LastError;

	public static string SchemaPath;

	public static string CsvPath;

	public static string LogPath;

	public static string ImportPath;

	public static string BackupPath;

	static AppConfig()
	{
		// The settings file and every path below sit under the application's start-up folder, so
		// moving the executable moves them too.
		AppConfig.ConfigStore = new SettingsStore(typeof(AppSettings), string.Concat(Application.StartupPath, StringTable.Get(1235705704), Application.ProductName, StringTable.Get(1235713406)));
		AppConfig.CurrentSettings = new AppSettings();
		// SQLite is the default engine until the settings choose another.
		AppConfig.SelectedKind = DatabaseKind.SQLite;
		AppConfig.LastError = string.Empty;
		AppConfig.SchemaPath = string.Concat(Application.StartupPath, StringTable.Get(1235713388));
		AppConfig.CsvPath = string.Concat(Application.StartupPath, StringTable.Get(1235713432));
		AppConfig.LogPath = string.Concat(Application.StartupPath, StringTable.Get(1235713417));
		AppConfig.ImportPath = string.Concat(Application.StartupPath, StringTable.Get(1235713466));
		AppConfig.BackupPath = string.Concat(Application.StartupPath, StringTable.Get(1235713493));
	}
}
