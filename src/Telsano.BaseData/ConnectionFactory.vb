Imports System.Data.Common
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.SqlServerCe
Imports System.Data.SQLite

''' <summary>
''' データベースの種類ごとに接続オブジェクトとデータベース制御クラスを生成するクラス
''' </summary>
Public NotInheritable Class ConnectionFactory

    ''' <summary>
    ''' Each of the five Create methods below maps the same kinds to the same provider family.
    ''' DbAccess builds its connection, command and adapter from one kind through them, so a new
    ''' kind must be added to all five alike or the objects will not match.
    ''' </summary>
    Public Shared Function CreateConnection(ByVal kind As DatabaseKind) As DbConnection
        Select Case kind
            Case DatabaseKind.SQLite
                Return New SQLiteConnection
            Case DatabaseKind.SqlServer
                Return New SqlConnection
            Case DatabaseKind.SqlServerCompact
                Return New SqlCeConnection
            ' JetDatabase and OleDb share the OLE DB classes. The two kinds differ only in
            ' CreateProvider, where JetDatabase gets an AccessDatabase.
            Case DatabaseKind.JetDatabase, DatabaseKind.OleDb
                Return New OleDbConnection
            Case DatabaseKind.ODBC
                Return New OdbcConnection
        End Select
        ' Every DatabaseKind member has a case, so Nothing comes back only for a number cast to
        ' DatabaseKind that names no member.
        Return Nothing
    End Function

    ''' <summary>
    ''' The command is returned without a connection, and DbAccess attaches its own connection after
    ''' creating both.
    ''' </summary>
    Public Shared Function CreateCommand(ByVal kind As DatabaseKind) As DbCommand
        Select Case kind
            Case DatabaseKind.SQLite
                Return New SQLiteCommand
            Case DatabaseKind.SqlServer
                Return New SqlCommand
            Case DatabaseKind.SqlServerCompact
                Return New SqlCeCommand
            Case DatabaseKind.JetDatabase, DatabaseKind.OleDb
                Return New OleDbCommand
            Case DatabaseKind.ODBC
                Return New OdbcCommand
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' The adapter is returned without a SelectCommand, and DbAccess assigns its shared command
    ''' before each fill.
    ''' </summary>
    Public Shared Function CreateDataAdapter(ByVal kind As DatabaseKind) As DbDataAdapter
        Select Case kind
            Case DatabaseKind.SQLite
                Return New SQLiteDataAdapter
            Case DatabaseKind.SqlServer
                Return New SqlDataAdapter
            Case DatabaseKind.SqlServerCompact
                Return New SqlCeDataAdapter
            Case DatabaseKind.JetDatabase, DatabaseKind.OleDb
                Return New OleDbDataAdapter
            Case DatabaseKind.ODBC
                Return New OdbcDataAdapter
        End Select
        Return Nothing
    End Function

    Public Shared Function CreateParameter(ByVal kind As DatabaseKind) As DbParameter
        Select Case kind
            Case DatabaseKind.SQLite
                Return New SQLiteParameter
            Case DatabaseKind.SqlServer
                Return New SqlParameter
            Case DatabaseKind.SqlServerCompact
                Return New SqlCeParameter
            Case DatabaseKind.JetDatabase, DatabaseKind.OleDb
                Return New OleDbParameter
            Case DatabaseKind.ODBC
                Return New OdbcParameter
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns an empty builder of the kind's own type, so keys set on it follow that provider's
    ''' connection-string rules.
    ''' </summary>
    Public Shared Function CreateConnectionStringBuilder(ByVal kind As DatabaseKind) As DbConnectionStringBuilder
        Select Case kind
            Case DatabaseKind.SQLite
                Return New SQLiteConnectionStringBuilder
            Case DatabaseKind.SqlServer
                Return New SqlConnectionStringBuilder
            Case DatabaseKind.SqlServerCompact
                Return New SqlCeConnectionStringBuilder
            Case DatabaseKind.JetDatabase, DatabaseKind.OleDb
                Return New OleDbConnectionStringBuilder
            Case DatabaseKind.ODBC
                Return New OdbcConnectionStringBuilder
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' SQL Server のデータベース制御クラスを生成する
    ''' </summary>
    ''' <param name="systemConnectionString">サーバーに接続する文字列</param>
    ''' <param name="connectionString">対象データベースの接続文字列</param>
    Public Shared Function CreateProvider(ByVal systemConnectionString As String, ByVal connectionString As String) As DatabaseProvider
        ' SQL Server takes two strings, one for the server and one for the target database, so it
        ' has this overload instead of a case in the kind-based one.
        Return New SqlServerDatabase(systemConnectionString, connectionString)
    End Function

    ''' <summary>
    ''' ファイル型データベースの制御クラスを生成する
    ''' </summary>
    Public Shared Function CreateProvider(ByVal kind As DatabaseKind, ByVal connectionString As String) As DatabaseProvider
        ' Only the file-based kinds have a provider here, and SqlServer, ODBC and OleDb fall
        ' through to Nothing.
        Select Case kind
            Case DatabaseKind.SQLite
                Return New SQLiteProvider(connectionString)
            Case DatabaseKind.SqlServerCompact
                Return New SqlCeDatabase(connectionString)
            Case DatabaseKind.JetDatabase
                ' AccessDatabase rethrows a bad connection string as a general exception, so this
                ' call can throw instead of returning Nothing.
                Return New AccessDatabase(connectionString)
        End Select
        Return Nothing
    End Function

End Class
