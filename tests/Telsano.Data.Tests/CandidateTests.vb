''' <summary>
''' Tests CandidateLookup and CandidateSelectForm. A lookup built on a blank or fresh SQLite source
''' is not ready, and Search then gives Nothing; a Nothing connection string throws in the
''' constructor. MergeOverlap trims both strings and finds the longest leading part of the first
''' that appears in the second, returning the second followed by the rest of the first. The form
''' lists each candidate as its first and second line, adding a note after a separator, and reports
''' the chosen index after OK or a double-click.
''' </summary>
Public Class CandidateTests

    <Fact>
    Public Sub LookupIsNotReadyAndSearchGivesNothing()
        Dim path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db")
        Try
            Dim lookup As New CandidateLookup(AwDatabaseType.SQLite, "Data Source=" & path)
            ' The readiness check reads hidden strings, so no database passes it.
            Assert.False(lookup.IsReady())
            Assert.Null(lookup.Search("東京"))
            Assert.Equal("main", lookup.GetDatabaseName())
        Finally
            System.IO.File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub BlankConnectionStringOrTermGivesNothing()
        Dim lookup As New CandidateLookup(AwDatabaseType.SQLite, "  ")
        Assert.False(lookup.IsReady())
        Assert.Null(lookup.Search("   "))
        Assert.Throws(Of NullReferenceException)(Function() New CandidateLookup(AwDatabaseType.SQLite, Nothing))
    End Sub

    <Theory>
    <InlineData("ABC", "XAB", "XABC")>
    <InlineData("AB", "ABX", "ABX")>
    <InlineData("ABC", "XYZ", "XYZABC")>
    <InlineData(" BC ", " ABC ", "ABC")>
    Public Sub MergeOverlapJoinsAtTheLongestLeadingPart(ByVal first As String, ByVal second As String, ByVal expected As String)
        Dim lookup As New CandidateLookup(AwDatabaseType.SQLite, String.Empty)
        ' For "ABC" and "XAB", the longest leading part of the first found in the second is "AB",
        ' so the result is "XAB" plus "C". With no match, as in "XYZ", the whole first is
        ' appended.
        Assert.Equal(expected, lookup.MergeOverlap(first, second))
    End Sub

    Private Shared Function MakeCandidates() As CandidateRecord()
        Return {New CandidateRecord With {.Line1 = "東京都", .Line2 = "千代田区"},
                New CandidateRecord With {.Line1 = "大阪府", .Line2 = "北区", .Note = "備考"}}
    End Function

    Private Shared Function GetList(ByVal form As CandidateSelectForm) As ListBox
        ' The list is found by its control name, so renaming listCandidate in the form breaks
        ' these tests.
        Return CType(form.Controls("listCandidate"), ListBox)
    End Function

    <Fact>
    Public Sub SelectFormListsCandidatesAndReturnsThePickOnOk()
        Using form As New CandidateSelectForm(MakeCandidates())
            Dim list As ListBox = GetList(form)
            ' ShowDialog blocks, so the picking runs in the Shown handler. The first candidate
            ' starts out selected, index 1 is then chosen, and the accept button closes the dialog
            ' with OK.
            AddHandler form.Shown, Sub()
                                       Assert.Equal(0, list.SelectedIndex)
                                       list.SelectedIndex = 1
                                       form.AcceptButton.PerformClick()
                                   End Sub
            Assert.Equal(DialogResult.OK, form.ShowDialog())
            Assert.Equal(1, form.GetSelectedIndex())
            Assert.Equal("検索結果（2件）", form.Text)
            Assert.Equal("東京都千代田区", list.Items(0))
            ' The title carries the candidate count, and the note is appended after the separator
            ' only for the candidate that has one.
            Assert.Equal("大阪府北区﹝備考", list.Items(1))
        End Using
    End Sub

    <Fact>
    Public Sub SelectFormReturnsThePickOnDoubleClick()
        Using form As New CandidateSelectForm(MakeCandidates())
            Dim list As ListBox = GetList(form)
            AddHandler form.Shown, Sub()
                                       list.SelectedIndex = 1
                                       ' The double-click handler is private, so it is invoked
                                       ' through reflection with the list as sender. It must close
                                       ' the dialog with OK by itself.
                                       GetType(CandidateSelectForm).GetMethod("listCandidate_DoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(form, {list, EventArgs.Empty})
                                   End Sub
            Assert.Equal(DialogResult.OK, form.ShowDialog())
            Assert.Equal(1, form.GetSelectedIndex())
        End Using
    End Sub

End Class
