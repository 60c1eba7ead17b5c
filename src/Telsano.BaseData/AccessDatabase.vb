' Manages one Jet database file whose path is taken from an OLE DB connection string. The
' constructor uses the OleDbConnection only to parse that string and read its DataSource. Every
' later operation works on that path afresh through a new DAO DBEngine and its default workspace.
' Operations report failure as False, or Nothing for field-name lists, instead of throwing, and
' close the database and workspace in Finally. Create, Delete, Compact and Exists fulfil
' DatabaseProvider, and the other methods change or read the same file.
Imports System.Data.OleDb
Imports DAO

''' <summary>
'''OLE DB を制御するためのクラス
''' </summary>
Public NotInheritable Class AccessDatabase

    Inherits DatabaseProvider

#Region "フィールド"

    ''' <summary>
    ''' Never opened in this class. It only parses the connection string so that the constructor can
    ''' read its DataSource.
    ''' </summary>
    Private m_Connection As New OleDbConnection
    ''' <summary>
    ''' Path that every DAO call and file operation uses. It is set once in the constructor.
    ''' </summary>
    Private m_DataSource As String

#End Region

#Region "プロパティ"

#Region "DataSource"

    ''' <summary>
    ''' データベースファイルのパス
    ''' </summary>
    Public ReadOnly Property DataSource() As String
        Get
            Return Me.m_DataSource
        End Get
    End Property

#End Region

#Region "ExistsDatabase"

    ''' <summary>
    ''' データベースファイルが存在するかを示す値を取得します
    ''' </summary>
    Public Overloads ReadOnly Property ExistsDatabase() As Boolean
        Get
            ' Looks at the file on disk. File.Exists returns False for a missing file and also for
            ' a Nothing or empty path.
            Return System.IO.File.Exists(Me.m_DataSource)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' DatabaseProvider's existence check, which CanConnect calls.
    ''' </summary>
    Public Overrides Function Exists() As Boolean
        Return Me.ExistsDatabase
    End Function

#End Region

#Region "コンストラクタ"

    Public Sub New(ByVal connectionString As String)

        ' Any failure while setting or parsing the connection string becomes an exception carrying
        ' the resource message. The original exception is not attached.
        Try
            m_Connection.ConnectionString = connectionString
            m_DataSource = m_Connection.DataSource
        Catch
            Throw New Exception(My.Resources.ERROR_MESSAGE)
        End Try
    End Sub

#End Region

#Region "データベースを作成する"

    ''' <summary>
    ''' Creates an encrypted Jet 4.0 file with Japanese collation at DataSource. Any DAO error makes
    ''' the method return False.
    ''' </summary>
    Public Overrides Function Create() As Boolean

        Dim result As Boolean = True
        Dim dbengine As New DBEngine
        ' Workspaces(0) is the engine's default workspace. It is closed in Finally whether
        ' creation worked or not.
        Dim ws As Workspace = dbengine.Workspaces(0)


        Try
            ws.CreateDatabase(m_DataSource, LanguageConstants.dbLangJapanese, DatabaseTypeEnum.dbVersion40 Or DatabaseTypeEnum.dbEncrypt)

        Catch

            result = False

        Finally

            ws.Close()

        End Try

        Return result

    End Function

#End Region

#Region "データベースを削除する"

    ''' <summary>
    ''' File.Delete does not throw for a missing file, so deleting an absent database still returns
    ''' True. A locked file or an invalid path returns False.
    ''' </summary>
    Public Overrides Function Delete() As Boolean
        Try
            System.IO.File.Delete(m_DataSource)
            Return True
        Catch

            Return False
        End Try
    End Function

#End Region

#Region "データベースを圧縮する"

    ''' <summary>
    ''' Works on a GUID-named copy in the database's directory. Three passes each compact tempdb
    ''' into newtempdb, delete tempdb and rename newtempdb back to tempdb. Only after all passes
    ''' does the result overwrite the original, and both temporary files are deleted in Finally.
    ''' </summary>
    Public Overrides Function Compact() As Boolean

        Dim result As Boolean = True
        Dim dbengine As New DBEngine
        Dim directory As String = System.IO.Path.GetDirectoryName(m_DataSource)
        ' Both names are the directory, a resource separator, a new GUID and a resource extension,
        ' so the two files never share a name.
        Dim tempdb As String = String.Concat(directory, My.Resources.BACKSLUSH, System.Guid.NewGuid.ToString, My.Resources.MDBEXTENSION)
        Dim newtempdb As String = String.Concat(directory, My.Resources.BACKSLUSH, System.Guid.NewGuid.ToString, My.Resources.MDBEXTENSION)

        ' Runs outside Try, so a missing original file raises an exception to the caller instead
        ' of returning False.
        System.IO.File.Copy(m_DataSource, tempdb, True)

        ' Collects garbage, waits for pending finalizers and pauses 100 ms before DAO opens the
        ' copy. The same sequence follows each file step below.
        System.GC.Collect()

        System.GC.WaitForPendingFinalizers()

        System.Threading.Thread.Sleep(100)

        Try

            ' Runs three times, for i = 0, 1 and 2.
            For i As Integer = 0 To 2


                ' Clears any leftover destination so that CompactDatabase writes into a new file.
                If System.IO.File.Exists(newtempdb) Then

                    System.IO.File.Delete(newtempdb)

                    System.GC.Collect()

                    System.GC.WaitForPendingFinalizers()

                End If

                ' Passes Nothing for locale, options and password, so the compacted file keeps the
                ' source's settings.
                dbengine.CompactDatabase(tempdb, newtempdb, Nothing, Nothing, Nothing)

                System.IO.File.Delete(tempdb)

                System.GC.Collect()

                System.GC.WaitForPendingFinalizers()

                System.Threading.Thread.Sleep(100)

                ' After the move, tempdb holds the compacted result, which becomes the input of
                ' the next pass.
                System.IO.File.Move(newtempdb, tempdb)

                System.GC.Collect()

                System.GC.WaitForPendingFinalizers()

                System.Threading.Thread.Sleep(100)

            Next

            ' The original is overwritten only here, so a failure inside the loop leaves it
            ' unchanged.
            System.IO.File.Copy(tempdb, m_DataSource, True)

            System.GC.Collect()

            System.GC.WaitForPendingFinalizers()

            System.Threading.Thread.Sleep(100)

        Catch

            result = False

        Finally
            ' After a normal run newtempdb no longer exists. File.Delete ignores missing files, so
            ' these lines run the same way whether or not the loop finished.
            System.IO.File.Delete(tempdb)
            System.IO.File.Delete(newtempdb)

        End Try

        Return result

    End Function

