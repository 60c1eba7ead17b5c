/*
 * Manages a SQL Server database through two SqlConnection objects built from two connection
 * strings. The constructor only assigns the strings and turns any rejection into an exception
 * carrying a StringTable message. The exists, create, drop and detach operations each build SQL by
 * appending databaseConnection's Database name and run it on masterConnection. That connection is
 * opened for the single command and closed in finally. Each of the four returns false on any
 * exception instead of throwing.
 */
using System;
using System.Windows.Forms;
using System.Data;
using System.Data.SQLite;
using System.Data.SqlClient;
using System.Data.SqlServerCe;

public sealed class SqlDatabase : DatabaseHandle
{
	/// <summary>
	/// Used only by masterConnection, which runs every command in this class.
	/// </summary>
	private string masterConnectionString;
	private string databaseConnectionString;

	private SqlConnection masterConnection = new SqlConnection();
	private SqlConnection databaseConnection = new SqlConnection();

	public SqlDatabase(string masterSettings, string databaseSettings)
	{
		masterConnectionString = masterSettings;
		databaseConnectionString = databaseSettings;
		try
		{
			masterConnection.ConnectionString = masterConnectionString;
			databaseConnection.ConnectionString = databaseConnectionString;
		}
		catch
		{
			throw new Exception(StringTable.Get(1235705649));
		}
	}

	public override string GetServerName()
	{
		// Read from the second connection string's settings; no connection is opened.
		return databaseConnection.DataSource;
	}

	public string GetDatabaseName()
	{
		return databaseConnection.Database;
	}

	/// <summary>
	/// Returns true only when the scalar is exactly 1. A count of 0, a null or non-int result, or
	/// any failure gives false.
	/// </summary>
	public override bool DatabaseExists()
	{
		bool result = false;
		string sql = StringTable.Get(1235698671) + databaseConnection.Database + StringTable.Get(1235703560);
		SqlCommand command = new SqlCommand(sql, masterConnection);
		try
		{
            masterConnection.Open();
            int count = (int)command.ExecuteScalar();
			if (count == 1)
			{
				result = true;
			}
		}
		catch
		{
			result = false;
		}
		finally
		{
			if (masterConnection.State == ConnectionState.Open)
			{
				masterConnection.Close();
			}
		}
		return result;
	}

    public override bool CreateDatabase()
	{
		bool result = true;
		string sql = StringTable.Get(1235698213) + databaseConnection.Database;
		SqlCommand command = new SqlCommand(sql, masterConnection);
		try
		{
            masterConnection.Open();
			command.ExecuteNonQuery();
		}
		catch
		{
			result = false;
		}
		finally
		{
			if (masterConnection.State == ConnectionState.Open)
			{
				masterConnection.Close();
			}
		}
		return result;
	}

	/// <summary>
	/// Clearing pools first releases pooled connections, which can otherwise keep the database in
	/// use and make the drop fail.
	/// </summary>
	public override bool DropDatabase()
	{
		bool result = true;
		SqlConnection.ClearAllPools();
		string sql = StringTable.Get(1235698268) + databaseConnection.Database;
		SqlCommand command = new SqlCommand(sql, masterConnection);
		try
		{
            masterConnection.Open();
			command.ExecuteNonQuery();
		}
		catch
		{
			result = false;
		}
		finally
		{
			if (masterConnection.State == ConnectionState.Open)
			{
				masterConnection.Close();
			}
		}
		return result;
	}

	/// <summary>
	/// Works like DropDatabase except that the SQL takes a trailing StringTable fragment and pools
	/// are not cleared first.
	/// </summary>
	public override bool DetachDatabase()
	{
		bool result = true;
		string sql = StringTable.Get(1235698249) + databaseConnection.Database + StringTable.Get(1235700587);
		SqlCommand command = new SqlCommand(sql, masterConnection);
		try
		{
            masterConnection.Open();
			command.ExecuteNonQuery();
		}
		catch
		{
			result = false;
		}
		finally
		{
			if (masterConnection.State == ConnectionState.Open)
			{
				masterConnection.Close();
			}
		}
		return result;
	}
}
