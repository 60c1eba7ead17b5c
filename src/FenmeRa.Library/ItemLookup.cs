/*
 * Looks up address records through DbAccess by code, by prefix, by name, by alias or by keyword.
 * The constructor runs CheckDatabase once, and its result in ready gates every search. A search
 * returns null when not ready or when its cleaned input is empty. Otherwise it builds one SQL
 * string from StringTable fragments around the escaped input, fills a DataTable, may narrow its
 * DefaultView with a RowFilter, and hands the view to ToRecords, which copies rows into
 * AddressRecord objects. CompleteCode is separate string work that merges a partial code onto a
 * base code.
 */
using System;
using System.Data;
using System.Data.OleDb;

public sealed class ItemLookup
{
	/// <summary>
	/// Picks between the two SQL variants in SearchByPrefix and SearchByName, and is passed to each
	/// DbAccess that is created.
	/// </summary>
	private DatabaseKind kind;
	private string connectionString;

	private DbAccess dbAccess;
	/// <summary>
	/// Holds the constructor's exception message; GetErrorMessage returns it only while dbAccess is
	/// null.
	/// </summary>
	private string accessError = String.Empty;
	/// <summary>
	/// Set once by the constructor from CheckDatabase; nothing later changes it.
	/// </summary>
	private bool ready = true;

	public ItemLookup(DatabaseKind databaseKind, string connectionString)
	{
		kind = databaseKind;
		this.connectionString = connectionString;
		// A failure here is kept for GetErrorMessage; whether the object is usable is decided by
		// CheckDatabase.
		try
		{
			dbAccess = new DbAccess(kind, connectionString);
		}
		catch (Exception error)
		{
			accessError = error.Message;
		}
		ready = CheckDatabase();
	}

	/// <summary>
	/// The one-argument overloads pass a limit of 0, which ToRecords treats as no cap.
	/// </summary>
	public AddressRecord[] SearchByCode(string value)
	{
		return SearchByCode(value, 0);
	}

	public AddressRecord[] SearchByCode(string value, int limit)
	{
		string code = value.Trim();
		if (!ready)
		{
			return null;
		}
		if (code == String.Empty)
		{
			return null;
		}
		// The first stripped fragment is the same one ToRecords inserts into each number, so a
		// number in that returned form loses it here.
		code = code.Replace(StringTable.Get(1235700848), String.Empty);
		code = code.Replace(StringTable.Get(1235700856), String.Empty);
		DataTable table = new DataTable();
		// No RowFilter follows this query, so the SQL alone decides which rows are returned.
		string sql = StringTable.Get(1235700833) + EscapeLiteral(code) + StringTable.Get(1235700913);
		dbAccess.FillDataTable(table, sql, true);
		DataView view = table.DefaultView;
		return ToRecords(view, limit);
	}

	public AddressRecord[] SearchByPrefix(string value)
	{
		return SearchByPrefix(value, 0);
	}

	public AddressRecord[] SearchByPrefix(string value, int limit)
	{
		string text = RemoveSymbols(value.Trim());
		string sql;
		string prefix = String.Empty;
		if (!ready)
		{
			return null;
		}
		if (text == String.Empty)
		{
			return null;
		}
		// Keeps the longest leading part of text that ends in any of the four matched characters.
		// If text has 5 characters and the 2nd and 4th match, prefix becomes the first 4. With no
		// match, prefix is only the first character.
		for (int index = 0; index < text.Length; index += 1)
		{
            string character;
            character = text.Substring(index, 1);
            if (character == StringTable.Get(1235700956) || character == StringTable.Get(1235700933) || character == StringTable.Get(1235700942) || character == StringTable.Get(1235700983))
			{
				prefix = text.Substring(0, index + 1);
			}
		}
		if (prefix == String.Empty)
		{
			prefix = text.Substring(0, 1);
		}
		DataTable table = new DataTable();
		if (kind == DatabaseKind.JetDatabase)
		{
			sql = StringTable.Get(1235700984) + EscapeLiteral(prefix) + StringTable.Get(1235700913);
		}
		else
		{
			sql = StringTable.Get(1235701618) + EscapeLiteral(prefix) + StringTable.Get(1235700913);
		}
		dbAccess.FillDataTable(table, sql, true);
		DataView view = table.DefaultView;
		// Retries the filter with text shortened by one character from the end until a row
		// matches. For 5 characters it tries lengths 5, 4, 3, 2 and 1. If none match, the
		// one-character filter stays in place, the view is empty and ToRecords returns null.
		for (int length = text.Length; 0 < length; length--)
		{
			view.RowFilter = StringTable.Get(1235701704) + text.Substring(0, length) + StringTable.Get(1235701755);
			if (0 < view.Count)
			{
				break;
			}
		}
		return ToRecords(view, limit);
	}