#End Region

#Region "テキストフィールドに長さ0の文字列を許可する"

    ''' <summary>
    ''' Opens the file exclusively and sets AllowZeroLength on every text and memo field. The first
    ''' error stops the loops and returns False, and this code does not revert fields already
    ''' changed.
    ''' </summary>
    Public Function AllowZeroLengthFields() As Boolean


        Dim result As Boolean = True
        Dim dbengine As New DBEngine
        Dim ws As Workspace = dbengine.Workspaces(0)
        Dim db As Database = Nothing

        Try

            'データベースを開く
            db = ws.OpenDatabase(m_DataSource, True, Nothing, Nothing)

            ' Visits every TableDef, including system tables.
            For i As Integer = 0 To db.TableDefs.Count - 1

                Dim fld As Field

                For j As Integer = 0 To db.TableDefs(i).Fields.Count - 1


                    fld = db.TableDefs(i).Fields(j)


                    'ショートテキストか長文テキストの時
                    If fld.Type = DataTypeEnum.dbText OrElse fld.Type = DataTypeEnum.dbMemo Then

                        '長さ0の文字列をセットできるようにする
                        fld.AllowZeroLength = True

                    End If

                Next j

            Next i

        Catch
            result = False
        Finally
            If db IsNot Nothing Then
                db.Close()
            End If

            ws.Close()

        End Try

        Return result
    End Function

#End Region

#Region "データベースプロパティを設定する"

    ''' <summary>
    ''' データベースにプロパティを追加します。
    ''' </summary>
    Public Function SetDatabaseProperty() As Boolean

        Dim result As Boolean = True
        Dim dbengine As New DBEngine
        Dim ws As Workspace = dbengine.Workspaces(0)
        Dim db As Database = Nothing

        Try

            'データベースを開く
            db = ws.OpenDatabase(m_DataSource, True, Nothing, Nothing)

            ' CreateProperty gets the name, the Boolean type, the initial value True and DDL set
            ' to False.
            db.Properties.Append(db.CreateProperty(My.Resources.DATABASE_SAVE_COLUMN, DataTypeEnum.dbBoolean, True, False))
            db.Properties(My.Resources.DATABASE_SAVE_COLUMN).Value = True


        Catch

            result = False
        Finally
            If db IsNot Nothing Then
                db.Close()
            End If

            ws.Close()

        End Try

        Return result

    End Function

