' Defines a search-result record and a lookup class that queries a zipcodes table. The lookup
' builds a DbAccess from the database type and connection string. It probes the data once at
' construction and then only serves searches if that probe passed. Each search normalises the term
' and loads matching rows with an SQL LIKE prefix condition. Most searches then narrow those rows
' in memory through a DataView RowFilter. GetCandidateRecords copies up to limit rows into
' CandidateRecord objects. A search returns Nothing when the lookup is not ready, when the term is
' empty or when nothing matches. Quotes in the term are doubled before it is put into SQL or
' filter text.
#Region "クラス：検索結果クラス"
Public NotInheritable Class CandidateRecord

    ''' <summary>
    ''' Every field starts as String.Empty, so an unset value compares equal to String.Empty, as the
    ''' note check in CandidateSelectForm expects.
    ''' </summary>
    Private m_code As String = String.Empty
    Private m_category As String = String.Empty
    Private m_number As String = String.Empty
    Private m_line1 As String = String.Empty
    Private m_line2 As String = String.Empty
    Private m_line3 As String = String.Empty
    Private m_line4 As String = String.Empty
    Private m_line5 As String = String.Empty
    Private m_line6 As String = String.Empty
    Private m_line7 As String = String.Empty
    Private m_line8 As String = String.Empty
    Private m_note As String = String.Empty
    Private m_remark As String = String.Empty

    Public Property Code() As String
        Get
            Return m_code
        End Get
        Set(ByVal Value As String)
            m_code = Value
        End Set
    End Property

    Public Property Category() As String
        Get
            Return m_category
        End Get
        Set(ByVal Value As String)
            m_category = Value
        End Set
    End Property

    ''' <summary>
    ''' GetCandidateRecords stores this with a hyphen after the third character when the value has
    ''' at least three characters.
    ''' </summary>
    Public Property Number() As String
        Get
            Return m_number
        End Get
        Set(ByVal Value As String)
            m_number = Value
        End Set
    End Property

    ''' <summary>
    ''' CandidateSelectForm shows Line1 to Line4 joined without separators, so these four fields
    ''' make up the visible list text.
    ''' </summary>
    Public Property Line1() As String
        Get
            Return m_line1
        End Get
        Set(ByVal Value As String)
            m_line1 = Value
        End Set
    End Property

    Public Property Line2() As String
        Get
            Return m_line2
        End Get
        Set(ByVal Value As String)
            m_line2 = Value
        End Set
    End Property

    Public Property Line3() As String
        Get
            Return m_line3
        End Get
        Set(ByVal Value As String)
            m_line3 = Value
        End Set
    End Property

    Public Property Line4() As String
        Get
            Return m_line4
        End Get
        Set(ByVal Value As String)
            m_line4 = Value
        End Set
    End Property

    Public Property Line5() As String
        Get
            Return m_line5
        End Get
        Set(ByVal Value As String)
            m_line5 = Value
        End Set
    End Property

    Public Property Line6() As String
        Get
            Return m_line6
        End Get
        Set(ByVal Value As String)
            m_line6 = Value
        End Set
    End Property

    Public Property Line7() As String
        Get
            Return m_line7
        End Get
        Set(ByVal Value As String)
            m_line7 = Value
        End Set
    End Property

    Public Property Line8() As String
        Get
            Return m_line8
        End Get
        Set(ByVal Value As String)
            m_line8 = Value
        End Set
    End Property

    Public Property Note() As String
        Get
            Return m_note
        End Get
        Set(ByVal Value As String)
            m_note = Value
        End Set
    End Property

    ''' <summary>
    ''' 備考
    ''' </summary>
    Public Property Remark() As String
        Get
            Return m_remark
        End Get
        Set(ByVal Value As String)
            m_remark = Value
        End Set
    End Property
End Class
#End Region

#Region "クラス：検索クラス"
Public NotInheritable Class CandidateLookup

#Region "フィールド"
    ''' <summary>
    ''' These fields are set once in the constructor, and m_can_search is never refreshed
    ''' afterwards.
    ''' </summary>
    Private m_database_type As AwDatabaseType
    Private m_connection_string As String
    Private m_can_search As Boolean = True
    Private m_database_helper As DbAccess
#End Region

#Region "コンストラクタ"
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="databaseType">データベースタイプ</param>
    ''' <param name="connectionString">接続文字列</param>
    Public Sub New(ByVal databaseType As AwDatabaseType, ByVal connectionString As String)
        Me.m_database_type = databaseType
        Me.m_connection_string = connectionString

        Try
            ' If this throws, the helper stays Nothing. CheckSearchable then builds its own
            ' DbAccess from the same arguments, fails in the same way and sets m_can_search to
            ' False, so the search methods return before they use the helper.
            Me.m_database_helper = New DbAccess(Me.m_database_type, Me.m_connection_string)
        Catch
        End Try

        '   検索可能か確認する
        Me.m_can_search = Me.CheckSearchable()
    End Sub
