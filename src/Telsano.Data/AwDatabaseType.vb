''' <summary>
''' リレーショナルデータベースのタイプを列挙します。
''' </summary>
Public Enum AwDatabaseType
    ''' <summary>SQLite</summary>
    SQLite
    ''' <summary>Microsoft SQL Server</summary>
    SqlServer
    ''' <summary>Microsoft SQL Server Compact</summary>
    SqlServerCompact
    ''' <summary>Microsoft Jet Database</summary>
    JetDatabase
End Enum
