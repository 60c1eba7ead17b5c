''' <summary>A fresh temp path per test, removed afterwards with anything made beside it.</summary>
Public MustInherit Class TempFiles
    Implements IDisposable

    Protected ReadOnly m_path As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".sdf")

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As String In Directory.GetFiles(Path.GetTempPath(), Path.GetFileName(m_path) & "*")
            File.Delete(f)
        Next
    End Sub

    ''' <summary>A SQLite table t(id, name) holding one row, in the file at m_path.</summary>
    Protected Sub MakeTable()
        Using connection As New System.Data.SQLite.SQLiteConnection("Data Source=" & m_path), command As System.Data.SQLite.SQLiteCommand = connection.CreateCommand()
            connection.Open()
            command.CommandText = "CREATE TABLE t (id INTEGER PRIMARY KEY, name TEXT NOT NULL); INSERT INTO t (name) VALUES ('a')"
            command.ExecuteNonQuery()
        End Using
    End Sub

    Protected Function CountRows() As Long
        Return CLng(New DbAccess(DatabaseKind.SQLite, "Data Source=" & m_path).QueryScalar("SELECT COUNT(*) FROM t", True))
    End Function

End Class
