''' <summary>DatabaseSearcher's own rules, and where its hidden strings leave the searches.</summary>
Public Class DatabaseSearcherTests

    <Theory>
    <InlineData("CDEF", "ABCD", "ABCDEF")>
    <InlineData("CDEF", "CDAB", "CDABEF")>
    <InlineData("XYZ", "ABC", "ABCXYZ")>
    <InlineData(" CD ", " ABCD ", "ABCD")>
    <InlineData("", "ABC", "ABC")>
    <InlineData("ABC", "", "ABC")>
    Public Sub JoinWithOverlapDropsTheLongestLeadingPartFoundInTheBase(ByVal input As String, ByVal baseText As String, ByVal expected As String)
        Assert.Equal(expected, New DatabaseSearcher(DatabaseKind.SQLite, String.Empty).JoinWithOverlap(input, baseText))
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub SearcherIsNotReadyForABlankStringOrAFailedCheck(ByVal withFile As Boolean)
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db")
        Try
            System.IO.File.WriteAllBytes(file, {})
            ' The check reads hidden strings (its SQL and the values it wants), so no database passes.
            Dim searcher As New DatabaseSearcher(DatabaseKind.SQLite, If(withFile, "Data Source=" & file, "  "))
            Assert.False(searcher.IsReady())
            Assert.Null(searcher.SearchByNumber("1000005"))
            ' The other searches strip their marks, hidden (empty) strings, before the readiness
            ' check, and String.Replace refuses an empty string.
            Assert.Throws(Of ArgumentException)(Function() searcher.FindByPrefix("東京都"))
            Assert.Throws(Of ArgumentException)(Function() searcher.FindExact("ﾄｳｷｮｳﾄ"))
            Assert.Throws(Of ArgumentException)(Function() searcher.FindByKeyword("本社"))
            Assert.Throws(Of ArgumentException)(Function() searcher.FindByDescription("ﾎﾝｼｬ"))
        Finally
            System.IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub ReadySearchByNameGivesNothingForABlankTermAndStopsAtItsHiddenMarks()
        Dim searcher As New DatabaseSearcher(DatabaseKind.SQLite, String.Empty)
        GetType(DatabaseSearcher).GetField("_isAvailable", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(searcher, True)
        Assert.Null(searcher.SearchByNumber("   "))
        ' Readiness can't be had with hidden strings: set here, it lets a term reach the marks it
        ' strips, hidden (empty) strings that String.Replace refuses.
        Assert.Throws(Of ArgumentException)(Function() searcher.SearchByNumber("1000005"))
    End Sub

End Class
