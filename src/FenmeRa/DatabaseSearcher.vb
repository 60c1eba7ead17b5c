''' <summary>郵便番号を検索する</summary>
Public NotInheritable Class DatabaseSearcher

#Region "プライベート変数"

    ''' <summary>検索元の郵便番号DB種別</summary>
    Private _dbKind As DatabaseKind

    ''' <summary>検索元の郵便番号DB接続文字列</summary>
    Private _connection As String

    ''' <summary>DBに問題なく接続できるか</summary>
    Private _isAvailable As Boolean = True

    ''' <summary>DBアクセスクラス</summary>
    Private _dbAccess As DbAccess

#End Region

#Region "コンストラクタ"

    ''' <summary>コンストラクタ</summary>
    ''' <paramref name="dbKind">検索対象のDB種別</paramref>
    ''' <paramref name="connection">検索対象のDB接続文字列</paramref>
    Public Sub New(ByVal dbKind As DatabaseKind, ByVal connection As String)

        Me._dbKind = dbKind
        Me._connection = connection

        ' A DbAccess that cannot be built is swallowed here, leaving _dbAccess as Nothing;
        ' CheckAvailable tests the connection with its own DbAccess.
        Try
            Me._dbAccess = New DbAccess(Me._dbKind, Me._connection)
        Catch
        End Try

        'DB接続に問題があるか確認
        Me._isAvailable = Me.CheckAvailable()

    End Sub

#End Region

    ''' <summary>検索</summary>
    ''' <param name="keyword">キーワード</param>
    ''' <returns>郵便番号の一覧</returns>
    Public Function SearchByNumber(ByVal keyword As String) As AddressRecord()
        ' A limit of 0 means no cap, because ReadResult applies only a positive limit.
        Return Me.SearchByNumber(keyword, 0)
    End Function

    ''' <summary>検索</summary>
    ''' <param name="keyword">キーワード</param>
    ''' <param name="maxLimit">検索結果取得上限</param>
    ''' <returns>郵便番号の一覧</returns>
    Public Function SearchByNumber(ByVal keyword As String, ByVal maxLimit As Integer) As AddressRecord()
        Dim dt As DataTable
        Dim dvResult As DataView
        Dim keymatch As String = keyword.Trim()

        ' Every search returns Nothing, not an empty array, when the database is unavailable, when
        ' the keyword is blank, or when no row matches, so callers must test for Nothing.
        If Me._isAvailable = False Then
            Return Nothing
        End If
        If keymatch = String.Empty Then
            Return Nothing
        End If

        ' This removes the same string that ReadResult inserts after the third character of each
        ' code, so a code copied from a result and fed back here is reduced to its stored form.
        keymatch = keymatch.Replace(StringResources.la(-1317558685), String.Empty)
        keymatch = keymatch.Replace(StringResources.la(-1317558373), String.Empty)

        dt = New DataTable()
        ' The escaped keyword sits between a fixed query prefix and the closing suffix shared by
        ' all searches, so a quote typed in the keyword cannot end the SQL literal early.
        Dim sql As String = StringResources.la(-1317558382) & Me.EscapeLiteral(keymatch) & StringResources.la(-1317558366)
        Me._dbAccess.FillDataTable(dt, sql, True)

        dvResult = dt.DefaultView

        Return Me.ReadResult(dvResult, maxLimit)
    End Function

    ''' <summary>郵便番号を検索する(前方一致)</summary>
    ''' <param name="keyword">キーワード</param>
    ''' <returns>郵便番号の一覧</returns>
    Public Function FindByPrefix(ByVal keyword As String) As AddressRecord()
        Return Me.FindByPrefix(keyword, 0)
    End Function

    ''' <summary>郵便番号を検索する(前方一致)</summary>
    ''' <param name="keyword">キーワード</param>
    ''' <param name="maxLimit">検索結果取得上限</param>
    ''' <returns>郵便番号の一覧</returns>
    Public Function FindByPrefix(ByVal keyword As String, ByVal maxLimit As Integer) As AddressRecord()
        ' Unlike SearchByNumber, this and the other searches strip the four strings listed in
        ' RemoveMarks.
        Dim keymatch As String = Me.RemoveMarks(keyword.Trim())
        Dim dt As DataTable
        Dim dvResult As DataView
        Dim length As Integer
        Dim sql As String
        Dim hit As String = String.Empty

        If Me._isAvailable = False Then
            Return Nothing
        End If
        If keymatch = String.Empty Then
            Return Nothing
        End If

        '区切りとなる文字までを前方一致キーワードにする
        For i As Integer = 0 To keymatch.Length - 1
            Dim one As String = keymatch.Substring(i, 1)

            Select Case one
                Case StringResources.la(-1317558273), StringResources.la(-1317558282), StringResources.la(-1317558291), StringResources.la(-1317558300)
                    hit = keymatch.Substring(0, i + 1)
            End Select
        Next
        ' With no delimiter, only the first character goes to the database, so the query fetches a
        ' broad set that the loop below narrows in memory.
        If hit = String.Empty Then
            'ヒットしていない場合は先頭から1文字を前方一致キーワードに設定する
            hit = keymatch.Substring(0, 1)
        End If

        dt = New DataTable()
        ' SQLite takes its own query text, and every other kind shares one.
        If Me._dbKind = DatabaseKind.SQLite Then
            sql = StringResources.la(-1317558501) & Me.EscapeLiteral(hit) & StringResources.la(-1317558366)
        Else
            sql = StringResources.la(-1317558431) & Me.EscapeLiteral(hit) & StringResources.la(-1317558366)
        End If
        Me._dbAccess.FillDataTable(dt, sql, True)

        dvResult = dt.DefaultView

        'ヒットするまでキーワードを短くして絞り込む
        For length = keymatch.Length To 1 Step -1
            dvResult.RowFilter = StringResources.la(-1317559061) & Me.EscapeLiteral(keymatch.Substring(0, length)) & StringResources.la(-1317559272)
            If 0 < dvResult.Count Then
                Exit For
            End If
        Next

        Return Me.ReadResult(dvResult, maxLimit)
    End Function

