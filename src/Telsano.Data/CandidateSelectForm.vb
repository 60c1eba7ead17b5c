' Shows the search candidates in a list dialog, one line per record, and keeps the row the user
' confirms. The constructor builds the controls and fills the list in array order, so a list
' position equals the index into the candidates array. Load preselects row 0. A double-click or
' the OK button copies the selected position into _selectedIndex, which callers read through
' GetSelectedIndex after the dialog closes.
#Region "クラス：検索結果表示用フォーム"
Public NotInheritable Class CandidateSelectForm

    ''' <summary>
    ''' Stays 0 until a double-click or an OK click stores the list's selected position.
    ''' </summary>
    Private _selectedIndex As Integer

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="candidates">検索候補</param>
    Public Sub New(ByVal candidates As CandidateRecord())
        '   初期化
        Me.InitializeComponent()
        '   候補をリストにセットする
        Me.SetCandidates(candidates)
    End Sub

    ''' <summary>
    ''' 選択された要素番号
    ''' </summary>
    Public Function GetSelectedIndex() As Integer
        Return Me._selectedIndex
    End Function

    ''' <summary>
    ''' 検索候補をリストにセットする
    ''' </summary>
    ''' <param name="candidates">検索候補</param>
    Private Sub SetCandidates(ByVal candidates As CandidateRecord())
        ' candidates must not be Nothing, because Length is read here; with three records the
        ' title reads 検索結果（3件）.
        Me.Text = "検索結果（" & candidates.Length.ToString & "件）"

        For i As Integer = 0 To candidates.Length - 1
            Dim noteStr As String = String.Empty
            ' The note is added only when it is non-empty, so records without one show just their
            ' four lines.
            If candidates(i).Note <> String.Empty Then
                noteStr = "﹝" + candidates(i).Note + ResourceText.hv(174637789)
            End If
            Me.listCandidate.Items.Add(candidates(i).Line1 + candidates(i).Line2 + candidates(i).Line3 + candidates(i).Line4 + noteStr)
        Next

    End Sub

    Private Sub CandidateSelectForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'オーナー側のアイコンを取得し、設定する
        If Not Me.Owner Is Nothing Then
            Me.Icon = Me.Owner.Icon
        End If
        '   リスト項目を選択する
        Me.listCandidate.SelectedIndex = 0
    End Sub

    Private Sub listCandidate_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles listCandidate.DoubleClick
        Me._selectedIndex = Me.listCandidate.SelectedIndex
        '   OKボタンが押されたとする
        Me.DialogResult = DialogResult.OK
        '   ウィンドウを閉じる
        Me.Close()
    End Sub

    Private Sub buttonOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonOk.Click
        ' Only the index is stored here; GetSelectedIndex returns it to the caller once the dialog
        ' is closed.
        Me._selectedIndex = Me.listCandidate.SelectedIndex
    End Sub
End Class
#End Region
