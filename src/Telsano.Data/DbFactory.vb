' Maps AwDatabaseType to concrete ADO.NET provider objects from the System.Data.SQLite library.
' Every factory method has the same shape: the SQLite branch returns a new object, and the other
' enum members throw an Exception with the message 未対応. DbAccess builds its connection, command
' and adapter through these methods. CreateDatabase wraps a connection string in an
' SQLiteDatabase.
Imports System.Data.Common

''' <summary>
''' 各種Databaseクラスをオブジェクト生成するクラス
''' </summary>
Public NotInheritable Class DbFactory

#Region "CreateDatabase"
    ''' <summary>
    ''' DatabaseBaseオブジェクトを生成する
    ''' </summary>
    Public Shared Function CreateDatabase(ByVal databaseType As AwDatabaseType, ByVal connectionString As String) As DatabaseBase
        ' The SQLite result parses the file path from the connection string in its own
        ' constructor. A malformed string can therefore throw from this call.
        Select Case databaseType
            Case AwDatabaseType.SQLite
                Return New SQLiteDatabase(connectionString)

            Case AwDatabaseType.SqlServer
                ' As in every method here, an unsupported type fails at once with a plain
                ' Exception rather than returning Nothing.
                Throw New Exception("未対応")

            Case AwDatabaseType.SqlServerCompact
                Throw New Exception("未対応")

            Case AwDatabaseType.JetDatabase
                Throw New Exception("未対応")

        End Select
    End Function

    ''' <summary>
    ''' DatabaseBaseオブジェクトを生成する
    ''' </summary>
    Public Shared Function CreateDatabase(ByVal databaseDll As String, ByVal connectionString As String) As DatabaseBase
        ' Throws for every DLL name and connection string, so only the AwDatabaseType overload
        ' produces a database object.
        Throw New Exception("未対応")
    End Function
#End Region


#Region "CreateDb～"
    ''' <summary>
    ''' DbConnectionオブジェクトを生成して返す
    ''' </summary>
    Public Shared Function CreateConnection(ByVal databaseType As AwDatabaseType) As DbConnection
        ' SQLite is the only provider that returns an object. Listed providers throw, and a value
        ' outside AwDatabaseType returns Nothing.
        Select Case databaseType
            Case AwDatabaseType.SQLite
                Return New System.Data.SQLite.SQLiteConnection

            Case AwDatabaseType.SqlServer
                Throw New Exception("未対応")

            Case AwDatabaseType.SqlServerCompact
                Throw New Exception("未対応")

            Case AwDatabaseType.JetDatabase
                Throw New Exception("未対応")

        End Select
    End Function

    ''' <summary>
    ''' The adapter is returned without a SelectCommand. DbAccess assigns one before each fill call.
    ''' </summary>
    Public Shared Function CreateDataAdapter(ByVal databaseType As AwDatabaseType) As DbDataAdapter
        Select Case databaseType
            Case AwDatabaseType.SQLite
                Return New System.Data.SQLite.SQLiteDataAdapter

            Case AwDatabaseType.SqlServer
                Throw New Exception("未対応")

            Case AwDatabaseType.SqlServerCompact
                Throw New Exception("未対応")

            Case AwDatabaseType.JetDatabase
                Throw New Exception("未対応")

        End Select
    End Function

    ''' <summary>
    ''' The command has no connection and no text yet. DbAccess binds it to its connection and sets
    ''' the text per call.
    ''' </summary>
    Public Shared Function CreateCommand(ByVal databaseType As AwDatabaseType) As DbCommand
        Select Case databaseType
            Case AwDatabaseType.SQLite
                Return New System.Data.SQLite.SQLiteCommand

            Case AwDatabaseType.SqlServer
                Throw New Exception("未対応")

            Case AwDatabaseType.SqlServerCompact
                Throw New Exception("未対応")

            Case AwDatabaseType.JetDatabase
                Throw New Exception("未対応")

        End Select
    End Function

    ''' <summary>
    ''' Returned without a name or value, so the caller must set both before adding it to a command.
    ''' </summary>
    Public Shared Function CreateParameter(ByVal databaseType As AwDatabaseType) As DbParameter
        Select Case databaseType
            Case AwDatabaseType.SQLite
                Return New System.Data.SQLite.SQLiteParameter

            Case AwDatabaseType.SqlServer
                Throw New Exception("未対応")

            Case AwDatabaseType.SqlServerCompact
                Throw New Exception("未対応")

            Case AwDatabaseType.JetDatabase
                Throw New Exception("未対応")

        End Select
    End Function

    ''' <summary>
    ''' The builder is returned empty. Keys added to it decide the text that DbAccess and
    ''' SQLiteDatabase later receive as a connection string.
    ''' </summary>
    Public Shared Function CreateConnectionStringBuilder(ByVal databaseType As AwDatabaseType) As DbConnectionStringBuilder
        Select Case databaseType
            Case AwDatabaseType.SQLite
                Return New System.Data.SQLite.SQLiteConnectionStringBuilder

            Case AwDatabaseType.SqlServer
                Throw New Exception("未対応")

            Case AwDatabaseType.SqlServerCompact
                Throw New Exception("未対応")

            Case AwDatabaseType.JetDatabase
                Throw New Exception("未対応")

        End Select
    End Function
#End Region

End Class