#End Region

#Region "検索処理"
#Region "住所で検索"

    ''' <summary>
    ''' 検索語句にマッチする候補を検索します
    ''' </summary>
    ''' <param name="addressTerm">検索語句</param>
    ''' <returns>検索結果（CandidateRecordの配列）</returns>
    Public Function Search(ByVal addressTerm As String) As CandidateRecord()
        ' A limit of 0 means no cap, because GetCandidateRecords returns every row when the limit
        ' is 0 or less.
        Return Me.Search(addressTerm, 0)
    End Function

    ''' <summary>
    ''' 検索語句にマッチする候補を検索します
    ''' </summary>
    ''' <param name="addressTerm">検索語句</param>
    ''' <param name="limit">検索結果の返却上限</param>
    ''' <returns>検索結果（CandidateRecordの配列）</returns>
    Public Function Search(ByVal addressTerm As String, ByVal limit As Integer) As CandidateRecord()
        ' A Nothing term throws here, before the readiness check.
        Dim tempTerm As String = addressTerm.Trim

        If (Not Me.m_can_search) Then
            ' Callers must check for Nothing; an empty array is never returned.
            Return Nothing
        End If

        If (tempTerm = String.Empty) Then
            Return Nothing
        End If

        ' ハイフンを取り除く
        tempTerm = tempTerm.Replace("-", String.Empty)
        ' Both the ASCII hyphen and the full-width minus are removed, so 123-4567 and 123－4567
        ' both become 1234567.
        tempTerm = tempTerm.Replace("－", String.Empty)

        '   検索
        Dim dataSet As DataTable = New DataTable
        ' The single quote is doubled so the term stays inside the SQL literal; for example, O'x
        ' becomes 'O''x%'. With only a trailing %, the blk value must start with the term.
        Dim sql As String = "SELECT * FROM zipcodes WHERE blk LIKE '" + tempTerm.Replace("'", "''") + "%'"
        ' If the fill fails, the table stays empty and the method returns Nothing, the same as
        ' when nothing matches.
        Me.m_database_helper.FillDataTable(dataSet, sql, True)

        ' DefaultView has no filter or sort here, so the rows keep the order in which they were
        ' loaded.
        Dim table As DataView = dataSet.DefaultView

        Return Me.GetCandidateRecords(table, limit)

    End Function
#End Region

#Region "先頭文字で検索"

    ''' <summary>
    ''' 先頭文字をマッチして検索します
    ''' </summary>
    ''' <param name="term">検索語句</param>
    ''' <returns>検索結果（CandidateRecordの配列）</returns>
    Public Function SearchByPrefix(ByVal term As String) As CandidateRecord()
        Return Me.SearchByPrefix(term, 0)
    End Function

    ''' <summary>
    ''' 先頭文字をマッチして検索します
    ''' </summary>
    ''' <param name="term">検索語句</param>
    ''' <param name="limit">検索結果の返却上限</param>
    ''' <returns>検索結果（CandidateRecordの配列）</returns>
    Public Function SearchByPrefix(ByVal term As String, ByVal limit As Integer) As CandidateRecord()
        ' Unlike Search, this method removes spaces and separators, and hyphens are kept.
        Dim tempTerm As String = Me.getNoSpaceKatakanaTerm(term.Trim)
        Dim dataSet As DataTable
        Dim table As DataView
        Dim length As Integer
        Dim sql As String
        Dim searchPrefix As String = String.Empty

        If (Not Me.m_can_search) Then
            Return Nothing
        End If

        If (tempTerm = String.Empty) Then
            Return Nothing
        End If

        For i As Integer = 0 To tempTerm.Length - 1
            Dim ch As String = tempTerm.Substring(i, 1)
            Select Case ch
                Case ResourceText.hv(174637633), ResourceText.hv(174637640), ResourceText.hv(174637663), ResourceText.hv(174638502)
                    ' Each matching character moves the prefix end to that character, so the last
                    ' match wins. With a term of the form abXcdYe, where X and Y are in the set,
                    ' the prefix becomes abXcdY.
                    searchPrefix = tempTerm.Substring(0, i + 1)
            End Select
        Next

        If (searchPrefix = String.Empty) Then
            ' With no such character, only the first character of the term limits what the SQL
            ' loads.
            searchPrefix = tempTerm.Substring(0, 1)
        End If

        dataSet = New DataTable
        ' The SQLite branch uses this literal SQL, and any other type uses query text from
        ' ResourceText with the same doubled-quote term.
        If (Me.m_database_type = AwDatabaseType.SQLite) Then
            sql = "SELECT * FROM zipcodes WHERE blk_kana LIKE '" + searchPrefix.Replace("'", "''") + "%'"
        Else
            sql = ResourceText.hv(174638371) + searchPrefix.Replace("'", "''") + "%'"
        End If
        Me.m_database_helper.FillDataTable(dataSet, sql, True)
        table = dataSet.DefaultView

        '   検索語句をだんだん短くしながら検索
        For length = tempTerm.Length To 1 Step -1
            '   フィルタ文字
            table.RowFilter = "blk_kana LIKE '" + tempTerm.Substring(0, length).Replace("'", "''") + ResourceText.hv(174638250)
            ' The filter is applied to the rows already loaded, starting with the whole term and
            ' removing one trailing character each pass. For a five-character term with no rows at
            ' lengths 5 and 4 but rows at length 3, the loop stops with the three-character
            ' filter. If no length matches, the last filter stays and the view is empty.
            If (0 < table.Count) Then
                Exit For
            End If
        Next

        Return Me.GetCandidateRecords(table, limit)
    End Function
