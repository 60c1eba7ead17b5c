Public Class SQLiteProviderTests
    Inherits TempFiles

    <Fact>
    Public Sub HiddenPathPatternLeavesNoFileToWorkOn()
        MakeTable()
        Dim provider As New SQLiteProvider("Data Source=" & m_path)
        ' The path comes from a hidden regex, so it is empty: the file there is neither seen nor touched.
        Assert.False(provider.Exists())
        Assert.False(provider.CanConnect())
        Assert.False(provider.Create())
        Assert.False(provider.Delete())
        Assert.True(provider.Compact())
        Assert.Equal(1L, CountRows())
    End Sub

    <Fact>
    Public Sub ConstructorFailureIsRethrownWithTheHiddenMessage()
        Dim ex As Exception = Assert.Throws(Of Exception)(Function() New SQLiteProvider(Nothing))
        Assert.Equal(String.Empty, ex.Message)
    End Sub

End Class
