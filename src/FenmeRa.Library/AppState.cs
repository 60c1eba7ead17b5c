/*
 * Keeps process-wide configuration in public static fields that any code may read or replace: a
 * settings store with a default settings object, the active database kind and connection string,
 * and file locations for each database engine plus two further files.
 */
using Telsano.Data;
using FenmeRa;
using System.Windows.Forms;
using Telsano.BaseData;

public static class AppState
{
	public static SettingsStore SettingStore;

	public static AppSettings Settings;

	public static DatabaseKind DatabaseKind;

	public static string ConnectionString;

	public static string SQLitePath;

	public static string SqlCompactPath;

	public static string JetPath;

	public static string CreateMaterialPath;

	public static string CreateQueryPath;

	/// <summary>
	/// Runs once before AppState is first used. Defaults are SQLite and an empty connection string.
	/// Each path is Application.StartupPath concatenated directly with a StringTable string, so the
	/// files resolve under the executable's folder.
	/// </summary>
	static AppState()
	{
		AppState.SettingStore = new SettingsStore(typeof(AppSettings), string.Concat(Application.StartupPath, StringTable.Get(1235705704), Application.ProductName, StringTable.Get(1235713406)));
		AppState.Settings = new AppSettings();
		AppState.DatabaseKind = DatabaseKind.SQLite;
		AppState.ConnectionString = string.Empty;
		AppState.SQLitePath = string.Concat(Application.StartupPath, StringTable.Get(1235713388));
		AppState.SqlCompactPath = string.Concat(Application.StartupPath, StringTable.Get(1235713432));
		AppState.JetPath = string.Concat(Application.StartupPath, StringTable.Get(1235713417));
		AppState.CreateMaterialPath = string.Concat(Application.StartupPath, StringTable.Get(1235713466));
		AppState.CreateQueryPath = string.Concat(Application.StartupPath, StringTable.Get(1235713493));
	}
}
