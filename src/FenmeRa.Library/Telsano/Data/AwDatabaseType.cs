/*
 * Names the supported database engines; SQLite, being first, is the unset default.
 */
using System.Data.SQLite;
namespace Telsano.Data
{
    public enum AwDatabaseType
    {
        SQLite,
        SqlServer,
        SqlServerCompact,
        JetDatabase
    }
}
