' Runs SQL text through one provider connection, one command and one data adapter, all created by
' DbFactory for the chosen database type. Each query method writes its text into the shared
' command. When needConnect is True, it opens a closed connection and closes it again in Finally.
' Failures come back as False or Nothing instead of exceptions. Callers passing needConnect False
' manage the connection themselves through Open and Close. Because the command is shared, each
' call replaces the previous CommandText.
Imports System.Data.Common
Imports System.Data.SQLite


''' <summary>
''' DB操作する便利クラス
''' </summary>
Public NotInheritable Class DbAccess

#Region "フィールド"
    ''' <summary>
    ''' Created once in the constructor. The command is bound to this connection there, and the
    ''' adapter gets the command as its SelectCommand on every fill call.
    ''' </summary>
    Private m_DbConnection As DbConnection
    Private m_DbCommand As DbCommand
    Private m_DbDataAdapter As DbDataAdapter
    Private m_connectionString As String
#End Region

#Region "コンストラクタ"
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="databaseType">DBメーカー</param>
    ''' <param name="connectionString">データベース接続文字列</param>
    Public Sub New(ByVal databaseType As AwDatabaseType, ByVal connectionString As String)
        ' DbFactory throws for every listed type except SQLite, so this constructor fails for
        ' them. For a value outside the enum it gets Nothing, and setting ConnectionString then
        ' throws.
        Me.m_DbConnection = DbFactory.CreateConnection(databaseType)
        Me.m_DbCommand = DbFactory.CreateCommand(databaseType)
        Me.m_DbDataAdapter = DbFactory.CreateDataAdapter(databaseType)

        Me.m_connectionString = connectionString
        Me.m_DbConnection.ConnectionString = Me.m_connectionString
        ' Binding the command once means every method below runs its SQL on this same connection.
        Me.m_DbCommand.Connection = Me.m_DbConnection
    End Sub
#End Region

