''' <summary>
''' データベースの種類。
''' </summary>
Public Enum DatabaseKind
    SQLite
    SqlServer
    SqlServerCompact
    JetDatabase
    ODBC
    OleDb
End Enum
