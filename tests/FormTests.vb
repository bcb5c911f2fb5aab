''' <summary>
''' Tests Form1 by clicking its real buttons and reading its list view. Each test instance shows a
''' fresh form and creates its own temporary folder, and Dispose closes the form and deletes the
''' folder. PickFile writes the input lines to that folder as Shift-JIS, then answers the file
''' dialog the button opens from a timer, because the click blocks while the dialog is open. Rows
''' turns the list view into strings for the facts to compare.
''' </summary>
Public Class FormTests
    Implements IDisposable

    Private ReadOnly form As New Form1()
    ''' <summary>
    ''' A random subfolder under the temp path keeps each instance's files apart, and Dispose
    ''' removes it recursively.
    ''' </summary>
    Private ReadOnly folder As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName())

    Public Sub New()
        System.IO.Directory.CreateDirectory(folder)
        ' Showing the form puts it in Application.OpenForms, where the timer tells it apart from
        ' the dialog.
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Close()
        System.IO.Directory.Delete(folder, True)
    End Sub

    ' Clicks the button and answers its file dialog from a timer: with the file that holds these
    ' lines in Shift-JIS, or with Cancel when lines is Nothing.
    Private Sub PickFile(ByVal button As Button, ByVal lines As String())
        Dim path = System.IO.Path.Combine(folder, System.IO.Path.GetRandomFileName())
        ' A line break follows the last line too, so the file ends with a break.
        If lines IsNot Nothing Then System.IO.File.WriteAllText(path, Join(lines, vbCrLf) & vbCrLf, System.Text.Encoding.GetEncoding("SHIFT-JIS"))
        Dim timer As New Timer()
        ' The Tick handler runs on the UI thread while the dialog's modal loop is pumping
        ' messages.
        AddHandler timer.Tick, Sub()
                                   ' Any open form other than the main one is taken as the dialog,
                                   ' and until one appears the tick returns and tries again.
                                   Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot form)
                                   If dialog Is Nothing Then Return
                                   ' Stopping first keeps a later tick from answering the same
                                   ' dialog twice.
                                   timer.Stop()
                                   If lines Is Nothing Then
                                       dialog.CancelButton.PerformClick()
                                   Else
                                       ' The editable combo box is the file name field, and Single
                                       ' throws unless exactly one exists.
                                       dialog.Controls.OfType(Of ComboBox)().Single(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                                       CType(dialog.AcceptButton, Button).PerformClick()
                                   End If
                               End Sub
        timer.Start()
        ' Returns only after the dialog closes, so the timer can be disposed right away.
        button.PerformClick()
        timer.Dispose()
    End Sub

    ' One "No.:status:line 1:text 1:text 2:line 2:cyan" string per row of the list.
    Private Function Rows() As String()
        ' Column 0 is skipped and subitems 1 to 6 are joined, then True or False for a cyan row.
        Return form.ListView1.Items.Cast(Of ListViewItem)().Select(Function(item) String.Join(":", Enumerable.Range(1, 6).Select(Function(i) item.SubItems(i).Text)) & ":" & (item.BackColor = Color.Cyan)).ToArray()
    End Function

    <Fact>
    Public Sub WindowShowsTheListInDetailsWithItsHeadersAndTwoButtons()
        Assert.Equal("テキスト差分表示ツール.NET", form.Text)
        Assert.Equal(View.Details, form.ListView1.View)
        Assert.True(form.ListView1.GridLines)
        ' Skip(1) leaves the first column's header out of the check.
        Assert.Equal({"No.", "状態", "行番号", "ファイル１", "ファイル２", "行番号"}, form.ListView1.Columns.Cast(Of ColumnHeader)().Skip(1).Select(Function(c) c.Text))
        Assert.Equal("ファイル名を指定してテキスト入力１", form.Button1.Text)
        Assert.Equal("ファイル名を指定してテキスト入力２", form.Button2.Text)
    End Sub

    <Fact>
    Public Sub Button1ListsTheShiftJisFileAlone()
        PickFile(form.Button1, {"日本語の一行目です", "二行目の文章です"})
        ' With only one file picked, the file-2 columns stay empty and no row is cyan.
        Assert.Equal({"1::1:日本語の一行目です:::False", "2::2:二行目の文章です:::False"}, Rows())
    End Sub

    <Fact>
    Public Sub Button2ListsBothFilesSideBySideWithTheChangesInCyan()
        PickFile(form.Button1, {"日本語の一行目です", "二行目は消える行です", "三行目は同じ行です", "四行目は変わる行です"})
        PickFile(form.Button2, {"日本語の一行目です", "三行目は同じ行です", "四行目は変わった行です", "五行目を追加しました"})
        Dim expected = {"1::1:日本語の一行目です:日本語の一行目です:1:False",
                        "2:削除:2:二行目は消える行です:::True",
                        "3::3:三行目は同じ行です:三行目は同じ行です:2:False",
                        "4:変更:4:四行目は変わる行です:四行目は変わった行です:3:True",
                        "5:追加:::五行目を追加しました:4:True"}
        Assert.Equal(expected, Rows())
        ' Cancelling the dialog must leave the list unchanged.
        PickFile(form.Button1, Nothing)
        Assert.Equal(expected, Rows())
    End Sub

End Class
