Partial Class ConnectionTestForm
    Inherits System.Windows.Forms.Form

    ''' <summary>必要なデザイナ変数です。</summary>
    Private components As System.ComponentModel.IContainer = Nothing

    ''' <summary>
    ''' 使用中のリソースをすべてクリーンアップします。
    ''' </summary>
    ''' <paramref name="disposing">マネージ リソースが破棄される場合 true、破棄されない場合は false です。</paramref>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (Me.components IsNot Nothing) Then
            Me.components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' デザイナ サポートに必要なメソッドです。このメソッドの内容を
    ''' コード エディタで変更しないでください。
    ''' </summary>
    Private Sub InitializeComponent()
        Me.buttonOk = New System.Windows.Forms.Button
        Me.textBoxConnection = New System.Windows.Forms.TextBox
        Me.labelConnection = New System.Windows.Forms.Label
        Me.buttonCancel = New System.Windows.Forms.Button
        Me.connectionLabel = New System.Windows.Forms.TextBox
        Me.buttonTest = New System.Windows.Forms.Button
        Me.labelHint = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'buttonOk
        '
        Me.buttonOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.buttonOk.Location = New System.Drawing.Point(410, 85)
        Me.buttonOk.Name = "buttonOk"
        Me.buttonOk.Size = New System.Drawing.Size(80, 23)
        Me.buttonOk.TabIndex = 5
        Me.buttonOk.Text = "OK(&O)"
        Me.buttonOk.UseVisualStyleBackColor = True
        '
        'textBoxConnection
        '
        Me.textBoxConnection.Location = New System.Drawing.Point(15, 35)
        Me.textBoxConnection.Name = "textBoxConnection"
        Me.textBoxConnection.Size = New System.Drawing.Size(475, 19)
        Me.textBoxConnection.TabIndex = 1
        '
        'labelConnection
        '
        Me.labelConnection.AutoSize = True
        Me.labelConnection.Location = New System.Drawing.Point(15, 15)
        Me.labelConnection.Name = "labelConnection"
        Me.labelConnection.Size = New System.Drawing.Size(132, 12)
        Me.labelConnection.TabIndex = 0
        Me.labelConnection.Text = "郵便番号データベース(&D)"
        '
        'buttonCancel
        '
        Me.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancel.Location = New System.Drawing.Point(500, 85)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(80, 23)
        Me.buttonCancel.TabIndex = 6
        Me.buttonCancel.Text = "キャンセル(&C)"
        Me.buttonCancel.UseVisualStyleBackColor = True
        '
        'connectionLabel
        '
        Me.connectionLabel.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.connectionLabel.Location = New System.Drawing.Point(50, 60)
        Me.connectionLabel.Name = "connectionLabel"
        Me.connectionLabel.ReadOnly = True
        Me.connectionLabel.Size = New System.Drawing.Size(525, 12)
        Me.connectionLabel.TabIndex = 4
        Me.connectionLabel.Text = StringResources.la(-1317557876)
        '
        'buttonTest
        '
        Me.buttonTest.Location = New System.Drawing.Point(500, 33)
        Me.buttonTest.Name = "buttonTest"
        Me.buttonTest.Size = New System.Drawing.Size(80, 23)
        Me.buttonTest.TabIndex = 2
        Me.buttonTest.Text = "接続チェック(&L)"
        Me.buttonTest.UseVisualStyleBackColor = True
        '
        'labelHint
        '
        Me.labelHint.AutoSize = True
        Me.labelHint.Location = New System.Drawing.Point(25, 60)
        Me.labelHint.Name = StringResources.la(-1317557794)
        Me.labelHint.Size = New System.Drawing.Size(23, 12)
        Me.labelHint.TabIndex = 3
        Me.labelHint.Text = StringResources.la(-1317557813)
        '
        'DbConfigure
        '
        Me.AcceptButton = Me.buttonOk
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.buttonCancel
        Me.ClientSize = New System.Drawing.Size(594, 122)
        Me.ControlBox = False
        Me.Controls.Add(Me.labelHint)
        Me.Controls.Add(Me.buttonTest)
        Me.Controls.Add(Me.connectionLabel)
        Me.Controls.Add(Me.buttonCancel)
        Me.Controls.Add(Me.labelConnection)
        Me.Controls.Add(Me.textBoxConnection)
        Me.Controls.Add(Me.buttonOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "DbConfigure"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "郵便番号データベース設定"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    ''' <summary> OKボタン </summary>
    Private buttonOk As System.Windows.Forms.Button

    ''' <summary>接続文字列</summary>
    Private textBoxConnection As System.Windows.Forms.TextBox

    ''' <summary>接続文字列ラベル</summary>
    Private labelConnection As System.Windows.Forms.Label

    ''' <summary>キャンセルボタン</summary>
    Private buttonCancel As System.Windows.Forms.Button

    ''' <summary>補助メッセージ</summary>
    Private connectionLabel As System.Windows.Forms.TextBox

    ''' <summary>接続チェックボタン</summary>
    Private WithEvents buttonTest As System.Windows.Forms.Button

    ''' <summary>補助メッセージの見出しラベル</summary>
    Private labelHint As System.Windows.Forms.Label

End Class
