Imports System.Xml.Serialization

''' <summary>
''' The program's jobs as MainForm joins them. Each test points AppState at files in a folder of its
''' own (the settings file too) and puts every AppState field and AppInfo's run mode back at the end.
''' </summary>
Public Class MainFormTests
    Implements IDisposable

    ''' <summary>
    ''' Each test compares these message constants whole against what Dialogs.Answer recorded. A
    ''' change to a program message must be copied here exactly, including the vbLf breaks.
    ''' </summary>
    Private Const Prompt As String = "「基本設定」→「郵便番号データベースの設定」をお願いします。" & vbLf & "このプログラムは郵便番号データベースを配置しません。"
    Private Const NotConnected As String = "データベースに繋がっていません。設定を確認してください。"
    Private Const NoHit As String = "住所が見つかりません。住所が違う可能性があります。【基本設定】－【郵便番号データベースの設定】の「フォーマット」を変更して頂けると解決する場合があります。"
    Private Const MaterialMissing As String = "SQLiteデータベース作成素材が見つかりません。" & vbLf & "インストールを再度行ってみてください。"
    Private Const QueryMissing As String = "SQLiteデータベース作成クエリファイルが見つかりません。" & vbLf & "インストールを再度行ってみてください。"
    Private Const CreateAsk As String = "新しいデータベースを作成しますか？"
    Private Const Overwrite As String = "既にデータベースが存在します。再作成しますか？" & vbLf & "再作成すると過去のデータは消去されます。"
    Private Const CreateFailed As String = "データベースの作成に失敗しました。アクセス権等をお確かめください。"
    Private Const NoPostalSetting As String = "郵便番号データベースの設定はまだありません。" & vbLf & " 「基本設定」→「郵便番号データベースの設定」で行ってください。"
    Private Const Invalid As String = "接続文字列が不正です"
    Private Const CannotConnect As String = "DBに接続できません"
    Private Const Connected As String = "DBに接続できました"
    ''' <summary>
    ''' Picker and Connection are not message texts. They are the bracketed type names that Answer
    ''' records for a modal form that is not a message box.
    ''' </summary>
    Private Const Picker As String = "[ListPickerForm]"
    Private Const Connection As String = "[ConnectionTestForm]"

    ''' <summary>
    ''' Each test instance gets a fresh folder under the temp path, named with a new GUID. Files one
    ''' test writes (settings, database, material, query) can't be seen by another, and Dispose
    ''' deletes the folder recursively.
    ''' </summary>
    Private ReadOnly m_dir As String = Path.Combine(Path.GetTempPath(), "FenmeRaTests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly m_settingsFile As String = Path.Combine(m_dir, "settings.xml")
    ''' <summary>
    ''' Holds the nine AppState values from before the constructor changed them. Dispose reads them
    ''' back by index in this same order, so a new field must go in both lists at the same position.
    ''' </summary>
    Private ReadOnly m_saved As Object()
    ''' <summary>
    ''' Field initializers run before the constructor body and in declaration order. m_runMode must
    ''' therefore stay above m_savedRunMode, which reads it once so Dispose can restore whatever run
    ''' mode a test set.
    ''' </summary>
    Private ReadOnly m_runMode As FieldInfo = GetType(AppInfo).GetField("m_RunMode", BindingFlags.Static Or BindingFlags.NonPublic)
    Private ReadOnly m_savedRunMode As Object = m_runMode.GetValue(Nothing)
    Private m_form As MainForm

    Public Sub New()
        ' The folder must exist before the settings store points at a file inside it and before
        ' any test writes there.
        Directory.CreateDirectory(m_dir)
        m_saved = {AppState.SettingStore, AppState.Settings, AppState.DatabaseKind, AppState.ConnectionString, AppState.SQLitePath,
                   AppState.SqlCompactPath, AppState.JetPath, AppState.CreateMaterialPath, AppState.CreateQueryPath}
        ' The store points at this test's own file. Tests that need settings at start write that
        ' file with WriteSettings before Open creates MainForm.
        AppState.SettingStore = New SettingsStore(GetType(AppSettings), m_settingsFile)
        AppState.Settings = New AppSettings()
        ' All database and creation-file paths point into the empty folder. By default no
        ' database, material or query file exists, so the start shows the prompt that most tests
        ' decline with No.
        AppState.SQLitePath = Path.Combine(m_dir, "zip.db")
        AppState.SqlCompactPath = Path.Combine(m_dir, "zip.sdf")
        AppState.JetPath = Path.Combine(m_dir, "zip.mdb")
        AppState.CreateMaterialPath = Path.Combine(m_dir, "material.csv")
        AppState.CreateQueryPath = Path.Combine(m_dir, "query.sql")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' Close runs inside Answer with no answers, so any dialog the close raises is closed
            ' with Cancel instead of blocking the test.
            If m_form IsNot Nothing Then
                Answer(Sub() m_form.Close())
                m_form.Dispose()
            End If
        Finally
            ' These restores sit in Finally, so a failure while closing still puts the run mode
            ' and every saved AppState field back. Without this, later tests would start from this
            ' test's paths and settings.
            m_runMode.SetValue(Nothing, m_savedRunMode)
            AppState.SettingStore = CType(m_saved(0), SettingsStore)
            AppState.Settings = CType(m_saved(1), AppSettings)
            AppState.DatabaseKind = CType(m_saved(2), DatabaseKind)
            AppState.ConnectionString = CStr(m_saved(3))
            AppState.SQLitePath = CStr(m_saved(4))
            AppState.SqlCompactPath = CStr(m_saved(5))
            AppState.JetPath = CStr(m_saved(6))
            AppState.CreateMaterialPath = CStr(m_saved(7))
            AppState.CreateQueryPath = CStr(m_saved(8))
            ' Runs last, after the form that may hold those files has been disposed. It removes
            ' the settings file and any database file a test made.
            Directory.Delete(m_dir, True)
        End Try
    End Sub

    ' --- reaching into MainForm ---

    Private Function Open(ParamArray answers() As Action(Of Form)) As List(Of SeenDialog)
        m_form = New MainForm()
        ' Show runs inside Answer because the start-up dialogs open while the form is shown. The
        ' answers are consumed in the order those dialogs appear.
        Return Answer(Sub() m_form.Show(), answers)
    End Function

    Private Function Member(Of T)(ByVal name As String) As T
        ' Looks up the name as given, then with a leading underscore. If neither exists, field is
        ' Nothing and the GetValue call throws NullReferenceException.
        Dim field As FieldInfo = If(GetType(MainForm).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic),
                                    GetType(MainForm).GetField("_" & name, BindingFlags.Instance Or BindingFlags.NonPublic))
        Return CType(field.GetValue(m_form), T)
    End Function

    Private Function Run(ByVal name As String, ParamArray args() As Object) As Object
        Try
            ' Invoke wraps whatever the private method throws in TargetInvocationException. The
            ' inner exception is rethrown so tests can assert its real type, such as the
            ' ArgumentException from a search.
            Return GetType(MainForm).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(m_form, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Private Function Menu(ByVal name As String) As ToolStripMenuItem
        Return Member(Of ToolStripMenuItem)(name)
    End Function

    Private Function Box(ByVal name As String) As TextBox
        Return Member(Of TextBox)(name)
    End Function

    Private Function Boxes() As String()
        ' Box texts in a fixed order: number, address kana, address, name kana, name. Every
        ' expected array in the tests follows this order.
        Return {"textNumber", "textAddressKana", "textAddress", "textNameKana", "textName"}.Select(Function(n) Box(n).Text).ToArray()
    End Function

    Private Function MenuStates() As Boolean()
        ' Enabled states in a fixed order: create database, database type, system connection
        ' string, postal connection string.
        Return {"menuFileCreateDatabase", "menuSetupDatabaseType", "menuSetupSysConnectionString", "menuSetupYubinConnectionString"}.Select(Function(n) Menu(n).Enabled).ToArray()
    End Function

    Private Function Status() As String
        Return Member(Of ToolStripStatusLabel)("statusLabelDb").Text
    End Function

    Private Sub WriteSettings(ByVal settings As AppSettings)
        ' FileMode.Create replaces any earlier file whole, so no tail of a longer old file
        ' survives the XmlSerializer output.
        Using stream As New FileStream(m_settingsFile, FileMode.Create)
            Call New XmlSerializer(GetType(AppSettings)).Serialize(stream, settings)
        End Using
    End Sub

    Private Function SavedSettings() As AppSettings
        ' FileMode.Open throws when nothing was saved. That is why tests that expect no save check
        ' File.Exists instead of calling this.
        Using stream As New FileStream(m_settingsFile, FileMode.Open)
            Return CType(New XmlSerializer(GetType(AppSettings)).Deserialize(stream), AppSettings)
        End Using
    End Function

    Private Shared Function Record(ByVal number As String, ByVal kanji As String(), ByVal kana As String(), ByVal office As String, ByVal officeKana As String) As AddressRecord
        Dim result As New AddressRecord()
        result.SetNumber(number)
        result.SetTodofuKanji(kanji(0)) : result.SetShikuchosonKanji(kanji(1)) : result.SetTyoikikaKanji(kanji(2)) : result.SetBiruKanji(kanji(3))
        result.SetTodofuKana(kana(0)) : result.SetShikuchosonKana(kana(1)) : result.SetTyoikikaKana(kana(2))
        result.SetShinjikicho(office) : result.SetShinjikichoKana(officeKana)
        Return result
    End Function

    ''' <summary>
    ''' Office carries Shinjikicho texts and Area has empty ones. For example, Office's expected
    ''' address box is 東京都+千代田区+丸の内+ビル, giving 東京都千代田区丸の内ビル.
    ''' </summary>
    Private Shared ReadOnly Office As AddressRecord = Record("100-0005", {"東京都", "千代田区", "丸の内", "ビル"}, {"ﾄｳｷｮｳﾄ", "ﾁﾖﾀﾞｸ", "ﾏﾙﾉｳﾁ"}, "本社", "ﾎﾝｼｬ")
    Private Shared ReadOnly Area As AddressRecord = Record("530-0001", {"大阪府", "大阪市北区", "梅田", "タワー"}, {"ｵｵｻｶﾌ", "ｵｵｻｶｼｷﾀｸ", "ｳﾒﾀﾞ"}, "", "")

    ' --- the jobs ---

    <Fact>
    Public Sub StartReadsTheSettingsOffersToCreateTheMissingDatabaseAndSavesOnClose()
        ' The file is written before Open, so the value asserted below can only come from reading
        ' it at start.
        WriteSettings(New AppSettings With {.SqlSysDatabaseConnectionString = "read at start"})
        ' Yes answers the start-up prompt and OK answers the creation attempt's message. Answer
        ' fails if either is left unused.
        Dim seen = Open(Reply(DialogResult.Yes), Reply(DialogResult.OK))
        ' Yes goes to CreateDatabase, which stops at its first check.
        Assert.Equal({Prompt, MaterialMissing}, Messages(seen))
        Assert.Equal({MessageBoxButtons.YesNo, MessageBoxButtons.OK}, seen.Select(Function(s) s.Buttons).ToArray())
        Assert.Equal({"FenmeRa", "FenmeRa"}, seen.Select(Function(s) s.Caption))
        Assert.Equal("read at start", AppState.Settings.SqlSysDatabaseConnectionString)
        ' SQLite state: create and type menus on, both connection-string menus off.
        Assert.Equal({True, True, False, False}, MenuStates())
        Assert.Equal("データベース: SQLite", Status())
        Assert.Equal("Data Source=" & AppState.SQLitePath, AppState.ConnectionString)
        ' With no database file at start, the searcher field stays Nothing.
        Assert.Null(Member(Of DatabaseSearcher)("_YubinAccess"))

        ' The value changes after start and is checked in the file after Close, which shows the
        ' save happens on close.
        AppState.Settings.SqlSysDatabaseConnectionString = "saved on close"
        Answer(Sub() m_form.Close())
        Assert.Equal("saved on close", SavedSettings().SqlSysDatabaseConnectionString)
    End Sub

    <Fact>
    Public Sub StartWithTheDatabaseFileAsksNothingAndItsSearchesStopAtTheHiddenStrings()
        ' An empty file is enough for the start to ask nothing, but the searcher's check still
        ' fails, as IsReady shows.
        File.WriteAllBytes(AppState.SQLitePath, {})
        Assert.Empty(Open())
        Dim searcher = Member(Of DatabaseSearcher)("_YubinAccess")
        Assert.False(searcher.IsReady())
        Box("textNumber").Text = "1000005"
        ' The Enter key passed straight to the KeyDown handler starts the number search. The one
        ' OK closes the no-hit box.
        Assert.Equal({NoHit}, Messages(Answer(Sub() Run("textNumber_KeyDown", Nothing, New KeyEventArgs(Keys.Enter)), Reply(DialogResult.OK))))
        Box("textAddress").Text = "東京都"
        Assert.Throws(Of ArgumentException)(Sub() Run("buttonFromAddress_Click", Nothing, EventArgs.Empty))
    End Sub

    <Theory>
    <InlineData("textNumber", "buttonFromNumber", "郵便番号を入力してください。")>
    <InlineData("textAddress", "buttonFromAddress", "住所を入力してください。")>
    <InlineData("textAddressKana", "buttonFromAddressKana", "住所を入力してください。")>
    <InlineData("textName", "buttonFromName", "団体名を入力してください。")>
    <InlineData("textNameKana", "buttonFromNameKana", "フリーワードを入力してください。")>
    Public Sub SearchButtonAndEnterAskForInputThenForAConnection(ByVal boxName As String, ByVal buttonName As String, ByVal emptyMessage As String)
        ' No declines the start-up prompt, which leaves the form without a connection for every
        ' later step here.
        Open(Reply(DialogResult.No))
        ' Whitespace-only text counts as empty input. Each box has its own message, given in the
        ' data.
        Box(boxName).Text = "  "
        Assert.Equal({emptyMessage}, Messages(Answer(Sub() Member(Of Button)(buttonName).PerformClick(), Reply(DialogResult.OK))))
        Box(boxName).Text = "1"
        ' A key other than Enter opens no dialog at all.
        Assert.Empty(Answer(Sub() Run(boxName & "_KeyDown", Nothing, New KeyEventArgs(Keys.A))))
        ' With text present, Enter passes the input check and stops at the missing connection.
        Assert.Equal({NotConnected}, Messages(Answer(Sub() Run(boxName & "_KeyDown", Nothing, New KeyEventArgs(Keys.Enter)), Reply(DialogResult.OK))))
    End Sub

    <Fact>
    Public Sub OneRecordFillsTheFiveBoxesAndAnAddressSearchJoinsTheTypedText()
        Open(Reply(DialogResult.No))
        ' One record fills the boxes directly. It runs outside Answer, so no modal dialog may
        ' open, and the call returns True.
        Assert.True(CBool(Run("ShowAddressList", New AddressRecord() {Office}, False)))
        Assert.Equal({"100-0005", "ﾄｳｷｮｳﾄﾁﾖﾀﾞｸﾏﾙﾉｳﾁ", "東京都千代田区丸の内ビル", "ﾎﾝｼｬ", "本社"}, Boxes())

        ' The address join goes through the searcher, which needs no database for it.
        GetType(MainForm).GetField("_YubinAccess", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(m_form, New DatabaseSearcher(DatabaseKind.SQLite, String.Empty))
        ' The typed text starts with the record's 梅田. With the flag True, the expected address
        ' writes 梅田 once and appends 三丁目.
        Box("textAddress").Text = "梅田三丁目"
        Assert.True(CBool(Run("ShowAddressList", New AddressRecord() {Area}, True)))
        Assert.Equal({"530-0001", "ｵｵｻｶﾌｵｵｻｶｼｷﾀｸｳﾒﾀﾞ", "大阪府大阪市北区梅田三丁目", "", ""}, Boxes())
    End Sub

    <Fact>
    Public Sub SeveralRecordsAreOfferedInTheResultsDialogAndNoneGivesTheNoHitMessage()
        Open(Reply(DialogResult.No))
        ' These are filled by the prepare step while the results dialog is still open, before OK
        ' is clicked.
        Dim items As Object() = Nothing
        Dim preselected As Integer = -1
        Dim result As Object = Nothing
        Dim seen = Answer(Sub() result = Run("ShowAddressList", New AddressRecord() {Office, Area}, False),
                          Reply(DialogResult.OK, Sub(dialog)
                                                     Dim list = Find(Of ListBox)(dialog, "listCandidate")
                                                     items = list.Items.Cast(Of Object)().ToArray()
                                                     preselected = list.SelectedIndex
                                                     ' The dialog preselects index 0. Choosing index 1
                                                     ' makes Area the record placed in the boxes.
                                                     list.SelectedIndex = 1
                                                 End Sub))
        Assert.Equal({"[SearchResultsDialog]"}, Messages(seen))
        Assert.Equal("2", seen(0).Caption) ' the count between two hidden strings
        ' Office's item appends its Shinjikicho in brackets plus a trailing space. Area, with
        ' empty office texts, shows only its kanji parts, including タワー.
        Assert.Equal(New Object() {"東京都千代田区丸の内ビル[本社] ", "大阪府大阪市北区梅田タワー"}, items)
        Assert.Equal(0, preselected)
        Assert.True(CBool(result))
        ' The boxes hold the chosen Area record. Unlike the list text, the expected address has no
        ' building part.
        Assert.Equal({"530-0001", "ｵｵｻｶﾌｵｵｻｶｼｷﾀｸｳﾒﾀﾞ", "大阪府大阪市北区梅田", "", ""}, Boxes())

        ' Cancel returns False and leaves the boxes as the earlier choice set them.
        Answer(Sub() result = Run("ShowAddressList", New AddressRecord() {Office, Area}, False), Reply(DialogResult.Cancel))
        Assert.False(CBool(result))
        Assert.Equal("530-0001", Box("textNumber").Text)

        ' Nothing as the record list counts as no hit: the no-hit message, then False.
        seen = Answer(Sub() result = Run("ShowAddressList", Nothing, False), Reply(DialogResult.OK))
        Assert.Equal({NoHit}, Messages(seen))
        Assert.False(CBool(result))
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheFiveBoxes()
        Open(Reply(DialogResult.No))
        ' One record fills the boxes without a dialog, giving Clear something to empty.
        Run("ShowAddressList", New AddressRecord() {Office}, False)
        Member(Of Button)("buttonClear").PerformClick()
        Assert.Equal({"", "", "", "", ""}, Boxes())
    End Sub

    ''' <summary>
    ''' Opens the picker from its menu, records "items@index" (e.g. "SQLite,SQLServer,SQLServer
    ''' Compact,Jet Database@0"), then picks index. It returns that string followed by every message
    ''' seen, with more answering follow-up dialogs.
    ''' </summary>
    Private Function PickDatabaseType(ByVal index As Integer, ParamArray more() As Action(Of Form)) As String()
        Dim offered As String = Nothing
        Dim answers = {Reply(DialogResult.OK, Sub(dialog)
                                                   Dim list = Find(Of ListBox)(dialog, "ListBox1")
                                                   offered = String.Join(",", list.Items.Cast(Of String)()) & "@" & list.SelectedIndex
                                                   list.SelectedIndex = index
                                               End Sub)}.Concat(more).ToArray()
        Dim seen = Answer(Sub() Menu("menuSetupDatabaseType").PerformClick(), answers)
        Return {offered}.Concat(Messages(seen)).ToArray()
    End Function

    <Fact>
    Public Sub DatabaseTypePickerSavesAndAppliesTheChoice()
        Open(Reply(DialogResult.No))
        ' Index 2 picks SQL Server Compact. The choice is saved and applied at once, and since its
        ' file is missing, the start-up prompt comes again and is declined.
        Assert.Equal({"SQLite,SQLServer,SQLServer Compact,Jet Database@0", Picker, Prompt}, PickDatabaseType(2, Reply(DialogResult.No)))
        Assert.Equal(AwDatabaseType.SqlServerCompact, SavedSettings().DatabaseType)
        Assert.Equal(DatabaseKind.SqlServerCompact, AppState.DatabaseKind)
        Assert.Equal("Data Source=" & AppState.SqlCompactPath & ";Max Database Size=3931", AppState.ConnectionString)
        Assert.Equal("データベース: SQLServer Compact", Status())
        Assert.Equal({True, True, False, False}, MenuStates())

        ' With its file there, Jet gets a searcher whose OLE DB connection Mono cannot make.
        File.WriteAllBytes(AppState.JetPath, {})
        ' The preselected index follows the current type, 2 from the last pick. With the Jet file
        ' present, no prompt follows.
        Assert.Equal({"SQLite,SQLServer,SQLServer Compact,Jet Database@2", Picker}, PickDatabaseType(3))
        Assert.Equal(AwDatabaseType.JetDatabase, SavedSettings().DatabaseType)
        Assert.Equal("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AppState.JetPath & ";Persist Security Info=False", AppState.ConnectionString)
        Assert.Equal("データベース: Jet Database", Status())
        Assert.False(Member(Of DatabaseSearcher)("_YubinAccess").IsReady())

        ' SQL Server shows the no-postal-setting notice instead of the prompt. All four menus turn
        ' on, and the searcher field is Nothing.
        Assert.Equal({"SQLite,SQLServer,SQLServer Compact,Jet Database@3", Picker, NoPostalSetting}, PickDatabaseType(1, Reply(DialogResult.No)))
        Assert.Equal(AwDatabaseType.SqlServer, SavedSettings().DatabaseType)
        Assert.Equal(DatabaseKind.SqlServer, AppState.DatabaseKind)
        Assert.Equal("データベース: SQLServer", Status())
        Assert.Equal({True, True, True, True}, MenuStates())
        Assert.Null(Member(Of DatabaseSearcher)("_YubinAccess"))

        Assert.Equal({"SQLite,SQLServer,SQLServer Compact,Jet Database@1", Picker, Prompt}, PickDatabaseType(0, Reply(DialogResult.No)))
        Assert.Equal(AwDatabaseType.SQLite, SavedSettings().DatabaseType)
        Assert.Equal("データベース: SQLite", Status())
        Assert.Equal({True, True, False, False}, MenuStates())

        ' Keeping the current type changes nothing and reconnects nothing.
        File.Delete(m_settingsFile)
        ' The settings file was deleted first, so its absence afterwards proves that keeping
        ' SQLite wrote nothing.
        Assert.Equal({"SQLite,SQLServer,SQLServer Compact,Jet Database@0", Picker}, PickDatabaseType(0))
        Assert.False(File.Exists(m_settingsFile))
    End Sub

    ''' <summary>
    ''' Types text into the connection dialog and clicks OK. When shown is given, the box's prior
    ''' text goes into it, so a test can check the default offered.
    ''' </summary>
    Private Function EnterConnection(ByVal text As String, Optional ByVal shown As List(Of String) = Nothing) As Action(Of Form)
        Return Reply(DialogResult.OK, Sub(dialog)
                                          Dim box = Find(Of TextBox)(dialog, "textBoxConnection")
                                          If shown IsNot Nothing Then shown.Add(box.Text)
                                          box.Text = text
                                      End Sub)
    End Function

    <Fact>
    Public Sub SystemConnectionDialogRefusesBadStringsAndAnUnreachableServer()
        Open(Reply(DialogResult.No))
        ' The system dialog's default is derived from this postal string.
        AppState.Settings.SqlYubinDatabaseConnectionString = "Data Source=127.0.0.1,1; Initial Catalog=Zip"
        Dim shown As New List(Of String)
        ' Each refused string shows its message and the same dialog returns, so answers alternate
        ' between entering a string and OK on the message. Cancel ends it: blank and catalog-only
        ' strings give Invalid, and the closed port 1 with a 1-second timeout gives CannotConnect.
        Dim seen = Answer(Sub() Run("MenuSetupSysDatabaseSettings_Click", Nothing, EventArgs.Empty),
                          EnterConnection(" ", shown), Reply(DialogResult.OK),
                          EnterConnection("Initial Catalog=dba_system"), Reply(DialogResult.OK),
                          EnterConnection("Data Source=127.0.0.1,1;Initial Catalog=dba_system;Connect Timeout=1"), Reply(DialogResult.OK),
                          Reply(DialogResult.Cancel))
        Assert.Equal({Connection, Invalid, Connection, Invalid, Connection, CannotConnect, Connection}, Messages(seen))
        Assert.Equal({"システムデータベース ", "", "システムデータベース ", "", "システムデータベース ", "", "システムデータベース "}, seen.Select(Function(s) s.Caption))
        ' Every reappearance is the same form object, so the dialog is reshown rather than built
        ' again.
        Assert.All(seen.Where(Function(s) s.Message = Connection), Sub(s) Assert.Same(seen(0).Form, s.Form))
        ' The default is the postal-code string with its catalog replaced.
        Assert.Equal({"Data Source=127.0.0.1,1;Initial Catalog=dba_system"}, shown)
        ' Cancel keeps no string and writes no settings file.
        Assert.Equal(String.Empty, AppState.Settings.SqlSysDatabaseConnectionString)
        Assert.False(File.Exists(m_settingsFile))
    End Sub

    <Fact>
    Public Sub PostalConnectionDialogRefusesBadStringsAndSavesAnAcceptedOne()
        Open(Reply(DialogResult.No))
        Dim shown As New List(Of String)
        ' Unlike the system dialog, the postal dialog accepts the port-1 string without a
        ' connection message and saves it.
        Dim seen = Answer(Sub() Run("MenuSetupYubinDatabaseSettings_Click", Nothing, EventArgs.Empty),
                          EnterConnection("", shown), Reply(DialogResult.OK),
                          EnterConnection("Initial Catalog=Zip"), Reply(DialogResult.OK),
                          EnterConnection("Data Source=127.0.0.1,1;Initial Catalog=Zip"))
        Assert.Equal({Connection, Invalid, Connection, Invalid, Connection}, Messages(seen))
        Assert.Equal("郵便番号データベース ", seen(0).Caption)
        ' With an empty postal setting, the box starts with this hint text.
        Assert.Equal({"サーバー名 -> データベース名 -> dbo"}, shown)
        Assert.Equal("Data Source=127.0.0.1,1;Initial Catalog=Zip", AppState.Settings.SqlYubinDatabaseConnectionString)
        Assert.Equal("Data Source=127.0.0.1,1;Initial Catalog=Zip", SavedSettings().SqlYubinDatabaseConnectionString)
    End Sub

    ' --- against the SQL Server stand-in that the test script starts ---

    Private Shared Function Server(ByVal catalog As String) As String
        ' The port comes from the SQLSERVER_STUB_PORT environment variable. When it is unset, the
        ' port is empty and connecting fails.
        Return "Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("SQLSERVER_STUB_PORT") & ";Initial Catalog=" & catalog & ";User ID=sa;Password=x;Connect Timeout=5"
    End Function

    Private Function TestConnection(ByVal text As String) As Action(Of Form)
        Return Sub(dialog)
                   Find(Of TextBox)(dialog, "textBoxConnection").Text = text
                   ' The test button leaves the dialog open. The message it raises is answered by
                   ' the next Reply in the list.
                   Find(Of Button)(dialog, "buttonTest").PerformClick()
               End Sub
    End Function

    <Fact>
    Public Sub ConnectionTestAndOkReachTheServer()
        Open(Reply(DialogResult.No))
        Dim seen = Answer(Sub() Run("MenuSetupSysDatabaseSettings_Click", Nothing, EventArgs.Empty),
                          TestConnection(Server("master")), Reply(DialogResult.OK),
                          TestConnection(Server("NoSuchDatabase")), Reply(DialogResult.OK),
                          TestConnection("Data Source=127.0.0.1,1;Initial Catalog=master;Connect Timeout=1"), Reply(DialogResult.OK),
                          EnterConnection(Server("master")))
        ' Only master on the reachable server gives Connected. A missing catalog and a closed port
        ' both give CannotConnect, and the last answer saves master.
        Assert.Equal({Connection, Connected, Connection, CannotConnect, Connection, CannotConnect, Connection}, Messages(seen))
        Assert.Equal(Server("master"), AppState.Settings.SqlSysDatabaseConnectionString)
    End Sub

    <Fact>
    Public Sub SqlServerDatabaseIsCheckedOnTheServerAndBuiltThere()
        ' A GUID-suffixed catalog name keeps this run from meeting a database another run left.
        Dim name As String = "Zip" & Guid.NewGuid().ToString("N")
        AppState.Settings.DatabaseType = AwDatabaseType.SqlServer
        AppState.Settings.SqlSysDatabaseConnectionString = Server("master")
        AppState.Settings.SqlYubinDatabaseConnectionString = Server(name)
        ' Empty material and query files get CreateDatabase past its two file checks.
        File.WriteAllText(AppState.CreateMaterialPath, "")
        File.WriteAllText(AppState.CreateQueryPath, "")
        ' The database is not on the server yet, so CanConnect fails and the start prompts.
        Assert.Equal({Prompt}, Messages(Open(Reply(DialogResult.No))))
        ' Made with the same strings to check and remove the catalog. Delete in Finally drops it
        ' even when an assertion fails.
        Dim target As New SqlServerDatabase(Server("master"), Server(name))
        Try
            ' The importer drops and makes the database, then stops at its hidden statements.
            Dim answers = {Reply(DialogResult.OK), Reply(DialogResult.OK), Reply(DialogResult.Yes), Reply(DialogResult.OK)}
            Assert.Equal({Connection, Connection, CreateAsk, CreateFailed}, Messages(Answer(Sub() Run("CreateDatabase"), answers)))
            Assert.True(target.ExistsDatabase)
            ' Now CanConnect finds it: creating again asks before overwriting.
            answers = {Reply(DialogResult.OK), Reply(DialogResult.OK), Reply(DialogResult.Yes), Reply(DialogResult.No)}
            Assert.Equal({Connection, Connection, CreateAsk, Overwrite}, Messages(Answer(Sub() Run("CreateDatabase"), answers)))
        Finally
            target.Delete()
        End Try
    End Sub

    <Fact>
    Public Sub ConnectionDialogRefusesAStringTheBuilderRejects()
        Open(Reply(DialogResult.No))
        Dim seen = Answer(Sub() Run("MenuSetupYubinDatabaseSettings_Click", Nothing, EventArgs.Empty),
                          EnterConnection("Server"), Reply(DialogResult.OK), Reply(DialogResult.Cancel))
        Assert.Equal({Connection, Invalid, Connection}, Messages(seen))
    End Sub

    <Fact>
    Public Sub CreateDatabaseChecksItsFilesAsksAndReportsTheFailedCreation()
        Open(Reply(DialogResult.No))
        Dim create = Menu("menuFileCreateDatabase")
        ' The checks run in order, material file then query file. Each missing one shows its own
        ' message and stops there.
        Assert.Equal({MaterialMissing}, Messages(Answer(Sub() create.PerformClick(), Reply(DialogResult.OK))))
        File.WriteAllText(AppState.CreateMaterialPath, "")
        Assert.Equal({QueryMissing}, Messages(Answer(Sub() create.PerformClick(), Reply(DialogResult.OK))))
        File.WriteAllText(AppState.CreateQueryPath, "")
        Dim result As Object = Nothing
        ' No to the question returns False and shows nothing more.
        Assert.Equal({CreateAsk}, Messages(Answer(Sub() result = Run("CreateDatabase"), Reply(DialogResult.No))))
        Assert.False(CBool(result))

        ' The importer's statements are hidden strings, so the build fails.
        Assert.Equal({CreateAsk, CreateFailed}, Messages(Answer(Sub() result = Run("CreateDatabase"), Reply(DialogResult.Yes), Reply(DialogResult.OK))))
        Assert.False(CBool(result))
        Assert.Equal("データベース: SQLite", Status())
        ' After the failed build the status is unchanged and Clear stays enabled.
        Assert.True(Member(Of Button)("buttonClear").Enabled)

        ' The failed build leaves its file behind, so the next one asks before re-creating it.
        Assert.Equal({CreateAsk, Overwrite}, Messages(Answer(Sub() result = Run("CreateDatabase"), Reply(DialogResult.Yes), Reply(DialogResult.No))))
        Assert.False(CBool(result))
    End Sub

    <Fact>
    Public Sub HelpMenuChecksTheHelpFileOpensTheWebsiteAndShowsAbout()
        Open(Reply(DialogResult.No))
        ' The test folder has no help file, so the readme item reports it. The website item opens
        ' no dialog.
        Assert.Equal({"ヘルプファイルがありません。インストールが失敗しています。"}, Messages(Answer(Sub() Menu("menuHelpReadme").PerformClick(), Reply(DialogResult.OK))))
        Assert.Empty(Answer(Sub() Menu("menuHelpWebsite").PerformClick()))

        Dim title As String = Nothing, text As String = Nothing
        Dim seen = Answer(Sub() Menu("menuHelpAbout").PerformClick(),
                          Reply(DialogResult.OK, Sub(dialog)
                                                     title = Find(Of Label)(dialog, "labelTitle").Text
                                                     text = Find(Of TextBox)(dialog, "textMessage").Text
                                                 End Sub))
        Assert.Equal({"[AboutDialog]"}, Messages(seen))
        Assert.Equal(AppInfo.ProductTitle, seen(0).Caption)
        Assert.Equal(AppInfo.ProductTitle, title)
        Assert.StartsWith("システムデータベースバージョン: ALL" & vbCrLf & "郵便番号データベースバージョン: " & AppInfo.DatabaseVersion & vbCrLf, text)
        Assert.EndsWith(vbCrLf & AppInfo.CopyRight, text)
        ' After OK, the about form is no longer visible.
        Assert.False(seen(0).Form.Visible)
    End Sub

    <Theory>
    <InlineData("PRIVIVAN2005", True, Prompt, MessageBoxButtons.YesNo)>
    <InlineData("YUBIN", False, NotConnected, MessageBoxButtons.OK)>
    Public Sub EditionsUseSQLiteAndTheirOwnMenusAndNotice(ByVal edition As String, ByVal canCreate As Boolean, ByVal notice As String, ByVal buttons As MessageBoxButtons)
        ' The run mode is set before Open. Both editions override the saved Jet type with SQLite.
        m_runMode.SetValue(Nothing, edition)
        WriteSettings(New AppSettings With {.DatabaseType = AwDatabaseType.JetDatabase})
        ' One answer matches the notice's buttons: No for the YesNo prompt, OK for the
        ' not-connected box.
        Dim seen = Open(Reply(If(buttons = MessageBoxButtons.OK, DialogResult.OK, DialogResult.No)))
        Assert.Equal({notice}, Messages(seen))
        Assert.Equal(buttons, seen(0).Buttons)
        Assert.Equal(AwDatabaseType.SQLite, AppState.Settings.DatabaseType)
        Assert.Equal("データベース: SQLite", Status())
        ' Only the create menu differs by edition. The type menu and both connection menus stay
        ' off.
        Assert.Equal({canCreate, False, False, False}, MenuStates())
    End Sub

End Class
