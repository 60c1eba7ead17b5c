/*
 * Holds the chosen database engine and two connection strings, which start empty rather than null.
 */
using Telsano.Data;

namespace FenmeRa
{
    public class AppSettings
    {
        public AwDatabaseType DatabaseType;
        public string SqlSysDatabaseConnectionString = string.Empty;
        public string SqlYubinDatabaseConnectionString = string.Empty;
    }
}