#End Region

#Region "レプリカデータベースを作成する"

    ''' <summary>
    ''' レプリカDBを作成します
    ''' </summary>
    ''' <param name="pathName">レプリカ作成に使用するパス</param>
    Public Function CreateReplica(ByVal pathName As String) As Boolean

        Dim result As Boolean = True
        Dim dbengine As New DBEngine
        Dim ws As Workspace = dbengine.Workspaces(0)
        Dim db As Database = Nothing

        Try
            'データベースを開く
            db = ws.OpenDatabase(m_DataSource, True, Nothing, Nothing)


            db.MakeReplica(pathName, String.Empty, Nothing)

        Catch
            result = False
        Finally
            If db IsNot Nothing Then
                db.Close()
            End If


            ws.Close()

        End Try

        Return result

    End Function

#End Region

#Region "レプリカを同期する"

    ''' <summary>
    ''' Opens the database non-exclusively and exchanges changes in both directions with the replica
    ''' at replicaPath.
    ''' </summary>
    Public Function SynchronizeWith(ByVal replicaPath As String) As Boolean

        Dim result As Boolean = True
        Dim dbengine As New DBEngine
        Dim ws As Workspace = dbengine.Workspaces(0)
        Dim db As Database = Nothing

        Try
            'データベースを開く
            db = ws.OpenDatabase(m_DataSource, Nothing, Nothing, Nothing)


            db.Synchronize(replicaPath, DAO.SynchronizeTypeEnum.dbRepImpExpChanges)


        Catch
            result = False
        Finally
            If db IsNot Nothing Then

                db.Close()
            End If

            ws.Close()

        End Try

        Return result
    End Function

#End Region

#Region "フィールド名の一覧を取得する"

    ''' <summary>
    ''' Passes addSystemTable as True, so only fields flagged dbSystemField are returned and the
    ''' userTable argument has no effect.
    ''' </summary>
    Public Function GetFieldNames(ByVal tableName As String) As String()
        Return CollectFieldNames(Me.m_DataSource, tableName, True, True)

    End Function

#End Region

#Region "条件に合うフィールド名の一覧を取得する"

    ''' <summary>
    ''' Returns non-system fields only. With userTable True, auto-increment fields are kept, and
    ''' with False they are left out.
    ''' </summary>
    Public Function GetFilteredFieldNames(ByVal tableName As String, ByVal userTable As Boolean) As String()
        Return CollectFieldNames(Me.m_DataSource, tableName, False, userTable)

    End Function

#End Region

