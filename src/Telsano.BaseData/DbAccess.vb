' Wraps one ADO.NET connection, command and data adapter, each made by ConnectionFactory for the
' given DatabaseKind and sharing the connection set up in the constructor. Every query method
' writes its SQL into the one shared command, so calls on one instance must not overlap. With
' openClose True, a method opens a closed connection and closes it afterward, even if it was
' already open. With False, the caller must call Open first and Close afterward. Failures return
' False or Nothing and keep the exception message for GetErrorMessage.
Imports System.Data.Common

''' <summary>
'''データベースを操作するためのクラス
''' </summary>
Public NotInheritable Class DbAccess

#Region "フィールド"

    ''' <summary>
    ''' データベース接続
    ''' </summary>
    Private m_Connection As DbConnection

    ''' <summary>
    ''' コマンド
    ''' </summary>
    Private m_Command As DbCommand


    ''' <summary>
    ''' データアダプタ
    ''' </summary>
    Private m_Adapter As DbDataAdapter

    ''' <summary>
    ''' Copy of the connection string that the constructor assigns to the connection.
    ''' </summary>
    Private m_ConnectionString As String

    ''' <summary>
    ''' 最後に失敗した処理のエラーメッセージ
    ''' </summary>
    Private m_ErrorMessage As String = String.Empty

