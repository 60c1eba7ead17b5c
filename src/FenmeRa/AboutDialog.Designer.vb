Partial Class AboutDialog
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not Me.components Is Nothing Then
            Me.components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer = Nothing
    Private pictureIcon As System.Windows.Forms.PictureBox
    Private labelTitle As System.Windows.Forms.Label
    Private textMessage As System.Windows.Forms.TextBox
    Private WithEvents linkUrl As System.Windows.Forms.LinkLabel
    Private buttonOk As System.Windows.Forms.Button

    Private Sub InitializeComponent()
        Me.pictureIcon = New System.Windows.Forms.PictureBox
        Me.labelTitle = New System.Windows.Forms.Label
        Me.textMessage = New System.Windows.Forms.TextBox
        Me.linkUrl = New System.Windows.Forms.LinkLabel
        Me.buttonOk = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'pictureIcon
        '
        Me.pictureIcon.Location = New System.Drawing.Point(15, 15)
        Me.pictureIcon.Name = "pictureIcon"
        Me.pictureIcon.Size = New System.Drawing.Size(32, 32)
        Me.pictureIcon.TabStop = False
        '
        'labelTitle
        '
        Me.labelTitle.Location = New System.Drawing.Point(60, 15)
        Me.labelTitle.Name = "labelTitle"
        Me.labelTitle.Size = New System.Drawing.Size(400, 32)
        Me.labelTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'textMessage
        '
        Me.textMessage.Location = New System.Drawing.Point(15, 57)
        Me.textMessage.Multiline = True
        Me.textMessage.Name = "textMessage"
        Me.textMessage.ReadOnly = True
        Me.textMessage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.textMessage.Size = New System.Drawing.Size(445, 150)
        Me.textMessage.TabIndex = 1
        '
        'linkUrl
        '
        Me.linkUrl.Location = New System.Drawing.Point(15, 217)
        Me.linkUrl.Name = "linkUrl"
        Me.linkUrl.Size = New System.Drawing.Size(355, 22)
        Me.linkUrl.TabIndex = 2
        '
        'buttonOk
        '
        Me.buttonOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.buttonOk.Location = New System.Drawing.Point(380, 217)
        Me.buttonOk.Name = "buttonOk"
        Me.buttonOk.Size = New System.Drawing.Size(80, 22)
        Me.buttonOk.TabIndex = 0
        Me.buttonOk.Text = "OK"
        '
        'AboutDialog
        '
        Me.AcceptButton = Me.buttonOk
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.buttonOk
        Me.ClientSize = New System.Drawing.Size(474, 251)
        Me.Controls.Add(Me.pictureIcon)
        Me.Controls.Add(Me.labelTitle)
        Me.Controls.Add(Me.textMessage)
        Me.Controls.Add(Me.linkUrl)
        Me.Controls.Add(Me.buttonOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)

    End Sub

End Class
