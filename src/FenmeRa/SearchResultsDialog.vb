''' <summary>検索結果ダイアログ</summary>
Public NotInheritable Class SearchResultsDialog
    ''' <summary>選択した結果のIndex</summary>
    Private _index As Integer

    ''' <summary>コンストラクタ</summary>
    ''' <paramref name="searchResult">検索結果</paramref>
    Public Sub New(ByVal searchResult As AddressRecord())
        Me.InitializeComponent()

        ' The list is filled before the form is shown, so item i stands for searchResult(i), and
        ' an index from GetSelectedIndex can be used on the same array.
        Me.SetSearchResult(searchResult)
    End Sub

    ''' <summary>選択した結果のIndexを取得する</summary>
    Public Function GetSelectedIndex() As Integer
        ' The value stays 0 until OK or a double-click stores the list's selection, and it is -1
        ' if nothing was selected at that moment.
        Return Me._index
    End Function

    ''' <summary>検索結果を設定する</summary>
    ''' <paramref name="searchResult">検索結果</paramref>
    Private Sub SetSearchResult(ByVal searchResult As AddressRecord())
        'ヒットした件数をタイトルに表示する
        Me.Text = StringResources.la(-1317558701) & searchResult.Length.ToString() & StringResources.la(-1317558660)

        '検索結果をリストに設定する
        For i As Integer = 0 To searchResult.Length - 1

            Dim addText As String = String.Empty
            ' The office name is appended in brackets only when it is not empty.
            If searchResult(i).GetShinjikicho() <> String.Empty Then
                addText = "[" & searchResult(i).GetShinjikicho() & "] "
            End If

            ' Each entry joins the kanji address parts without separators, then adds the bracketed
            ' name when there is one.
            Me.listCandidate.Items.Add(searchResult(i).GetTodofuKanji() & searchResult(i).GetShikuchosonKanji() & searchResult(i).GetTyoikikaKanji() & searchResult(i).GetBiruKanji() & addText)
        Next

    End Sub

    ''' <summary>画面表示時の処理</summary>
    ''' <paramref name="sender">オブジェクト</paramref>
    ''' <paramref name="e">イベント引数</paramref>
    Private Sub EventFormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Me.Owner IsNot Nothing Then
            Me.Icon = Me.Owner.Icon
        End If
        ' The first entry is preselected, so pressing OK at once picks index 0.
        Me.listCandidate.SelectedIndex = 0
    End Sub

    ''' <summary>OK押下時の処理</summary>
    ''' <paramref name="sender">オブジェクト</paramref>
    ''' <paramref name="e">イベント引数</paramref>
    Private Sub EventButtonOkClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonOk.Click
        ' The selection is stored at the moment OK is clicked.
        Me._index = Me.listCandidate.SelectedIndex
    End Sub

    ''' <summary>検索結果選択時の処理</summary>
    ''' <paramref name="sender">オブジェクト</paramref>
    ''' <paramref name="e">イベント引数</paramref>
    Private Sub EventInListCandidateDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles listCandidate.DoubleClick
        ' A double-click picks the item and closes the dialog with OK directly, without the OK
        ' button.
        Me._index = Me.listCandidate.SelectedIndex
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
