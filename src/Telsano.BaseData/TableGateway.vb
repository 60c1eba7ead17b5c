''' <summary>
''' Keeps one database table in an ADO.NET DataTable, filled through a provider-neutral adapter
''' whose update, insert and delete statements are generated from the table's schema. LoadTable must
''' run first: CBGetSchema reads the column metadata into columnInfos, keyColumns and
''' writableColumns, the three Set methods build the write commands from that, and then the table is
''' filled and given its primary key. Callers then edit the DataTable and push changes with
''' UpdateAll or the Save methods, or row by row with SaveRow and DeleteRow, which first call
''' CheckConflict to compare loaded values with a fresh read of the row. All methods share one
''' connection, which each call opens and closes again, and checkCommand is reused for the schema
''' read, conflict checks and reloads. Methods that take a record index turn it into key values
''' through the default view.
''' </summary>
Public NotInheritable Class TableGateway

    Private connection As Common.DbConnection                   'データベースへの接続オブジェクト
    Private adapter As Common.DbDataAdapter                     'データセットとデータベースとの橋渡しをするオブジェクト

    Private selectCommand As Common.DbCommand                   'SelectCommand
    Private updateCommand As Common.DbCommand                   'UpdateCommand
    Private insertCommand As Common.DbCommand                   'InsertCommand
    Private deleteCommand As Common.DbCommand                   'DeleteCommand

    Private schemaAdapter As Common.DbDataAdapter
    ''' <summary>
    ''' Shared by CBGetSchema, CheckConflict and ReloadRow, each of which overwrites CommandText
    ''' before running it.
    ''' </summary>
    Private checkCommand As Common.DbCommand

    ''' <summary>
    ''' The same instance is handed out by GetTable, so edits made by callers are what the Update
    ''' and Save methods send.
    ''' </summary>
    Private table As New DataTable
    ''' <summary>
    ''' Until LoadTable succeeds this is an empty DataView with no table, and record indexes have
    ''' nothing to point at; afterwards it is the table's DefaultView.
    ''' </summary>
    Private view As New DataView

    Private kind As DatabaseKind
    Private connectionString As String = String.Empty
    Private tableName As String                                 'テーブル名

    ''' <summary>
    ''' Filled by CBGetSchema from the schema's key flags, in column order; Nothing before the first
    ''' successful schema read.
    ''' </summary>
    Private keyColumns As String()                              '主キー名
    ''' <summary>
    ''' When set before LoadTable, limits which columns count as writable; CBGetSchema then replaces
    ''' it with the columns it actually marked writable.
    ''' </summary>
    Private writableColumns As String()                         '編集を許可する列のリスト

    ''' <summary> 各列の詳細を保持するための構造体 </summary>
    Private Structure ColumnInfo
        'カラム基本情報
        Public ColumnName As String
        ''' <summary>
        ''' Zero-based position of the column in the schema reader.
        ''' </summary>
        Public Ordinal As Integer
        ''' <summary>
        ''' Stays 0 when the schema value cannot be parsed as an integer.
        ''' </summary>
        Public Size As Integer
        ''' <summary>
        ''' Falls back to Object when the schema's type name cannot be resolved.
        ''' </summary>
        Public DataType As Type
        Public DbType As System.Data.DbType
        ''' <summary>
        ''' Writable columns go into the UPDATE SET list and the INSERT lists, and are the ones
        ''' compared in CheckConflict and refreshed in ReloadRow.
        ''' </summary>
        Public IsWritable As Boolean
        ''' <summary>
        ''' Key columns form the WHERE conditions of the update, delete, conflict check and reload
        ''' statements.
        ''' </summary>
        Public IsKey As Boolean
    End Structure

    ''' <summary>
    ''' One entry per column reported by the schema read in CBGetSchema, in reader order; rebuilt on
    ''' every LoadTable.
    ''' </summary>
    Private columnInfos() As ColumnInfo

    ''' <summary>
    ''' Creates every provider object through ConnectionFactory for the given kind, binds the four
    ''' adapter commands and checkCommand to the single connection, and attaches the four to the
    ''' adapter so Fill and Update use them. Nothing is opened here, and the command texts stay
    ''' empty until LoadTable.
    ''' </summary>
    Public Sub New(ByVal kind As DatabaseKind, ByVal connectionString As String, ByVal tableName As String)
        Me.kind = kind
        Me.connection = ConnectionFactory.CreateConnection(kind)
        Me.adapter = ConnectionFactory.CreateDataAdapter(kind)
        Me.selectCommand = ConnectionFactory.CreateCommand(kind)
        Me.updateCommand = ConnectionFactory.CreateCommand(kind)
        Me.insertCommand = ConnectionFactory.CreateCommand(kind)
        Me.deleteCommand = ConnectionFactory.CreateCommand(kind)
        Me.schemaAdapter = ConnectionFactory.CreateDataAdapter(kind)
        Me.checkCommand = ConnectionFactory.CreateCommand(kind)
        Me.connectionString = connectionString
        Me.tableName = tableName
        Me.connection.ConnectionString = Me.connectionString
        Me.selectCommand.Connection = Me.connection
        Me.updateCommand.Connection = Me.connection
        Me.insertCommand.Connection = Me.connection
        Me.deleteCommand.Connection = Me.connection
        Me.adapter.SelectCommand = Me.selectCommand
        Me.adapter.UpdateCommand = Me.updateCommand
        Me.adapter.InsertCommand = Me.insertCommand
        Me.adapter.DeleteCommand = Me.deleteCommand
        Me.checkCommand.Connection = Me.connection
    End Sub

    ''' <summary> データベース名を取得 </summary>
    Public Function GetDatabase() As String
        Return Me.connection.Database
    End Function

    ''' <summary> データソース名を取得 </summary>
    Public Function GetDataSource() As String
        Return Me.connection.DataSource
    End Function
    ''' <summary> テーブル名を取得 </summary>
    Public Function GetTableName() As String
        Return tableName
    End Function

    ''' <summary> 編集を許可する列リストを取得 </summary>
    Public Function GetWritableColumns() As String()
        ' After LoadTable this is the list rebuilt by CBGetSchema, not necessarily the array
        ' passed to SetWritableColumns.
        Return writableColumns
    End Function

    ''' <summary> 編集を許可する列リストを設定 </summary>
    Public Sub SetWritableColumns(ByVal columns As String())
        ' Takes effect only at the next LoadTable. CBGetSchema reads this list when marking
        ' columns writable, and names that match no column are dropped when it rebuilds the list.
        Me.writableColumns = columns
    End Sub

    ''' <summary> 主キー列のリスト </summary>
    Public Function GetKeyColumns() As String()
        Return Me.keyColumns
    End Function

    ''' <summary> データセット(テーブルだけ)を取得 </summary>
    Public Function GetTable() As DataTable
        Return table
    End Function
    ''' <summary> デフォルトDataViewを取得</summary>
    Public Function GetView() As DataView
        ' The same view LoadTable stores, so a sort or filter set on it by a caller changes which
        ' row a record index means.
        Return Me.table.DefaultView
    End Function

    ''' <summary> 抽出SQLを渡し、別テーブルとの結合なども可能にする</summary>
    Public Function LoadTable(ByVal sSelectCmd As String) As Boolean
        ' This text only feeds the adapter's Fill; the column list, keys and generated write
        ' commands come from CBGetSchema's own query built from tableName.
        selectCommand.CommandText = sSelectCmd

        'スキーマの自動取得と主キー名の推論
        If Not CBGetSchema() Then Return False

        'UpdateCommand・InsertコマンドDeleteコマンドの生成と設定
        CBUpdateCommandSet()
        ' The generators read columnInfos, so they can only run after the schema read has
        ' succeeded.
        CBInsertCommandSet()
        CBDeleteCommandSet()

        Try
            ' One open connection serves both FillSchema and Fill.
            Me.connection.Open()
            ' Adds columns and the constraints the provider reports, such as a primary key, before
            ' any rows are loaded.
            Me.adapter.FillSchema(table, SchemaType.Mapped)
            ' The table is not cleared here, so a second LoadTable adds rows, or refreshes rows
            ' whose primary key is already present.
            Me.adapter.Fill(table)

            '主キーを設定(主キーが推測できていれば直接コード中で設定してしまう)
            If table.PrimaryKey.Length <> Me.keyColumns.Length Then
                'フィールド数と主キーのフィールド数が一致していない場合、再設定させる
                Dim keys(0 To Me.keyColumns.Length - 1) As DataColumn
                ' Builds the key from keyColumns in schema order. For example, with no key from
                ' FillSchema and keyColumns {"A","B"}, PrimaryKey becomes the two columns A and B.
                For i As Integer = 0 To Me.keyColumns.Length - 1
                    keys(i) = Me.table.Columns(Me.keyColumns(i))
                Next
                table.PrimaryKey = keys
            End If
            '編集を許可する列とする場合
            For i As Integer = 0 To writableColumns.Length - 1
                ' Makes each writable column editable even if FillSchema marked it read-only.
                table.Columns(writableColumns(i)).ReadOnly = False
            Next

            Me.connection.Close()
        Catch
            ' On failure the generated command texts and column info from above remain in place,
            ' but False is returned and the view is not reassigned.
            If Me.connection.State = ConnectionState.Open Then Me.connection.Close()
            Return False
        End Try

        'DefaultViewの作成
        Me.view = Me.table.DefaultView

        Return True
    End Function

    ''' <summary> データセットにデータを取り込む </summary>
    Public Function Fill() As Boolean
        Try
            connection.Open()
            ' Reuses the select text from LoadTable. Rows are added to the existing ones and
            ' merged by primary key, so ClearTable first for a fresh load.
            adapter.Fill(table)
            connection.Close()
            Return True
        Catch
            If Me.connection.State = ConnectionState.Open Then Me.connection.Close()
            Return False
        End Try
    End Function
    ''' <summary> データセットをクリアのみ</summary>
    Public Function ClearTable() As Boolean
        Try
            ' Clear removes rows without marking them Deleted, so a later Update sends no deletes
            ' for them.
            Me.table.Clear()
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary> データセットからデータベースへデータをコピー</summary>
    Public Function UpdateAll() As Boolean
        Try
            Me.connection.Open()
            '更新処理
            If kind = DatabaseKind.JetDatabase Then
                ' Only Jet gets an explicit transaction. For the other kinds each row's statement
                ' runs on its own, so an error partway through leaves the rows already sent
                ' written.
                Dim tr As Common.DbTransaction = Me.connection.BeginTransaction
                ' The provider runs a command on a connection with a pending transaction only when
                ' the command carries that transaction.
                Me.updateCommand.Transaction = tr
                Me.insertCommand.Transaction = tr
                Me.deleteCommand.Transaction = tr
                ' The adapter picks the update, insert or delete command by each row's state and
                ' accepts each row it writes. If it throws, Commit is skipped and the pending
                ' transaction ends with the connection.
                adapter.Update(table)
                tr.Commit()
            Else
                adapter.Update(table)
            End If
            Me.connection.Close()

            Return True
        Catch
            If Me.connection.State = ConnectionState.Open Then Me.connection.Close()
            Return False
        End Try
    End Function
    ''' <summary> データセットからデータベースへのデータコピー時に削除レコードのみをコピー</summary>
    Public Function SaveDeleted() As Boolean
        Try
            Me.connection.Open()
            '更新処理
            If kind = DatabaseKind.JetDatabase Then
                Dim tr As Common.DbTransaction = Me.connection.BeginTransaction
                ' Only the delete command runs for the rows selected below, so only it needs the
                ' transaction.
                Me.deleteCommand.Transaction = tr
                ' Select with DataViewRowState.Deleted hands the adapter just the deleted rows, so
                ' no update or insert runs.
                adapter.Update(table.Select(Nothing, Nothing, DataViewRowState.Deleted))
                tr.Commit()
            Else
                adapter.Update(table.Select(Nothing, Nothing, DataViewRowState.Deleted))
            End If
            Me.connection.Close()

            Return True
        Catch
            If Me.connection.State = ConnectionState.Open Then Me.connection.Close()
            Return False
        End Try
    End Function
    ''' <summary> データセットからデータベースへのデータコピー時に更新レコードのみをコピー</summary>
    Public Function SaveModified() As Boolean
        Try
            Me.connection.Open()
            '更新処理
            If kind = DatabaseKind.JetDatabase Then
                Dim tr As Common.DbTransaction = Me.connection.BeginTransaction
                ' Only the update command runs for Modified rows, so only it gets the transaction.
                Me.updateCommand.Transaction = tr
                ' Writes every modified row in the table, not just one.
                adapter.Update(table.Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
                tr.Commit()
            Else
                adapter.Update(table.Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
            End If
            Me.connection.Close()

            Return True
        Catch
            If Me.connection.State = ConnectionState.Open Then Me.connection.Close()
            Return False
        End Try
    End Function
    ''' <summary> データセットからデータベースへのデータコピー時に追加レコードのみをコピー</summary>
    Public Function SaveAdded() As Boolean
        Try
            Me.connection.Open()
            '更新処理
            If kind = DatabaseKind.JetDatabase Then
                Dim tr As Common.DbTransaction = Me.connection.BeginTransaction
                ' Only the insert command runs for Added rows, so only it gets the transaction.
                Me.insertCommand.Transaction = tr
                ' Writes every added row in the table, not just one.
                adapter.Update(table.Select(Nothing, Nothing, DataViewRowState.Added))
                tr.Commit()
            Else
                adapter.Update(table.Select(Nothing, Nothing, DataViewRowState.Added))
            End If
            Me.connection.Close()

            Return True
        Catch
            If Me.connection.State = ConnectionState.Open Then Me.connection.Close()
            Return False
        End Try
    End Function

    ''' <summary> 指定した主キーに一致するレコードを返す </summary>
    Public Function FindRow(ByVal recordIndex As Integer) As DataRow
        ' The index is a position in the view; it is turned into key values and then looked up by
        ' primary key.
        Return FindRow(GetKeyValues(recordIndex))
    End Function
    ''' <summary> 指定した主キーに一致するレコードを返す(複数主キー対応) </summary>
    Public Function FindRow(ByVal pkeys() As Object) As DataRow
        ' Rows.Find needs the table's primary key from LoadTable and values in that key's column
        ' order; it returns Nothing when no row matches.
        Return Me.table.Rows.Find(pkeys)
    End Function

    ''' <summary> 指定した主キーに一致するレコードの状態を返す(ADO.NET状態) </summary>
    Public Function GetRowState(ByVal recordIndex As Integer) As RowStatus
        Return GetRowState(GetKeyValues(recordIndex))
    End Function
    ''' <summary> 指定した主キーに一致するレコードの状態を返す(複数主キー対応) </summary>
    Public Function GetRowState(ByVal pkeys() As Object) As RowStatus
        ' The key count must equal the number of key columns, or an exception is thrown.
        If pkeys.Length <> Me.keyColumns.Length Then
            Throw New Exception(StringResources.la(-1317557065))
        End If

        Dim row As DataRow = Me.table.Rows.Find(pkeys)
        If row Is Nothing Then Return RowStatus.Empty
        ' Maps each ADO.NET row state one to one onto RowStatus; any other state and a missing row
        ' both give Empty.
        Select Case row.RowState
            Case DataRowState.Added : Return RowStatus.Added
            Case DataRowState.Deleted : Return RowStatus.Deleted
            Case DataRowState.Detached : Return RowStatus.Detached
            Case DataRowState.Modified : Return RowStatus.Modified
            Case DataRowState.Unchanged : Return RowStatus.Unchanged
            Case Else : Return RowStatus.Empty
        End Select
    End Function

    ''' <summary> データベースに指定した主キーのデータが存在するか確認する(データセット状態とデータベース状態の同期も行う) </summary>
    Public Function CheckConflict(ByVal recordIndex As Integer) As CheckResult
        Return CheckConflict(GetKeyValues(recordIndex))
    End Function
    ''' <summary> データベースに指定した主キーのデータが存在するか確認する(データセット状態とデータベース状態の同期も行う) </summary>
    Public Function CheckConflict(ByVal pkeys() As Object) As CheckResult
        If pkeys.Length <> Me.keyColumns.Length Then
            Throw New Exception(StringResources.la(-1317557065))
        End If

        Dim row As DataRow = Me.table.Rows.Find(pkeys)
        ' A key that is not in the table gives NoData without touching the database.
        If row Is Nothing Then Return CheckResult.NoData
        ' An added row has no database copy to compare with.
        If row.RowState = DataRowState.Added Then Return CheckResult.Added

        ' Scratch rows created from the table but never added; they only hold values. newrow gets
        ' the loaded values and oldrow the edited ones.
        Dim newrow As DataRow = Me.view.Table.NewRow
        Dim oldrow As DataRow = Me.view.Table.NewRow
        ' Captures the current, possibly edited, values of non-key writable columns before they
        ' are thrown away.
        For Each ci As ColumnInfo In Me.columnInfos
            If ci.IsKey = False AndAlso ci.IsWritable = True Then
                'データセット登録後の値
                oldrow.Item(ci.ColumnName) = row.Item(ci.ColumnName)
            End If
        Next

        'データセットをリセット
        row.RejectChanges()

        ' After RejectChanges the row holds the loaded values: newrow records them and any edit is
        ' written back. Example: loaded Name "A", edited to "B"; oldrow holds "B", the reset gives
        ' "A", so "B" is restored and the row's original version is "A".
        For Each ci As ColumnInfo In Me.columnInfos
            If ci.IsKey = False AndAlso ci.IsWritable = True Then
                'リセット後の値
                newrow.Item(ci.ColumnName) = row.Item(ci.ColumnName)
                ' Compares boxed values with Equals, so two DBNull values count as equal.
                If Not row.Item(ci.ColumnName).Equals(oldrow.Item(ci.ColumnName)) Then
                    'データベースの値とデータセット化の値が異なる場合
                    'データセットの値を元に戻す
                    row.Item(ci.ColumnName) = oldrow.Item(ci.ColumnName)
                End If
            End If
        Next
        row.EndEdit()

        Dim state As Integer = 0
        Dim dbValues As DataRow = Me.view.Table.NewRow
        Dim executeSQL As String = String.Empty
        Dim innerWhere As String = String.Empty

        ' The key values are read after RejectChanges, so the lookup uses the key as loaded, not
        ' an edited key. String, Guid and date keys are wrapped in delimiters and other types go in
        ' as plain text.
        For Each ci As ColumnInfo In Me.columnInfos
            ' Key values are read from the row after the reset, so the filter uses the key as it
            ' was loaded.
            If ci.IsKey = True Then
                Dim wh As String = String.Empty
                Dim wf As String = String.Empty
                ' The string, Guid and date delimiters come from StringResources; other types get
                ' none, so wh and wf stay empty.
                If ci.DataType Is GetType(String) Then
                    wh = StringResources.la(-1317557050)
                    wf = StringResources.la(-1317557050)
                ElseIf ci.DataType Is GetType(Guid) Then
                    wh = StringResources.la(-1317556994)
                    wf = StringResources.la(-1317557002)
                ElseIf ci.DataType Is GetType(Date) Then
                    ' Jet takes a date between #, and the other kinds take it quoted as a string.
                    wh = If(kind = DatabaseKind.JetDatabase, "#", StringResources.la(-1317557050))
                    wf = wh
                End If
                ' Joins successive key conditions with a separator from StringResources.
                If innerWhere <> String.Empty Then innerWhere += StringResources.la(-1317557010)
                ' The value is the key's ToString text with its closing delimiter doubled by
                ' EscapeLiteral; for undelimited types it is inserted unchanged.
                innerWhere += ci.ColumnName + StringResources.la(-1317557022) + wh + EscapeLiteral(row.Item(ci.ColumnName).ToString, wf) + wf
            End If
        Next

        ' innerWhere is appended last, so the key conditions close the statement.
        executeSQL += StringResources.la(-1317557224) + Me.tableName + StringResources.la(-1317557245)
        executeSQL += StringResources.la(-1317557189) + innerWhere
        Me.checkCommand.CommandText = executeSQL

        Dim reader As Common.DbDataReader
        ' If the open or the query fails, NoData is returned, and DeleteRow and SaveRow treat that
        ' like a missing row.
        Try
            connection.Open()
            reader = Me.checkCommand.ExecuteReader
        Catch
            If Me.connection.State = ConnectionState.Open Then Me.connection.Close()
            Return CheckResult.NoData
        End Try

        ' state is 0 when every writable column still equals the loaded value. It is 1 when
        ' another writer changed a value, 2 when the row is gone from the database, and 3 when a
        ' column could not be read.
        If reader.Read Then
            Try
                For Each ci As ColumnInfo In Me.columnInfos
                    If ci.IsKey = False AndAlso ci.IsWritable = True Then
                        dbValues.Item(ci.ColumnName) = reader.Item(ci.ColumnName)
                        ' The database value is compared with the loaded value, not with the edit.
                        ' Example: Qty loaded as 5 and edited to 7; a database value of 6 gives
                        ' state 1, while 5 gives state 0.
                        If Not newrow.Item(ci.ColumnName).Equals(reader.Item(ci.ColumnName)) Then
                            state = 1
                        End If
                    End If
                Next
            Catch
                ' Any read or compare error, such as a column the reader lacks, makes the result
                ' 3.
                state = 3
            End Try
        Else
            state = 2
        End If

        reader.Close()
        connection.Close()

        ' State 3 is reported as NoData.
        Select Case state
            Case 0
                Return CheckResult.NoModify
            Case 1
                Return CheckResult.Modified
            Case 2
                Return CheckResult.Deleted
            Case Else
                Return CheckResult.NoData
        End Select
    End Function

    ''' <summary> データセットに新規のデータを追加する </summary>
    Public Function AddRow(ByVal datafield() As String, ByVal datas() As Object, ByVal IsUpdateWhenAdd As Boolean) As Boolean
        ' Field names and values pair by position, so both arrays must have the same length.
        If datafield.Length <> datas.Length Then
            Throw New Exception(StringResources.la(-1317557065))
        End If

        Try
            ' NewRow starts from the column defaults; assignments that fail on type or constraint
            ' are caught and give False.
            Dim ndr As DataRow = Me.view.Table.NewRow
            For i As Integer = 0 To datafield.Length - 1
                ndr(datafield(i)) = datas(i)
            Next
            ndr.EndEdit()
            ' Adding a row whose primary key already exists throws inside the Try, so the result
            ' is False.
            Me.view.Table.Rows.Add(ndr)
            If IsUpdateWhenAdd = True Then
                ' SaveAdded sends every added row in the table, not only this one.
                Return SaveAdded()
            End If
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary> 指定した主キーに一致するデータをデータセットから削除する </summary>
    Public Function DeleteRow(ByVal recordIndex As Integer, ByVal IsUpdate As Boolean) As DeleteResult
        Return DeleteRow(GetKeyValues(recordIndex), IsUpdate)
    End Function
    ''' <summary> 指定した主キーに一致するデータをデータセットから削除する(複数主キー対応) </summary>
    Public Function DeleteRow(ByVal pkeys() As Object, ByVal IsUpdate As Boolean) As DeleteResult
        If pkeys.Length <> Me.keyColumns.Length Then
            Throw New Exception(StringResources.la(-1317557065))
        End If

        ' The key must be in the in-memory table before the database is asked anything.
        Dim row As DataRow = Me.table.Rows.Find(pkeys)

        If row Is Nothing Then Return DeleteResult.RowNotFound

        ' The conflict check runs first and leaves the row with its edits restored as before.
        Select Case CheckConflict(pkeys)
            Case CheckResult.NoModify
                'データベースとデータセットが同期しているため削除
                row.Delete()
                If IsUpdate = True Then
                    ' If the save fails, the row stays marked Deleted in the table while
                    ' RowNotFound is returned.
                    If Me.SaveDeleted() Then Return DeleteResult.Success
                    Return DeleteResult.RowNotFound
                End If
                Return DeleteResult.Success
            Case CheckResult.Added
                '追加分のデータのため取り消し
                row.RejectChanges()
                Return DeleteResult.Success
            Case CheckResult.Deleted
                'データベースに存在しないためデータセットからのみ削除
                row.Delete()
                row.AcceptChanges()
                Return DeleteResult.Success
            Case CheckResult.Modified
                ' Changed elsewhere since loading, so the delete is refused and the row is left as
                ' it is.
                Return DeleteResult.StatusInvalid
            Case CheckResult.NoData
                Return DeleteResult.RowNotFound
            Case Else
                Return DeleteResult.RowNotFound
        End Select

    End Function

    ''' <summary> 指定した主キーに一致するレコードを現在の設定値で上書きする </summary>
    Public Function SaveRow(ByVal recordIndex As Integer) As SaveResult
        Return SaveRow(GetKeyValues(recordIndex))
    End Function
    ''' <summary> 指定した主キーに一致するレコードを現在の設定値で上書きする(複数主キー対応) </summary>
    Public Function SaveRow(ByVal pkeys() As Object) As SaveResult

        If pkeys.Length <> Me.keyColumns.Length Then
            Throw New Exception(StringResources.la(-1317557065))
        End If

        Dim row As DataRow = Me.table.Rows.Find(pkeys)
        If row Is Nothing Then Return SaveResult.NoData
        ' An unchanged row has nothing to write.
        If row.RowState = DataRowState.Unchanged Then Return SaveResult.NoModify

        Select Case CheckConflict(pkeys)
            Case CheckResult.NoModify
                ' SaveModified writes every modified row in the table; a failure is reported as
                ' NoData.
                If Me.SaveModified() Then Return SaveResult.Success
                Return SaveResult.NoData
            Case CheckResult.Modified
                'データベース側で変更されている
                Return SaveResult.Conflict
            ' The row is gone from the database, so overwriting it is not attempted.
            Case CheckResult.Deleted : Return SaveResult.Danger
            ' An added row gets CheckResult.Added and lands here as NoData; SaveAdded is what
            ' writes new rows.
            Case Else : Return SaveResult.NoData
        End Select

    End Function

    ''' <summary> 指定した主キーのレコードをデータベースから読み直す。データベースに存在しなければ新規データとして扱う</summary>
    Public Function ReloadRow(ByVal recordIndex As Integer) As ReloadResult
        Return ReloadRow(GetKeyValues(recordIndex))
    End Function
    ''' <summary> 指定した主キーのレコードをデータベースから読み直す。データベースに存在しなければ新規データとして扱う</summary>
    Public Function ReloadRow(ByVal pkeys() As Object) As ReloadResult
        If pkeys.Length <> Me.keyColumns.Length Then
            Throw New Exception(StringResources.la(-1317557065))
        End If

        Dim row As DataRow = Me.table.Rows.Find(pkeys)
        If row Is Nothing Then Return ReloadResult.NoData

        Dim executeSQL As String = String.Empty
        Dim innerWhere As String = String.Empty

        ' Builds the same key filter as CheckConflict, but without a reset, so the row's current
        ' key values are used.
        For Each ci As ColumnInfo In Me.columnInfos
            If ci.IsKey = True Then
                Dim wh As String = String.Empty
                Dim wf As String = String.Empty
                If ci.DataType Is GetType(String) Then
                    wh = StringResources.la(-1317557050)
                    wf = StringResources.la(-1317557050)
                ElseIf ci.DataType Is GetType(Guid) Then
                    wh = StringResources.la(-1317556994)
                    wf = StringResources.la(-1317557002)
                ElseIf ci.DataType Is GetType(Date) Then
                    ' Jet takes a date between #, and the other kinds take it quoted as a string.
                    wh = If(kind = DatabaseKind.JetDatabase, "#", StringResources.la(-1317557050))
                    wf = wh
                End If
                If innerWhere <> String.Empty Then innerWhere += StringResources.la(-1317557010)
                innerWhere += ci.ColumnName + StringResources.la(-1317557022) + wh + EscapeLiteral(row.Item(ci.ColumnName).ToString, wf) + wf
            End If
        Next

        executeSQL += StringResources.la(-1317557224) + Me.tableName + StringResources.la(-1317557245)
        executeSQL += StringResources.la(-1317557189) + innerWhere
        Me.checkCommand.CommandText = executeSQL

        Dim reader As Common.DbDataReader
        Try
            connection.Open()
            reader = Me.checkCommand.ExecuteReader
        Catch
            If Me.connection.State = ConnectionState.Open Then Me.connection.Close()
            Return ReloadResult.NoData
        End Try

        If reader.Read Then
            Try
                For Each ci As ColumnInfo In Me.columnInfos
                    If ci.IsKey = False AndAlso ci.IsWritable = True Then
                        ' Only non-key writable columns are replaced by database values; other
                        ' columns keep their in-table values.
                        row.Item(ci.ColumnName) = reader.Item(ci.ColumnName)
                    End If
                Next
                row.EndEdit()
                ' AcceptChanges makes the reloaded values the originals, so the row becomes
                ' Unchanged, even one that was Added.
                row.AcceptChanges()
                reader.Close()
                connection.Close()
                Return ReloadResult.GetDataBack
            Catch
                reader.Close()
                If Me.connection.State = ConnectionState.Open Then Me.connection.Close()
                Return ReloadResult.NoData
            End Try
        Else
            reader.Close()
            connection.Close()
            ' No record exists, so the row is left as it is and reported as new data.
            Return ReloadResult.GetNewData
        End If

    End Function


    ''' <summary> キー項目を配列に取り出す </summary>
    Public Function GetKeyValues(ByVal recordIndex As Integer) As Object()

        Dim keys() As Object
        ' One slot per key column, in keyColumns order. Example: keys {"Code","Line"} and index 3
        ' give {view(3)("Code"), view(3)("Line")}.
        Dim c As Integer = Me.keyColumns.Length
        ReDim keys(0 To c - 1)
        If Me.view.Item(recordIndex) IsNot Nothing Then
            For i As Integer = 0 To c - 1
                keys(i) = Me.view.Item(recordIndex).Item(Me.keyColumns(i))
            Next
            Return keys
        Else
            Return Nothing
        End If

    End Function

    ''' <summary> データセットに登録されたデータのレコード番号を返す(複数主キー対応) </summary>
    Public Function FindRowIndex(ByVal pkeys() As Object) As Integer
        If pkeys.Length <> Me.keyColumns.Length Then
            Throw New Exception(StringResources.la(-1317557065))
        End If
        ' Stays -1 when no row in the view matches.
        Dim record As Integer = -1

        ' Scans the view in order and stops at the first full match, so the result is a view
        ' position that follows its sort and filter.
        For i As Integer = 0 To Me.view.Count - 1
            Dim same As Integer = 0
            For j As Integer = 0 To Me.keyColumns.Length - 1
                ' Equals also compares the boxed type, so an Integer 5 does not match a Long 5.
                If Me.view.Item(i).Item(Me.keyColumns(j)).Equals(pkeys(j)) Then
                    same = same + 1
                End If
            Next
            If same = Me.keyColumns.Length Then
                record = i
                Exit For
            End If
        Next

        Return record
    End Function

    ''' <summary> SQLリテラルの区切り文字をエスケープする </summary>
    Private Shared Function EscapeLiteral(ByVal value As String, ByVal quote As String) As String
        ' Undelimited values, such as numeric keys, are returned unchanged.
        If String.IsNullOrEmpty(quote) Then Return value
        ' Doubling escapes the delimiter inside the literal: with quote ' the value O'Brien
        ' becomes O''Brien.
        Return value.Replace(quote, quote & quote)
    End Function


    'SQL用コマンドを用意
#Region "コマンドの準備"


    ''' <summary> SQL文からフィールド情報を取得 </summary>
    Private Function CBGetSchema() As Boolean
        'スキーマテーブル作成
        checkCommand.CommandText = StringResources.la(-1317557224) + Me.tableName
        Me.schemaAdapter.SelectCommand = Me.checkCommand
        Dim st As DataTable
        Dim rc As Integer

        Dim reader As Common.DbDataReader
        Try
            Me.connection.Open()
            ' KeyInfo asks the provider to report key columns, so the schema table carries the key
            ' flags read below.
            reader = checkCommand.ExecuteReader(CommandBehavior.KeyInfo)
            ' The schema table has one row per result column, read here by index alongside
            ' FieldCount.
            st = reader.GetSchemaTable
            rc = reader.FieldCount() 'フィールド数を取得
            reader.Close()
            Me.connection.Close()
        Catch
            If Me.connection.State = ConnectionState.Open Then Me.connection.Close()
            ' On failure, columnInfos, keyColumns and writableColumns keep their earlier values, and
            ' LoadTable stops with False.
            Return False
        End Try

        ' ReDim without Preserve clears the old entries; a field count of 0 yields an empty array.
        ReDim Me.columnInfos(0 To rc - 1)
        For i As Integer = 0 To rc - 1
            'フィールド情報出力
            'フィールド名出力
            Me.columnInfos(i).ColumnName = st.Rows(i)(StringResources.la(-1317557202)).ToString
            'フィールド位置を保持
            Me.columnInfos(i).Ordinal = i

            Try
                Me.columnInfos(i).Size = Integer.Parse(st.Rows(i)(StringResources.la(-1317557155)).ToString)
            Catch

            End Try
            Try
                ' Resolves the type name with an error thrown on failure and case ignored, so the
                ' Catch below supplies Object.
                Me.columnInfos(i).DataType = Type.GetType(st.Rows(i)(StringResources.la(-1317557172)).ToString, True, True)
            Catch
                Me.columnInfos(i).DataType = GetType(Object)
            End Try
            Me.columnInfos(i).DbType = CBDbType(Me.columnInfos(i).DataType)

            ' Without a writable list, a column is writable only if the schema says it disallows
            ' nulls. An unreadable flag counts as nullable, so that column is not writable.
            If Me.writableColumns Is Nothing OrElse Me.writableColumns.Length = 0 Then
                Dim allownull As Boolean
                Try
                    allownull = Boolean.Parse(st.Rows(i)(StringResources.la(-1317557123)).ToString)
                Catch
                    allownull = True
                End Try
                Me.columnInfos(i).IsWritable = Not allownull
            Else
                Me.columnInfos(i).IsWritable = False
                For Each c As String In Me.writableColumns
                    ' Names are compared with =, so the list must spell each column as the schema
                    ' reports it.
                    If c = Me.columnInfos(i).ColumnName Then
                        Me.columnInfos(i).IsWritable = True
                        Exit For
                    End If
                Next
            End If

            Try
                'プライマリーキー出力
                Me.columnInfos(i).IsKey = Boolean.Parse(st.Rows(i)(StringResources.la(-1317557140)).ToString)
            Catch

            End Try
        Next
        Dim keycolumn As New ArrayList
        Dim editcolumn As New ArrayList
        For Each c As ColumnInfo In Me.columnInfos
            If c.IsKey = True Then
                keycolumn.Add(c.ColumnName)
            End If
            If c.IsWritable = True Then
                editcolumn.Add(c.ColumnName)
            End If
        Next

        ' Both lists are rebuilt in column order from the flags just set.
        Me.keyColumns = CType(keycolumn.ToArray(GetType(String)), String())
        Me.writableColumns = CType(editcolumn.ToArray(GetType(String)), String())
        Return True
    End Function
    ''' <summary> 型名をDBTypeに変換 </summary>
    Private Function CBDbType(ByVal tp As Type) As DbType
        Dim result As New DbType
        Dim ct As System.ComponentModel.TypeConverter
        ' The enum converter for DbType turns a member name into a value.
        ct = System.ComponentModel.TypeDescriptor.GetConverter(result)
        If ct.CanConvertFrom(tp) = True Then
            ' Both branches convert the CLR type's name, so the mapping works where the names
            ' agree: Int32 gives DbType.Int32 and Guid gives DbType.Guid.
            result = DirectCast(ct.ConvertFrom(tp.Name), DbType)
        Else
            Try
                result = DirectCast(ct.ConvertFrom(tp.Name), DbType)
            Catch
                ' A name that is no DbType member, such as Byte[], maps to DbType.Object.
                result = DbType.Object
            End Try
        End If
        Return result
    End Function
    ''' <summary> UPDATE文作成 </summary>
    Private Sub CBUpdateCommandSet()

        Dim sql As String
        Dim scolumn, dcolumn As String

        'UPDATE文の生成
        Dim prm As System.Data.Common.DbParameter

        'DBに応じて生成するSQL文を変更
        'パラメータに更新後の値を設定
        Me.adapter.UpdateCommand.Parameters.Clear()
        For Each ci As ColumnInfo In Me.columnInfos
            prm = ConnectionFactory.CreateParameter(kind)
            ' New-value parameters read each writable column's current version.
            If ci.IsWritable = True Then
                prm.ParameterName = StringResources.la(-1317557152) + ci.ColumnName
                prm.SourceColumn = ci.ColumnName
                prm.DbType = ci.DbType
                prm.Size = ci.Size

                Me.adapter.UpdateCommand.Parameters.Add(prm)
            End If
        Next
        'パラメータに更新前の値を設定
        For Each ci As ColumnInfo In Me.columnInfos
            prm = ConnectionFactory.CreateParameter(kind)
            If ci.IsKey = True Then
                prm.ParameterName = StringResources.la(-1317556841) + ci.ColumnName
                prm.SourceColumn = ci.ColumnName
                prm.DbType = ci.DbType
                prm.Size = ci.Size
                ' Key parameters read the Original version, so a row whose key was edited is still
                ' found under its stored key.
                prm.SourceVersion = DataRowVersion.Original
                Me.adapter.UpdateCommand.Parameters.Add(prm)
            End If
        Next

        scolumn = String.Empty
        dcolumn = String.Empty
        For Each ci As ColumnInfo In Me.columnInfos

            '生成するコマンドをDBの種類により変える
            Dim prs As String = String.Empty
            Dim prd As String = String.Empty
            ' Jet, SQL Server and SQL Server Compact get named placeholders. ODBC and OleDb get
            ' one positional placeholder, so their parameter order must match the text: SET values
            ' first, then keys, as the two loops above add them.
            Select Case kind
                Case DatabaseKind.JetDatabase, DatabaseKind.SqlServer, DatabaseKind.SqlServerCompact
                    prs = StringResources.la(-1317557152) + ci.ColumnName
                    prd = StringResources.la(-1317556841) + ci.ColumnName
                Case DatabaseKind.ODBC, DatabaseKind.OleDb
                    prs = StringResources.la(-1317556850)
                    prd = StringResources.la(-1317556850)
            End Select

            '更新対象の場合
            If ci.IsWritable = True Then

                If scolumn <> String.Empty Then
                    scolumn += StringResources.la(-1317556858)
                End If
                ' A column that is both key and writable appears in the SET list and in the key
                ' conditions, and has a parameter for each.
                scolumn += StringResources.la(-1317556803) + ci.ColumnName + StringResources.la(-1317556811) + prs + StringResources.la(-1317557245)
            End If

            'キー項目で検索に必要な場合
            If ci.IsKey = True Then

                If dcolumn <> String.Empty Then
                    dcolumn += StringResources.la(-1317556822)
                End If
                dcolumn += StringResources.la(-1317556769) + ci.ColumnName + StringResources.la(-1317556811) + prd + StringResources.la(-1317556778)

            End If

        Next

        sql = StringResources.la(-1317556787) + Me.tableName + StringResources.la(-1317556737)
        ' The final text is the statement prefix and table name, then the SET entries, then the
        ' key conditions.
        sql += scolumn + StringResources.la(-1317557189) + dcolumn
        updateCommand.CommandText = sql

    End Sub

    ''' <summary> INSERT文作成(SQL文で項目指定するため、確実にデータが一致する) </summary>
    Private Sub CBInsertCommandSet()
        Dim sql As String
        Dim scolumn, dcolumn As String

        'INSERT文の生成
        Dim prm As System.Data.Common.DbParameter

        'DBに応じて生成するSQL文を変更
        'パラメータに更新後の値を設定
        Me.adapter.InsertCommand.Parameters.Clear()
        For Each ci As ColumnInfo In Me.columnInfos
            prm = ConnectionFactory.CreateParameter(kind)
            ' Key and writable columns are inserted; other columns are left out of the statement.
            If ci.IsKey = True OrElse ci.IsWritable = True Then
                prm.ParameterName = StringResources.la(-1317556749) + ci.ColumnName
                prm.SourceColumn = ci.ColumnName
                prm.DbType = ci.DbType
                prm.Size = ci.Size

                Me.adapter.InsertCommand.Parameters.Add(prm)
            End If
        Next

        scolumn = String.Empty
        dcolumn = String.Empty
        For Each ci As ColumnInfo In Me.columnInfos
            '生成するコマンドをDBの種類により変える
            Dim prs As String = String.Empty
            Select Case kind
                Case DatabaseKind.JetDatabase, DatabaseKind.SqlServer, DatabaseKind.SqlServerCompact
                    prs = StringResources.la(-1317556749) + ci.ColumnName
                Case DatabaseKind.ODBC, DatabaseKind.OleDb
                    prs = StringResources.la(-1317556850)
            End Select

            '更新対象の場合
            If ci.IsKey = True OrElse ci.IsWritable = True Then
                If scolumn <> String.Empty Then
                    scolumn += StringResources.la(-1317556858)
                End If
                ' Column names and value placeholders are added in the same order, keeping the two
                ' lists aligned.
                scolumn += StringResources.la(-1317556803) + ci.ColumnName + StringResources.la(-1317556757)

                If dcolumn <> String.Empty Then
                    dcolumn += StringResources.la(-1317556858)
                End If
                dcolumn += prs + StringResources.la(-1317557245)

            End If
        Next

        sql = StringResources.la(-1317556766) + Me.tableName + StringResources.la(-1317556977)
        ' Wraps the column list and the value list around the table name to form the statement.
        sql += scolumn + StringResources.la(-1317556986) + dcolumn + StringResources.la(-1317556939)

        insertCommand.CommandText = sql

    End Sub

    ''' <summary> DELETE文作成</summary>
    Private Sub CBDeleteCommandSet()
        Dim sql As String
        Dim dcolumn As String

        'DELETE文の生成
        Dim prm As System.Data.Common.DbParameter

        'DBに応じて生成するSQL文を変更
        'パラメータに削除対象の値を設定
        Me.adapter.DeleteCommand.Parameters.Clear()
        For Each ci As ColumnInfo In Me.columnInfos
            prm = ConnectionFactory.CreateParameter(kind)
            If ci.IsKey = True Then
                prm.ParameterName = StringResources.la(-1317556749) + ci.ColumnName
                prm.SourceColumn = ci.ColumnName
                prm.DbType = ci.DbType
                prm.Size = ci.Size
                ' Deleted rows expose only their Original version, which is also the key as
                ' stored.
                prm.SourceVersion = DataRowVersion.Original
                Me.adapter.DeleteCommand.Parameters.Add(prm)
            End If

        Next

        dcolumn = String.Empty
        For Each ci As ColumnInfo In Me.columnInfos
            '生成するコマンドをDBの種類により変える
            Dim prs As String = String.Empty
            Select Case kind
                Case DatabaseKind.JetDatabase, DatabaseKind.SqlServer, DatabaseKind.SqlServerCompact
                    ' The same placeholder rule as the update command applies, with one key
                    ' parameter per placeholder in column order.
                    prs = StringResources.la(-1317556749) + ci.ColumnName
                Case DatabaseKind.ODBC, DatabaseKind.OleDb
                    prs = StringResources.la(-1317556850)
            End Select

            'キー項目で検索に必要な場合
            If ci.IsKey = True Then

                If dcolumn <> String.Empty Then
                    dcolumn += StringResources.la(-1317556822)
                End If
                dcolumn += StringResources.la(-1317556769) + ci.ColumnName + StringResources.la(-1317556811) + prs + StringResources.la(-1317556778)

            End If

        Next

        ' The statement is the delete prefix, the table name and the key conditions.
        sql = StringResources.la(-1317556947) + Me.tableName + StringResources.la(-1317556902) + dcolumn

        deleteCommand.CommandText = sql
    End Sub

#End Region

End Class
