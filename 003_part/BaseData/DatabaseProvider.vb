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


End Class