#Region "合致検索"

    ''' <summary>郵便番号を検索する(合致)</summary>
    ''' <param name="keyword">キーワード</param>
    ''' <returns>郵便番号の一覧</returns>
    Public Function FindExact(ByVal keyword As String) As AddressRecord()
        Return Me.FindExact(keyword, 0)
    End Function

    ''' <summary>郵便番号を検索する(合致)</summary>
    ''' <param name="keyword">キーワード</param>
    ''' <param name="maxLimit">検索結果取得上限</param>
    ''' <returns>郵便番号の一覧</returns>
    Public Function FindExact(ByVal keyword As String, ByVal maxLimit As Integer) As AddressRecord()
        Dim dt As DataTable
        Dim dvResult As DataView
        Dim keymatch As String = Me.RemoveMarks(keyword.Trim())

        If Me._isAvailable = False Then
            Return Nothing
        End If
        If keymatch = String.Empty Then
            Return Nothing
        End If

        dt = New DataTable()
        Dim sql As String
        ' The database query narrows the rows first, and the RowFilter below then checks the same
        ' keyword again against the fetched DataTable in memory.
        If Me._dbKind = DatabaseKind.SQLite Then
            sql = StringResources.la(-1317559281) & Me.EscapeLiteral(keymatch) & StringResources.la(-1317558366)
        Else
            sql = StringResources.la(-1317558898) & Me.EscapeLiteral(keymatch) & StringResources.la(-1317558366)
        End If
        Me._dbAccess.FillDataTable(dt, sql, True)

        dvResult = dt.DefaultView
        ' The filter expression is built like the SQL, because DataView filter literals also
        ' accept a quote escaped by doubling.
        dvResult.RowFilter = StringResources.la(-1317559023) & Me.EscapeLiteral(keymatch) & StringResources.la(-1317559272)

        Return Me.ReadResult(dvResult, maxLimit)
    End Function

#End Region

    ''' <summary>キーワードで郵便番号を検索する</summary>
    ''' <param name="keyword">キーワード</param>
    ''' <returns>郵便番号の一覧</returns>
    Public Function FindByKeyword(ByVal keyword As String) As AddressRecord()
        Return Me.FindByKeyword(keyword, 0)
    End Function

    ''' <summary>キーワードで郵便番号を検索する</summary>
    ''' <param name="keyword">キーワード</param>
    ''' <param name="maxLimit">検索結果取得上限</param>
    ''' <returns>郵便番号の一覧</returns>
    Public Function FindByKeyword(ByVal keyword As String, ByVal maxLimit As Integer) As AddressRecord()
        Dim dt As DataTable
        Dim dvResult As DataView
        Dim keymatch As String = Me.RemoveMarks(keyword.Trim())

        If Me._isAvailable = False Then
            Return Nothing
        End If
        If keymatch = String.Empty Then
            Return Nothing
        End If

        dt = New DataTable()
        ' This follows the same query-then-filter pattern as FindExact, but one SQL text serves
        ' every database kind.
        Dim sql As String = StringResources.la(-1317558979) & Me.EscapeLiteral(keymatch) & StringResources.la(-1317558366)
        Me._dbAccess.FillDataTable(dt, sql, True)

        dvResult = dt.DefaultView
        dvResult.RowFilter = StringResources.la(-1317558965) & Me.EscapeLiteral(keymatch) & StringResources.la(-1317559272)

        Return Me.ReadResult(dvResult, maxLimit)
    End Function

    ''' <summary>名称で郵便番号を検索する</summary>
    ''' <param name="keyword">キーワード</param>
    ''' <returns>郵便番号の一覧</returns>
    Public Function FindByDescription(ByVal keyword As String) As AddressRecord()
        Return Me.FindByDescription(keyword, 0)
    End Function

    ''' <summary>名称で郵便番号を検索する</summary>
    ''' <param name="keyword">キーワード</param>
    ''' <param name="maxLimit">検索結果取得上限</param>
    ''' <returns>郵便番号の一覧</returns>
    Public Function FindByDescription(ByVal keyword As String, ByVal maxLimit As Integer) As AddressRecord()
        Dim dt As DataTable
        Dim dvResult As DataView
        Dim keymatch As String = Me.RemoveMarks(keyword.Trim())

        If Me._isAvailable = False Then
            Return Nothing
        End If
        If keymatch = String.Empty Then
            Return Nothing
        End If

        dt = New DataTable()
        ' This uses the same query-then-filter pattern as FindByKeyword, with its own query and
        ' filter text.
        Dim sql As String = StringResources.la(-1317558924) & Me.EscapeLiteral(keymatch) & StringResources.la(-1317558366)
        Me._dbAccess.FillDataTable(dt, sql, True)

        dvResult = dt.DefaultView
        dvResult.RowFilter = StringResources.la(-1317559679) & Me.EscapeLiteral(keymatch) & StringResources.la(-1317559272)

        Return Me.ReadResult(dvResult, maxLimit)
    End Function

    ''' <summary>入力文字列の末尾と既存文字列の重なりを除いて連結する</summary>
    ''' <param name="input">入力文字列</param>
    ''' <param name="baseText">既存文字列</param>
    ''' <returns>連結した文字列</returns>
    Public Function JoinWithOverlap(ByVal input As String, ByVal baseText As String) As String
        ' Both inputs are trimmed, so surrounding spaces never count toward the overlap.
        Dim tail As String = input.Trim()
        Dim overlap As Integer
        Dim length As Integer
        Dim head As String = baseText.Trim()

        overlap = 0
        ' The loop looks for the longest prefix of tail that occurs anywhere in head, not only at
        ' its end. With head "ABCD" and tail "CDEF", "CDEF" and "CDE" are absent and "CD" is
        ' found, so overlap is 2 and the result is "ABCDEF". With tail "BX", "B" is found inside
        ' head, which gives "ABCDX".
        For length = tail.Length To 1 Step -1
            Dim part As String = tail.Substring(0, length)
            Dim position As Integer = head.IndexOf(part)
            If 0 <= position Then
                overlap = length
                Exit For
            End If
        Next

        ' With no overlap, or an empty tail, the result is head followed by the whole tail.
        Return head & tail.Substring(overlap)
    End Function

    ''' <summary>データベース名を取得する</summary>
    Public Function GetDatabaseName() As String
        ' A DbAccess that could not be built leaves no database name.
        If Me._dbAccess Is Nothing Then Return String.Empty
        Return Me._dbAccess.GetDatabaseName()
    End Function

    ''' <summary>検索可能か</summary>
    Public Function IsReady() As Boolean
        ' The value is set once at construction and is not rechecked later.
        Return Me._isAvailable
    End Function

#Region "プライベートメソッド"

    ''' <summary>DB接続に問題がないか確認する</summary>
    ''' <returns>True:データ取得可能 False:取得不可</returns>
    Private Function CheckAvailable() As Boolean

        Dim ret As Boolean = True

        ' A blank connection string marks the searcher unavailable without trying to connect.
        If Me._connection.Trim() = String.Empty Then
            ret = False
        Else
            Try
                Dim access As DbAccess

                'テーブルからDBの種類を取得
                Dim dtInformation As New DataTable()
                Dim firstValue As String
                Dim sql As String = StringResources.la(-1317559639)

                ' A separate DbAccess is built for the check, so any failure here is caught
                ' locally.
                access = New DbAccess(Me._dbKind, Me._connection)
                ' A failed fill sets False but does not stop; reading Rows(0) of an empty table
                ' then throws, and the Catch also yields False.
                If access.FillDataTable(dtInformation, sql, True) = False Then
                    ret = False
                End If

                ' Both values from the first row must equal fixed expected strings, and either
                ' mismatch makes the database unusable for searching.
                firstValue = dtInformation.Rows(0)(StringResources.la(-1317559602)).ToString()
                If firstValue <> StringResources.la(-1317559553) Then
                    ret = False
                End If

                Dim secondValue As String = dtInformation.Rows(0)(StringResources.la(-1317559567)).ToString()
                If secondValue <> StringResources.la(-1317559777) Then
                    ret = False
                End If

            Catch
                ret = False
            End Try

        End If

        Return ret
    End Function

    ''' <summary>検索結果を郵便番号の一覧にする</summary>
    ''' <param name="dv">検索結果</param>
    ''' <param name="maxLimit">検索結果取得上限</param>
    ''' <returns>郵便番号の一覧(データがない場合Nothing)</returns>
    Private Function ReadResult(ByVal dv As DataView, ByVal maxLimit As Integer) As AddressRecord()
        Dim count As Integer
        count = dv.Count
        ' A positive maxLimit below the row count caps the result, while 0 or less keeps every
        ' row; 10 rows with maxLimit 3 give 3, and with maxLimit 20 they give 10.
        If 0 < maxLimit AndAlso maxLimit < dv.Count Then
            count = maxLimit
        End If

        Dim records As AddressRecord()
        Dim i As Integer
        Dim j As Integer
        ' No rows give Nothing rather than an empty array.
        If dv IsNot Nothing AndAlso 0 < count Then
            ' VB array bounds are inclusive, so count - 1 gives exactly count elements, each
            ' filled with a fresh record before the setters run.
            records = New AddressRecord(count - 1) {}
            For i = 0 To count - 1
                records(i) = New AddressRecord()
            Next
        Else
            Return Nothing
        End If

        ' Rows are read in the view's order, so the RowFilter the caller set decides which rows
        ' are copied; each column value is converted to text and trimmed.
        For j = 0 To count - 1
            records(j).SetShubetsu(dv(j)(StringResources.la(-1317559789)).ToString().Trim())
            records(j).SetRenban(dv(j)(StringResources.la(-1317559803)).ToString().Trim())
            ' "1234567" becomes "123", then the inserted string, then "4567". A code shorter than 3
            ' characters is kept as it is, since Insert needs 3.
            Dim number As String = dv(j)(StringResources.la(-1317559753)).ToString().Trim()
            records(j).SetNumber(If(number.Length < 3, number, number.Insert(3, StringResources.la(-1317558685))))
            records(j).SetTodofuKanji(dv(j)(StringResources.la(-1317559767)).ToString().Trim())
            records(j).SetShikuchosonKanji(dv(j)(StringResources.la(-1317559719)).ToString().Trim())
            records(j).SetTyoikikaKanji(dv(j)(StringResources.la(-1317559735)).ToString().Trim())
            records(j).SetBiruKanji(dv(j)(StringResources.la(-1317559687)).ToString().Trim())
            records(j).SetTodofuKana(dv(j)(StringResources.la(-1317559703)).ToString().Trim())
            records(j).SetShikuchosonKana(dv(j)(StringResources.la(-1317559400)).ToString().Trim())
            records(j).SetTyoikikaKana(dv(j)(StringResources.la(-1317559417)).ToString().Trim())
            records(j).SetBiruKana(dv(j)(StringResources.la(-1317559370)).ToString().Trim())
            records(j).SetShinjikicho(dv(j)(StringResources.la(-1317559387)).ToString().Trim())
            records(j).SetShinjikichoKana(dv(j)(StringResources.la(-1317559338)).ToString().Trim())
        Next

        Return records
    End Function

    ''' <summary>検索で使用しない記号を取り除く</summary>
    ''' <param name="keyword">キーワード</param>
    ''' <returns>記号を除いたキーワード</returns>
    Private Function RemoveMarks(ByVal keyword As String) As String
        ' Each Replace removes every occurrence of one of the four strings.
        Dim tmp As String = keyword
        tmp = tmp.Replace(StringResources.la(-1317556803), String.Empty)
        tmp = tmp.Replace(StringResources.la(-1317557758), String.Empty)
        tmp = tmp.Replace(StringResources.la(-1317559354), String.Empty)
        tmp = tmp.Replace(StringResources.la(-1317559298), String.Empty)
        Return tmp
    End Function

    ''' <summary>文字列リテラル内の引用符をエスケープする</summary>
    Private Function EscapeLiteral(ByVal value As String) As String
        ' Doubling each single quote keeps it inside the literal; for example, a'b becomes a''b, a
        ' form that both the SQL texts and the RowFilter expressions accept.
        Return value.Replace("'", "''")
    End Function

#End Region

End Class
