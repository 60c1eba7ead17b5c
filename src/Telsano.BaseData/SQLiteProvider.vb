' Manages one SQLite database file whose path is taken from a connection string. The constructor
' checks the string by assigning it to an SQLiteConnection, pulls the path out with a regular
' expression and strips surrounding single quotes; any failure there becomes a new Exception with
' a fixed message. Exists, Create and Delete then act on that path alone, while Compact opens the
' database through DbAccess with the full string and runs one fixed command.
Imports System.Data.SQLite
Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>SQLiteのデータベースファイルを管理する</summary>
Public NotInheritable Class SQLiteProvider
    Inherits DatabaseProvider

    ''' <summary>SQLite接続</summary>
    Private sqliteConnection As SQLiteConnection

    ''' <summary>DB接続文字列</summary>
    Private connectionString As String

    ''' <summary>データベースファイルのパス</summary>
    Private databasePath As String

    ''' <summary>コンストラクタ</summary>
    ''' <paramref name="connectionText">接続文字列</paramref>
    Public Sub New(ByVal connectionText As String)
        Me.sqliteConnection = New SQLiteConnection()
        Me.connectionString = connectionText
        Dim pattern As String
        Try
            Me.sqliteConnection.ConnectionString = Me.connectionString
            pattern = StringResources.la(-1317558084)
            ' When the pattern does not match, Value is an empty string, so the path becomes empty
            ' without any exception.
            Me.databasePath = Regex.Match(Me.connectionString, pattern).Value
            Me.databasePath = Me.databasePath.Trim("'"c)
        Catch ex As Exception
            Throw New Exception(StringResources.la(-1317556916))
        End Try
    End Sub

    ''' <summary>データベースファイルのパス</summary>
    Public ReadOnly Property DatabasePathValue() As String
        Get
            Return Me.databasePath
        End Get
    End Property

    ''' <summary>データベースファイルが存在するか確認する</summary>
    Public Overrides Function Exists() As Boolean
        Return File.Exists(Me.databasePath)
    End Function

    ''' <summary>データベースファイルを作成する</summary>
    Public Overrides Function Create() As Boolean
        ' An existing file is never overwritten; Create reports False instead.
        If File.Exists(Me.databasePath) Then
            Return False
        End If

        Try
            SQLiteConnection.CreateFile(Me.databasePath)
        Catch
            Return False
        End Try

        Return True
    End Function

    ''' <summary>データベースファイルを削除する</summary>
    Public Overrides Function Delete() As Boolean
        Dim ret As Boolean
        Try
            ' File.Delete does not throw for a missing file, so deleting a database that does not
            ' exist still returns True.
            File.Delete(Me.databasePath)
            ret = True
        Catch
            ret = False
        End Try
        Return ret
    End Function

    ''' <summary>データベースを最適化する</summary>
    Public Overrides Function Compact() As Boolean
        Dim ret As Boolean
        Try
            Dim access As New DbAccess(DatabaseKind.SQLite, Me.connectionString)
            access.ExecuteCommand(StringResources.la(-1317558058), True)
            ret = True
        Catch
            ret = False
        End Try
        Return ret
    End Function

End Class
