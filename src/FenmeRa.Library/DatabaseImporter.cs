/*
 * Rebuilds an application database from scratch and fills one table from two comma-separated text
 * files read with code page 932. BuildDatabase drives the whole run: it drops and recreates the
 * database through a provider, runs engine-specific and shared schema statements over a DbAccess
 * connection, calls ImportAreaFile and then ImportOfficeFile, and finally compacts. The area
 * import fills areaLookup, and the office import reads it to copy three columns onto matching
 * rows, so that order must be kept. Progress goes out as StatusEventArgs to handlers registered
 * with AddStatusHandler.
 */
using Telsano;
using Telsano.Data;
using System;
using System.Collections;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Threading;

public sealed class DatabaseImporter
{
	/// <summary>
	/// Carries one progress message. BuildDatabase sends an empty message after each phase.
	/// </summary>
	public sealed class StatusEventArgs : EventArgs
	{
		private string message = string.Empty;

		public StatusEventArgs(string message)
		{
			this.message = message;
		}

		public string Status()
		{
			return this.message;
		}
	}

	public delegate void StatusChangedHandler(object sender, DatabaseImporter.StatusEventArgs e);

	/// <summary>
	/// Holds the combined handler list, and is null while no handler is registered. OnStatus
	/// invokes it.
	/// </summary>
	private DatabaseImporter.StatusChangedHandler statusChanged;

	/// <summary>
	/// Maps an area key (two area fields followed by the town name) to three area fields joined by
	/// a separator. It lives as long as the importer and is never cleared, so a second
	/// BuildDatabase call keeps earlier entries.
	/// </summary>
	private Hashtable areaLookup = new Hashtable();

	private DatabaseKind kind;

	private AwDatabaseType databaseType;

	private string systemConnectionString = string.Empty;

	private string connectionString = string.Empty;

	private string areaFilePath = string.Empty;

	private string officeFilePath = string.Empty;

	/// <summary>
	/// Maps the caller's database type to the DatabaseKind used by DbAccess and TableGateway. Any
	/// other type throws, so later switches only ever see these four values.
	/// </summary>
	public DatabaseImporter(AwDatabaseType databaseType, string systemConnectionString, string connectionString, string areaFilePath, string officeFilePath)
	{
		this.databaseType = databaseType;
		this.systemConnectionString = systemConnectionString;
		this.connectionString = connectionString;
		this.areaFilePath = areaFilePath;
		this.officeFilePath = officeFilePath;
		switch (this.databaseType)
		{
			case AwDatabaseType.SQLite:
				this.kind = DatabaseKind.SQLite;
				break;
			case AwDatabaseType.SqlServer:
				this.kind = DatabaseKind.SqlServer;
				break;
			case AwDatabaseType.SqlServerCompact:
				this.kind = DatabaseKind.SqlServerCompact;
				break;
			case AwDatabaseType.JetDatabase:
				this.kind = DatabaseKind.JetDatabase;
				break;
			default:
				throw new Exception(StringTable.Get(1235699909));
		}
	}

