''' <summary>
''' Every override shown reports failure by returning False rather than throwing.
''' </summary>
Public MustInherit Class DatabaseProvider

    ''' <summary>
    ''' データベースを作成する
    ''' </summary>
    Public MustOverride Function Create() As Boolean

    ''' <summary>
    ''' データベースを削除する
    ''' </summary>
    Public MustOverride Function Delete() As Boolean

    ''' <summary>
    ''' データベースを圧縮する
    ''' </summary>
    Public MustOverride Function Compact() As Boolean

    ''' <summary>
    ''' データベースが存在するか確認する
    ''' </summary>
    Public MustOverride Function Exists() As Boolean

    ''' <summary>
    ''' データベースに接続できるか確認する。接続先のデータベースがあればTrueを返す。
    ''' </summary>
    Public Function CanConnect() As Boolean
        Return Me.Exists()
    End Function


End Class
