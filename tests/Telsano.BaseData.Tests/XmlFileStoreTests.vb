''' <summary>
''' Round-trips a plain class with public fields through XmlFileStore. Save writes an instance of
''' the type given to the constructor, and a second store on the same path loads it back with both
''' fields intact. A missing or truncated file makes Load give Nothing, and an object of another
''' type makes Save give False.
''' </summary>
Public Class StoredSettings
    Public Name As String
    Public Count As Integer
End Class

Public Class XmlFileStoreTests
    Inherits TempFiles

    <Fact>
    Public Sub SaveThenLoadGivesTheObjectBack()
        Dim store As New XmlFileStore(GetType(StoredSettings), m_path)
        Assert.True(store.Save(New StoredSettings With {.Name = "郵便", .Count = 3}))
        Dim loaded As StoredSettings = Assert.IsType(Of StoredSettings)(New XmlFileStore(GetType(StoredSettings), m_path).Load())
        Assert.Equal("郵便", loaded.Name)
        Assert.Equal(3, loaded.Count)
    End Sub

    <Fact>
    Public Sub MissingOrBrokenFileGivesNothing()
        Dim store As New XmlFileStore(GetType(StoredSettings), m_path)
        Assert.Null(store.Load())
        File.WriteAllText(m_path, "<StoredSettings><Name>")
        Assert.Null(store.Load())
    End Sub

    <Fact>
    Public Sub SaveOfAnotherTypeGivesFalse()
        Assert.False(New XmlFileStore(GetType(StoredSettings), m_path).Save("not settings"))
    End Sub

End Class
