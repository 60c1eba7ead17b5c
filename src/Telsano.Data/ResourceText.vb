''' <summary>
''' 隠された文字列の取得クラス。
''' This class only lets the code build and run: it decodes nothing and returns String.Empty for
''' every number.
''' </summary>
Public NotInheritable Class ResourceText

    Public Shared Function hv(ByVal id As Integer) As String
        Return String.Empty
    End Function

End Class