	/// <summary>
	/// Returns false early if the provider cannot be created, or if deleting or creating the
	/// database, opening the schema connection or any schema statement fails. Import failures do
	/// not stop the run: compaction still happens, and the failure only shows in the final return
	/// value.
	/// </summary>
	public bool BuildDatabase()
	{
		RowCounter results = new RowCounter();
		DatabaseProvider database = null;
		DbAccess schema;
		string sql;

		this.OnStatus(StringTable.Get(1235700510));
		try
		{
			// SqlServer needs the system connection string; the other types are created from the type
			// and connection string alone.
			switch (this.databaseType)
			{
				case AwDatabaseType.SqlServer:
					database = ConnectionFactory.CreateProvider(this.systemConnectionString, this.connectionString);
					break;
				case AwDatabaseType.SQLite:
				case AwDatabaseType.SqlServerCompact:
				case AwDatabaseType.JetDatabase:
					database = ConnectionFactory.CreateProvider(this.kind, this.connectionString);
					break;
			}
		}
		catch
		{
			return false;
		}

		if (database != null && database.Exists())
		{
			// Any existing database is deleted first, so every run starts from an empty database.
			results.Record(database.Delete());
		}
		// RowCounter counts errors across every step so far, so each check also sees earlier
		// failures.
		if (0 < results.GetNegativeCount())
		{
			this.OnStatus(string.Empty);
			return false;
		}
		if (database != null)
		{
			results.Record(database.Create());
		}

		schema = new DbAccess(this.kind, this.connectionString);
		results.Record(schema.Open());
		if (0 < results.GetNegativeCount())
		{
			schema.Close();
			this.OnStatus(string.Empty);
			return false;
		}

		// Each engine runs two statements built from its own string parts. Every statement
		// executes even if an earlier one failed, because failures are checked only after the two
		// shared statements below.
		switch (this.databaseType)
		{
			case AwDatabaseType.SQLite:
				sql = StringTable.Get(1235700515) + StringTable.Get(1235700551)
					+ StringTable.Get(1235700604) + StringTable.Get(1235700587);
				results.Record(schema.ExecuteCommand(sql, false));
				sql = StringTable.Get(1235700627) + StringTable.Get(1235700663)
					+ StringTable.Get(1235700654) + StringTable.Get(1235700677)
					+ StringTable.Get(1235700721) + StringTable.Get(1235700719)
					+ StringTable.Get(1235700229) + StringTable.Get(1235700275)
					+ StringTable.Get(1235700265) + StringTable.Get(1235700288)
					+ StringTable.Get(1235700351) + StringTable.Get(1235700374)
					+ StringTable.Get(1235700365) + StringTable.Get(1235700410)
					+ StringTable.Get(1235700432) + StringTable.Get(1235700587);
				results.Record(schema.ExecuteCommand(sql, false));
				break;
			case AwDatabaseType.SqlServer:
			case AwDatabaseType.SqlServerCompact:
				sql = StringTable.Get(1235700515) + StringTable.Get(1235700476)
					+ StringTable.Get(1235698963) + StringTable.Get(1235700587);
				results.Record(schema.ExecuteCommand(sql, false));
				sql = StringTable.Get(1235700627) + StringTable.Get(1235699004)
					+ StringTable.Get(1235698987) + StringTable.Get(1235699014)
					+ StringTable.Get(1235699070) + StringTable.Get(1235699102)
					+ StringTable.Get(1235699134) + StringTable.Get(1235699166)
					+ StringTable.Get(1235699198) + StringTable.Get(1235698719)
					+ StringTable.Get(1235698744) + StringTable.Get(1235698777)
					+ StringTable.Get(1235698810) + StringTable.Get(1235698841)
					+ StringTable.Get(1235700432) + StringTable.Get(1235700587);
				results.Record(schema.ExecuteCommand(sql, false));
				break;
			case AwDatabaseType.JetDatabase:
				sql = StringTable.Get(1235700515) + StringTable.Get(1235698873)
					+ StringTable.Get(1235698899) + StringTable.Get(1235700587);
				results.Record(schema.ExecuteCommand(sql, false));
				sql = StringTable.Get(1235700627) + StringTable.Get(1235698935)
					+ StringTable.Get(1235698915) + StringTable.Get(1235699487)
					+ StringTable.Get(1235699504) + StringTable.Get(1235699499)
					+ StringTable.Get(1235699534) + StringTable.Get(1235699553)
					+ StringTable.Get(1235699588) + StringTable.Get(1235699640)
					+ StringTable.Get(1235699676) + StringTable.Get(1235699696)
					+ StringTable.Get(1235699220) + StringTable.Get(1235699214)
					+ StringTable.Get(1235700432) + StringTable.Get(1235700587);
				results.Record(schema.ExecuteCommand(sql, false));
				break;
		}

		// These two statements run for every engine.
		sql = StringTable.Get(1235699233) + StringTable.Get(1235699291);
		results.Record(schema.ExecuteCommand(sql, false));
		sql = StringTable.Get(1235699300) + StringTable.Get(1235699341);
		results.Record(schema.ExecuteCommand(sql, false));
		if (0 < results.GetNegativeCount())
		{
			schema.Close();
			this.OnStatus(string.Empty);
			return false;
		}

		// The schema connection is closed before importing because each import opens its own
		// TableGateway.
		results.Record(schema.Close());
		this.OnStatus(string.Empty);

		// ImportAreaFile must run before ImportOfficeFile because the office import looks up
		// areaLookup entries that the area import adds.
		this.OnStatus(StringTable.Get(1235699389));
		results.Record(this.ImportAreaFile(this.areaFilePath));
		this.OnStatus(StringTable.Get(1235699392));
		results.Record(this.ImportOfficeFile(this.officeFilePath));
		this.OnStatus(StringTable.Get(1235697941));
		if (database != null)
		{
			results.Record(database.Compact());
		}
		this.OnStatus(string.Empty);

		return results.GetNegativeCount() == 0;
	}

