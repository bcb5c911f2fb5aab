''' <summary>
''' Computes a line-based diff of two texts as a five-field string table read by Form1.DiffDsp.
''' TextDiff splits each text into a 1-based line array and walks both arrays with the cursors i1
''' and i2. On each pass it asks FitAnalysis for points where identical lines resume and picks the
''' nearest one. It then writes the unmatched gap before that point, writes the matched pair and
''' moves both cursors onto it. A final loop labels every row from which of its cells are filled.
''' </summary>
Module Module1

    ''' <summary>
    ''' Returns Result(field, row). Row 0 is a header. For later rows, fields 1 and 2 hold a
    ''' first-text line number and text, fields 3 and 4 the second text's, and field 0 the label.
    ''' The row is the last dimension because ReDim Preserve can only resize that one. p1 and p2 set
    ''' how many lines and characters a run of identical lines needs to count as a match, and p3
    ''' caps the candidates.
    ''' </summary>
    Public Function TextDiff(ByVal strData0 As String, ByVal strData1 As String, _
                Optional ByVal p1 As Long = 1, Optional ByVal p2 As Long = 5, Optional ByVal p3 As Long = 10, _
                Optional ByVal file0 As String = "file0PATH", Optional ByVal file1 As String = "file1PATH") As String(,)

        'strData0とstrData1はそれぞれ比較したい文字列
        'p1～p3は初期値として1,5,10あたり
        'P1：ず～っと一致するかを判定
        'p2：1行がどのくらい一致すれば同じ行と判定するか
        'p3：あまりに編集点が多い場合にあきらめる点数。

        Dim fdata0() As String
        Dim fdata1() As String
        Dim baseRow As Long
        Dim i, i1, i2, j, k, ls, ld As Long
        Dim Result(4, 0) As String

        ' Line endings become LF, then a leading LF makes element 0 an empty padding line, so real
        ' lines are numbered from 1 and UBound equals the line count. Example: a CRLF b CRLF
        ' becomes LF a LF b LF, which splits to "", a, b, "".
        strData0 = Replace(strData0, vbCrLf, vbLf)
        strData0 = Replace(strData0, vbCr, vbLf)
        strData0 = vbLf & strData0
        fdata0 = Split(strData0, vbLf)
        ' A text that ends with a line break, or is empty, leaves a trailing empty element, which
        ' is dropped; the example above ends with UBound 2.
        If fdata0(UBound(fdata0)) = "" Then
            ReDim Preserve fdata0(UBound(fdata0) - 1)
        End If

        strData1 = Replace(strData1, vbCrLf, vbLf)
        strData1 = Replace(strData1, vbCr, vbLf)
        strData1 = vbLf & strData1
        fdata1 = Split(strData1, vbLf)
        If fdata1(UBound(fdata1)) = "" Then
            ReDim Preserve fdata1(UBound(fdata1) - 1)
        End If

        ' i1 and i2 are the last line of each text already written to Result; 0 means none.
        i1 = 0
        i2 = 0

        Do
            ' Also satisfied when a cursor was moved to the end position, one past the last line.
            If (i1 >= UBound(fdata0)) And (i2 >= UBound(fdata1)) Then Exit Do

            ' 差異解析
            Dim candidates As Collection
            ' Each candidate is a two-element array holding a line in text 0 and a line in text 1,
            ' both past the cursors, where identical lines resume.
            candidates = FitAnalysis(fdata0, fdata1, i1, i2, p1, p2, p3)

            'ファイル末端
            ls = UBound(fdata0) + 1
            ld = UBound(fdata1) + 1

            '両方のファイルでまだ未処理の行がある
            If candidates.Count = 1 Then
                'whileにかからなかった
                ls = candidates(1)(0)
                ld = candidates(1)(1)
            Else
                k = 0

                'whileにかかった
                '違う中で一番短い方を出力する
                For i = 1 To candidates.Count
                    ' The cost is how many lines each cursor would skip; the smallest total wins,
                    ' and the first one found wins a tie. Example: with i1=3 and i2=3, candidates
                    ' (5,4) and (4,7) cost 3 and 5, so (5,4) is chosen. k=0 means nothing has been
                    ' chosen yet; any candidate costs at least 2.
                    j = candidates(i)(0) - i1 + candidates(i)(1) - i2
                    If (k = 0) Or (k > j) Then
                        k = j
                        ls = candidates(i)(0)
                        ld = candidates(i)(1)
                    End If
                Next i

            End If

            ' Moves the match point back while the lines just above it are identical, so the
            ' matched block starts as early as possible. It never reaches the cursors, so ls stays
            ' above i1 and ld above i2, which makes every pass advance.
            If ((ls - 1 - i1) > 0) And ((ld - 1 - i2) > 0) Then
                '最後の行で文字列が一致する行があればそこに戻る
                While ((ls - 1 - i1) > 0) And ((ld - 1 - i2) > 0) And (fdata0(ls - 1) = fdata1(ld - 1))
                    ls = ls - 1
                    ld = ld - 1
                End While
            End If

            ' Both texts have unmatched lines, so they are paired up. Each text-0 line is searched
            ' for an identical text-1 line longer than p2 characters, after k, the last text-1
            ' line used. A hit gives an aligned row and a miss gives a text-0-only row.
            If ((ls - 1 - i1) > 0) And ((ld - 1 - i2) > 0) Then
                ' 違いの出力
                baseRow = UBound(Result, 2)
                k = i2
                For i = i1 + 1 To ls - 1
                    For j = k + 1 To ld - 1
                        If Len(fdata0(i)) > p2 And fdata0(i) = fdata1(j) Then
                            ' i1 is reused as a counter here and reset to ls before the next pass.
                            ' File 1 lines before the match fill rows after baseRow beside file 0
                            ' lines already there; rows are added only when those run out.
                            For i1 = k + 1 To j - 1
                                If UBound(Result, 2) < baseRow + i1 - k Then
                                    ReDim Preserve Result(4, UBound(Result, 2) + 1)
                                End If
                                Result(3, baseRow + i1 - k) = i1
                                Result(4, baseRow + i1 - k) = fdata1(i1)
                            Next i1
                            ' Example: gap lines B, A against X, Y, A, with A longer than p2. B
                            ' gets its own row, then X fills B's row, Y a new row, and A/A follows
                            ' on the next row.
                            ReDim Preserve Result(4, UBound(Result, 2) + 1)
                            Result(1, UBound(Result, 2)) = i
                            Result(2, UBound(Result, 2)) = fdata0(i)
                            Result(3, UBound(Result, 2)) = j
                            Result(4, UBound(Result, 2)) = fdata1(j)
                            baseRow = UBound(Result, 2)
                            k = j
                            Exit For
                        End If
                    Next j
                    ' The j loop ran out without a hit, leaving j past ld - 1, so this text-0 line
                    ' gets a row of its own.
                    If j > ld - 1 Then
                        ReDim Preserve Result(4, UBound(Result, 2) + 1)
                        Result(1, UBound(Result, 2)) = i
                        Result(2, UBound(Result, 2)) = fdata0(i)
                    End If
                Next i
                ' Text-1 lines after the last hit fill the remaining text-0-only rows, then new
                ' rows.
                For i = k + 1 To ld - 1
                    If UBound(Result, 2) < baseRow + i - k Then
                        ReDim Preserve Result(4, UBound(Result, 2) + 1)
                    End If
                    Result(3, baseRow + i - k) = i
                    Result(4, baseRow + i - k) = fdata1(i)
                Next i
            Else
                ' Only text 0 has skipped lines, so each gets its own row; the branch below does
                ' the same for text-1 lines only. The field-0 tags set in both are replaced by the
                ' labelling loop at the end.
                If ((ls - 1 - i1) > 0) And ((ld - 1 - i2) <= 0) Then
                    For i = i1 + 1 To ls - 1
                        ReDim Preserve Result(4, UBound(Result, 2) + 1)
                        Result(0, UBound(Result, 2)) = "DEL"
                        Result(1, UBound(Result, 2)) = i
                        Result(2, UBound(Result, 2)) = fdata0(i)
                    Next i
                Else
                    If ((ls - 1 - i1) <= 0) And ((ld - 1 - i2) > 0) Then
                        For i = i2 + 1 To ld - 1
                            ReDim Preserve Result(4, UBound(Result, 2) + 1)
                            Result(0, UBound(Result, 2)) = "ADD"
                            Result(3, UBound(Result, 2)) = i
                            Result(4, UBound(Result, 2)) = fdata1(i)
                        Next i
                    End If
                End If
            End If

            ' The match point itself becomes one row unless either side is an end position.
            If (ls <= UBound(fdata0)) And (ld <= UBound(fdata1)) Then
                ReDim Preserve Result(4, UBound(Result, 2) + 1)
                Result(1, UBound(Result, 2)) = ls
                Result(2, UBound(Result, 2)) = fdata0(ls)
                Result(3, UBound(Result, 2)) = ld
                Result(4, UBound(Result, 2)) = fdata1(ld)
            End If

            ' Both cursors move onto the match point, and DoEvents keeps the form responsive on
            ' long inputs.
            i1 = ls
            i2 = ld
            Application.DoEvents()

        Loop

        '行が一致する場合の判定
        Result(0, 0) = "TYPE"
        Result(1, 0) = "NO."
        Result(2, 0) = file0
        Result(3, 0) = "NO."
        Result(4, 0) = file1

        '追加箇所分ループ
        For i = 1 To UBound(Result, 2)
            Result(0, i) = ""
            If Result(1, i) = "" Then
                Result(0, i) = "追加"
            Else
                If Result(3, i) = "" Then
                    Result(0, i) = "削除"
                Else
                    If Result(2, i) <> Result(4, i) Then
                        Result(0, i) = "変更"
                    End If
                End If
            End If
        Next i

        Return Result
    End Function

    ''' <summary>
    ''' Finds points after the cursors sumi0 and sumi1 where both texts resume identically. It
    ''' returns the next pair alone if those lines already match, and only the end position if
    ''' either text has nothing left. Otherwise a run from (i, j) counts once it reaches p1 lines
    ''' and p2 characters. The scan goes row by row up to p3 candidates, then column by column up to
    ''' 2*p3 in total.
    ''' </summary>
    Private Function FitAnalysis(ByRef fdata0() As String, ByRef fdata1() As String, _
         ByVal sumi0 As Long, ByVal sumi1 As Long, _
         ByVal p1 As Long, ByVal p2 As Long, ByVal p3 As Long) As Collection
        Dim FData(1) As Object
        Dim i, j, k As Long, str As String
        Dim candidates As Collection
        Dim DiffFlg As Boolean

        ' The end position, one past each last line, is what gets returned when either text has no
        ' lines after its cursor and the loops below change nothing.
        FData(0) = UBound(fdata0) + 1
        FData(1) = UBound(fdata1) + 1

        candidates = New Collection
        '一致したと思われる行に印
        candidates.Add(FData)

        '取り合えず１行目が一致する
        DiffFlg = False
        For i = sumi0 + 1 To UBound(fdata0)
            For j = sumi1 + 1 To UBound(fdata1)

                ' Only the very first pair compared goes through the Else branch: it either keeps
                ' that single match or empties the collection and switches to the run search.
                If DiffFlg Then

                    ' 位置の一致
                    str = ""
                    ' Compares the run from (i, j) for up to 100 lines. It stops on a mismatch, at
                    ' either text's end, or once k reaches p1-1 with str at least p2 characters;
                    ' str only grows while shorter than p2. Example with p1=1 and p2=5: lines ab,
                    ' cd, ef give lengths 2, 4, 6, so the run stops at k=2.
                    For k = 0 To 99

                        If (i + k) > UBound(fdata0) Then
                            Exit For

                        ElseIf (j + k) > UBound(fdata1) Then
                            Exit For

                        ElseIf fdata0(i + k) <> fdata1(j + k) Then
                            Exit For

                        Else
                            If Len(str) < p2 Then
                                str = str & fdata0(i + k)
                            End If
                        End If
                        '同じ行とみなされると印をつける
                        If (k >= p1 - 1) And (Len(str) >= p2) Then
                            Exit For
                        End If
                    Next k

                    ' The exit reason is read back from k: running off either text ends this row's
                    ' scan, and an equal pair at i+k records (i, j). A clone is stored because
                    ' FData is overwritten for the next candidate.
                    If (i + k) > UBound(fdata0) Then
                        Exit For

                    ElseIf (j + k) > UBound(fdata1) Then
                        Exit For

                    ElseIf fdata0(i + k) = fdata1(j + k) Then
                        '一致したと思われる行に印
                        FData(0) = i
                        FData(1) = j
                        candidates.Add(FData.Clone())
                        If candidates.Count >= p3 Then
                            Exit For
                        End If
                    End If

                Else
                    'DiffFlag=Falseの時
                    candidates = New Collection
                    If fdata0(i) = fdata1(j) Then
                        FData(0) = i
                        FData(1) = j
                        candidates.Add(FData)
                        Exit For
                    End If
                    DiffFlg = True
                End If
            Next j

            ' 末端判定
            If (i <= UBound(fdata0)) And (j <= UBound(fdata1)) Then
                If fdata0(i) = fdata1(j) Then
                    Exit For
                End If
            End If
            If candidates.Count >= p3 Then
                Exit For
            End If
        Next i
        ' Second pass with the loops swapped, so runs further down text 1 are tried against all of
        ' text 0. It adds to the same collection up to 2*p3 entries, and a pair found in both
        ' passes is stored twice.
        If DiffFlg Then
            'DiffFlg=Trueの時
            For j = sumi1 + 1 To UBound(fdata1)
                For i = sumi0 + 1 To UBound(fdata0)

                    ' 位置の一致
                    str = ""
                    For k = 0 To 99

                        If (i + k) > UBound(fdata0) Then
                            Exit For

                        ElseIf (j + k) > UBound(fdata1) Then
                            Exit For

                        ElseIf fdata0(i + k) <> fdata1(j + k) Then
                            Exit For

                        Else
                            If Len(str) < p2 Then
                                str = str & fdata0(i + k)
                            End If
                        End If
                        '同じ行とみなされると印をつける
                        If (k >= p1 - 1) And (Len(str) >= p2) Then
                            Exit For
                        End If

                    Next k

                    If (i + k) > UBound(fdata0) Then
                        Exit For

                    ElseIf (j + k) > UBound(fdata1) Then
                        Exit For

                    ElseIf fdata0(i + k) = fdata1(j + k) Then
                        '一致したと思われる行に印
                        FData(0) = i
                        FData(1) = j
                        candidates.Add(FData.Clone())
                        If candidates.Count >= p3 * 2 Then
                            Exit For
                        End If
                    End If
                Next i
                If candidates.Count >= p3 * 2 Then
                    Exit For
                End If
            Next j
        End If

        Return candidates

    End Function
End Module
