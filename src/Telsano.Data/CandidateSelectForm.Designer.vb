Partial Class CandidateSelectForm
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not Me.components Is Nothing Then
            Me.components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer = Nothing
    Private WithEvents buttonOk As System.Windows.Forms.Button
    Private WithEvents listCandidate As System.Windows.Forms.ListBox
    Private buttonCancel As System.Windows.Forms.Button

    ''' <summary>
    ''' デザイナで作成された処理
    ''' </summary>
    Private Sub InitializeComponent()
        Me.buttonOk = New System.Windows.Forms.Button
        Me.listCandidate = New System.Windows.Forms.ListBox
        Me.buttonCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'buttonOk
        '
        Me.buttonOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.buttonOk.Location = New System.Drawing.Point(296, 173)
        Me.buttonOk.Name = "buttonOk"
        Me.buttonOk.Size = New System.Drawing.Size(80, 22)
        Me.buttonOk.TabIndex = 1
        Me.buttonOk.Text = "OK"
        '
        'listCandidate
        '
        Me.listCandidate.HorizontalScrollbar = True
        Me.listCandidate.ItemHeight = 12
        Me.listCandidate.Location = New System.Drawing.Point(15, 15)
        Me.listCandidate.Name = "listCandidate"
        Me.listCandidate.Size = New System.Drawing.Size(445, 148)
        Me.listCandidate.TabIndex = 0
        '
        'buttonCancel
        '
        Me.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancel.Location = New System.Drawing.Point(382, 173)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(80, 22)
        Me.buttonCancel.TabIndex = 2
        Me.buttonCancel.Text = "キャンセル"
        '
        'CandidateSelectForm
        '
        Me.AcceptButton = Me.buttonOk
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.buttonCancel
        Me.ClientSize = New System.Drawing.Size(474, 207)
        Me.ControlBox = False
        Me.Controls.Add(Me.buttonOk)
        Me.Controls.Add(Me.listCandidate)
        Me.Controls.Add(Me.buttonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GetTermForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "GetTermForm"
        Me.ResumeLayout(False)

    End Sub

End Class