	/// <summary>
	/// Lock-free add: Delegate.Combine builds a new delegate, and Interlocked.CompareExchange
	/// installs it only if statusChanged still holds the value read. If another thread changed the
	/// field in the meantime, the loop retries with the newer value.
	/// </summary>
	public void AddStatusHandler(DatabaseImporter.StatusChangedHandler handler)
	{
		DatabaseImporter.StatusChangedHandler current = this.statusChanged;
		DatabaseImporter.StatusChangedHandler previous;
		do
		{
			previous = current;
			DatabaseImporter.StatusChangedHandler combined = (DatabaseImporter.StatusChangedHandler)Delegate.Combine(previous, handler);
			current = Interlocked.CompareExchange(ref this.statusChanged, combined, previous);
		}
		while (current != previous);
	}

	/// <summary>
	/// Uses the same retry loop as AddStatusHandler, but with Delegate.Remove. Removing a handler
	/// that is not registered leaves the list unchanged.
	/// </summary>
	public void RemoveStatusHandler(DatabaseImporter.StatusChangedHandler handler)
	{
		DatabaseImporter.StatusChangedHandler current = this.statusChanged;
		DatabaseImporter.StatusChangedHandler previous;
		do
		{
			previous = current;
			DatabaseImporter.StatusChangedHandler reduced = (DatabaseImporter.StatusChangedHandler)Delegate.Remove(previous, handler);
			current = Interlocked.CompareExchange(ref this.statusChanged, reduced, previous);
		}
		while (current != previous);
	}

