' Manages a SQL Server Compact database file described by a connection string. The SqlCeConnection
' is never opened here and only parses the string to supply the file path. Creation and shrinking
' go through a SqlCeEngine built from the same string. Each DatabaseProvider operation returns
' False instead of throwing.
Imports System.Data.SqlServerCe


''' <summary>
'''SQL Server Compact を制御するためのクラス
''' </summary>
Public NotInheritable Class SqlCeDatabase

    Inherits DatabaseProvider

#Region "フィールド"

    ''' <summary>
    ''' データベース接続
    ''' </summary>
    Private m_Connection As New SqlCeConnection

    ''' <summary>
    ''' 接続文字列
    ''' </summary>
    Private m_ConnectionString As String


#End Region

#Region "プロパティ"

#Region "DataSource"

    ''' <summary>
    ''' データベースファイルのパス
    ''' </summary>
    Public ReadOnly Property DataSource() As String
        Get
            Return m_Connection.DataSource
        End Get
    End Property

#End Region

#Region "ExistsDatabase"

    ''' <summary>
    ''' データベースファイルが存在するかを示す値を取得します
    ''' </summary>
    Public Overloads ReadOnly Property ExistsDatabase() As Boolean
        Get
            Return System.IO.File.Exists(m_Connection.DataSource)
        End Get
    End Property

#End Region

    Public Overrides Function Exists() As Boolean
        Return Me.ExistsDatabase
    End Function

#End Region

#Region "コンストラクタ"

    ''' <summary>
    ''' A string the connection rejects raises an exception carrying the resource message.
    ''' </summary>
    Public Sub New(ByVal connectionString As String)
        m_ConnectionString = connectionString

        Try
            m_Connection.ConnectionString = m_ConnectionString
        Catch
            Throw New Exception(My.Resources.ERROR_MESSAGE)
        End Try
    End Sub

#End Region

#Region "データベースを作成する"

    ''' <summary>
    ''' Refuses to overwrite: an existing file returns False before the engine is created.
    ''' </summary>
    Public Overrides Function Create() As Boolean

        If System.IO.File.Exists(m_Connection.DataSource) Then
            Return False

        End If

        Try
            Using engine As New SqlCeEngine(m_ConnectionString)
                engine.CreateDatabase()
            End Using
        Catch
            Return False
        End Try

        Return True

    End Function

#End Region

#Region "データベースを削除する"

    ''' <summary>
    ''' A DataSource of Nothing returns False. A missing file still returns True, because
    ''' File.Delete ignores it.
    ''' </summary>
    Public Overrides Function Delete() As Boolean

        Try
            If m_Connection.DataSource IsNot Nothing Then
                System.IO.File.Delete(m_Connection.DataSource)
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try

    End Function

#End Region

#Region "データベースを圧縮する"

    ''' <summary>
    ''' Shrink reclaims unused space in the file in place, and any engine error returns False.
    ''' </summary>
    Public Overrides Function Compact() As Boolean

        Try
            Using engine As New SqlCeEngine(m_ConnectionString)

                engine.Shrink()
            End Using

            Return True
        Catch
            Return False
        End Try

    End Function

#End Region

End Class