#Region "DbHelper用関数"
    ''' <summary>
    ''' 接続先データベース名を返す
    ''' </summary>
    Public Function GetDatabaseName() As String
        Return Me.m_DbConnection.Database
    End Function

    ''' <summary>
    ''' 接続先データソース名を返す
    ''' </summary>
    Public Function GetDataSource() As String
        Return Me.m_DbConnection.DataSource
    End Function

    ''' <summary>
    ''' DB接続を試行する
    ''' </summary>
    ''' <returns>DB接続がオープンされればTrue、失敗すればFalseを返す</returns>
    Public Function Open() As Boolean
        Try
            ' Only a Closed connection is opened. Any other state, including one that is already
            ' Open, returns True without touching the connection.
            If Me.m_DbConnection.State = ConnectionState.Closed Then
                Me.m_DbConnection.Open()
            End If
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' コンストラクタで指定されたDB接続をクローズする
    ''' </summary>
    ''' <returns>処理が完了すればTrue、失敗すればFalseを返す</returns>
    Public Function Close() As Boolean
        Try
            ' Only an Open connection is closed. Closing an already closed connection returns
            ' True.
            If Me.m_DbConnection.State = ConnectionState.Open Then
                Me.m_DbConnection.Close()
            End If
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' SQLを実行し、その結果を引数で渡されたDataSetに格納する
    ''' </summary>
    ''' <param name="dataset">検索結果を格納するためのDataSetオブジェクト</param>
    ''' <param name="tableName">検索結果テーブル名</param>
    ''' <param name="commandText">実行するSQL</param>
    ''' <param name="needConnect">接続を必要とする際、自動で接続・切断を行う</param>
    ''' <returns>処理が完了すればTrue、失敗すればFalseを返す</returns>
    Public Function FillDataSet(ByVal dataset As DataSet, ByVal tableName As String, ByVal commandText As String, ByVal needConnect As Boolean) As Boolean
        Me.m_DbCommand.CommandText = commandText
        ' Both are set on every call so the adapter always uses the text of this call, not the
        ' text left by an earlier method.
        Me.m_DbDataAdapter.SelectCommand = Me.m_DbCommand

        Try
            ' With needConnect False and a closed connection, the adapter opens and closes the
            ' connection itself around each FillSchema and Fill call.
            If needConnect Then
                If Me.m_DbConnection.State = ConnectionState.Closed Then
                    Me.m_DbConnection.Open()
                End If
            End If

            ' FillSchema runs first so that the table named tableName has its columns, types and
            ' keys before Fill loads the rows into it. A table of that name already in the DataSet
            ' is reused.
            Me.m_DbDataAdapter.FillSchema(dataset, SchemaType.Mapped, tableName)
            Me.m_DbDataAdapter.Fill(dataset, tableName)

            Return True
        Catch
            Return False
        Finally
            ' Runs on success and on failure. With needConnect True the connection is closed even
            ' if the caller had opened it before this call.
            If needConnect Then
                If Me.m_DbConnection.State = ConnectionState.Open Then
                    Me.m_DbConnection.Close()
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' SQLを実行し、その結果を引数で渡されたDataTableに格納する
    ''' </summary>
    ''' <returns>処理が完了すればTrue、失敗すればFalseを返す</returns>
    Public Function FillDataTable(ByVal datatable As DataTable, ByVal commandText As String, ByVal needConnect As Boolean) As Boolean
        Me.m_DbCommand.CommandText = commandText
        Me.m_DbDataAdapter.SelectCommand = Me.m_DbCommand

        Try
            If needConnect Then
                If Me.m_DbConnection.State = ConnectionState.Closed Then
                    Me.m_DbConnection.Open()
                End If
            End If

            ' Same two steps as FillDataSet, applied to the given DataTable. On failure the table
            ' may stay without rows, which callers then treat as no result.
            Me.m_DbDataAdapter.FillSchema(datatable, SchemaType.Mapped)
            Me.m_DbDataAdapter.Fill(datatable)

            Return True
        Catch
            Return False
        Finally
            If needConnect Then
                If Me.m_DbConnection.State = ConnectionState.Open Then
                    Me.m_DbConnection.Close()
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' SQLを実行して、DataTableの形式（カラムのみ・レコードは格納されない）を取得する
    ''' </summary>
    ''' <param name="datatable">形式取得先のDataTable</param>
    ''' <param name="commandText">実行するSQL</param>
    ''' <param name="needConnect">接続を必要とする際、自動で接続・切断を行う</param>
    ''' <returns>処理が完了すればTrue、失敗すればFalseを返す</returns>
    Public Function FillSchemaTable(ByVal datatable As DataTable, ByVal commandText As String, ByVal needConnect As Boolean) As Boolean
        Me.m_DbCommand.CommandText = commandText
        Me.m_DbDataAdapter.SelectCommand = Me.m_DbCommand

        Try
            If needConnect Then
                If Me.m_DbConnection.State = ConnectionState.Closed Then
                    Me.m_DbConnection.Open()
                End If
            End If

            ' Only the schema step runs, so the table gets its columns but no rows.
            Me.m_DbDataAdapter.FillSchema(datatable, SchemaType.Mapped)

            Return True
        Catch
            Return False
        Finally
            If needConnect Then
                If Me.m_DbConnection.State = ConnectionState.Open Then
                    Me.m_DbConnection.Close()
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' SQLを実行する
    ''' </summary>
    ''' <param name="commandText">実行するSQL</param>
    ''' <param name="needConnect">接続を必要とする際、自動で接続・切断を行う</param>
    ''' <returns>処理が完了すればTrue、失敗すればFalseを返す</returns>
    Public Function ExecuteNonQuery(ByVal commandText As String, ByVal needConnect As Boolean) As Boolean
        ' The adapter is not involved here. The affected-row count is discarded, so True only
        ' means that no exception occurred.
        Me.m_DbCommand.CommandText = commandText

        Try
            If needConnect Then
                If Me.m_DbConnection.State = ConnectionState.Closed Then
                    Me.m_DbConnection.Open()
                End If
            End If

            Me.m_DbCommand.ExecuteNonQuery()
            Return True
        Catch
            Return False
        Finally
            If needConnect Then
                If Me.m_DbConnection.State = ConnectionState.Open Then
                    Me.m_DbConnection.Close()
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' クエリを実行し、結果として取れたカラムの先頭を返す
    ''' </summary>
    ''' <param name="commandText">実行するSQL</param>
    ''' <param name="needConnect">接続を必要とする際、自動で接続・切断を行う</param>
    ''' <returns>取得できた値。失敗すればNothingを返す。</returns>
    Public Function ExecuteScalar(ByVal commandText As String, ByVal needConnect As Boolean) As Object
        Me.m_DbCommand.CommandText = commandText

        Try
            If needConnect Then
                If Me.m_DbConnection.State = ConnectionState.Closed Then
                    Me.m_DbConnection.Open()
                End If
            End If

            ' The Finally block still closes the connection before this value reaches the caller.
            ' An empty result also yields Nothing, so callers cannot tell it apart from a failure.
            Return Me.m_DbCommand.ExecuteScalar

        Catch
            Return Nothing
        Finally
            If needConnect Then
                If Me.m_DbConnection.State = ConnectionState.Open Then
                    Me.m_DbConnection.Close()
                End If
            End If
        End Try
    End Function
#End Region


End Class
