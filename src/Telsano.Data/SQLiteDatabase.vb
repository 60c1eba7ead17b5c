' Implements DatabaseBase for a file-based SQLite database. The constructor keeps the connection
' string and extracts the file path from its Data Source part. The existence check, creation and
' deletion then work on that path through the file system. The connection test instead runs a
' command through a new DbAccess built from the full connection string.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Data.SQLite


Public NotInheritable Class SQLiteDatabase
    Inherits DatabaseBase

#Region "フィールド"
    Private m_sqliteConnection As SQLiteConnection = New SQLiteConnection
    Private m_connectionString As String
    Private m_dbFilePath As String
#End Region

#Region "コンストラクタ"
    Public Sub New(ByVal connectionString As String)
        Dim pattern As String

        Me.m_connectionString = connectionString

        Try
            Me.m_sqliteConnection.ConnectionString = Me.m_connectionString

            '   ファイルパスの抽出
            pattern = "Data Source\=([^;]+)"
            ' For example, "Data Source='C:\db\zip.db';Version=3" matches up to the semicolon, and
            ' the Trim below leaves C:\db\zip.db. Without a match, Groups(1).Value is an empty
            ' string, so no exception is raised and the path stays empty.
            Me.m_dbFilePath = Regex.Match(Me.m_connectionString, pattern).Groups(1).Value

            Me.m_dbFilePath = Me.m_dbFilePath.Trim("'"c)
        Catch
            ' Any failure in this block is replaced by one generic exception with a fixed message.
            Throw New Exception("DBファイルパスの取得に失敗しました")
        End Try
    End Sub
#End Region

#Region "プロパティ"
    Public Overrides ReadOnly Property ConnectionString() As String
        Get
            ' Returns the extracted file path, not the full connection string passed to the
            ' constructor.
            Return Me.m_dbFilePath
        End Get
    End Property
#End Region

#Region "パブリックメソッド"
    ''' <summary>
    ''' データーベース存在確認
    ''' </summary>
    Public Overrides Function Exists() As Boolean
        Return File.Exists(Me.m_dbFilePath)
    End Function

    ''' <summary>
    ''' データベースファイル生成
    ''' </summary>
    Public Overrides Function CreateDatabaseFile() As Boolean
        ' An existing file is left untouched and reported as False.
        If File.Exists(Me.m_dbFilePath) Then
            Return False
        End If

        Try
            SQLiteConnection.CreateFile(Me.m_dbFilePath)
        Catch
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' データベースファイル削除
    ''' </summary>
    Public Overrides Function DeleteDatabaseFile() As Boolean
        Try
            ' File.Delete does not throw for a missing file in an existing folder, so that case
            ' also gives True.
            File.Delete(Me.m_dbFilePath)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' データベースに対してコマンドを実行し、成功すればTrueを返す
    ''' </summary>
    Public Overrides Function CanConnect() As Boolean
        Try
            ' The Catch also covers a failure of the DbAccess constructor. With needConnect True,
            ' the connection is opened and closed within this single call.
            Dim hlpr As DbAccess = New DbAccess(AwDatabaseType.SQLite, Me.m_connectionString)
            hlpr.ExecuteNonQuery(ResourceText.hv(174638047), True)

            Return True
        Catch
            Return False
        End Try
    End Function
#End Region

End Class