	public AddressRecord[] SearchByName(string value)
	{
		return SearchByName(value, 0);
	}

	public AddressRecord[] SearchByName(string value, int limit)
	{
		string text = RemoveSymbols(value.Trim());
		if (!ready)
		{
			return null;
		}
		if (text == String.Empty)
		{
			return null;
		}
		string sql;
		DataTable table = new DataTable();
		if (kind == DatabaseKind.JetDatabase)
		{
			sql = StringTable.Get(1235701740) + EscapeLiteral(text) + StringTable.Get(1235700913);
		}
		else
		{
			sql = StringTable.Get(1235701357) + EscapeLiteral(text) + StringTable.Get(1235700913);
		}
		dbAccess.FillDataTable(table, sql, true);
		DataView view = table.DefaultView;
		// The SQL fetches candidates for the escaped text, and this filter then narrows the view
		// further over those rows.
		view.RowFilter = StringTable.Get(1235701474) + text + StringTable.Get(1235701755);
		return ToRecords(view, limit);
	}

	public AddressRecord[] SearchByAlias(string value)
	{
		return SearchByAlias(value, 0);
	}

	public AddressRecord[] SearchByAlias(string value, int limit)
	{
		string text = RemoveSymbols(value.Trim());
		if (!ready)
		{
			return null;
		}
		if (text == String.Empty)
		{
			return null;
		}
		DataTable table = new DataTable();
		string sql = StringTable.Get(1235699998) + EscapeLiteral(text) + StringTable.Get(1235700913);
		dbAccess.FillDataTable(table, sql, true);
		DataView view = table.DefaultView;
		// As in SearchByName, the query fetches candidates and the RowFilter narrows them.
		view.RowFilter = StringTable.Get(1235700008) + text + StringTable.Get(1235701755);
		return ToRecords(view, limit);
	}

	public AddressRecord[] SearchByKeyword(string value)
	{
		return SearchByKeyword(value, 0);
	}

	public AddressRecord[] SearchByKeyword(string value, int limit)
	{
		string text = RemoveSymbols(value.Trim());
		if (!ready)
		{
			return null;
		}
		if (text == String.Empty)
		{
			return null;
		}
		DataTable table = new DataTable();
		string sql = StringTable.Get(1235700039) + EscapeLiteral(text) + StringTable.Get(1235700913);
		dbAccess.FillDataTable(table, sql, true);
		DataView view = table.DefaultView;
		// Same two-stage narrowing as SearchByAlias, with keyword-specific fragments.
		view.RowFilter = StringTable.Get(1235700114) + text + StringTable.Get(1235701755);
		return ToRecords(view, limit);
	}

	/// <summary>
	/// Finds the longest leading part of value that occurs anywhere in baseCode, not only at its
	/// end, and appends the rest of value. With baseCode 1234 and value 345, 34 is found, so
	/// overlap is 2 and the result is 12345. With no overlap the whole value is appended.
	/// </summary>
	public string CompleteCode(string value, string baseCode)
	{
		string text = value.Trim();
		string start = baseCode.Trim();
		int overlap = 0;
		for (int length = text.Length; 0 < length; length--)
		{
			string part = text.Substring(0, length);
			int position = start.IndexOf(part);
			if (0 <= position)
			{
				overlap = length;
				break;
			}
		}
		return start + text.Substring(overlap);
	}

	public string GetErrorMessage()
	{
		return dbAccess == null ? accessError : dbAccess.GetErrorMessage();
	}

	public bool IsReady()
	{
		return ready;
	}

