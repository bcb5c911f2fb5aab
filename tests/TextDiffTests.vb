Public Class TextDiffTests

    ' One "type:file 0 line:file 1 line" string per row after the header row.
    Private Shared Function Rows(ByVal result As String(,)) As String()
        Return Enumerable.Range(1, result.GetUpperBound(1)).Select(Function(i) result(0, i) & ":" & result(1, i) & ":" & result(3, i)).ToArray()
    End Function

    <Fact>
    Public Sub SplitsLinesOnEveryBreakAndDropsTheFinalOne()
        Dim result = Module1.TextDiff("a" & vbCrLf & "b" & vbCr & "c" & vbLf & "d" & vbCrLf, "a" & vbLf & "b" & vbLf & "c" & vbLf & "d")
        Assert.Equal({":1:1", ":2:2", ":3:3", ":4:4"}, Rows(result))
        Assert.Equal({"a", "b", "c", "d"}, Enumerable.Range(1, 4).Select(Function(i) result(2, i)))
        Assert.Equal(0, Module1.TextDiff("", "").GetUpperBound(1))
        Assert.Equal({"追加::1"}, Rows(Module1.TextDiff("", "x" & vbCrLf)))
    End Sub

End Class