#End Region

#Region "コードで検索"

    ''' <summary>
    ''' 第一のコードを指定して検索します
    ''' </summary>
    ''' <param name="term">検索語句</param>
    ''' <returns>検索結果（CandidateRecordの配列）</returns>
    Public Function SearchByPrimaryCode(ByVal term As String) As CandidateRecord()
        Return Me.SearchByPrimaryCode(term, 0)
    End Function

    ''' <summary>
    ''' 第一のコードを指定して検索します
    ''' </summary>
    ''' <param name="term">検索語句</param>
    ''' <param name="limit">検索結果の返却上限</param>
    ''' <returns>検索結果（CandidateRecordの配列）</returns>
    Public Function SearchByPrimaryCode(ByVal term As String, ByVal limit As Integer) As CandidateRecord()
        Dim dataSet As DataTable
        Dim table As DataView
        ' The term is normalised the same way as in SearchByPrefix, but without the prefix scan.
        Dim tempTerm As String = Me.getNoSpaceKatakanaTerm(term.Trim)

        If (Not Me.m_can_search) Then
            Return Nothing
        End If

        If (tempTerm = String.Empty) Then
            Return Nothing
        End If

        '   検索
        dataSet = New DataTable
        Dim sql As String
        If (Me.m_database_type = AwDatabaseType.SQLite) Then
            ' The SQL limits which rows are loaded, and the RowFilter below applies a second
            ' condition in memory to those rows before they are converted.
            sql = ResourceText.hv(174638257) + tempTerm.Replace("'", "''") + "%'"
        Else
            sql = ResourceText.hv(174638128) + tempTerm.Replace("'", "''") + "%'"
        End If
        Me.m_database_helper.FillDataTable(dataSet, sql, True)
        table = dataSet.DefaultView
        table.RowFilter = ResourceText.hv(174639027) + tempTerm.Replace("'", "''") + ResourceText.hv(174638250)

        Return Me.GetCandidateRecords(table, limit)
    End Function

    ''' <summary>
    ''' 第二のコードを指定して検索します
    ''' </summary>
    ''' <param name="term">検索語句</param>
    ''' <returns>検索結果（CandidateRecordの配列）</returns>
    Public Function SearchBySecondaryCode(ByVal term As String) As CandidateRecord()
        Return Me.SearchBySecondaryCode(term, 0)
    End Function

    ''' <summary>
    ''' 第二のコードを指定して検索します
    ''' </summary>
    ''' <param name="term">検索語句</param>
    ''' <param name="limit">検索結果の返却上限</param>
    ''' <returns>検索結果（CandidateRecordの配列）</returns>
    Public Function SearchBySecondaryCode(ByVal term As String, ByVal limit As Integer) As CandidateRecord()
        Dim dataSet As DataTable
        Dim table As DataView
        Dim tempTerm As String = Me.getNoSpaceKatakanaTerm(term.Trim)

        If (Not Me.m_can_search) Then
            Return Nothing
        End If

        If (tempTerm = String.Empty) Then
            Return Nothing
        End If

        '   検索
        dataSet = New DataTable
        ' Unlike the primary-code search, this query text does not depend on the database type.
        Dim sql As String = ResourceText.hv(174638991) + tempTerm.Replace("'", "''") + "%'"
        Me.m_database_helper.FillDataTable(dataSet, sql, True)
        table = dataSet.DefaultView
        table.RowFilter = ResourceText.hv(174639101) + tempTerm.Replace("'", "''") + ResourceText.hv(174638250)

        Return Me.GetCandidateRecords(table, limit)
    End Function

    ''' <summary>
    ''' 第三のコードを指定して検索します
    ''' </summary>
    ''' <param name="term">検索語句</param>
    ''' <returns>検索結果（CandidateRecordの配列）</returns>
    Public Function SearchByTertiaryCode(ByVal term As String) As CandidateRecord()
        Return Me.SearchByTertiaryCode(term, 0)
    End Function

    ''' <summary>
    ''' 第三のコードを指定して検索します
    ''' </summary>
    ''' <param name="term">検索語句</param>
    ''' <param name="limit">検索結果の返却上限</param>
    ''' <returns>検索結果（CandidateRecordの配列）</returns>
    Public Function SearchByTertiaryCode(ByVal term As String, ByVal limit As Integer) As CandidateRecord()
        Dim dataSet As DataTable
        Dim table As DataView
        Dim tempTerm As String = Me.getNoSpaceKatakanaTerm(term.Trim)

        If (Not Me.m_can_search) Then
            Return Nothing
        End If

        If (tempTerm = String.Empty) Then
            Return Nothing
        End If

        '   検索
        dataSet = New DataTable
        ' Same two-stage pattern as the other code searches: an SQL load followed by an in-memory
        ' RowFilter using the same term.
        Dim sql As String = ResourceText.hv(174639062) + tempTerm.Replace("'", "''") + "%'"
        Me.m_database_helper.FillDataTable(dataSet, sql, True)
        table = dataSet.DefaultView
        table.RowFilter = ResourceText.hv(174638851) + tempTerm.Replace("'", "''") + ResourceText.hv(174638250)

        Return Me.GetCandidateRecords(table, limit)
    End Function

#End Region

#End Region

#Region "パブリックメソッド"

    ''' <summary>
    ''' 1つ目の語句の先頭部分のうち、2つ目の語句に含まれる最長の部分を除いて2つ目の語句に連結する
    ''' </summary>
    ''' <param name="first">連結する語句</param>
    ''' <param name="second">連結先の語句</param>
    ''' <returns>連結された語句</returns>
    Public Function MergeOverlap(ByVal first As String, ByVal second As String) As String
        ' Both inputs are trimmed, and Nothing for either throws.
        Dim head As String = first.Trim
        Dim overlap As Integer
        Dim length As Integer
        Dim tail As String = second.Trim

        overlap = 0
        For length = head.Length To 1 Step -1
            ' Prefixes of head are tried from the longest down, and one may be found anywhere in
            ' tail, not only at its end. For head ABCD and tail XABY, ABCD and ABC are not found
            ' but AB is, so overlap is 2 and the result is XABYCD.
            Dim part As String = head.Substring(0, length)
            Dim position As Integer = tail.IndexOf(part)
            If (0 <= position) Then
                overlap = length
                Exit For
            End If
        Next

        ' With no shared prefix, overlap stays 0 and the whole head is appended. An empty head
        ' returns tail unchanged.
        Return tail + head.Substring(overlap)
    End Function

    ''' <summary>
    ''' 接続先データベース名を返す
    ''' </summary>
    Public Function GetDatabaseName() As String
        Return Me.m_database_helper.GetDatabaseName()
    End Function

    ''' <summary>
    ''' 検索可能な状態であればTrueを返す
    ''' </summary>
    Public Function IsReady() As Boolean
        ' This reflects only the probe made in the constructor, not the current state of the
        ' database.
        Return Me.m_can_search
    End Function

#End Region

#Region "プライベートメソッド"

    ''' <summary>
    ''' 検索対象データが利用可能か確認する
    ''' </summary>
    Private Function CheckSearchable() As Boolean
        Dim canSearch As Boolean = True

        ' This check runs outside the Try, so a Nothing connection string makes the constructor
        ' throw.
        If (m_connection_string.Trim = String.Empty) Then
            canSearch = False
        Else
            Try
                Dim finderCom As DbAccess
                Dim acquiredData As DataTable = New DataTable
                Dim firstValue As String
                Dim templateCommand As String = ResourceText.hv(174638875)
                finderCom = New DbAccess(Me.m_database_type, Me.m_connection_string)
                ' A failed fill leaves the table without rows, so Rows(0) below throws and the
                ' Catch sets the result to False.
                If (Not finderCom.FillDataTable(acquiredData, templateCommand, True)) Then
                    canSearch = False
                End If
                ' Values are compared as text through ToString, so a DBNull becomes an empty
                ' string before the comparison.
                firstValue = acquiredData.Rows(0)(ResourceText.hv(174638960)).ToString
                If (firstValue <> ResourceText.hv(174638913)) Then
                    canSearch = False
                End If
                Dim secondValue As String = acquiredData.Rows(0)(ResourceText.hv(174638931)).ToString
                ' Both values in the first row must equal their expected texts; a mismatch in
                ' either makes the lookup not ready.
                If (secondValue <> ResourceText.hv(174638753)) Then
                    canSearch = False
                End If
            Catch
                canSearch = False
            End Try
        End If

        Return canSearch
    End Function

    ''' <summary>
    ''' CandidateRecord() を取得する
    ''' </summary>
    ''' <param name="table">検索結果</param>
    ''' <param name="limit">検索結果の返却上限</param>
    Private Function GetCandidateRecords(ByVal table As DataView, ByVal limit As Integer) As CandidateRecord()
        Dim maxCount As Integer

        maxCount = table.Count

        ' For example, with 10 rows: a limit of 3 gives 3, a limit of 0 gives 10 and a limit of 20
        ' gives 10.
        If (limit > 0) AndAlso (limit < table.Count) Then
            maxCount = limit
        End If

        Dim results As CandidateRecord()

        ' Zero rows give Nothing rather than an empty array, matching the early returns in the
        ' search methods.
        If (Not table Is Nothing) AndAlso (maxCount > 0) Then
            ReDim results(maxCount - 1)

            For i As Integer = 0 To maxCount - 1
                results(i) = New CandidateRecord
            Next
        Else
            Return Nothing
        End If

        ' Rows are read in view order, so the filter and the load order decide which rows survive
        ' the limit.
        For i As Integer = 0 To maxCount - 1
            ' Columns are read by name, and a missing column throws an exception that is not
            ' caught here. ToString turns DBNull into an empty string before Trim.
            results(i).Code = table.Item(i)(ResourceText.hv(174638773)).ToString.Trim
            results(i).Category = table.Item(i)(ResourceText.hv(174638727)).ToString.Trim
            ' For example, "1234567" becomes "123-4567" and "123" becomes "123-". A value shorter
            ' than 3 characters is kept as it is, since Insert needs 3.
            Dim number As String = table.Item(i)(ResourceText.hv(174638729)).ToString.Trim
            results(i).Number = If(number.Length < 3, number, number.Insert(3, "-"))
            results(i).Line1 = table.Item(i)(ResourceText.hv(174638747)).ToString.Trim
            results(i).Line2 = table.Item(i)(ResourceText.hv(174638827)).ToString.Trim
            results(i).Line3 = table.Item(i)(ResourceText.hv(174638843)).ToString.Trim
            results(i).Line4 = table.Item(i)(ResourceText.hv(174638795)).ToString.Trim
            results(i).Line5 = table.Item(i)(ResourceText.hv(174638811)).ToString.Trim
            results(i).Line6 = table.Item(i)(ResourceText.hv(174638634)).ToString.Trim
            results(i).Line7 = table.Item(i)(ResourceText.hv(174638649)).ToString.Trim
            results(i).Line8 = table.Item(i)(ResourceText.hv(174638600)).ToString.Trim
            results(i).Note = table.Item(i)(ResourceText.hv(174638695)).ToString.Trim
            results(i).Remark = table.Item(i)(ResourceText.hv(174638696)).ToString.Trim
        Next

        Return results

    End Function

    ''' <summary>
    ''' カタカナキーワードの都合上、スペースを取り除く
    ''' </summary>
    ''' <param name="term">スペースの含まれたキーワード</param>
    ''' <returns>スペースを抜いたキーワード</returns>
    Private Function getNoSpaceKatakanaTerm(ByVal term As String) As String
        ' Each Replace removes every occurrence of its text. ASCII spaces inside the term are not
        ' removed; only the callers' Trim strips them at the ends.
        Dim returnTerm As String = term
        returnTerm = returnTerm.Replace("　", String.Empty)
        returnTerm = returnTerm.Replace(ResourceText.hv(174637789), String.Empty)
        returnTerm = returnTerm.Replace("、", String.Empty)
        returnTerm = returnTerm.Replace(ResourceText.hv(174638664), String.Empty)
        Return returnTerm
    End Function

#End Region

End Class
#End Region
