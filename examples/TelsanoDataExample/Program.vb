' Example host of the Telsano.Data library: runs each of its calls on a SQLite file and the terms
' given on the command line, prints what comes back, then shows CandidateSelectForm.
'   mono TelsanoDataExample.exe <file.db> [term ...]
Module Program

    ''' <summary>
    ''' args(0) must hold the database file, so running with no arguments throws
    ''' IndexOutOfRangeException before anything is printed.
    ''' </summary>
    Sub Main(ByVal args As String())
        Dim connectionString As String = "Data Source=" & args(0)
        ' With only the file given, Skip(1) yields an empty array, so the search loop and
        ' MergeOverlap below are skipped.
        Dim terms As String() = args.Skip(1).ToArray()

        Dim database As DatabaseBase = DbFactory.CreateDatabase(AwDatabaseType.SQLite, connectionString)
        Console.WriteLine("ConnectionString: " & database.ConnectionString)
        ' Exists is printed before and after CreateDatabaseFile so the effect of that call shows
        ' in the output.
        Console.WriteLine("Exists: " & database.Exists())
        Console.WriteLine("CreateDatabaseFile: " & database.CreateDatabaseFile())
        Console.WriteLine("Exists: " & database.Exists())
        Console.WriteLine("CanConnect: " & database.CanConnect())

        Dim access As New DbAccess(AwDatabaseType.SQLite, connectionString)
        Console.WriteLine("Open: " & access.Open() & ", Close: " & access.Close())
        ' The zipcodes table is created when missing, so the later queries on it have a table to
        ' read.
        Console.WriteLine("ExecuteNonQuery: " & access.ExecuteNonQuery("CREATE TABLE IF NOT EXISTS zipcodes (blk TEXT, blk_kana TEXT)", True))
        Console.WriteLine("ExecuteScalar: " & access.ExecuteScalar("SELECT COUNT(*) FROM zipcodes", True).ToString())
        Dim table As New DataTable
        Console.WriteLine("FillDataTable: " & access.FillDataTable(table, "SELECT * FROM zipcodes", True) & ", rows " & table.Rows.Count)
        Dim schema As New DataTable
        Console.WriteLine("FillSchemaTable: " & access.FillSchemaTable(schema, "SELECT * FROM zipcodes", True) & ", columns " & schema.Columns.Count)
        Dim dataSet As New DataSet
        Console.WriteLine("FillDataSet: " & access.FillDataSet(dataSet, "zipcodes", "SELECT * FROM zipcodes", True) & ", tables " & dataSet.Tables.Count)
        ' The two bad statements show what ExecuteNonQuery and ExecuteScalar return when a
        ' statement fails.
        Console.WriteLine("ExecuteNonQuery (bad statement): " & access.ExecuteNonQuery("NOT SQL", True))
        Console.WriteLine("ExecuteScalar (bad statement) is Nothing: " & (access.ExecuteScalar("NOT SQL", True) Is Nothing))
        Console.WriteLine("GetDatabaseName: " & access.GetDatabaseName() & ", GetDataSource: " & access.GetDataSource())

        Dim lookup As New CandidateLookup(AwDatabaseType.SQLite, connectionString)
        Console.WriteLine("IsReady: " & lookup.IsReady() & ", GetDatabaseName: " & lookup.GetDatabaseName())
        For Each term As String In terms
            ' Each search runs inside Describe, so an exception from one call is printed as text
            ' and the remaining calls still run.
            Console.WriteLine("Search(" & term & "): " & Describe(Function() lookup.Search(term)))
            Console.WriteLine("SearchByPrefix(" & term & "): " & Describe(Function() lookup.SearchByPrefix(term)))
            Console.WriteLine("SearchByPrimaryCode(" & term & "): " & Describe(Function() lookup.SearchByPrimaryCode(term)))
            Console.WriteLine("SearchBySecondaryCode(" & term & "): " & Describe(Function() lookup.SearchBySecondaryCode(term)))
            Console.WriteLine("SearchByTertiaryCode(" & term & "): " & Describe(Function() lookup.SearchByTertiaryCode(term)))
        Next
        ' MergeOverlap uses only the first two terms.
        If terms.Length >= 2 Then
            Console.WriteLine("MergeOverlap: " & lookup.MergeOverlap(terms(0), terms(1)))
        End If

        ' candidates(2) declares three elements, indices 0 to 2, and only the second gets a
        ' non-empty Note.
        Dim candidates(2) As CandidateRecord
        For i As Integer = 0 To 2
            candidates(i) = New CandidateRecord With {.Line1 = "東京都", .Line2 = "千代田区", .Line3 = "候補" & (i + 1), .Note = If(i = 1, "備考", String.Empty)}
        Next
        ' GetSelectedIndex is read inside the Using block, before the form is disposed.
        Using form As New CandidateSelectForm(candidates)
            Console.WriteLine("CandidateSelectForm: " & form.ShowDialog().ToString() & ", index " & form.GetSelectedIndex())
        End Using
    End Sub

    ''' <summary>
    ''' Yields "Nothing" for a Nothing result, a count such as "3 candidate(s)" for three records,
    ''' or the exception's type name and message.
    ''' </summary>
    Private Function Describe(ByVal search As Func(Of CandidateRecord())) As String
        Try
            Dim results As CandidateRecord() = search()
            If results Is Nothing Then
                Return "Nothing"
            End If
            Return results.Length & " candidate(s)"
        Catch ex As Exception
            Return ex.GetType().Name & ": " & ex.Message
        End Try
    End Function

End Module
