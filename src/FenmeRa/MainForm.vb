' Drives a postal-code lookup window. At load it reads the saved settings, picks a database kind
' and connection string, enables menus by run mode, and opens a DatabaseSearcher held in
' _YubinAccess. Each of the five search buttons, also reachable by Enter in its text box, checks
' its input, queries _YubinAccess and passes the records to ShowAddressList. ShowAddressList fills
' the text boxes from one record, or from the row the user picks in a results dialog. Changing the
' database kind or building a database re-runs the same chain: GetDatabaseSetup, SetupMenu,
' EnableControlBox, then CheckYubinAccess before SetupDatabase. Settings are saved when a settings
' dialog returns OK and again when the form closes.
Imports System.IO
Imports Telsano.Data

Public NotInheritable Class MainForm

  ''' <summary>
  ''' Searcher for the current database, or Nothing when setup found no file or no connection; every
  ''' search handler tests for Nothing before using it, so Nothing is the "not connected" state.
  ''' </summary>
  Private _YubinAccess As DatabaseSearcher
  ''' <summary>
  ''' Display names for the four kinds, in the same 0 to 3 order that MainForm_Load,
  ''' SetupDatabaseType and EnableControlBox map to DatabaseType values; filled in MainForm_Load, so
  ''' EnableControlBox cannot run before then.
  ''' </summary>
  Private _DatabaseTypes() As String
  ''' <summary>
  ''' Index of the current kind in _DatabaseTypes, passed to the picker as its preselected row and
  ''' updated when the user picks another.
  ''' </summary>
  Private _DatabaseTypeIndex As Integer

#Region " Constructor "

  Public Sub New()
    MyBase.New()
    Me.InitializeComponent()
  End Sub

#End Region

#Region " Method - StartUpLoad "

  ''' <summary>
  ''' Derives AppState.DatabaseKind and AppState.ConnectionString from the saved DatabaseType.
  ''' File-based kinds build the string from their path, while SQL Server takes the saved Yubin
  ''' string as it is. It must run before SetupDatabase or CreateDatabase, which read
  ''' AppState.ConnectionString for the file kinds. A DatabaseType outside the four cases leaves
  ''' both values as they were.
  ''' </summary>
  Private Sub GetDatabaseSetup()
    Select Case AppState.Settings.DatabaseType
      Case AwDatabaseType.SQLite
        AppState.DatabaseKind = DatabaseKind.SQLite
        AppState.ConnectionString = "Data Source=" & AppState.SQLitePath
      Case AwDatabaseType.SqlServer
        AppState.DatabaseKind = DatabaseKind.SqlServer
        AppState.ConnectionString = AppState.Settings.SqlYubinDatabaseConnectionString
      Case AwDatabaseType.SqlServerCompact
        AppState.DatabaseKind = DatabaseKind.SqlServerCompact
        AppState.ConnectionString = "Data Source=" & AppState.SqlCompactPath & ";Max Database Size=3931"
      Case AwDatabaseType.JetDatabase
        AppState.DatabaseKind = DatabaseKind.JetDatabase
        AppState.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & AppState.JetPath & ";Persist Security Info=False"
    End Select
  End Sub

  ''' <summary>
  ''' Creates _YubinAccess for the chosen kind, or sets it to Nothing when the file is missing or
  ''' the server check fails. isStartup only decides whether a failure is reported. CreateDatabase
  ''' passes False, so a failed connection after a build never offers another build.
  ''' </summary>
  Private Sub SetupDatabase(ByVal isStartup As Boolean)

    Dim success As Boolean

    success = True
    Select Case AppState.Settings.DatabaseType
      Case AwDatabaseType.SQLite
        If File.Exists(AppState.SQLitePath) Then
          _YubinAccess = New DatabaseSearcher(DatabaseKind.SQLite, AppState.ConnectionString)
        Else
          _YubinAccess = Nothing
          success = False
        End If
      Case AwDatabaseType.SqlServer
        ' With no system connection string saved, one is derived from the Yubin string by swapping
        ' its catalog for dba_system; it is set in memory here and written to disk at the next
        ' save, at the latest on closing.
        If AppState.Settings.SqlSysDatabaseConnectionString = String.Empty AndAlso _
          AppState.Settings.SqlYubinDatabaseConnectionString <> String.Empty Then
          AppState.Settings.SqlSysDatabaseConnectionString = ReplaceCatalog(AppState.Settings.SqlYubinDatabaseConnectionString, "dba_system")
        End If
        Dim provider As DatabaseProvider
        ' The provider receives both strings, and only CanConnect decides whether a searcher is
        ' built; IsReady is then a second check on the searcher itself before it is kept.
        provider = ConnectionFactory.CreateProvider(AppState.Settings.SqlSysDatabaseConnectionString, AppState.Settings.SqlYubinDatabaseConnectionString)
        If provider.CanConnect Then
          _YubinAccess = New DatabaseSearcher(DatabaseKind.SqlServer, AppState.Settings.SqlYubinDatabaseConnectionString)
          If Not _YubinAccess.IsReady() Then
            _YubinAccess = Nothing
            success = False
          End If
        Else
          _YubinAccess = Nothing
          success = False
        End If
      Case AwDatabaseType.SqlServerCompact
        If File.Exists(AppState.SqlCompactPath) Then
          _YubinAccess = New DatabaseSearcher(DatabaseKind.SqlServerCompact, AppState.ConnectionString)
        Else
          _YubinAccess = Nothing
          success = False
        End If
      Case AwDatabaseType.JetDatabase
        If File.Exists(AppState.JetPath) Then
          _YubinAccess = New DatabaseSearcher(DatabaseKind.JetDatabase, AppState.ConnectionString)
        Else
          _YubinAccess = Nothing
          success = False
        End If
    End Select

    ' For the file kinds, success means only that the file exists, because nothing opens the file
    ' here.
    If Not success Then
      If isStartup Then
        Dim message As String
        Dim result As DialogResult

        ' ALL and PRIVIVAN2005 offer to build the database on Yes. YUBIN only shows a notice. Any other
        ' RunMode shows nothing.
        Select Case AppInfo.RunMode '  ALL MODE ( PRIVIVAN2005 )
          Case "ALL", "PRIVIVAN2005"
            message = "「基本設定」→「郵便番号データベースの設定」をお願いします。" & ControlChars.Lf _
                & "このプログラムは郵便番号データベースを配置しません。"
            result = MessageBox.Show(message, "FenmeRa", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
            ' Brings the main window back to the front and repaints it after the message box,
            ' before any long database build starts.
            Activate()
            Update()
            If result = DialogResult.Yes Then
              CreateDatabase()
            End If
          Case "YUBIN"
            message = "データベースに繋がっていません。設定を確認してください。"
            MessageBox.Show(message, "FenmeRa", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Select
      End If
    End If
  End Sub

#End Region

#Region " Method - Main Actions "

  ''' <summary>
  ''' Returns True only when a record was written to the form. Nothing shows a no-hit message and
  ''' returns False. A single record fills the fields at once, and any other count goes through
  ''' SearchResultsDialog, where Cancel leaves every field untouched. isAddress is True only from
  ''' the address-prefix search.
  ''' </summary>
  Private Function ShowAddressList(ByVal addressList() As AddressRecord, ByVal isAddress As Boolean) As Boolean
    Dim result As Boolean
    If Not (addressList Is Nothing) Then
      If addressList.Length = 1 Then
        Me.textNumber.Text = addressList(0).GetNumber
        ' The kana address is the three kana parts joined with no separator.
        Me.textAddressKana.Text = addressList(0).GetTodofuKana + addressList(0).GetShikuchosonKana + addressList(0).GetTyoikikaKana

        Dim strAddress As String
        strAddress = addressList(0).GetTodofuKanji + addressList(0).GetShikuchosonKanji + addressList(0).GetTyoikikaKanji
        ' GetBiruKanji is appended to the kanji address only when the record has a non-empty
        ' GetShinjikicho.
        If addressList(0).GetShinjikicho <> String.Empty Then
          strAddress = strAddress + addressList(0).GetBiruKanji
        End If

        ' For an address search on a record with an empty GetShinjikicho, JoinWithOverlap combines
        ' the text the user typed with the found address instead of replacing it. Every other case
        ' overwrites the address box.
        If isAddress AndAlso addressList(0).GetShinjikicho = String.Empty Then
          Me.textAddress.Text = _YubinAccess.JoinWithOverlap(Me.textAddress.Text, strAddress)
        Else
          Me.textAddress.Text = strAddress
        End If

        ' The name fields are always overwritten, with empty strings when the record has none, so
        ' a name from an earlier hit does not stay on screen.
        Me.textNameKana.Text = addressList(0).GetShinjikichoKana
        Me.textName.Text = addressList(0).GetShinjikicho
        result = True
      Else
        Dim newForm As SearchResultsDialog
        newForm = New SearchResultsDialog(addressList)
        Dim savedCursor As Cursor
        savedCursor = Cursor.Current
        ' The search handlers set WaitCursor before calling here, so the default cursor is shown
        ' while the user picks. The saved cursor is put back afterwards, and the handler's own
        ' reset still follows.
        Cursor.Current = Cursors.Default
        'Show as Modal.
        newForm.ShowDialog(Me)
        Cursor.Current = savedCursor
        Update()

        'If OK

        If newForm.DialogResult = DialogResult.OK Then
          Dim index As Integer
          ' The index is used directly on addressList, so it must lie within the array that was
          ' handed to the dialog.
          index = newForm.GetSelectedIndex()
          ' This branch repeats the single-record fill with the chosen index; a change to one fill
          ' must be made to the other too.
          Me.textNumber.Text = addressList(index).GetNumber
          Me.textAddressKana.Text = addressList(index).GetTodofuKana + addressList(index).GetShikuchosonKana + addressList(index).GetTyoikikaKana

          Dim strAddress As String
          strAddress = addressList(index).GetTodofuKanji + addressList(index).GetShikuchosonKanji + addressList(index).GetTyoikikaKanji
          If addressList(index).GetShinjikicho <> String.Empty Then
            strAddress = strAddress + addressList(index).GetBiruKanji
          End If
          If isAddress AndAlso addressList(index).GetShinjikicho = String.Empty Then
            Me.textAddress.Text = _YubinAccess.JoinWithOverlap(Me.textAddress.Text, strAddress)
          Else
            Me.textAddress.Text = strAddress
          End If

          Me.textNameKana.Text = addressList(index).GetShinjikichoKana
          Me.textName.Text = addressList(index).GetShinjikicho
          result = True
        Else
          result = False
        End If
      End If
    Else
      'Display No Hits.
      Dim message As String

      ' The no-hit message points the user to the format option in the postal database settings.
      message = "住所が見つかりません。住所が違う可能性があります。" & _
                "【基本設定】－【郵便番号データベースの設定】の「フォーマット」を変更して頂けると解決する場合があります。"
      MessageBox.Show(message, "FenmeRa", MessageBoxButtons.OK, MessageBoxIcon.Information)
      result = False
    End If
    Return result


  End Function

  ''' <summary>
  ''' File kinds always return True. SQL Server returns True only when a Yubin connection string is
  ''' saved. At startup with none saved, the user may open the settings dialog, and the check then
  ''' runs once more with isStartup False, so the user is never prompted twice. A kind outside the
  ''' listed cases leaves the result False.
  ''' </summary>
  Private Function CheckYubinAccess(ByVal isStartup As Boolean) As Boolean
    CheckYubinAccess = False

    Select Case AppState.Settings.DatabaseType
      Case AwDatabaseType.SqlServer
        If AppState.Settings Is Nothing OrElse (AppState.Settings.SqlYubinDatabaseConnectionString = String.Empty) Then
          If isStartup Then

            Dim result As DialogResult
            Dim message As String

            message = "郵便番号データベースの設定はまだありません。" & ControlChars.Lf _
                      & " 「基本設定」→「郵便番号データベースの設定」で行ってください。"
            result = MessageBox.Show(message, "FenmeRa", MessageBoxButtons.YesNo, MessageBoxIcon.Information)

            If result = DialogResult.Yes Then
              'Setup Yubin Database..
              SetupYubinDatabaseSettings()
              'And Go Back.
              CheckYubinAccess = CheckYubinAccess(False)
            End If
          End If
        Else
          'DB Set. ok

          CheckYubinAccess = True
        End If
      Case AwDatabaseType.SQLite, _
          AwDatabaseType.SqlServerCompact, _
          AwDatabaseType.JetDatabase

        'Always OK.
        CheckYubinAccess = True
    End Select

  End Function

  ''' <summary>
  ''' Builds a database from the files at AppState.CreateMaterialPath and CreateQueryPath for the
  ''' current kind, and returns True only when BuildDatabase succeeds. It checks both files, finds
  ''' whether the target already exists, asks to create, asks again before overwriting, builds, and
  ''' then re-runs the setup chain whatever the build result was.
  ''' </summary>
  Private Function CreateDatabase() As Boolean
    Dim sqliteMaterialFullpath As String
    Dim sqliteQueryFullpath As String

    Dim message As String
    Dim result As DialogResult

    sqliteMaterialFullpath = AppState.CreateMaterialPath
    sqliteQueryFullpath = AppState.CreateQueryPath


    'Do files exist?
    If Not File.Exists(sqliteMaterialFullpath) Then
      message = "SQLiteデータベース作成素材が見つかりません。" & ControlChars.Lf _
          & "インストールを再度行ってみてください。"
      MessageBox.Show(message, "FenmeRa", MessageBoxButtons.OK, MessageBoxIcon.Information)
      Return False
    End If

    If Not File.Exists(sqliteQueryFullpath) Then
      message = "SQLiteデータベース作成クエリファイルが見つかりません。" & ControlChars.Lf _
          & "インストールを再度行ってみてください。"
      MessageBox.Show(message, "FenmeRa", MessageBoxButtons.OK, MessageBoxIcon.Information)
      Return False
    End If

    Dim databaseExists As Boolean
    databaseExists = False
    ' databaseExists means the target already exists or is reachable. It triggers the overwrite
    ' warning, because re-creating erases the old data.
    Select Case AppState.Settings.DatabaseType
      Case AwDatabaseType.SQLite
        databaseExists = File.Exists(AppState.SQLitePath)
      Case AwDatabaseType.SqlServer
        ' For SQL Server both connection dialogs come first; cancelling either one ends the method
        ' before the create prompt is shown.
        If Not SetupDatabaseSysConnectionString() Then
          Return False
        End If
        If Not SetupYubinDatabaseSettings() Then
          Return False
        End If
        Dim provider As DatabaseProvider
        provider = ConnectionFactory.CreateProvider(AppState.Settings.SqlSysDatabaseConnectionString, AppState.Settings.SqlYubinDatabaseConnectionString)
        ' Being able to connect with the Yubin string counts as "database exists", which triggers
        ' the overwrite warning.
        databaseExists = provider.CanConnect
      Case AwDatabaseType.SqlServerCompact
        databaseExists = File.Exists(AppState.SqlCompactPath)
      Case AwDatabaseType.JetDatabase
        databaseExists = File.Exists(AppState.JetPath)
    End Select

    'Do you create new database?
    message = "新しいデータベースを作成しますか？"
    result = MessageBox.Show(message, "FenmeRa", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
    If result = DialogResult.No Then
      Return False
    End If

    If databaseExists Then
      message = "既にデータベースが存在します。再作成しますか？" & ControlChars.Lf _
          & "再作成すると過去のデータは消去されます。"
      result = MessageBox.Show(message, "FenmeRa", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
      If result = DialogResult.No Then
        Return False
      End If
    End If

    Cursor.Current = Cursors.WaitCursor
    ' Disables the form's controls for the duration of the build; EnableControlBox keeps the
    ' status bar enabled so HandleChangeStatus can show progress.
    EnableControlBox(False)
    Dim resultCreated As Boolean
    resultCreated = False
    Dim yubinDB As DatabaseImporter

    Select Case AppState.Settings.DatabaseType
      Case AwDatabaseType.SqlServer
        ' The SQL Server importer receives both connection strings. The file kinds pass an empty
        ' system string and AppState.ConnectionString, which GetDatabaseSetup built from the file
        ' path.
        yubinDB = New DatabaseImporter(AppState.Settings.DatabaseType, AppState.Settings.SqlSysDatabaseConnectionString, AppState.Settings.SqlYubinDatabaseConnectionString, sqliteMaterialFullpath, sqliteQueryFullpath)
        yubinDB.AddStatusHandler(AddressOf HandleChangeStatus)
        resultCreated = yubinDB.BuildDatabase()
      Case AwDatabaseType.SQLite, _
        AwDatabaseType.SqlServerCompact, _
        AwDatabaseType.JetDatabase
        yubinDB = New DatabaseImporter(AppState.Settings.DatabaseType, String.Empty, AppState.ConnectionString, sqliteMaterialFullpath, sqliteQueryFullpath)
        yubinDB.AddStatusHandler(AddressOf HandleChangeStatus)
        resultCreated = yubinDB.BuildDatabase()
    End Select

    ' The setup chain runs before the result is reported, so the menus, status label and
    ' _YubinAccess are already refreshed when the message appears. GetDatabaseSetup runs again
    ' because the SQL Server dialogs may have changed the Yubin string.
    GetDatabaseSetup()
    SetupMenu()
    EnableControlBox(True)
    If CheckYubinAccess(True) Then
      ' False keeps a failed connection here from offering to create the database again.
      SetupDatabase(False)
    Else
      _YubinAccess = Nothing
    End If
    Cursor.Current = Cursors.Default
    If Not resultCreated Then
      message = "データベースの作成に失敗しました。アクセス権等をお確かめください。"
      MessageBox.Show(message, "FenmeRa", MessageBoxButtons.OK, MessageBoxIcon.Information)
      Return False
    End If
    message = "データベースの作成に成功しました。"
    MessageBox.Show(message, "FenmeRa", MessageBoxButtons.OK, MessageBoxIcon.Information)
    Return True
  End Function

  ''' <summary>
  ''' Shows the kind picker preselected at _DatabaseTypeIndex. It returns True only when the user
  ''' clicks OK after changing the selection, and only after the new index has been mapped to a
  ''' DatabaseType and saved. The caller re-runs the setup chain only on True.
  ''' </summary>
  Private Function SetupDatabaseType() As Boolean
    Dim databaseSettingsForm As ListPickerForm
    Dim result As DialogResult

    databaseSettingsForm = New ListPickerForm(String.Empty, _DatabaseTypes, _DatabaseTypeIndex)
    result = databaseSettingsForm.ShowDialog()
    Update()
    If result = DialogResult.OK Then
      If databaseSettingsForm.IsSelectionChanged() Then
        ' These cases must follow the order of the names in _DatabaseTypes, or the saved kind will
        ' not match the name the user picked.
        _DatabaseTypeIndex = databaseSettingsForm.GetSelectedIndex()
        Select Case _DatabaseTypeIndex
          Case 0
            AppState.Settings.DatabaseType = AwDatabaseType.SQLite
          Case 1
            AppState.Settings.DatabaseType = AwDatabaseType.SqlServer
          Case 2
            AppState.Settings.DatabaseType = AwDatabaseType.SqlServerCompact
          Case 3
            AppState.Settings.DatabaseType = AwDatabaseType.JetDatabase
        End Select
        AppState.SettingStore.SaveAppSetting(AppState.Settings)
        Return True
      End If
    End If

    Return False
  End Function

  ''' <summary>
  ''' Lets the user edit and test the system database connection string. The prefill is the saved
  ''' value, else the Yubin string with its catalog set to dba_system, else the hint "dbo". OK
  ''' stores and saves the string and returns True. Cancel returns False and changes nothing.
  ''' </summary>
  Private Function SetupDatabaseSysConnectionString() As Boolean
    Dim databaseSettingsForm As ConnectionTestForm
    Dim title As String
    Dim hint As String
    Dim connectionString As String
    Dim result As DialogResult

    title = "システムデータベース "
    connectionString = AppState.Settings.SqlSysDatabaseConnectionString
    hint = "dbo"
    If connectionString = String.Empty Then
      If AppState.Settings.SqlYubinDatabaseConnectionString <> String.Empty Then
        connectionString = ReplaceCatalog(AppState.Settings.SqlYubinDatabaseConnectionString, "dba_system")
      Else
        connectionString = hint
      End If
    End If
    databaseSettingsForm = New ConnectionTestForm(DatabaseKind.SqlServer, title, connectionString, hint, True)
    result = databaseSettingsForm.ShowDialog()

    If result = DialogResult.OK Then
      Update()
      AppState.Settings.SqlSysDatabaseConnectionString = databaseSettingsForm.GetConnectionString()
      AppState.SettingStore.SaveAppSetting(AppState.Settings)
      Return True
    End If

    Return False
  End Function

  ''' <summary>
  ''' Mirrors SetupDatabaseSysConnectionString for the Yubin string, prefilling from the system
  ''' string with its catalog set to Local_Zipcode. Saving here does not rebuild _YubinAccess. The
  ''' searcher keeps its old connection until the kind is reselected or a database is created.
  ''' </summary>
  Private Function SetupYubinDatabaseSettings() As Boolean
    Dim databaseSettingsForm As ConnectionTestForm
    Dim title As String
    Dim hint As String
    Dim connectionString As String
    Dim result As DialogResult


    title = "郵便番号データベース "
    connectionString = AppState.Settings.SqlYubinDatabaseConnectionString
    hint = "サーバー名 -> データベース名 -> dbo"
    If connectionString = String.Empty Then
      If AppState.Settings.SqlSysDatabaseConnectionString <> String.Empty Then
        connectionString = ReplaceCatalog(AppState.Settings.SqlSysDatabaseConnectionString, "Local_Zipcode")
      Else
        connectionString = hint
      End If
    End If
    databaseSettingsForm = New ConnectionTestForm(DatabaseKind.SqlServer, title, connectionString, hint, False)
    result = databaseSettingsForm.ShowDialog()

    If result = DialogResult.OK Then
      Update()
      AppState.Settings.SqlYubinDatabaseConnectionString = databaseSettingsForm.GetConnectionString()
      AppState.SettingStore.SaveAppSetting(AppState.Settings)
      Return True
    End If

    Return False
  End Function

  ''' <summary>
  ''' Rewrites a connection string so that any "Initial Catalog" or "Database" key names
  ''' catalogName, and copies every other part. Example: "Server=s; Initial Catalog=a;User ID=u"
  ''' gives "Server=s;Initial Catalog=dba_system;User ID=u". Spaces around each part are dropped,
  ''' and key matching is case-sensitive.
  ''' </summary>
  Private Function ReplaceCatalog(ByVal connectionString As String, ByVal catalogName As String) As String
    Dim connectionStringSplit() As String
    Dim result As String

    result = String.Empty

    connectionStringSplit = connectionString.Split(";"c)
    For i As Integer = 0 To connectionStringSplit.Length - 1
      Dim originalString As String
      originalString = connectionStringSplit(i).Trim
      Dim keyvalue() As String
      keyvalue = originalString.Split("="c)

      ' Parts without exactly one "=" are copied as they stand. A trailing ";" leaves an empty
      ' last part, so "a=b;" comes back as "a=b;".
      If keyvalue.Length = 2 Then
        keyvalue(0) = keyvalue(0).Trim
        Select Case keyvalue(0)
          Case "Initial Catalog", "Database"
            result = result & keyvalue(0) & "=" & catalogName
          Case Else
            result += originalString
        End Select
      Else
        result += originalString
      End If

      ' The separator goes only between parts, so the number of semicolons stays the same as in
      ' the input.
      If i < (connectionStringSplit.Length - 1) Then
        result += ";"
      End If
    Next

    Return result
  End Function

  ''' <summary>
  ''' SQL Server connection menus are enabled only in ALL mode with SQL Server selected. PRIVIVAN2005 and
  ''' YUBIN are always SQLite. Any other RunMode leaves the designer states.
  ''' </summary>
  Private Sub SetupMenu()
    Select Case AppInfo.RunMode
      Case "ALL"
        menuFileCreateDatabase.Enabled = True
        menuSetupDatabaseType.Enabled = True
        ' In ALL mode the two connection-string menus follow the saved kind, so SetupMenu must run
        ' again whenever the kind changes.
        Select Case AppState.Settings.DatabaseType
          Case AwDatabaseType.SqlServer
            menuSetupSysConnectionString.Enabled = True
            menuSetupYubinConnectionString.Enabled = True
          Case AwDatabaseType.SQLite, _
            AwDatabaseType.SqlServerCompact, _
            AwDatabaseType.JetDatabase
            menuSetupSysConnectionString.Enabled = False
            menuSetupYubinConnectionString.Enabled = False
        End Select
      Case "PRIVIVAN2005"
        menuFileCreateDatabase.Enabled = True
        menuSetupDatabaseType.Enabled = False
        menuSetupSysConnectionString.Enabled = False
        menuSetupYubinConnectionString.Enabled = False
      Case "YUBIN"
        menuFileCreateDatabase.Enabled = False
        menuSetupDatabaseType.Enabled = False
        menuSetupSysConnectionString.Enabled = False
        menuSetupYubinConnectionString.Enabled = False
    End Select

  End Sub

