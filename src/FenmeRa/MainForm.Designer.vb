Partial Class MainForm
  Inherits System.Windows.Forms.Form

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    '  Clean up any resources being used.
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  Private components As System.ComponentModel.IContainer = Nothing

  Private WithEvents textNameKana As System.Windows.Forms.TextBox
  Private WithEvents textNumber As System.Windows.Forms.TextBox
  Private WithEvents textAddressKana As System.Windows.Forms.TextBox
  Private WithEvents textAddress As System.Windows.Forms.TextBox
  Private WithEvents textName As System.Windows.Forms.TextBox
  Private labelName As System.Windows.Forms.Label
  Private WithEvents buttonFromName As System.Windows.Forms.Button
  Private labelFromNumber As System.Windows.Forms.Label
  Private WithEvents buttonFromNumber As System.Windows.Forms.Button
  Private WithEvents buttonFromAddress As System.Windows.Forms.Button
  Private WithEvents buttonClear As System.Windows.Forms.Button
  Private labelNumber As System.Windows.Forms.Label
  Private labelAddress As System.Windows.Forms.Label
  Private labelAddressKana As System.Windows.Forms.Label
  Private WithEvents buttonFromNameKana As System.Windows.Forms.Button
  Private WithEvents buttonFromAddressKana As System.Windows.Forms.Button
  Private mainMenu As System.Windows.Forms.MenuStrip
  Private menuFile As System.Windows.Forms.ToolStripMenuItem
  Private WithEvents menuFileCreateDatabase As System.Windows.Forms.ToolStripMenuItem
  Private menuFileSeparator As System.Windows.Forms.ToolStripSeparator
  Private WithEvents menuFileExit As System.Windows.Forms.ToolStripMenuItem
  Private menuHelp As System.Windows.Forms.ToolStripMenuItem
  Private WithEvents menuHelpReadme As System.Windows.Forms.ToolStripMenuItem
  Private WithEvents menuHelpWebsite As System.Windows.Forms.ToolStripMenuItem
  Private WithEvents menuHelpAbout As System.Windows.Forms.ToolStripMenuItem
  Private statusBar As System.Windows.Forms.StatusStrip
  Private statusLabel As System.Windows.Forms.ToolStripStatusLabel
  Private WithEvents menuSetupDatabaseType As System.Windows.Forms.ToolStripMenuItem
  Private WithEvents menuSetupSysConnectionString As System.Windows.Forms.ToolStripMenuItem
  Private WithEvents menuSetupYubinConnectionString As System.Windows.Forms.ToolStripMenuItem
  Private menuSetupSeparator As System.Windows.Forms.ToolStripMenuItem
  Private statusLabelDb As System.Windows.Forms.ToolStripStatusLabel

  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
    Me.textNameKana = New System.Windows.Forms.TextBox()
    Me.textNumber = New System.Windows.Forms.TextBox()
    Me.textAddressKana = New System.Windows.Forms.TextBox()
    Me.textAddress = New System.Windows.Forms.TextBox()
    Me.textName = New System.Windows.Forms.TextBox()
    Me.labelName = New System.Windows.Forms.Label()
    Me.buttonFromName = New System.Windows.Forms.Button()
    Me.labelFromNumber = New System.Windows.Forms.Label()
    Me.buttonFromNumber = New System.Windows.Forms.Button()
    Me.buttonFromAddress = New System.Windows.Forms.Button()
    Me.buttonClear = New System.Windows.Forms.Button()
    Me.labelNumber = New System.Windows.Forms.Label()
    Me.labelAddress = New System.Windows.Forms.Label()
    Me.labelAddressKana = New System.Windows.Forms.Label()
    Me.buttonFromNameKana = New System.Windows.Forms.Button()
    Me.buttonFromAddressKana = New System.Windows.Forms.Button()
    Me.mainMenu = New System.Windows.Forms.MenuStrip()
    Me.menuFile = New System.Windows.Forms.ToolStripMenuItem()
    Me.menuFileCreateDatabase = New System.Windows.Forms.ToolStripMenuItem()
    Me.menuFileSeparator = New System.Windows.Forms.ToolStripSeparator()
    Me.menuFileExit = New System.Windows.Forms.ToolStripMenuItem()
    Me.menuSetupSeparator = New System.Windows.Forms.ToolStripMenuItem()
    Me.menuSetupDatabaseType = New System.Windows.Forms.ToolStripMenuItem()
    Me.menuSetupSysConnectionString = New System.Windows.Forms.ToolStripMenuItem()
    Me.menuSetupYubinConnectionString = New System.Windows.Forms.ToolStripMenuItem()
    Me.menuHelp = New System.Windows.Forms.ToolStripMenuItem()
    Me.menuHelpReadme = New System.Windows.Forms.ToolStripMenuItem()
    Me.menuHelpWebsite = New System.Windows.Forms.ToolStripMenuItem()
    Me.menuHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
    Me.statusBar = New System.Windows.Forms.StatusStrip()
    Me.statusLabel = New System.Windows.Forms.ToolStripStatusLabel()
    Me.statusLabelDb = New System.Windows.Forms.ToolStripStatusLabel()
    Me.mainMenu.SuspendLayout()
    Me.statusBar.SuspendLayout()
    Me.SuspendLayout()
    '
    'textNameKana
    '
    Me.textNameKana.ImeMode = System.Windows.Forms.ImeMode.KatakanaHalf
    Me.textNameKana.Location = New System.Drawing.Point(100, 161)
    Me.textNameKana.Name = "textNameKana"
    Me.textNameKana.Size = New System.Drawing.Size(400, 19)
    Me.textNameKana.TabIndex = 14
    '
    'textNumber
    '
    Me.textNumber.ImeMode = System.Windows.Forms.ImeMode.Disable
    Me.textNumber.Location = New System.Drawing.Point(100, 41)
    Me.textNumber.MaxLength = 10
    Me.textNumber.Name = "textNumber"
    Me.textNumber.Size = New System.Drawing.Size(70, 19)
    Me.textNumber.TabIndex = 2
    '
    'textAddressKana
    '
    Me.textAddressKana.ImeMode = System.Windows.Forms.ImeMode.KatakanaHalf
    Me.textAddressKana.Location = New System.Drawing.Point(100, 101)
    Me.textAddressKana.Name = "textAddressKana"
    Me.textAddressKana.Size = New System.Drawing.Size(400, 19)
    Me.textAddressKana.TabIndex = 8
    '
    'textAddress
    '
    Me.textAddress.ImeMode = System.Windows.Forms.ImeMode.Hiragana
    Me.textAddress.Location = New System.Drawing.Point(100, 71)
    Me.textAddress.Name = "textAddress"
    Me.textAddress.Size = New System.Drawing.Size(400, 19)
    Me.textAddress.TabIndex = 5
    '
    'textName
    '
    Me.textName.ImeMode = System.Windows.Forms.ImeMode.Hiragana
    Me.textName.Location = New System.Drawing.Point(100, 131)
    Me.textName.Name = "textName"
    Me.textName.Size = New System.Drawing.Size(400, 19)
    Me.textName.TabIndex = 11
    '
    'labelName
    '
    Me.labelName.Location = New System.Drawing.Point(20, 161)
    Me.labelName.Name = "labelName"
    Me.labelName.Size = New System.Drawing.Size(75, 19)
    Me.labelName.TabIndex = 13
    Me.labelName.Text = "団体名"
    Me.labelName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'buttonFromName
    '
    Me.buttonFromName.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.buttonFromName.Location = New System.Drawing.Point(515, 129)
    Me.buttonFromName.Name = "buttonFromName"
    Me.buttonFromName.Size = New System.Drawing.Size(130, 23)
    Me.buttonFromName.TabIndex = 12
    Me.buttonFromName.Text = "団体名から検索(&N)"
    '
    'labelFromNumber
    '
    Me.labelFromNumber.Location = New System.Drawing.Point(20, 41)
    Me.labelFromNumber.Name = "labelFromNumber"
    Me.labelFromNumber.Size = New System.Drawing.Size(75, 19)
    Me.labelFromNumber.TabIndex = 1
    Me.labelFromNumber.Text = "郵便番号"
    Me.labelFromNumber.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'buttonFromNumber
    '
    Me.buttonFromNumber.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.buttonFromNumber.Location = New System.Drawing.Point(515, 39)
    Me.buttonFromNumber.Name = "buttonFromNumber"
    Me.buttonFromNumber.Size = New System.Drawing.Size(130, 23)
    Me.buttonFromNumber.TabIndex = 3
    Me.buttonFromNumber.Text = "郵便番号から検索(&M)"
    '
    'buttonFromAddress
    '
    Me.buttonFromAddress.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.buttonFromAddress.Location = New System.Drawing.Point(515, 69)
    Me.buttonFromAddress.Name = "buttonFromAddress"
    Me.buttonFromAddress.Size = New System.Drawing.Size(130, 23)
    Me.buttonFromAddress.TabIndex = 6
    Me.buttonFromAddress.Text = "住所から検索(&S)"
    '
    'buttonClear
    '
    Me.buttonClear.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.buttonClear.Location = New System.Drawing.Point(515, 189)
    Me.buttonClear.Name = "buttonClear"
    Me.buttonClear.Size = New System.Drawing.Size(130, 23)
    Me.buttonClear.TabIndex = 16
    Me.buttonClear.Text = "クリア(&X)"
    '
    'labelNumber
    '
    Me.labelNumber.Location = New System.Drawing.Point(20, 101)
    Me.labelNumber.Name = "labelNumber"
    Me.labelNumber.Size = New System.Drawing.Size(75, 19)
    Me.labelNumber.TabIndex = 7
    Me.labelNumber.Text = "区市町村"
    Me.labelNumber.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'labelAddress
    '
    Me.labelAddress.Location = New System.Drawing.Point(20, 71)
    Me.labelAddress.Name = "labelAddress"
    Me.labelAddress.Size = New System.Drawing.Size(75, 19)
    Me.labelAddress.TabIndex = 4
    Me.labelAddress.Text = "住所１"
    Me.labelAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'labelAddressKana
    '
    Me.labelAddressKana.Location = New System.Drawing.Point(20, 131)
    Me.labelAddressKana.Name = "labelAddressKana"
    Me.labelAddressKana.Size = New System.Drawing.Size(75, 19)
    Me.labelAddressKana.TabIndex = 10
    Me.labelAddressKana.Text = "ビル名等"
    Me.labelAddressKana.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'buttonFromNameKana
    '
    Me.buttonFromNameKana.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.buttonFromNameKana.Location = New System.Drawing.Point(515, 159)
    Me.buttonFromNameKana.Name = "buttonFromNameKana"
    Me.buttonFromNameKana.Size = New System.Drawing.Size(130, 23)
    Me.buttonFromNameKana.TabIndex = 15
    Me.buttonFromNameKana.Text = "団体名(かな)から検索(&K)"
    '
    'buttonFromAddressKana
    '
    Me.buttonFromAddressKana.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.buttonFromAddressKana.Location = New System.Drawing.Point(515, 99)
    Me.buttonFromAddressKana.Name = "buttonFromAddressKana"
    Me.buttonFromAddressKana.Size = New System.Drawing.Size(130, 23)
    Me.buttonFromAddressKana.TabIndex = 9
    Me.buttonFromAddressKana.Text = "住所(かな)から検索(&A)"
    '
    'mainMenu
    '
    Me.mainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuFile, Me.menuSetupSeparator, Me.menuHelp})
    Me.mainMenu.Location = New System.Drawing.Point(0, 0)
    Me.mainMenu.Name = "mainMenu"
    Me.mainMenu.Size = New System.Drawing.Size(664, 26)
    Me.mainMenu.TabIndex = 0
    Me.mainMenu.Text = "mainMenu"
    '
    'menuFile
    '
    Me.menuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuFileCreateDatabase, Me.menuFileSeparator, Me.menuFileExit})
    Me.menuFile.Name = "menuFile"
    Me.menuFile.Size = New System.Drawing.Size(85, 22)
    Me.menuFile.Text = "ファイル(&F)"
    '
    'menuFileCreateDatabase
    '
    Me.menuFileCreateDatabase.Name = "menuFileCreateDatabase"
    Me.menuFileCreateDatabase.Size = New System.Drawing.Size(250, 22)
    Me.menuFileCreateDatabase.Text = "新しい郵便番号データベース作成(&C)"
    '
    'menuFileSeparator
    '
    Me.menuFileSeparator.Name = "menuFileSeparator"
    Me.menuFileSeparator.Size = New System.Drawing.Size(247, 6)
    '
    'menuFileExit
    '
    Me.menuFileExit.Name = "menuFileExit"
    Me.menuFileExit.Size = New System.Drawing.Size(250, 22)
    Me.menuFileExit.Text = "閉じる(&X)"
    '
    'menuSetupSeparator
    '
    Me.menuSetupSeparator.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuSetupDatabaseType, Me.menuSetupSysConnectionString, Me.menuSetupYubinConnectionString})
    Me.menuSetupSeparator.Name = "menuSetupSeparator"
    Me.menuSetupSeparator.Size = New System.Drawing.Size(62, 22)
    Me.menuSetupSeparator.Text = "基本設定"
    '
    'menuSetupDatabaseType
    '
    Me.menuSetupDatabaseType.Name = "menuSetupDatabaseType"
    Me.menuSetupDatabaseType.Size = New System.Drawing.Size(286, 22)
    Me.menuSetupDatabaseType.Text = "使用するデータベースの種類(&T)..."
    '
    'menuSetupSysConnectionString
    '
    Me.menuSetupSysConnectionString.Name = "menuSetupSysConnectionString"
    Me.menuSetupSysConnectionString.Size = New System.Drawing.Size(286, 22)
    Me.menuSetupSysConnectionString.Text = "システムデータベースの設定(&S)..."
    '
    'menuSetupYubinConnectionString
    '
    Me.menuSetupYubinConnectionString.Name = "menuSetupYubinConnectionString"
    Me.menuSetupYubinConnectionString.Size = New System.Drawing.Size(286, 22)
    Me.menuSetupYubinConnectionString.Text = "郵便番号データベースの設定(&Y)..."
    '
    'menuHelp
    '
    Me.menuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuHelpReadme, Me.menuHelpWebsite, Me.menuHelpAbout})
    Me.menuHelp.Name = "menuHelp"
    Me.menuHelp.Size = New System.Drawing.Size(75, 22)
    Me.menuHelp.Text = "ヘルプ(&H)"
    '
    'menuHelpReadme
    '
    Me.menuHelpReadme.Name = "menuHelpReadme"
    Me.menuHelpReadme.Size = New System.Drawing.Size(178, 22)
    Me.menuHelpReadme.Text = "ヘルプを表示(&R)"
    '
    'menuHelpWebsite
    '
    Me.menuHelpWebsite.Name = "menuHelpWebsite"
    Me.menuHelpWebsite.Size = New System.Drawing.Size(178, 22)
    Me.menuHelpWebsite.Text = "Webサイトを開く(&W)"
    '
    'menuHelpAbout
    '
    Me.menuHelpAbout.Name = "menuHelpAbout"
    Me.menuHelpAbout.Size = New System.Drawing.Size(178, 22)
    Me.menuHelpAbout.Text = "プログラムについて(&A)..."
    '
    'statusBar
    '
    Me.statusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.statusLabel, Me.statusLabelDb})
    Me.statusBar.Location = New System.Drawing.Point(0, 224)
    Me.statusBar.Name = "statusBar"
    Me.statusBar.Size = New System.Drawing.Size(664, 23)
    Me.statusBar.SizingGrip = False
    Me.statusBar.TabIndex = 17
    '
    'statusLabel
    '
    Me.statusLabel.Name = "statusLabel"
    Me.statusLabel.Size = New System.Drawing.Size(0, 18)
    '
    'statusLabelDb
    '
    Me.statusLabelDb.Margin = New System.Windows.Forms.Padding(5, 3, 0, 2)
    Me.statusLabelDb.Name = "statusLabelDb"
    Me.statusLabelDb.Size = New System.Drawing.Size(48, 18)
    Me.statusLabelDb.Text = "sales.dd"
    '
    'FenmeRaMainForm
    '
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
    Me.ClientSize = New System.Drawing.Size(664, 247)
    Me.Controls.Add(Me.statusBar)
    Me.Controls.Add(Me.mainMenu)
    Me.Controls.Add(Me.textNameKana)
    Me.Controls.Add(Me.textNumber)
    Me.Controls.Add(Me.textAddressKana)
    Me.Controls.Add(Me.textAddress)
    Me.Controls.Add(Me.textName)
    Me.Controls.Add(Me.labelName)
    Me.Controls.Add(Me.buttonFromName)
    Me.Controls.Add(Me.labelFromNumber)
    Me.Controls.Add(Me.buttonFromNumber)
    Me.Controls.Add(Me.buttonFromAddress)
    Me.Controls.Add(Me.buttonClear)
    Me.Controls.Add(Me.labelNumber)
    Me.Controls.Add(Me.labelAddress)
    Me.Controls.Add(Me.labelAddressKana)
    Me.Controls.Add(Me.buttonFromNameKana)
    Me.Controls.Add(Me.buttonFromAddressKana)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MainMenuStrip = Me.mainMenu
    Me.MaximizeBox = False
    Me.Name = "FenmeRaMainForm"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "郵便番号検索システム"
    Me.mainMenu.ResumeLayout(False)
    Me.mainMenu.PerformLayout()
    Me.statusBar.ResumeLayout(False)
    Me.statusBar.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

End Class
