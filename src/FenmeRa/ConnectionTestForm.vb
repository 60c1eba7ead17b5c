''' <summary>登録DB設定画面</summary>
Public NotInheritable Class ConnectionTestForm

#Region "プライベート変数"

    ''' <summary>画面で設定するデータベース種別</summary>
    Private dbKind As DatabaseKind

    ''' <summary>DB接続</summary>
    Private connection As System.Data.Common.DbConnection

    ''' <summary>DB接続文字列作成用クラス</summary>
    Private dbConnectionBuilder As System.Data.Common.DbConnectionStringBuilder

    ''' <summary>OK時に接続チェックを実施するか</summary>
    Private isConnect As Boolean

#End Region

#Region "コンストラクタ"

    ''' <summary>コンストラクタ</summary>
    ''' <paramref name="kind">画面で設定するデータベース種別</paramref>
    ''' <paramref name="title">画面タイトル</paramref>
    ''' <paramref name="connectionText">現状の接続文字列</paramref>
    ''' <paramref name="hintText">補助メッセージ</paramref>
    ''' <paramref name="isCheckConnect">OK時に接続チェックを実施するか</paramref>
    Public Sub New(ByVal kind As DatabaseKind, ByVal title As String, ByVal connectionText As String, ByVal hintText As String, ByVal isCheckConnect As Boolean)
        ' InitializeComponent must run first, because every later step writes to designer-created
        ' controls such as textBoxConnection and connectionLabel.
        Me.InitializeComponent()

        Me.dbKind = kind

        ' An empty title, or Nothing, which VB compares equal to String.Empty, leaves the title
        ' set in the designer.
        If title <> String.Empty Then
            Me.Text = title
        End If

        '接続文字列
        Me.textBoxConnection.Text = connectionText

        '補助メッセージ
        Me.connectionLabel.Text = hintText
        ' labelHint is hidden whenever no hint text is given.
        If Me.connectionLabel.Text = String.Empty Then
            Me.labelHint.Visible = False
        End If

        '接続チェックを実施するか？
        Me.isConnect = isCheckConnect

        ' One connection and one builder for the chosen kind are created here and reused by every
        ' test, each of which only reassigns their ConnectionString.
        Me.connection = ConnectionFactory.CreateConnection(kind)
        Me.dbConnectionBuilder = ConnectionFactory.CreateConnectionStringBuilder(kind)

    End Sub

#End Region

#Region "イベント"

    ''' <summary>フォームクローズ時の処理(接続文字列が正しいか確認)</summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub EventFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Checks run only when the form closes with OK; any other close, such as Cancel or the
        ' window's close box, goes through without validation.
        If Me.DialogResult = System.Windows.Forms.DialogResult.OK Then

            ' OrElse skips parsing for a blank or whitespace-only string; either failure sets
            ' e.Cancel, which keeps the form open, so the caller never gets OK with text that does
            ' not parse.
            If Me.textBoxConnection.Text.Trim() = String.Empty OrElse Not Me.TestDbConnectionString(Me.textBoxConnection.Text) Then
                '接続文字列が未設定または不正な場合
                Me.textBoxConnection.Focus()
                Dim message As String = "接続文字列が不正です"
                MessageBox.Show(message, StringResources.la(-1317557929), MessageBoxButtons.OK, MessageBoxIcon.Information)
                e.Cancel = True
                Exit Sub
            Else
                ' A live connection is tried only when the constructor asked for it; otherwise a
                ' string that parses is enough to close with OK.
                If Me.isConnect AndAlso Not Me.TestConnectionText(Me.textBoxConnection.Text) Then
                    '接続チェック実施指定で接続失敗の場合
                    Dim message As String = "DBに接続できません"
                    MessageBox.Show(message, StringResources.la(-1317557929), MessageBoxButtons.OK, MessageBoxIcon.Information)
                    e.Cancel = True
                    Exit Sub
                End If

            End If

        End If
    End Sub

    ''' <summary>接続チェック押下時の処理(接続文字列が正しいか確認)</summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub EventButtonTestClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonTest.Click

        ' This is the same parse check as on close, but the test button then always tries to
        ' connect, whatever isCheckConnect was.
        If Me.textBoxConnection.Text.Trim() = String.Empty OrElse Not Me.TestDbConnectionString(Me.textBoxConnection.Text) Then
            '接続文字列が未設定または不正な場合
            Dim message As String = "接続文字列が不正です"
            MessageBox.Show(message, StringResources.la(-1317557929), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.textBoxConnection.Focus()
            Exit Sub
        End If

        Dim resultMessage As String
        If Me.TestConnectionText(Me.textBoxConnection.Text) Then
            resultMessage = "DBに接続できました"
        Else
            resultMessage = "DBに接続できません"
        End If

        MessageBox.Show(resultMessage, StringResources.la(-1317557929), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

#End Region

#Region "パブリックメソッド"

    ''' <summary>入力された接続文字列を取得する</summary>
    ''' <returns>接続文字列</returns>
    Public Function GetConnectionString() As String
        ' Returns the text as typed, untrimmed; after an OK close it has passed the checks in
        ' EventFormClosing.
        Return Me.textBoxConnection.Text
    End Function

#End Region

#Region "内部処理"

    ''' <summary>現在の入力文字列でデータベースに接続できるか確認する</summary>
    ''' <param name="connectionStringText">接続文字列</param>
    ''' <returns>True:接続成功,False:接続失敗</returns>
    Private Function TestConnectionText(ByVal connectionStringText As String) As Boolean
        ' The wait cursor is reset in Finally, so it comes back on success and on failure.
        Cursor.Current = Cursors.WaitCursor
        Try
            ' Any failure, whether a bad string or an Open that cannot reach the server, lands in
            ' the Catch and returns False; Finally still runs before that return.
            Me.connection.ConnectionString = connectionStringText
            Me.connection.Open()
        Catch
            Return False
        Finally
            ' Closing here leaves the shared connection closed, so the next call can assign a new
            ' ConnectionString and open again.
            If Me.connection.State = ConnectionState.Open Then
                Me.connection.Close()
            End If
            Cursor.Current = Cursors.Default
        End Try

        ' Reached only when Open succeeded.
        Return True

    End Function

    ''' <summary>引数の接続文字列が有効か確認する</summary>
    ''' <paramref name="connectionText">接続文字列</paramref>
    ''' <returns>True:有効な接続文字列,False:無効な接続文字列</returns>
    Private Function TestDbConnectionString(ByVal connectionText As String) As Boolean
        Try
            ' Assigning to the builder parses the text and throws on malformed key/value syntax,
            ' which the Catch turns into False.
            Me.dbConnectionBuilder.ConnectionString = connectionText

            ' Only SQL Server gets an extra check; every other kind passes once the text parses.
            Select Case Me.dbKind
                Case DatabaseKind.SqlServer
                    ' DirectCast relies on the factory returning a SqlConnectionStringBuilder for
                    ' SqlServer; an InvalidCastException would also end in False.
                    Dim builder As System.Data.SqlClient.SqlConnectionStringBuilder = DirectCast(Me.dbConnectionBuilder, System.Data.SqlClient.SqlConnectionStringBuilder)
                    ' Both a server and a database must be named; for example, a string with Data
                    ' Source but no Initial Catalog is rejected.
                    If builder.DataSource = String.Empty OrElse builder.InitialCatalog = String.Empty Then
                        Return False
                    End If
            End Select
        Catch
            Return False
        End Try

        Return True

    End Function

#End Region

End Class
