''' <summary>
''' Drives SqlCeDatabase through the life of one .sdf file at the TempFiles path. DataSource is read
''' from the connection string, and Create makes the file only when none is there, leaving an
''' existing one untouched. Compact fails on a missing file, and Create and Delete fail without a
''' Data Source. Failures come back as False, except that a connection string the constructor
''' rejects throws a plain Exception. Its message equals the assembly's ERROR_MESSAGE resource, read
''' here through reflection.
''' </summary>
Public Class SqlCeDatabaseTests
    Inherits TempFiles

    <Fact>
    Public Sub CreateCompactAndDeleteWorkOnTheSdfFile()
        Dim database As New SqlCeDatabase("Data Source=" & m_path)
        Assert.Equal(m_path, database.DataSource)
        Assert.False(database.Exists())
        Assert.False(database.CanConnect())
        Assert.True(database.Create())
        Assert.True(database.ExistsDatabase)
        Assert.True(database.CanConnect())
        Assert.True(database.Compact())
        Assert.True(database.Delete())
        Assert.False(File.Exists(m_path))
    End Sub

    <Fact>
    Public Sub CreateGivesFalseAndLeavesAFileThatIsThere()
        File.WriteAllText(m_path, "keep")
        Assert.False(New SqlCeDatabase("Data Source=" & m_path).Create())
        Assert.Equal("keep", File.ReadAllText(m_path))
    End Sub

    <Fact>
    Public Sub MissingFileOrDataSourceGivesFalse()
        Assert.False(New SqlCeDatabase("Data Source=" & m_path).Compact())
        Dim noSource As New SqlCeDatabase("Mode=Read Write")
        Assert.False(noSource.Create())
        Assert.False(noSource.Delete())
    End Sub

    <Fact>
    Public Sub RejectedConnectionStringThrowsTheResourceMessage()
        Dim expected As Object = GetType(SqlCeDatabase).Assembly.GetType("My.Resources.Resources", True) _
            .GetProperty("ERROR_MESSAGE", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing)
        Dim ex As Exception = Assert.Throws(Of Exception)(Function() New SqlCeDatabase("Bogus Key=1"))
        Assert.Equal("接続文字列が正しくありません。", expected)
        Assert.Equal(expected, ex.Message)
    End Sub

End Class
