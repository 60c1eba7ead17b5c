''' <summary>バージョン情報に表示するアイコンの種類</summary>
Public Enum AboutIconKind
    ''' <summary>アプリケーションのアイコン</summary>
    Application
End Enum

''' <summary>バージョン情報ダイアログ</summary>
Public NotInheritable Class AboutDialog

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>タイトルを設定する</summary>
    Public Sub SetTitle(ByVal title As String)
        ' The title goes to both the window caption and the label inside the dialog.
        Me.Text = title
        Me.labelTitle.Text = title
    End Sub

    ''' <summary>表示するアイコンを設定する</summary>
    Public Sub SetIconKind(ByVal kind As AboutIconKind)
        ' Application is the only kind, and any other value leaves the current image unchanged.
        Select Case kind
            Case AboutIconKind.Application
                Me.pictureIcon.Image = SystemIcons.Application.ToBitmap()
        End Select
    End Sub

    ''' <summary>本文を設定する</summary>
    Public Sub SetMessage(ByVal message As String)
        ' Each Lf becomes CrLf, so "a" Lf "b" shows as two lines in the text box, and a Nothing
        ' message throws.
        Me.textMessage.Text = message.Replace(ControlChars.Lf, ControlChars.CrLf)
    End Sub

    ''' <summary>ウェブサイトのアドレスを設定する</summary>
    Public Sub SetUrl(ByVal url As String)
        Me.linkUrl.Text = url
    End Sub

    Private Sub AboutDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The owner's icon is used only when the dialog is shown with an owner, and otherwise the
        ' dialog keeps its own.
        If Me.Owner IsNot Nothing Then
            Me.Icon = Me.Owner.Icon
        End If
    End Sub

    Private Sub linkUrl_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkUrl.LinkClicked
        Try
            ' As with the main window's website menu, a failure to open the browser is ignored.
            System.Diagnostics.Process.Start(Me.linkUrl.Text)
        Catch ex As Exception
        End Try
    End Sub

End Class
