Partial Class ListPickerForm

    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer = Nothing
    Private Button1 As System.Windows.Forms.Button
    Private Button2 As System.Windows.Forms.Button
    Private ListBox1 As System.Windows.Forms.ListBox

    Private Sub InitializeComponent()
        Button1 = New System.Windows.Forms.Button
        Button2 = New System.Windows.Forms.Button
        ListBox1 = New System.Windows.Forms.ListBox
        SuspendLayout()
        '
        'Button1
        '
        Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Button1.DialogResult = System.Windows.Forms.DialogResult.OK
        Button1.Location = New System.Drawing.Point(114, 125)
        Button1.Name = "Button1"
        Button1.Size = New System.Drawing.Size(80, 23)
        Button1.TabIndex = 1
        Button1.Text = "OK"
        Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Button2.Location = New System.Drawing.Point(200, 125)
        Button2.Name = "Button2"
        Button2.Size = New System.Drawing.Size(80, 23)
        Button2.TabIndex = 2
        Button2.Text = "キャンセル"
        Button2.UseVisualStyleBackColor = True
        '
        'ListBox1
        '
        ListBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ListBox1.FormattingEnabled = True
        ListBox1.ItemHeight = 12
        ListBox1.Location = New System.Drawing.Point(15, 15)
        ListBox1.Name = "ListBox1"
        ListBox1.Size = New System.Drawing.Size(265, 100)
        ListBox1.TabIndex = 0
        '
        'ListPickerForm
        '
        AcceptButton = Button1
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        CancelButton = Button2
        ClientSize = New System.Drawing.Size(294, 162)
        ControlBox = False
        Controls.Add(ListBox1)
        Controls.Add(Button2)
        Controls.Add(Button1)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Name = "ErrorCorrectionDialog"
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Text = "エラー修正"
        ResumeLayout(False)

    End Sub

End Class