	/// <summary>
	/// Checks with a fresh DbAccess, not the dbAccess field. A blank connection string fails at
	/// once. Otherwise the query must succeed and its first row must hold two expected values in
	/// two columns. Any exception is caught and gives false, including a missing first row after a
	/// failed or empty fill.
	/// </summary>
	private bool CheckDatabase()
	{
		bool result = true;
		if (connectionString.Trim() == String.Empty)
		{
			result = false;
		}
		else
		{
			try
			{
				DataTable table = new DataTable();
				string sql = StringTable.Get(1235700106);
				DbAccess access = new DbAccess(kind, connectionString);
				if (!access.FillDataTable(table, sql, true))
				{
					result = false;
				}
				string first = table.Rows[0][StringTable.Get(1235700141)].ToString();
				if (first != StringTable.Get(1235700188))
				{
					result = false;
				}
				string second = table.Rows[0][StringTable.Get(1235700162)].ToString();
				if (second != StringTable.Get(1235700220))
				{
					result = false;
				}
			}
			catch
			{
				result = false;
			}
		}
		return result;
	}

	private AddressRecord[] ToRecords(DataView view, int limit)
	{
		AddressRecord[] records;
		int count = view.Count;
		// A positive limit below the row count caps the result; zero or a negative limit keeps all
		// rows. No rows gives null, not an empty array.
		if (0 < limit && limit < view.Count)
		{
			count = limit;
		}
		if (view != null && 0 < count)
		{
			records = new AddressRecord[count];
			for (int index = 0; index < count; index += 1)
			{
				records[index] = new AddressRecord();
			}
		}
		else
		{
			return null;
		}
		// Each column value is trimmed before it is stored.
		for (int row = 0; row < count; row += 1)
		{
			records[row].SetShubetsu(view[row][StringTable.Get(1235700192)].ToString().Trim());
			records[row].SetRenban(view[row][StringTable.Get(1235699734)].ToString().Trim());
			// A trimmed code shorter than three characters is kept as it is, since Insert needs three.
			string number = view[row][StringTable.Get(1235699716)].ToString().Trim();
			// For 1234567 this gives the first three characters, then the StringTable fragment,
			// then 4567.
			records[row].SetNumber(number.Length < 3 ? number : number.Insert(3, StringTable.Get(1235700848)));
			records[row].SetTodofuKanji(view[row][StringTable.Get(1235699722)].ToString().Trim());
			records[row].SetShikuchosonKanji(view[row][StringTable.Get(1235699770)].ToString().Trim());
			records[row].SetTyoikikaKanji(view[row][StringTable.Get(1235699754)].ToString().Trim());
			records[row].SetBiruKanji(view[row][StringTable.Get(1235699802)].ToString().Trim());
			records[row].SetTodofuKana(view[row][StringTable.Get(1235699786)].ToString().Trim());
			records[row].SetShikuchosonKana(view[row][StringTable.Get(1235699835)].ToString().Trim());
			records[row].SetTyoikikaKana(view[row][StringTable.Get(1235699860)].ToString().Trim());
			records[row].SetBiruKana(view[row][StringTable.Get(1235699845)].ToString().Trim());
			records[row].SetShinjikicho(view[row][StringTable.Get(1235699894)].ToString().Trim());
			records[row].SetShinjikichoKana(view[row][StringTable.Get(1235699877)].ToString().Trim());
		}
		return records;
	}

	/// <summary>
	/// The prefix, name, alias and keyword searches apply this before their empty check, so input
	/// made only of these four fragments returns null.
	/// </summary>
	private string RemoveSymbols(string value)
	{
		string text = value;
		text = text.Replace(StringTable.Get(1235705374), String.Empty);
		text = text.Replace(StringTable.Get(1235705350), String.Empty);
		text = text.Replace(StringTable.Get(1235699925), String.Empty);
		text = text.Replace(StringTable.Get(1235699933), String.Empty);
		return text;
	}

	/// <summary>
	/// Doubles single quotes so the value stays inside a single-quoted SQL literal; ab'c becomes
	/// ab''c.
	/// </summary>
	private static string EscapeLiteral(string value)
	{
		return value.Replace("'", "''");
	}
}
