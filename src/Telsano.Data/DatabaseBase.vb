''' <summary>
''' データベースファイルを操作するクラスの基底クラス
''' </summary>
Public MustInherit Class DatabaseBase

    ''' <summary>
    ''' 接続先
    ''' </summary>
    Public MustOverride ReadOnly Property ConnectionString() As String

    ''' <summary>
    ''' データーベース存在確認
    ''' </summary>
    Public MustOverride Function Exists() As Boolean

    ''' <summary>
    ''' データベースファイル生成
    ''' </summary>
    Public MustOverride Function CreateDatabaseFile() As Boolean

    ''' <summary>
    ''' データベースファイル削除
    ''' </summary>
    Public MustOverride Function DeleteDatabaseFile() As Boolean

    ''' <summary>
    ''' データベースに接続できればTrueを返す
    ''' </summary>
    Public MustOverride Function CanConnect() As Boolean

End Class
