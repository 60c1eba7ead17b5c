Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Data.SqlServerCe
Imports System.Data.SQLite

Public Class ConnectionFactoryTests
    Inherits TempFiles

    ''' <summary>
    ''' Each row pairs a DatabaseKind with the five concrete provider types the factory must return
    ''' for it. Assert.IsType checks the exact type, so a subclass or a wrapper would fail.
    ''' </summary>
    <Theory>
    <InlineData(DatabaseKind.SQLite, GetType(SQLiteConnection), GetType(SQLiteCommand), GetType(SQLiteDataAdapter), GetType(SQLiteParameter), GetType(SQLiteConnectionStringBuilder))>
    <InlineData(DatabaseKind.SqlServer, GetType(SqlConnection), GetType(SqlCommand), GetType(SqlDataAdapter), GetType(SqlParameter), GetType(SqlConnectionStringBuilder))>
    <InlineData(DatabaseKind.SqlServerCompact, GetType(SqlCeConnection), GetType(SqlCeCommand), GetType(SqlCeDataAdapter), GetType(SqlCeParameter), GetType(SqlCeConnectionStringBuilder))>
    <InlineData(DatabaseKind.ODBC, GetType(OdbcConnection), GetType(OdbcCommand), GetType(OdbcDataAdapter), GetType(OdbcParameter), GetType(OdbcConnectionStringBuilder))>
    Public Sub EachKindGivesItsProvidersObjects(ByVal kind As DatabaseKind, ByVal connection As Type, ByVal command As Type, ByVal adapter As Type, ByVal parameter As Type, ByVal builder As Type)
        Assert.IsType(connection, ConnectionFactory.CreateConnection(kind))
        Assert.IsType(command, ConnectionFactory.CreateCommand(kind))
        Assert.IsType(adapter, ConnectionFactory.CreateDataAdapter(kind))
        Assert.IsType(parameter, ConnectionFactory.CreateParameter(kind))
        Assert.IsType(builder, ConnectionFactory.CreateConnectionStringBuilder(kind))
    End Sub

    <Fact>
    Public Sub OleDbConnectionsThrowUnderMonoAndAnUnknownKindGivesNothing()
        ' For OleDb, only the connection and the connection string builder throw
        ' NotImplementedException. The command, adapter and parameter are still built, so these
        ' can be made for OleDb without a connection.
        Assert.Throws(Of NotImplementedException)(Function() ConnectionFactory.CreateConnection(DatabaseKind.OleDb))
        Assert.Throws(Of NotImplementedException)(Function() ConnectionFactory.CreateConnectionStringBuilder(DatabaseKind.OleDb))
        Assert.IsType(Of OleDb.OleDbCommand)(ConnectionFactory.CreateCommand(DatabaseKind.OleDb))
        Assert.IsType(Of OleDb.OleDbDataAdapter)(ConnectionFactory.CreateDataAdapter(DatabaseKind.OleDb))
        Assert.IsType(Of OleDb.OleDbParameter)(ConnectionFactory.CreateParameter(DatabaseKind.OleDb))
        ' Here 99 is taken as a kind the factory does not handle, and every factory method then
        ' returns Nothing rather than throwing, so callers must check the result for Nothing.
        Dim unknown As DatabaseKind = CType(99, DatabaseKind)
        Assert.Null(ConnectionFactory.CreateConnection(unknown))
        Assert.Null(ConnectionFactory.CreateCommand(unknown))
        Assert.Null(ConnectionFactory.CreateDataAdapter(unknown))
        Assert.Null(ConnectionFactory.CreateParameter(unknown))
        Assert.Null(ConnectionFactory.CreateConnectionStringBuilder(unknown))
    End Sub

    <Fact>
    Public Sub CreateProviderGivesEachKindsProvider()
        ' The overload that takes two connection strings and no kind yields a SqlServerDatabase.
        Assert.IsType(Of SqlServerDatabase)(ConnectionFactory.CreateProvider("Data Source=127.0.0.1;Initial Catalog=master", "Data Source=127.0.0.1;Initial Catalog=postal"))
        Assert.IsType(Of SQLiteProvider)(ConnectionFactory.CreateProvider(DatabaseKind.SQLite, "Data Source=" & m_path))
        ' The compact provider is kept in a variable so that Create can be run on it. Create must
        ' return True and leave a file at m_path, which TempFiles deletes afterwards.
        Dim compact As DatabaseProvider = ConnectionFactory.CreateProvider(DatabaseKind.SqlServerCompact, "Data Source=" & m_path)
        Assert.IsType(Of SqlCeDatabase)(compact)
        Assert.True(compact.Create())
        Assert.True(File.Exists(m_path))
        ' AccessDatabase builds its OleDbConnection before anything else.
        Assert.Throws(Of NotImplementedException)(Function() ConnectionFactory.CreateProvider(DatabaseKind.JetDatabase, "Data Source=" & m_path))
        ' With a single connection string, the SqlServer kind gives Nothing, so in these tests a
        ' SqlServerDatabase comes only from the two-string overload.
        Assert.Null(ConnectionFactory.CreateProvider(DatabaseKind.SqlServer, "Data Source=" & m_path))
    End Sub

End Class