#End Region

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="kind">データベースの種類</param>
    ''' <param name="connectionString">接続文字列</param>
    Public Sub New(ByVal kind As DatabaseKind, ByVal connectionString As String)

        ' Connection, command and adapter all come from the same DatabaseKind, and the command is
        ' bound to this connection.
        Me.m_Connection = ConnectionFactory.CreateConnection(kind)
        Me.m_Command = ConnectionFactory.CreateCommand(kind)
        Me.m_Adapter = ConnectionFactory.CreateDataAdapter(kind)
        Me.m_ConnectionString = connectionString
        Me.m_Connection.ConnectionString = Me.m_ConnectionString
        Me.m_Command.Connection = Me.m_Connection

    End Sub

    Public Function GetDatabaseName() As String
        Return Me.m_Connection.Database
    End Function
    Public Function GetDataSource() As String
        Return Me.m_Connection.DataSource
    End Function
    ''' <summary>
    ''' The message is not cleared when a later call succeeds, so it always describes the most
    ''' recent failure.
    ''' </summary>
    Public Function GetErrorMessage() As String
        Return Me.m_ErrorMessage
    End Function

    ''' <summary>
    ''' データベースに接続する
    ''' </summary>
    Public Function Open() As Boolean

        ' Only a closed connection is opened, and an open one returns True unchanged. Any
        ' exception is reported as False, its message kept for GetErrorMessage.
        Try
            If Me.m_Connection.State = ConnectionState.Closed Then
                Me.m_Connection.Open()
            End If

            Return True
        Catch ex As Exception
            Me.m_ErrorMessage = ex.Message
            Return False
        End Try
    End Function


    ''' <summary>
    ''' データベースとの接続を切断する
    ''' </summary>
    Public Function Close() As Boolean

        ' Closes only an Open connection. A connection in any other state is left alone and the
        ' method returns True.
        Try
            If Me.m_Connection.State = ConnectionState.Open Then
                Me.m_Connection.Close()
            End If

            Return True
        Catch ex As Exception
            Me.m_ErrorMessage = ex.Message
            Return False
        End Try
    End Function


    ''' <summary>
    ''' データセットにレコードを設定する
    ''' </summary>
    ''' <param name="dataSet">レコードを取得するデータセット</param>
    ''' <param name="tableName">テーブル名</param>
    ''' <param name="commandText">SQL命令文</param>
    ''' <param name="openClose">True : 処理時に自動で接続を開閉する False : なにもしない</param>
    Public Function FillDataSet(ByVal dataSet As DataSet, _
                                  ByVal tableName As String, _
                                  ByVal commandText As String, _
                               ByVal openClose As Boolean) As Boolean


        ' The shared command becomes the adapter's SelectCommand for this call.
        m_Command.CommandText = commandText
        Me.m_Adapter.SelectCommand = m_Command

        Try

            If openClose Then
                If Me.m_Connection.State = ConnectionState.Closed Then
                    Me.m_Connection.Open()
                End If
            End If


            ' FillSchema runs first so the table gets its columns and key before Fill adds rows.
            ' Where a primary key exists, Fill then updates rows with matching keys instead of
            ' adding duplicates.
            Me.m_Adapter.FillSchema(dataSet, SchemaType.Mapped, tableName)


            Me.m_Adapter.Fill(dataSet, tableName)

            Return True

        Catch ex As Exception
            Me.m_ErrorMessage = ex.Message
            Return False
        Finally
            ' Closes the connection even if the caller had opened it before this call.
            If openClose Then
                If Me.m_Connection.State = ConnectionState.Open Then
                    Me.m_Connection.Close()
                End If
            End If

        End Try


    End Function

    ''' <summary>
    ''' データテーブルにレコードを設定する
    ''' </summary>
    ''' <param name="dataTable">レコードを取得するデータテーブル</param>
    ''' <param name="CommandText">SQL命令文</param>
    ''' <param name="openClose">True : 処理時に自動で接続を開閉する False : なにもしない</param>
    Public Function FillDataTable(ByVal dataTable As DataTable, ByVal CommandText As String, ByVal openClose As Boolean) As Boolean


        m_Command.CommandText = CommandText
        Me.m_Adapter.SelectCommand = m_Command

        Try

            If openClose Then
                If Me.m_Connection.State = ConnectionState.Closed Then
                    Me.m_Connection.Open()
                End If
            End If

            ' Same order as FillDataSet, with schema first and rows second, but into the given
            ' table.
            Me.m_Adapter.FillSchema(dataTable, SchemaType.Mapped)


            Me.m_Adapter.Fill(dataTable)

            Return True

        Catch ex As Exception
            Me.m_ErrorMessage = ex.Message
            Return False
        Finally
            If openClose Then
                If Me.m_Connection.State = ConnectionState.Open Then
                    Me.m_Connection.Close()
                End If
            End If

        End Try


    End Function

    ''' <summary>
    ''' Loads only the column schema for commandText into dataTable and adds no rows.
    ''' </summary>
    Public Function FillTableSchema(ByVal dataTable As DataTable, ByVal commandText As String, ByVal openClose As Boolean) As Boolean

        m_Command.CommandText = commandText
        Me.m_Adapter.SelectCommand = m_Command

        Try

            If openClose Then
                If Me.m_Connection.State = ConnectionState.Closed Then
                    Me.m_Connection.Open()
                End If
            End If

            Me.m_Adapter.FillSchema(dataTable, SchemaType.Mapped)

            Return True

        Catch ex As Exception
            Me.m_ErrorMessage = ex.Message
            Return False
        Finally
            If openClose Then
                If Me.m_Connection.State = ConnectionState.Open Then
                    Me.m_Connection.Close()
                End If
            End If
        End Try

    End Function

    ''' <summary>
    ''' The number of affected rows from ExecuteNonQuery is discarded, and only success or failure
    ''' is returned.
    ''' </summary>
    Public Function ExecuteCommand(ByVal commandText As String, ByVal openClose As Boolean) As Boolean


        m_Command.CommandText = commandText

        Try

            If openClose Then
                If Me.m_Connection.State = ConnectionState.Closed Then
                    Me.m_Connection.Open()
                End If
            End If


            m_Command.ExecuteNonQuery()

            Return True

        Catch ex As Exception
            Me.m_ErrorMessage = ex.Message
            Return False
        Finally
            If openClose Then
                If Me.m_Connection.State = ConnectionState.Open Then
                    Me.m_Connection.Close()
                End If
            End If

        End Try


    End Function

    ''' <summary>
    ''' Returns the first column of the first row. Nothing is returned both on failure and when the
    ''' query gives no rows, so GetErrorMessage alone does not tell the two apart.
    ''' </summary>
    Public Function QueryScalar(ByVal commandText As String, ByVal openClose As Boolean) As Object

        m_Command.CommandText = commandText

        Try

            If openClose Then
                If Me.m_Connection.State = ConnectionState.Closed Then
                    Me.m_Connection.Open()
                End If
            End If


            Return m_Command.ExecuteScalar()


        Catch ex As Exception
            Me.m_ErrorMessage = ex.Message
            Return Nothing
        Finally
            If openClose Then
                If Me.m_Connection.State = ConnectionState.Open Then
                    Me.m_Connection.Close()
                End If
            End If

        End Try


    End Function


End Class