#Region "テーブルを取り込む"

    ''' <summary>
    ''' Opens the directory of filePath as a source database and then this file. It executes a
    ''' command built from tableName and the source directory and file name against this database.
    ''' </summary>
    Public Function ImportTableFrom(ByVal filePath As String, ByVal tableName As String) As Boolean

        Dim result As Boolean = True
        Dim dbengine As New DBEngine
        Dim sourceWs As Workspace = dbengine.Workspaces(0)
        Dim sourceDb As Database = Nothing
        ' Both workspace variables refer to the same default workspace of one engine.
        Dim ws As Workspace = dbengine.Workspaces(0)
        Dim db As Database = Nothing

        Try

            sourceDb = sourceWs.OpenDatabase(System.IO.Path.GetDirectoryName(filePath), Nothing, Nothing, "")
            db = ws.OpenDatabase(m_DataSource, Nothing, Nothing, Nothing)

            Dim source As String = "" & System.IO.Path.GetDirectoryName(filePath) & "" & System.IO.Path.GetFileName(filePath)
            Dim commandText As String = "" & tableName & "" & source

            db.Execute(commandText, Nothing)

        Catch
            result = False
        Finally
            ' These closes run on every path, and errors from them are ignored.
            Try
                If sourceDb IsNot Nothing Then sourceDb.Close()
                sourceWs.Close()
                If db IsNot Nothing Then db.Close()
                ws.Close()
            Catch
            End Try
            ' Runs after the DAO objects are closed, so their finalizers run before the method
            ' returns.
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
        End Try

        Return result

    End Function

#End Region

