' Manages one SQL Server database through two connection strings. Commands run on m_Connection,
' while m_Connection_setting is never opened and only supplies the target's database name and data
' source. Each command text joins resource fragments with that database name. Every operation
' opens m_Connection, runs one command, closes the connection in Finally and returns False on any
' error.
Imports System.Data.SqlClient

''' <summary>
'''Microsoft SQLサーバを制御するためのクラス
''' </summary>
Public NotInheritable Class SqlServerDatabase

    Inherits DatabaseProvider


#Region "フィールド"


    ''' <summary>
    ''' Runs every command in this class.
    ''' </summary>
    Private ReadOnly m_Connection As New SqlConnection
    ''' <summary>
    ''' Only parsed for its Database and DataSource values.
    ''' </summary>
    Private ReadOnly m_Connection_setting As New SqlConnection

    Private m_CnnStr As String
    Private cnn_conStr As String

#End Region

#Region "コンストラクタ"

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="connectionString">接続文字列</param>
    ''' <param name="connectionString_setting">対象データベースの接続文字列</param>
    Public Sub New(ByVal connectionString As String, ByVal connectionString_setting As String)

        ' A rejected string for either connection raises an exception carrying the resource
        ' message.
        m_CnnStr = connectionString
        cnn_conStr = connectionString_setting

        Try
            m_Connection.ConnectionString = m_CnnStr
            m_Connection_setting.ConnectionString = cnn_conStr
        Catch
            Throw New Exception(My.Resources.ERROR_MESSAGE)
        End Try
    End Sub

#End Region

#Region "プロパティ"

#Region "DataSource"

    ''' <summary>
    ''' データソース
    ''' </summary>
    Public ReadOnly Property DataSource() As String
        Get
            Return m_Connection_setting.DataSource
        End Get
    End Property

#End Region

#Region "Database"

    ''' <summary>
    ''' データベース名
    ''' </summary>
    Public Function GetDatabaseName() As String
        Return m_Connection_setting.Database
    End Function

#End Region

#Region "ExistsDatabase"

    ''' <summary>
    ''' データベースが存在するか。
    ''' </summary>
    Public Overloads ReadOnly Property ExistsDatabase() As Boolean
        Get
            '指定されたデータベースがマスタデータに存在するか確認するコマンド

            Dim result As Boolean = False
            ' The command counts the target database in the server's catalog by name.
            Dim commandText = String.Concat(My.Resources.SQL_SELECT_DATABASE_ID, m_Connection_setting.Database, My.Resources.SQL_SELECT_DATABASE_ID_GATHER)
            Dim command As New SqlCommand(commandText, m_Connection)

            Try

                m_Connection.Open()

                ' An empty result gives Nothing, which CInt turns into 0 and so gives False. A
                ' DBNull value makes CInt throw, and the Catch turns that into False.
                Dim value As Integer = CInt(command.ExecuteScalar())

                ' Only a value of exactly 1 counts as existing.
                If value = 1 Then
                    result = True
                End If

            Catch
                result = False
            Finally
                If m_Connection.State = ConnectionState.Open Then
                    m_Connection.Close()
                End If
            End Try

            Return result
        End Get
    End Property

#End Region

    Public Overrides Function Exists() As Boolean
        Return Me.ExistsDatabase
    End Function

#End Region

#Region "データベースを作成する"

    ''' <summary>
    ''' Runs the create command for the target name on m_Connection, and any SQL error returns
    ''' False.
    ''' </summary>
    Public Overrides Function Create() As Boolean

        Dim result As Boolean = True
        Dim commandText As String = My.Resources.SQL_CREATE_BACKUP_DATABASE & m_Connection_setting.Database
        Dim command As New SqlCommand(commandText, m_Connection)

        Try
            m_Connection.Open()
            command.ExecuteNonQuery()
        Catch
            result = False
        Finally
            If m_Connection.State = ConnectionState.Open Then
                m_Connection.Close()
            End If
        End Try

        Return result

    End Function

#End Region

#Region "データベースを削除する"


    Public Overrides Function Delete() As Boolean

        Dim result As Boolean = True
        ' Empties every SqlClient connection pool first, so idle pooled connections are discarded
        ' before the command runs.
        SqlConnection.ClearAllPools()
        Dim commandText As String = My.Resources.SQL_DELETE_BACKUP_DATABASE & m_Connection_setting.Database
        Dim command As New SqlCommand(commandText, m_Connection)

        Try
            m_Connection.Open()
            command.ExecuteNonQuery()

        Catch
            result = False
        Finally

            If m_Connection.State = ConnectionState.Open Then
                m_Connection.Close()

            End If

        End Try

        Return result

    End Function

#End Region

#Region "データベースを圧縮する"


    ''' <summary>
    ''' The compact command wraps the database name between two resource fragments.
    ''' </summary>
    Public Overrides Function Compact() As Boolean


        Dim result As Boolean = True
        Dim commandText As String = My.Resources.SQL_COMPACT_DATABASE & m_Connection_setting.Database & My.Resources.SQL_COMPACT_DATABASE_GATHER
        Dim command As New SqlCommand(commandText, m_Connection)

        Try
            m_Connection.Open()
            command.ExecuteNonQuery()
        Catch
            result = False
        Finally
            If m_Connection.State = ConnectionState.Open Then
                m_Connection.Close()

            End If
        End Try

        Return result

    End Function

#End Region

End Class
