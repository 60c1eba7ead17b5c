''' <summary>
''' データベースの種類。別名は同じ値の種類を指す。
''' </summary>
Public Enum DatabaseKind
    SQLite
    SqlServer
    SqlServerCompact
    JetDatabase
    ODBC
    OleDb

    SQLITE3 = SQLite
    SQLCLIENT = SqlServer
    SQLDb = SqlServer
    SQLCeDb = SqlServerCompact
    AccessDb = JetDatabase
    Jet = JetDatabase
    Access = JetDatabase
End Enum