#Region "指定されたテーブル定義のCSVファイルを出力する"

    ''' <summary>
    ''' Writes a CSV file to outputDirectory joined directly with a resource file name, and
    ''' overwrites any existing file. The writer is created before Try, so an unusable directory
    ''' throws instead of returning False.
    ''' </summary>
    Public Function ExportSchema(ByVal tableName As String, ByVal displayName As String, ByVal outputDirectory As String) As Boolean

        Dim result As Boolean = True
        Dim dbengine As New DBEngine
        Dim streamWriter As New System.IO.StreamWriter(String.Concat(outputDirectory, My.Resources.TABLE_SCHIMA_CSV_FILE), False)
        Dim ws As Workspace = dbengine.Workspaces(0)
        Dim db As Database = Nothing
        Dim rs As Recordset = Nothing

        Try

            db = ws.OpenDatabase(m_DataSource, Nothing, Nothing, Nothing)
            ' The recordset is opened only for its Fields collection, and no rows are read.
            rs = db.OpenRecordset(tableName, RecordsetTypeEnum.dbOpenDynaset, RecordsetOptionEnum.dbConsistent, LockTypeEnum.dbOptimistic)

            streamWriter.WriteLine(String.Concat(My.Resources.TABLE_NAME, displayName, My.Resources.TABLE_SCHIMA_HEADER))
            streamWriter.WriteLine(My.Resources.COLUMN_HEADER)
            streamWriter.WriteLine(My.Resources.TABLE_FIELD_BASE)
            streamWriter.WriteLine(My.Resources.TABLE_FIELD_HEADER)

            ' Writes one line per field, numbered from 1. A type not listed below gets
            ' only the number and the name.
            For i As Integer = 0 To rs.Fields.Count - 1

                ' Each line starts with the 1-based field number and the field name.
                Dim line As String = String.Concat(My.Resources.DOUBLE_QUOTE, (i + 1).ToString, "", _
                                                    rs.Fields(i).Name, "")

                Select Case rs.Fields(i).Type

                    Case DataTypeEnum.dbBoolean
                        line = String.Concat(line, My.Resources.TABLE_BOOLEAN)
                    Case DataTypeEnum.dbByte
                        line = String.Concat(line, My.Resources.TABLE_BYTE)
                    Case DataTypeEnum.dbInteger
                        line = String.Concat(line, My.Resources.TABLE_INTEGER)
                    Case DataTypeEnum.dbLong
                        line = String.Concat(line, My.Resources.TABLE_LONG)
                    Case DataTypeEnum.dbSingle
                        line = String.Concat(line, My.Resources.TABLE_SINGLE)
                    Case DataTypeEnum.dbDouble
                        line = String.Concat(line, My.Resources.TABLE_DOUBLE)
                    Case DataTypeEnum.dbCurrency
                        line = String.Concat(line, My.Resources.TABLE_CURRENCY)
                    Case DataTypeEnum.dbDate
                        line = String.Concat(line, My.Resources.TABLE_DATE)
                    ' A memo field gets both the memo type text and a fixed-length attribute text.
                    Case DataTypeEnum.dbMemo
                        line = String.Concat(line, My.Resources.TABLE_MEMO)
                        line = String.Concat(line, My.Resources.TABLE_ATTR_FIXEDLENGTH)
                    Case DataTypeEnum.dbText
                        line = String.Concat(line, My.Resources.TABLE_TEXT)
                        ' Example: a text field of size 50 in third place gives number 3, the
                        ' name, the text type, the separator and then 50.
                        line = String.Concat(line, My.Resources.CSV_SEPARATE, rs.Fields(i).Size.ToString)
                End Select
                streamWriter.WriteLine(line)
            Next
        Catch
            result = False
        Finally
            ' These closes run on every path, and errors from them are ignored.
            Try
                streamWriter.Close()
                If rs IsNot Nothing Then rs.Close()
                If db IsNot Nothing Then db.Close()
                ws.Close()
            Catch
            End Try
            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()
        End Try

        Return result

    End Function
#End Region

#Region "サブ関数"

    ''' <summary>
    ''' Collects matching names into an array as large as the field count, then copies the first
    ''' addCount entries into an array of exact size. Any error, such as an unknown table name,
    ''' returns Nothing. Example: with 5 fields, 2 of them system fields and 1 user auto-increment
    ''' field, the system branch gives 2 names, userTable True gives 3 and userTable False gives 2.
    ''' </summary>
    Private Function CollectFieldNames(ByVal dataSource As String, ByVal tableName As String, ByVal addSystemTable As Boolean, ByVal userTable As Boolean) As String()

        Dim dbengine As New DBEngine
        Dim ws As Workspace = dbengine.Workspaces(0)
        Dim db As Database = Nothing

        Try
            db = ws.OpenDatabase(dataSource, Nothing, Nothing, Nothing)


            Dim tdf As TableDef

            tdf = db.TableDefs.Item(tableName)

            'フィールド数分の配列を用意する
            Dim tArray(tdf.Fields.Count - 1) As String

            Dim addCount As Integer = 0

            Dim attr As Integer
            Dim fld As Field

            Dim attrSet As Integer
            Dim attrChk As Integer

            For i As Integer = 0 To tdf.Fields.Count - 1
                fld = tdf.Fields(i)


                attr = fld.Attributes

                attrSet = FieldAttributeEnum.dbSystemField
                attrChk = FieldAttributeEnum.dbAutoIncrField


                If addSystemTable Then
                    ' Bit test: the field counts as a system field when its attributes contain
                    ' every bit of dbSystemField.
                    If (attr And attrSet) = attrSet Then
                        tArray(addCount) = fld.Name
                        addCount = addCount + 1
                    End If
                Else
                    If (attr And attrSet) <> attrSet Then
                        If userTable = True Then
                            tArray(addCount) = fld.Name
                            addCount = addCount + 1
                        Else
                            If (attr And attrChk) <> attrChk Then
                                tArray(addCount) = fld.Name
                                addCount = addCount + 1
                            End If
                        End If
                    End If
                End If

            Next

            ' With no matches, addCount is 0 and this declares fArray(-1), a zero-length array.
            ' That is distinct from the Nothing returned on error.
            Dim fArray(addCount - 1) As String

            For i As Integer = 0 To addCount - 1
                fArray(i) = tArray(i)
            Next
            Return fArray

        Catch
            Return Nothing
        Finally
            If db IsNot Nothing Then
                db.Close()
            End If

            ws.Close()
        End Try
    End Function
#End Region



End Class