	/// <summary>
	/// Reads the area file with one line of lookahead and writes one row per logical record, where
	/// a record may span several physical lines. Returns false if the file is missing, if any
	/// exception occurs, or if any AddRow or SaveAdded result counts as negative.
	/// </summary>
	private bool ImportAreaFile(string path)
	{
		if (!File.Exists(path))
		{
			return false;
		}

		bool success = true;
		string[] columns = new string[]
		{
			StringTable.Get(1235700192),
			StringTable.Get(1235699734),
			StringTable.Get(1235699716),
			StringTable.Get(1235699722),
			StringTable.Get(1235699770),
			StringTable.Get(1235699754),
			StringTable.Get(1235699802),
			StringTable.Get(1235699786),
			StringTable.Get(1235699835),
			StringTable.Get(1235699860),
			StringTable.Get(1235699845),
			StringTable.Get(1235699894),
			StringTable.Get(1235699877)
		};
		object[] values = new object[columns.Length];
		// Both the ASCII and the full-width opening parenthesis split a name from its note.
		char[] brackets = new char[] { '(', '（' };
		string townKana = string.Empty;
		string town = string.Empty;
		// Counts how many lines have been merged into the pending record. Zero means no record is
		// pending.
		int continuation = 0;
		int recordCount = 0;
		int batchCount = 0;
		RowCounter results = new RowCounter();
		StreamReader reader = null;

		try
		{
			TableGateway writer = new TableGateway(this.kind, this.connectionString, StringTable.Get(1235697956));
			writer.LoadTable(StringTable.Get(1235697961));
			reader = new StreamReader(path, Encoding.GetEncoding(932));
			// An empty file leaves line null, so Split throws and the catch returns false.
			string line = reader.ReadLine();
			string nextLine;
			do
			{
				// Every 1000 added rows, pending rows are saved and window messages are pumped
				// with Application.DoEvents, keeping the current cursor across the call. The check
				// runs before the next row is added, so the first save covers rows 0 to 999.
				if (1000 <= batchCount)
				{
					this.OnStatus(StringTable.Get(1235697996) + recordCount.ToString(StringTable.Get(1235698053)));
					results.Record(writer.SaveAdded());
					Cursor cursor = Cursor.Current;
					Application.DoEvents();
					Cursor.Current = cursor;
					batchCount = 0;
				}

				string[] fields = line.Split(',');
				string[] nextFields;
				// At end of file the lookahead becomes an empty line plus the same number of empty
				// fields, which also ends the do-while loop.
				if (0 <= reader.Peek())
				{
					nextLine = reader.ReadLine();
					nextFields = nextLine.Split(',');
				}
				else
				{
					nextLine = string.Empty;
					nextFields = new string[fields.Length];
					for (int i = 0; i < fields.Length; i++)
					{
						nextFields[i] = string.Empty;
					}
				}
				for (int i = 0; i < fields.Length; i++)
				{
					fields[i] = fields[i].Trim('"').Trim();
					nextFields[i] = nextFields[i].Trim('"').Trim();
				}

				// A line flagged with the marker in field 12 is merged forward when its next line
				// has the same field 2. Example: three lines share field 2 and the first two are
				// flagged. They give one row whose town is the field 8 texts of all three joined,
				// and whose kana comes from the first line only.
				if (fields[12] == StringTable.Get(1235698057) && fields[2] == nextFields[2])
				{
					if (continuation == 0)
					{
						townKana = fields[5];
						town = fields[8];
					}
					else
					{
						town += fields[8];
					}
					continuation++;
				}
				else
				{
					if (0 < continuation)
					{
						town += fields[8];
					}
					else
					{
						townKana = fields[5];
						town = fields[8];
					}

					string kanaName = string.Empty;
					string kanaNote = string.Empty;
					string townName = string.Empty;
					string townNote = string.Empty;
					// Splitting only on opening brackets keeps any closing bracket in the note.
					// For example, "A(B)" gives name "A" and a note made of the prefix followed by
					// "B)". Text after a second opening bracket is dropped.
					string[] kanaParts = townKana.Split(brackets);
					string[] townParts = town.Split(brackets);
					if (1 < kanaParts.Length)
					{
						kanaName = kanaParts[0];
						kanaNote = StringTable.Get(1235698097) + kanaParts[1];
					}
					else
					{
						kanaName = townKana;
					}
					if (1 < townParts.Length)
					{
						townName = townParts[0];
						townNote = StringTable.Get(1235698105) + townParts[1];
					}
					else
					{
						townName = town;
					}
					// A town name equal to this table string clears both names, while both notes
					// are kept.
					if (townName == StringTable.Get(1235698082))
					{
						kanaName = string.Empty;
						townName = string.Empty;
					}

					// Column 0 is 1 for area rows and 2 for office rows. Column 1 is a per-file
					// sequence starting at 0, so the two imports repeat the same numbers.
					values[0] = 1;
					values[1] = recordCount.ToString();
					values[2] = fields[2];
					values[3] = fields[6];
					values[4] = fields[7];
					values[5] = townName;
					values[6] = townNote;
					values[7] = fields[3];
					values[8] = fields[4];
					values[9] = kanaName;
					values[10] = kanaNote;
					values[11] = string.Empty;
					values[12] = string.Empty;

					string key = fields[6] + fields[7] + townName;
					string value = string.Concat(fields[3], StringTable.Get(1235698117), fields[4], StringTable.Get(1235698117), kanaName);
					// On a duplicate key the first record's value is kept.
					if (!this.areaLookup.ContainsKey(key))
					{
						this.areaLookup.Add(key, value);
					}

					results.Record(writer.AddRow(columns, values, false));
					townKana = string.Empty;
					town = string.Empty;
					recordCount++;
					batchCount++;
					continuation = 0;
				}
				// The lookahead becomes the current line. The loop ends once it is empty, which
				// happens at end of file and also at a blank line.
				line = nextLine;
			}
			while (nextLine != string.Empty);
			// Saves the final partial batch.
			results.Record(writer.SaveAdded());
		}
		catch
		{
			success = false;
		}
		finally
		{
			if (reader != null)
			{
				reader.Close();
				reader.Dispose();
			}
		}

		GC.Collect();
		if (0 < results.GetNegativeCount())
		{
			success = false;
		}
		return success;
	}

