''' <summary>
''' Lets the user load two text files, each decoded as Shift-JIS into its own field, and shows a
''' line-by-line comparison of them in ListView1. Each button fills one field and then rebuilds the
''' whole list through DiffDsp, so the files can be loaded in either order or replaced. Form1_Load
''' must run first, because DiffDsp fills the seven columns it creates.
''' </summary>
Public Class Form1

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化処理を追加します。

    End Sub

    ''' <summary>
    ''' Texts of the first and second file. Each stays unset until its button loads a file, and
    ''' DiffDsp reads both on every redraw.
    ''' </summary>
    Dim strData0 As String
    Dim strData1 As String

    ''' <summary>
    ''' Column 0 gets width 0 because a ListViewItem's first value is its item text, which DiffDsp
    ''' leaves unset, so the visible data starts at index 1.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' フル行選択とグリッド線を表示するように設定する
        ListView1.FullRowSelect = True
        ListView1.GridLines = True
        ' 詳細表示に設定する
        ListView1.View = System.Windows.Forms.View.Details
        ' カラムヘッダーを作成する
        Dim colHd0 As New ColumnHeader
        Dim colHd1 As New ColumnHeader
        Dim colHd2 As New ColumnHeader
        Dim colHd3 As New ColumnHeader
        Dim colHd4 As New ColumnHeader
        Dim colHd5 As New ColumnHeader
        Dim colHd6 As New ColumnHeader
        ' カラムヘッダーの幅を設定する
        colHd0.Width = 0
        colHd1.Text = "No." : colHd1.Width = 40
        colHd2.Text = "状態" : colHd2.Width = 40
        colHd3.Text = "行番号" : colHd3.Width = 50
        colHd4.Text = "ファイル１" : colHd4.Width = 385
        colHd5.Text = "ファイル２" : colHd5.Width = 385
        colHd6.Text = "行番号" : colHd6.Width = 50
        ' カラムヘッダーを設定する
        Dim Cols() As ColumnHeader = New ColumnHeader() {colHd0, colHd1, colHd2, colHd3, colHd4, colHd5, colHd6}
        ' 追加する
        ListView1.Columns.AddRange(Cols)
    End Sub

    '*****************************
    '*  テキスト入力１
    '*****************************
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        'OpenFileDialog オブジェクトを作成する
        Dim openDialog As New OpenFileDialog() ' ダイアログボックスを作成する

        ' Any file can be picked; the reader below decodes it as Shift-JIS whatever its real
        ' encoding is.
        openDialog.Filter = "すべてのファイル (*.*)|*.*"    ' フィルタを設定する

        If openDialog.ShowDialog() = DialogResult.OK Then

            ' ファイルを開く
            Dim myStream As System.IO.Stream = openDialog.OpenFile()
            Dim myStreamReader As New System.IO.StreamReader(myStream, _
                System.Text.Encoding.GetEncoding("SHIFT-JIS"))

            ' The whole file is held as one string; TextDiff splits it into lines later.
            strData0 = myStreamReader.ReadToEnd()
            myStream.Close()
            myStreamReader.Close()

            ' テキスト差分表示
            Call DiffDsp()

        End If
    End Sub

    '*****************************
    '*  テキスト入力２
    '*****************************
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        'OpenFileDialog オブジェクトを作成する
        Dim openDialog As New OpenFileDialog() ' ダイアログボックスを作成する

        openDialog.Filter = "すべてのファイル (*.*)|*.*"    ' フィルタを設定する

        If openDialog.ShowDialog() = DialogResult.OK Then

            ' ファイルを開く
            Dim myStream As System.IO.Stream = openDialog.OpenFile()
            Dim myStreamReader As New System.IO.StreamReader(myStream, _
                System.Text.Encoding.GetEncoding("SHIFT-JIS"))


            ' Same as the first button, but for the second text.
            strData1 = myStreamReader.ReadToEnd()
            myStream.Close()
            myStreamReader.Close()

            ' テキスト差分表示
            Call DiffDsp()

        End If
    End Sub

    '*****************************
    '* テキスト差分表示
    '*****************************
    Private Sub DiffDsp()
        ' Recomputes the diff and rebuilds the list from scratch. dfxData is indexed (field, row):
        ' field 0 is the status, 1 and 2 are the first text's line number and text, 3 and 4 are
        ' the second text's. Row 0 is a header. The arguments 1, 5 and 10 are TextDiff's run
        ' length, character threshold and candidate limit.
        Dim dfxData(,) As String
        Dim li As Long
        Dim lvItem As ListViewItem

        'Resultが"TYPE","No.","file1","No.","file2"の順に入っているstring型の二次元配列が返ってくるので適当に表示
        dfxData = TextDiffNet.Module1.TextDiff(strData0, strData1, 1, 5, 10, "file0PATH", "file1PATH")

        'ListView1のアイテムを消去する
        ListView1.Items.Clear()

        ' Starts at 1 to skip the header row, so a result with only the header lists nothing.
        For li = 1 To UBound(dfxData, 2)
            ' 項目を追加
            Dim rowTemp(6) As String

            rowTemp(1) = li     ' No.
            rowTemp(2) = ""     ' 状態
            ' The status is shown only when both texts are non-empty, so a single loaded file
            ' lists its lines without any highlighting. An unset field compares equal to "" in VB.
            If (strData0 <> "") And (strData1 <> "") Then
                rowTemp(2) = dfxData(0, li)     ' 状態 "追加","削除","変更"
            End If
            rowTemp(3) = dfxData(1, li)     ' file1 line no.
            rowTemp(4) = dfxData(2, li)     ' file1 text
            ' Fields 3 and 4 are swapped on display so the second file's line number sits at the
            ' right edge, after its text.
            rowTemp(5) = dfxData(4, li)     ' file2 text
            rowTemp(6) = dfxData(3, li)     ' file2 line no.

            lvItem = New ListViewItem(rowTemp)

            ' Added, deleted and changed rows are highlighted; matched rows keep the default
            ' background.
            If rowTemp(2) <> "" Then
                ' 背景色を設定
                lvItem.BackColor = Color.Cyan
            End If

            ' 追加する
            ListView1.Items.Add(lvItem)
        Next
    End Sub

End Class
