''' <summary>
'''エラー修正を行うためのフォーム
''' </summary>
Partial Public NotInheritable Class ListPickerForm

    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Index selected when the form opened, or -1 when nothing was selected. The closing handler
    ''' compares it with the final selection to decide whether the choice changed.
    ''' </summary>
    Private previousIndex As Integer = -1
    ''' <summary>
    ''' Becomes True only in the closing handler and is never reset, so it stays False for Cancel or
    ''' any close other than OK.
    ''' </summary>
    Private changeFlag As Boolean

    ''' <summary>
    ''' A negative defaultIndex passes the length check and is assigned to SelectedIndex unchanged.
    ''' </summary>
    Public Sub New(ByVal title As String, ByVal dataList As String(), ByVal defaultIndex As Integer)
        MyBase.New()

        InitializeComponent()

        Me.Text = title

        'データリストをセット
        ListBox1.Items.AddRange(dataList)

        ' An index at or past the end selects nothing and leaves previousIndex at -1, as nothing is
        ' selected.
        If defaultIndex < dataList.Length Then

            'デフォルトのインデックスを選択状態にする
            ListBox1.SelectedIndex = defaultIndex

            Me.previousIndex = defaultIndex

        End If

    End Sub

    '選択された文字を返す
    Public Function GetSelectedItem() As String
        ' Needs an item to be selected. With none, SelectedItem is Nothing and the ToString call
        ' throws.
        Return ListBox1.SelectedItem.ToString
    End Function

    '選択されたインデックスを返す
    Public Function GetSelectedIndex() As Integer
        ' Returns -1 when no item is selected.
        Return ListBox1.SelectedIndex
    End Function
    ''' <summary>
    ''' Example: opened at index 2 and closed with OK still on 2 gives False. Closed with OK on 3
    ''' gives True. Closed with Cancel gives False whatever is selected.
    ''' </summary>
    Public Function IsSelectionChanged() As Boolean
        Return changeFlag
    End Function
    Private Sub ListPickerForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        'アイコンを所有者のアイコンに設定
        If Me.Owner IsNot Nothing Then
            ' The form shows its owner's icon only when it is opened with an owner.
            Me.Icon = Me.Owner.Icon
        End If
    End Sub

    Private Sub ListPickerForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing


        'フラグを設定する
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then

            If Me.previousIndex <> Me.ListBox1.SelectedIndex Then

                changeFlag = True

            End If

        End If

    End Sub

End Class
