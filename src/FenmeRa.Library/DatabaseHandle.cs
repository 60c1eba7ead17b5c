/// <summary>
/// A database on a server, handled by name: existence check, create, drop and detach.
/// </summary>
public abstract class DatabaseHandle
{
	public abstract string GetServerName();

	public abstract bool DatabaseExists();

	public abstract bool CreateDatabase();

	public abstract bool DropDatabase();

	public abstract bool DetachDatabase();
}
