''' <summary>
''' Tests Module1.TextDiff, which returns a two-dimensional array whose second index is the row,
''' with row 0 as a header. The first index selects a column: 0 the change type, 1 and 3 the line
''' numbers in each file, and 2 the text.
''' </summary>
Public Class TextDiffTests

    ' One "type:file 0 line:file 1 line" string per row after the header row.
    Private Shared Function Rows(ByVal result As String(,)) As String()
        ' GetUpperBound(1) is the number of diff rows, because row 0 is the header.
        Return Enumerable.Range(1, result.GetUpperBound(1)).Select(Function(i) result(0, i) & ":" & result(1, i) & ":" & result(3, i)).ToArray()
    End Function

    <Fact>
    Public Sub SplitsLinesOnEveryBreakAndDropsTheFinalOne()
        ' CrLf, Cr and Lf each end a line, and the trailing break adds no empty fifth line.
        Dim result = Module1.TextDiff("a" & vbCrLf & "b" & vbCr & "c" & vbLf & "d" & vbCrLf, "a" & vbLf & "b" & vbLf & "c" & vbLf & "d")
        Assert.Equal({":1:1", ":2:2", ":3:3", ":4:4"}, Rows(result))
        Assert.Equal({"a", "b", "c", "d"}, Enumerable.Range(1, 4).Select(Function(i) result(2, i)))
        ' Two empty texts give only the header row.
        Assert.Equal(0, Module1.TextDiff("", "").GetUpperBound(1))
        Assert.Equal({"追加::1"}, Rows(Module1.TextDiff("", "x" & vbCrLf)))
    End Sub

    <Fact>
    Public Sub TakesTheCheapestCandidateAndWalksBackNoFurtherThanTheConsumedLines()
        Dim file0 = Join({"golf seven", "alpha one", "delta four", "charlie three"}, vbCrLf)
        Dim file1 = Join({"alpha one", "delta four", "charlie three", "charlie three", "charlie three", "alpha one", "echo five"}, vbCrLf)
        Assert.Equal({"削除:1:", ":2:1", ":3:2", ":4:3", "追加::4", "追加::5", "追加::6", "追加::7"}, Rows(Module1.TextDiff(file0, file1)))

        file0 = Join({"alpha one", "alpha one", "fox"}, vbCrLf)
        file1 = Join({"alpha one", "bravo two", "delta four", "golf seven", "alpha one", "golf seven", "alpha one", "fox"}, vbCrLf)
        Assert.Equal({":1:1", "追加::2", "追加::3", "追加::4", ":2:5", "追加::6", "追加::7", ":3:8"}, Rows(Module1.TextDiff(file0, file1)))
    End Sub

End Class