	/// <summary>
	/// Writes one row per line into the same table as the area import, using the same batching and
	/// success rules as ImportAreaFile. Columns 7 to 9 are filled from areaLookup when a match is
	/// found.
	/// </summary>
	private bool ImportOfficeFile(string path)
	{
		if (!File.Exists(path))
		{
			return false;
		}

		bool success = true;
		string[] columns = new string[]
		{
			StringTable.Get(1235700192),
			StringTable.Get(1235699734),
			StringTable.Get(1235699716),
			StringTable.Get(1235699722),
			StringTable.Get(1235699770),
			StringTable.Get(1235699754),
			StringTable.Get(1235699802),
			StringTable.Get(1235699786),
			StringTable.Get(1235699835),
			StringTable.Get(1235699860),
			StringTable.Get(1235699845),
			StringTable.Get(1235699894),
			StringTable.Get(1235699877)
		};
		object[] values = new object[columns.Length];
		int recordCount = 0;
		int batchCount = 0;
		RowCounter results = new RowCounter();
		StreamReader reader = null;

		try
		{
			TableGateway writer = new TableGateway(this.kind, this.connectionString, StringTable.Get(1235697956));
			writer.LoadTable(StringTable.Get(1235697961));
			reader = new StreamReader(path, Encoding.GetEncoding(932));
			while (0 <= reader.Peek())
			{
				if (1000 <= batchCount)
				{
					this.OnStatus(StringTable.Get(1235698125) + recordCount.ToString(StringTable.Get(1235698053)));
					results.Record(writer.SaveAdded());
					Cursor cursor = Cursor.Current;
					Application.DoEvents();
					Cursor.Current = cursor;
					batchCount = 0;
				}

				string line = reader.ReadLine();
				string[] fields = line.Split(',');
				for (int i = 0; i < fields.Length; i++)
				{
					fields[i] = fields[i].Trim('"').Trim();
				}

				values[0] = 2;
				values[1] = recordCount.ToString();
				values[2] = fields[7];
				values[3] = fields[3];
				values[4] = fields[4];
				values[5] = fields[5];
				values[6] = fields[6];
				values[7] = string.Empty;
				values[8] = string.Empty;
				values[9] = string.Empty;
				values[10] = string.Empty;
				values[11] = fields[2];
				values[12] = fields[1];

				// The key first joins fields 3, 4 and 5. If that is not found, it falls back to
				// fields 3 and 4 alone, which matches area entries whose town name was cleared to
				// empty.
				string key = fields[3] + fields[4] + fields[5];
				if (!this.areaLookup.ContainsKey(key))
				{
					key = fields[3] + fields[4];
				}
				if (this.areaLookup.ContainsKey(key))
				{
					// The stored value is split on commas and used only if it yields exactly three
					// parts. Otherwise columns 7 to 9 stay empty.
					string[] kanaParts = this.areaLookup[key].ToString().Split(',');
					if (kanaParts.Length == 3)
					{
						values[7] = kanaParts[0];
						values[8] = kanaParts[1];
						values[9] = kanaParts[2];
					}
				}

				results.Record(writer.AddRow(columns, values, false));
				recordCount++;
				batchCount++;
			}
			results.Record(writer.SaveAdded());
		}
		catch
		{
			success = false;
		}
		finally
		{
			if (reader != null)
			{
				reader.Close();
				reader.Dispose();
			}
		}

		GC.Collect();
		if (0 < results.GetNegativeCount())
		{
			success = false;
		}
		return success;
	}

	/// <summary>
	/// Handlers run synchronously on the thread that calls BuildDatabase, before the build
	/// continues.
	/// </summary>
	private void OnStatus(string message)
	{
		if (this.statusChanged != null)
		{
			this.statusChanged(this, new DatabaseImporter.StatusEventArgs(message));
		}
	}
}