#End Region

#Region " Method - etc Action "

  ''' <summary>
  ''' Sets Enabled on the form's direct controls, keeps the status bar enabled, and writes the
  ''' current kind's name into statusLabelDb. It also serves to refresh that label after a kind
  ''' change. A kind outside the four cases shows an empty name.
  ''' </summary>
  Private Sub EnableControlBox(ByVal enabled As Boolean)

    'Enable or disable controls
    Dim control As Control
    For Each control In Me.Controls
      control.Enabled = enabled
    Next
    'The status bar stays enabled.
    statusBar.Enabled = True

    'Setup databasetype.
    Dim databaseName As String
    databaseName = String.Empty
    Select Case AppState.Settings.DatabaseType
      Case AwDatabaseType.SQLite
        databaseName = _DatabaseTypes(0)
      Case AwDatabaseType.SqlServer
        databaseName = _DatabaseTypes(1)
      Case AwDatabaseType.SqlServerCompact
        databaseName = _DatabaseTypes(2)
      Case AwDatabaseType.JetDatabase
        databaseName = _DatabaseTypes(3)
    End Select

    statusLabelDb.Text = "データベース: " & databaseName
    Update()
  End Sub

#End Region

#Region " Method - Event Method "

  ''' <summary>
  ''' Loads the saved settings, keeping the current AppState.Settings when the store returns
  ''' Nothing. It forces SQLite in the PRIVIVAN2005 and YUBIN modes, computes the picker index,
  ''' fills the kind names and runs the setup chain.
  ''' </summary>
  Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    'Get Setting.
    Dim newSetting As FenmeRa.AppSettings
    newSetting = CType(AppState.SettingStore.GetAppSetting(), FenmeRa.AppSettings)
    If Not newSetting Is Nothing Then
      AppState.Settings = newSetting
    End If

    Select Case AppInfo.RunMode '  ALL MODE ( PRIVIVAN2005 )
      Case "ALL"
      Case "PRIVIVAN2005", "YUBIN"
        ' The forced SQLite kind is only set in memory here; Form_Closing writes it to disk.
        AppState.Settings.DatabaseType = AwDatabaseType.SQLite


    End Select

    Select Case AppState.Settings.DatabaseType
      Case AwDatabaseType.SQLite
        _DatabaseTypeIndex = 0
      Case AwDatabaseType.SqlServer
        _DatabaseTypeIndex = 1
      Case AwDatabaseType.SqlServerCompact
        _DatabaseTypeIndex = 2
      Case AwDatabaseType.JetDatabase
        _DatabaseTypeIndex = 3
      ' An unknown kind preselects the first row in the picker.
      Case Else
        _DatabaseTypeIndex = 0
    End Select

    'Setup Database type.
    ReDim _DatabaseTypes(3)
    _DatabaseTypes(0) = "SQLite"
    _DatabaseTypes(1) = "SQLServer"
    _DatabaseTypes(2) = "SQLServer Compact"
    _DatabaseTypes(3) = "Jet Database"

    GetDatabaseSetup()
    SetupMenu()
    EnableControlBox(True)

    ' The window is shown and painted before CheckYubinAccess, so any startup prompts appear over
    ' a visible form.
    Me.Show()
    Me.Update()
    If CheckYubinAccess(True) Then
      SetupDatabase(True)
    Else
      _YubinAccess = Nothing
    End If

  End Sub

  ''' <summary>
  ''' Saves on every close, which also writes in-memory changes such as a forced SQLite kind or a
  ''' derived system connection string.
  ''' </summary>
  Private Sub Form_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
    'Save Setting.
    AppState.SettingStore.SaveAppSetting(AppState.Settings)
  End Sub

  ''' <summary>
  ''' The result is ignored because CreateDatabase shows its own messages and refreshes the form's
  ''' state itself.
  ''' </summary>
  Private Sub MenuFileCreateDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileCreateDatabase.Click
    CreateDatabase()
  End Sub

  Private Sub MenuFileExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileExit.Click
    Me.Close()
  End Sub

  ''' <summary>
  ''' The setup chain runs only when the user picked a different kind.
  ''' </summary>
  Private Sub MenuSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSetupDatabaseType.Click
    If SetupDatabaseType() Then
      GetDatabaseSetup()
      SetupMenu()
      EnableControlBox(True)
      If CheckYubinAccess(True) Then
        SetupDatabase(True)
      Else
        _YubinAccess = Nothing
      End If
    End If
  End Sub

  Private Sub MenuSetupSysDatabaseSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSetupSysConnectionString.Click
    SetupDatabaseSysConnectionString()
  End Sub

  Private Sub MenuSetupYubinDatabaseSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSetupYubinConnectionString.Click
    SetupYubinDatabaseSettings()
  End Sub


  ''' <summary>
  ''' Expects FenmeRa.chm in the startup folder and opens it through the shell's file association.
  ''' </summary>
  Private Sub MenuHelpReadme_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHelpReadme.Click
    Dim path As String
    path = Application.StartupPath + "\FenmeRa.chm"

    If File.Exists(path) Then
      System.Diagnostics.Process.Start(path)
    Else
      Dim message As String
      message = "ヘルプファイルがありません。インストールが失敗しています。"
      MessageBox.Show(message, "FenmeRa", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End If
  End Sub

  Private Sub MenuHelpOpenWebsite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHelpWebsite.Click
    ' Any failure to launch the browser is ignored without a message.
    Try
      System.Diagnostics.Process.Start("http://www.zipsearch.example/")
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Builds the about text from AppInfo values and fixed disclaimer lines joined by line feeds,
  ''' then shows it modally over this form.
  ''' </summary>
  Private Sub MenuHelpAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHelpAbout.Click
    Dim form As AboutDialog
    Dim message As String

    message = String.Empty
    message += "システムデータベースバージョン: " + AppInfo.RunMode
    message += ControlChars.Lf
    message += "郵便番号データベースバージョン: " + AppInfo.DatabaseVersion
    message += ControlChars.Lf
    message += ControlChars.Lf
    message += "サンプル開発 郵便番号検索 データベース版(以下、このソフト)を「現状のまま」提供し、サンプル開発は、いかなる保証もしません。"
    message += ControlChars.Lf
    message += "お客様がこのソフトを使用して得るいかなる結果についてもサンプル開発は保証しません。"
    message += ControlChars.Lf
    message += AppInfo.CopyRight


    form = New AboutDialog()
    form.SetTitle(AppInfo.ProductTitle)
    form.SetIconKind(AboutIconKind.Application)
    form.SetMessage(message)
    form.SetUrl("http://www.zipsearch.example/")
    form.ShowDialog(Me)

  End Sub
#End Region

  '  キーイベント [textNumber]
  Private Sub textNumber_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textNumber.KeyDown
    '  Enter キーの場合
    If e.KeyCode = Keys.Enter Then
      'ボタンの処理を実行する
      buttonFromNumber_Click(Nothing, Nothing)
    End If
  End Sub

  '  キープレスイベント [textNumber]
  Private Sub textNumber_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles textNumber.KeyPress
    '  Enter の場合
    If e.KeyChar = ControlChars.Cr Then
      '  イベント処理不可とする
      e.Handled = True
    End If
  End Sub

  '  キーイベント [textAddress]
  Private Sub textAddress_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textAddress.KeyDown
    '  Enter キーの場合
    If e.KeyCode = Keys.Enter Then
      'ボタンの処理を実行する
      buttonFromAddress_Click(Nothing, Nothing)
    End If
  End Sub

  '  キープレスイベント [textAddress]
  Private Sub textAddress_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles textAddress.KeyPress
    '  Enter の場合
    If e.KeyChar = ControlChars.Cr Then
      '  イベント処理不可とする
      e.Handled = True
    End If
  End Sub

  '  キーイベント [textAddressKana]
  Private Sub textAddressKana_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textAddressKana.KeyDown
    '  Enter キーの場合
    If e.KeyCode = Keys.Enter Then
      'ボタンの処理を実行する
      buttonFromAddressKana_Click(Nothing, Nothing)
    End If
  End Sub

  '  キープレスイベント [textAddressKana]
  Private Sub textAddressKana_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles textAddressKana.KeyPress
    '  Enter の場合
    If e.KeyChar = ControlChars.Cr Then
      '  イベント処理不可とする
      e.Handled = True
    End If
  End Sub

  '  キーイベント [textName]
  Private Sub textName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textName.KeyDown
    '  Enter キーの場合
    If e.KeyCode = Keys.Enter Then
      'ボタンの処理を実行する
      buttonFromName_Click(Nothing, Nothing)
    End If
  End Sub

  '  キープレスイベント [textName]
  Private Sub textName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles textName.KeyPress
    '  Enter の場合
    If e.KeyChar = ControlChars.Cr Then
      '  イベント処理不可とする
      e.Handled = True
    End If
  End Sub

  '  キーイベント [textNameKana]
  Private Sub textNameKana_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textNameKana.KeyDown
    '  Enter キーの場合
    If e.KeyCode = Keys.Enter Then
      'ボタンの処理を実行する
      buttonFromNameKana_Click(Nothing, Nothing)
    End If
  End Sub

  '  キープレスイベント [textNameKana]
  Private Sub textNameKana_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles textNameKana.KeyPress
    '  Enter の場合
    If e.KeyChar = ControlChars.Cr Then
      '  イベント処理不可とする
      e.Handled = True
    End If
  End Sub


  ''' <summary>
  ''' Runs from the button and also from Enter in textNumber, with Nothing as both arguments. It
  ''' checks for non-blank input and a searcher first. The number is passed untrimmed, while the
  ''' other searches trim their text.
  ''' </summary>
  Private Sub buttonFromNumber_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonFromNumber.Click
    Dim addressList() As AddressRecord

    If Me.textNumber.Text.Trim = String.Empty Then
      Dim message As String
      message = "郵便番号を入力してください。"
      MessageBox.Show(message, "FenmeRa", MessageBoxButtons.OK, MessageBoxIcon.Information)
      Exit Sub
    End If

    If _YubinAccess Is Nothing Then
      Dim message As String
      message = "データベースに繋がっていません。設定を確認してください。"
      MessageBox.Show(message, "FenmeRa", MessageBoxButtons.OK, MessageBoxIcon.Information)
      Exit Sub
    End If

    Cursor.Current = Cursors.WaitCursor
    addressList = _YubinAccess.SearchByNumber(Me.textNumber.Text)
    ' isAddress False makes ShowAddressList overwrite the address box.
    ShowAddressList(addressList, False)
    ' Runs after ShowAddressList returns, which includes the time any results dialog was open.
    Cursor.Current = Cursors.Default
  End Sub


  ''' <summary>
  ''' The only search that passes isAddress True, so a hit can be merged with the typed address.
  ''' </summary>
  Private Sub buttonFromAddress_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonFromAddress.Click
    Dim addressList() As AddressRecord

    If Me.textAddress.Text.Trim = String.Empty Then
      Dim message As String
      message = "住所を入力してください。"
      MessageBox.Show(message, "FenmeRa", MessageBoxButtons.OK, MessageBoxIcon.Information)
      Exit Sub
    End If

    If _YubinAccess Is Nothing Then
      Dim message As String
      message = "データベースに繋がっていません。設定を確認してください。"
      MessageBox.Show(message, "FenmeRa", MessageBoxButtons.OK, MessageBoxIcon.Information)
      Exit Sub
    End If

    Cursor.Current = Cursors.WaitCursor
    addressList = _YubinAccess.FindByPrefix(Me.textAddress.Text.Trim)
    ShowAddressList(addressList, True)
    Cursor.Current = Cursors.Default
  End Sub

  ''' <summary>
  ''' Searches with the trimmed kana address text through FindExact.
  ''' </summary>
  Private Sub buttonFromAddressKana_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonFromAddressKana.Click
    Dim addressList() As AddressRecord

    If Me.textAddressKana.Text.Trim = String.Empty Then
      Dim message As String
      message = "住所を入力してください。"
      MessageBox.Show(message, "FenmeRa", MessageBoxButtons.OK, MessageBoxIcon.Information)
      Exit Sub
    End If

    If _YubinAccess Is Nothing Then
      Dim message As String
      message = "データベースに繋がっていません。設定を確認してください。"
      MessageBox.Show(message, "FenmeRa", MessageBoxButtons.OK, MessageBoxIcon.Information)
      Exit Sub
    End If

    Cursor.Current = Cursors.WaitCursor
    addressList = _YubinAccess.FindExact(Me.textAddressKana.Text.Trim)
    ShowAddressList(addressList, False)
    Cursor.Current = Cursors.Default
  End Sub

  ''' <summary>
  ''' Searches with the trimmed name text through FindByKeyword.
  ''' </summary>
  Private Sub buttonFromName_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonFromName.Click
    Dim addressList() As AddressRecord

    If Me.textName.Text.Trim = String.Empty Then
      Dim message As String
      message = "団体名を入力してください。"
      MessageBox.Show(message, "FenmeRa", MessageBoxButtons.OK, MessageBoxIcon.Information)
      Exit Sub
    End If

    If _YubinAccess Is Nothing Then
      Dim message As String
      message = "データベースに繋がっていません。設定を確認してください。"
      MessageBox.Show(message, "FenmeRa", MessageBoxButtons.OK, MessageBoxIcon.Information)
      Exit Sub
    End If

    Cursor.Current = Cursors.WaitCursor
    addressList = _YubinAccess.FindByKeyword(Me.textName.Text.Trim)
    ShowAddressList(addressList, False)
    Cursor.Current = Cursors.Default
  End Sub

  ''' <summary>
  ''' Searches with the trimmed text of textNameKana through FindByDescription.
  ''' </summary>
  Private Sub buttonFromNameKana_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonFromNameKana.Click
    Dim addressList() As AddressRecord

    If Me.textNameKana.Text.Trim = String.Empty Then
      Dim message As String
      message = "フリーワードを入力してください。"
      MessageBox.Show(message, "FenmeRa", MessageBoxButtons.OK, MessageBoxIcon.Information)
      Exit Sub
    End If

    If _YubinAccess Is Nothing Then
      Dim message As String
      message = "データベースに繋がっていません。設定を確認してください。"
      MessageBox.Show(message, "FenmeRa", MessageBoxButtons.OK, MessageBoxIcon.Information)
      Exit Sub
    End If

    Cursor.Current = Cursors.WaitCursor
    addressList = _YubinAccess.FindByDescription(Me.textNameKana.Text.Trim)
    ShowAddressList(addressList, False)
    Cursor.Current = Cursors.Default
  End Sub

  ''' <summary>
  ''' Empties only the five fields; _YubinAccess and the settings stay as they are.
  ''' </summary>
  Private Sub buttonClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonClear.Click
    Me.textNumber.Clear()
    Me.textAddress.Clear()
    Me.textAddressKana.Clear()
    Me.textName.Clear()
    Me.textNameKana.Clear()
  End Sub

#Region " Method - Event Method - Changing DB "

  ''' <summary>
  ''' Each status replaces the database name in the label; EnableControlBox writes the name back
  ''' once the build is done.
  ''' </summary>
  Private Sub HandleChangeStatus(ByVal sender As Object, ByVal e As DatabaseImporter.StatusEventArgs)
    ' Called by the importer during CreateDatabase, which runs on the UI thread. Update forces the
    ' new text to paint while the message loop is blocked.
    statusLabelDb.Text = e.Status()
    statusBar.Update()
  End Sub

#End Region

End Class
