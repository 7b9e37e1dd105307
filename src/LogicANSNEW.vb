' Solves a nonogram-style grid on a BackgroundWorker. The caller sets column clues (NumData index
' 0), row clues (index 1) and a start grid (NotTable), then calls Start, and reads LogicANS,
' LogicANSFlag and CountSum after LogicANSFinish fires. Computer packs the clues into XH/YH and
' copies the start grid into the bordered work grid WK. It then runs line solving (kasane),
' single-cell probing (hairi1D, hairi2D) and a recursive search (backtrack). All of these share
' WK, in which 0 is unknown, 1 is empty, 2 is part of a block and 3 is the border, along with the
' undo trail SY/SX/PS.
Imports System.ComponentModel

Public Class LogicANSNEW

    Implements IDisposable

    Private WithEvents BackgroundWorker1 As New System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' Raised from RunWorkerCompleted with Nothing for both arguments, whether Computer returned
    ''' normally or threw; the result properties are only meaningful after it.
    ''' </summary>
    Public Event LogicANSFinish(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Returns a new array: index 0 is the sum of all column clue numbers and index 1 the sum of
    ''' all row clue numbers, both 0 until Computer has run.
    ''' </summary>
    Public ReadOnly Property CountSum() As Integer()

        Get
            Dim cnt(1) As Integer
            cnt(0) = cnt1
            cnt(1) = cnt2
            Return cnt
        End Get
    End Property

    ''' <summary>
    ''' Index 0 holds the column clues and index 1 the row clues, each indexed (line, slot); zero
    ''' slots are skipped. If this is never set, Computer stops with mode 6.
    ''' </summary>
    Public WriteOnly Property NumData() As NumEstimate()(,)
        Set(ByVal value As NumEstimate()(,))
            _NumData = value
        End Set
    End Property

    ''' <summary>
    ''' Seeds both WK and TB, indexed (row, column), so it must be set before Start and cover at
    ''' least rows × columns.
    ''' </summary>
    Public WriteOnly Property NotTable() As Integer(,)
        Set(ByVal value As Integer(,))
            _NotTable = value
        End Set
    End Property

    ''' <summary>
    ''' TB starts as the start grid and is overwritten by the first complete fill that backtrack
    ''' records; a cell where a later fill disagreed has 2 added, giving 3 or 4.
    ''' </summary>
    Public ReadOnly Property LogicANS() As Integer(,)

        Get
            Return TB

        End Get
    End Property

    ''' <summary>
    ''' 0 before Computer runs, 6 with no clue data, 5 when the column and row sums differ, 3 on
    ''' contradiction or no recorded fill, 2 with one fill (CT 1), and 4 once a differing fill was
    ''' found (CT 2).
    ''' </summary>
    Public ReadOnly Property LogicANSFlag() As Integer

        Get
            Return mode

        End Get
    End Property

    Dim _NumData As NumEstimate()(,)
    Dim _NotTable(,) As Integer

    Private XX(,) As NumEstimate
    Private YY(,) As NumEstimate

    Private TB(,) As Integer
    ''' <summary>
    ''' Clues packed from slot 1 in their original order, with XHn/YHn giving their counts. Slot 0
    ''' and every slot past the count stay 0, and kasane and the Set functions use that as a
    ''' zero-length block.
    ''' </summary>
    Private YH(,), XH(,) As Integer
    Private YHn(), XHn() As Integer
    ''' <summary>
    ''' Padded by one cell on every side and filled with 3 there, so edge lookups such as WK(y, x +
    ''' 1) or WK(y - 1, x) stay in range.
    ''' </summary>
    Private WK(,) As Integer

    ''' <summary>
    ''' Line state: 0 means the line needs line solving, 1 means kasane has solved it, and 2 means
    ''' hairi1D has probed it. SetMark puts a changed cell's column and row back to 0.
    ''' </summary>
    Private OPX(), OPY() As Integer
    ''' <summary>
    ''' Undo trail of cells changed by SetMark; callers save PS and pop back to it, resetting those
    ''' cells to 0. Only cells that were 0 are pushed, so rows × columns entries suffice.
    ''' </summary>
    Private SY(), SX() As Integer
    Private PS As Integer
    ''' <summary>
    ''' posL/posU hold each block's last cell in its earliest placement, and posR/posD hold each
    ''' block's first cell in its latest placement. Index 0 and count+1 act as sentinels.
    ''' </summary>
    Private posL(), posR(), posU(), posD() As Integer
    ''' <summary>
    ''' Last row and column that have any nonzero clue; all solving is limited to 1..YL by 1..XL.
    ''' </summary>
    Private YL, XL As Integer
    ''' <summary>
    ''' Number of distinct fills seen by record, capped at 2.
    ''' </summary>
    Private CT As Integer
    Private mode As Integer = 0
    Private cnt1, cnt2 As Integer

    Public Sub Start()

        ' RunWorkerAsync throws while the worker is still busy, so Start must not be called again
        ' before LogicANSFinish.
        BackgroundWorker1.RunWorkerAsync()

    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        '重いためスレッドをつくる

        Call Computer()

    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        'スレッドの終了

        RaiseEvent LogicANSFinish(Nothing, Nothing)

    End Sub

    Private Sub Computer()

        If _NumData Is Nothing Then
            mode = 6
            Exit Sub
        End If

        XX = _NumData(0)
        YY = _NumData(1)


        ' The packed arrays get one extra line and extra slots so indices can start at 1 and slot
        ' count+1 reads as 0.
        ReDim TB(YY.GetLength(0) - 1, XX.GetLength(0) - 1)

        ReDim XH(XX.GetLength(0), XX.GetLength(1) + 1)
        ReDim YH(YY.GetLength(0), YY.GetLength(1) + 1)
        ReDim XHn(XX.GetLength(0))
        ReDim YHn(YY.GetLength(0))

        ReDim WK(YY.GetLength(0) + 1, XX.GetLength(0) + 1)

        ReDim OPX(XX.GetLength(0))
        ReDim OPY(YY.GetLength(0))
        ReDim SY(YY.GetLength(0) * XX.GetLength(0) - 1)
        ReDim SX(YY.GetLength(0) * XX.GetLength(0) - 1)
        ReDim posL(XX.GetLength(0) + 1)
        ReDim posR(XX.GetLength(0) + 1)
        ReDim posU(YY.GetLength(0) + 1)
        ReDim posD(YY.GetLength(0) + 1)
        PS = 0

        YL = 0
        XL = 0

        CT = 0
        Dim x, y As Integer

        ' Filling everything with 3 first leaves only the border at 3 once the inner cells are
        ' copied in.
        For y = 0 To YY.GetLength(0) + 1
            For x = 0 To XX.GetLength(0) + 1
                WK(y, x) = 3
            Next x
        Next y

        For y = 1 To YY.GetLength(0)
            For x = 1 To XX.GetLength(0)
                WK(y, x) = _NotTable(y - 1, x - 1)
                TB(y - 1, x - 1) = _NotTable(y - 1, x - 1)
            Next x
        Next y


        ' Each column's nonzero clues are packed in order; for example, slots (0, 3, 0, 1) give XH
        ' = 3, 1 and XHn = 2. XL ends as the last column holding any clue.
        For x = 0 To XX.GetLength(0) - 1
            OPX(x + 1) = 0
            XH(x + 1, 0) = 0
            y = 1
            For i = 0 To XX.GetLength(1) - 1
                If XX(x, i).Num <> 0 Then
                    XH(x + 1, y) = XX(x, i).Num
                    y = y + 1
                    XL = x + 1
                End If
            Next i
            XHn(x + 1) = y - 1
            ' Starts at the first unused slot and zeroes the rest.
            For y = y To XX.GetLength(1)
                XH(x + 1, y) = 0
            Next y
        Next x

        For y = 0 To YY.GetLength(0) - 1
            OPY(y + 1) = 0
            YH(y + 1, 0) = 0
            x = 1
            For i = 0 To YY.GetLength(1) - 1
                If YY(y, i).Num <> 0 Then
                    YH(y + 1, x) = YY(y, i).Num
                    x = x + 1
                    YL = y + 1
                End If
            Next i
            YHn(y + 1) = x - 1
            For x = x To YY.GetLength(1)
                YH(y + 1, x) = 0
            Next x
        Next y

        ' Both sums count filled cells, once by columns and once by rows, so no fill can exist
        ' unless they match.
        cnt1 = Me.count(XH)
        cnt2 = Me.count(YH)

        If cnt1 = cnt2 Then

            ' And does not short-circuit, so hairi2D runs even when hairi1D has already returned
            ' 1.
            If (hairi1D() = 0 And hairi2D() = 0) Then
                backtrack()

                Select Case CT
                    Case 0
                        mode = 3
                    Case 1
                        mode = 2
                    Case 2
                        mode = 4
                End Select
            Else
                mode = 3
            End If
        Else
            mode = 5
        End If
    End Sub

    ''' <summary>
    ''' Adds every entry; the zero slots contribute nothing. The array is not modified.
    ''' </summary>
    Private Function count(ByRef data(,) As Integer) As Integer

        Dim sum As Integer = 0
        For y As Integer = 0 To data.GetLength(0) - 1
            For x As Integer = 0 To data.GetLength(1) - 1
                sum = sum + data(y, x)
            Next x
        Next y

        Return sum

    End Function

    ''' <summary>
    ''' Called by backtrack when no cell is left to branch on. The first call copies WK into TB.
    ''' Later calls add 2 to each cell still below 3 that disagrees with WK, which also sets CT to
    ''' 2; such cells are then skipped by further branching.
    ''' </summary>
    Private Sub record()

        Dim x, y As Integer

        If CT = 0 Then
            For y = 1 To YL
                For x = 1 To XL
                    TB(y - 1, x - 1) = WK(y, x)
                Next x
            Next y
            CT = 1
        Else
            For y = 1 To YL
                For x = 1 To XL
                    If TB(y - 1, x - 1) < 3 Then
                        If TB(y - 1, x - 1) <> WK(y, x) Then
                            TB(y - 1, x - 1) = TB(y - 1, x - 1) + 2
                            CT = 2
                        End If
                    End If
                Next x
            Next y
        End If

    End Sub

    ''' <summary>
    ''' Changes made through SetMark are undoable through the trail, and marking the column and row
    ''' 0 makes kasane rescan both lines.
    ''' </summary>
    Private Sub SetMark(ByVal x As Integer, ByVal y As Integer, ByVal n As Integer)

        WK(y, x) = n
        OPX(x) = 0
        OPY(y) = 0
        SY(PS) = y
        SX(PS) = x
        PS = PS + 1

    End Sub

    ''' <summary>
    ''' Pushes row y's blocks as far left as WK allows, storing each block's last cell in posL, and
    ''' returns 1 when the row cannot be filled. For example, with XL = 5, one clue of 3 and an
    ''' unknown row, xe = 3, nothing blocks it, and posL(1) = 3.
    ''' </summary>
    Private Function LeftSet(ByVal y As Integer) As Integer

        Dim cnt As Integer = YHn(y)
        Dim chk As Integer
        Dim x As Integer
        Dim pn As Integer

        ' x ends on the rightmost 2 in the row, or 0 when there is none.
        x = XL
        While x >= 1
            If WK(y, x) = 2 Then
                Exit While
            End If
            x = x - 1
        End While

        ' A row without clues is consistent only if it holds no 2.
        If cnt = 0 Then
            If x > 0 Then
                Return 1
            Else
                Return 0
            End If
        End If

        posL(0) = 0
        pn = 1

        Dim xe As Integer = YH(y, pn)
        While pn <= cnt
            If xe > XL Then
                Return 1
            End If
            ' The last block must reach the rightmost 2. An earlier block may not end next to a 2,
            ' so it grows over any run of 2 that follows it.
            If pn = cnt Then
                If xe < x Then
                    xe = x
                End If
            Else
                While WK(y, xe + 1) = 2
                    xe = xe + 1
                End While
            End If

            ' xs is the cell just before the block's first cell.
            Dim xs As Integer = xe - YH(y, pn)

            Dim pos As Integer = posL(pn - 1)
            chk = 0
            Dim i As Integer
            ' A 1 inside the block forces the block to start just after that cell.
            For i = xe To xs + 1 Step -1
                If WK(y, i) = 1 Then
                    xe = i + YH(y, pn)
                    xs = i
                    chk = 1
                    Exit For
                End If
            Next i
            ' A 2 left between the previous block's end and this block can only belong to an
            ' earlier block, so pn steps back and that block must now end at i. With no earlier
            ' block, the row is impossible.
            For i = xs To pos + 1 Step -1
                If WK(y, i) = 2 Then
                    pn = pn - 1
                    If pn = 0 Then
                        Return 1
                    End If
                    xe = i
                    chk = 1
                    Exit For
                End If
            Next i

            ' The placement stands, and the next block ends one gap plus its length later. Because
            ' slot count+1 is 0, the loop stops after the last block.
            If chk = 0 Then
                posL(pn) = xe
                pn = pn + 1
                xe = xe + YH(y, pn) + 1

            End If

        End While

        Return 0

    End Function

    ''' <summary>
    ''' Mirror of LeftSet, working from the last block back and storing each block's first cell in
    ''' posR. It never reports a contradiction; kasane calls it only after LeftSet returned 0 for
    ''' the row. With XL = 5 and a clue of 3, posR(1) = 3.
    ''' </summary>
    Private Sub RightSet(ByVal y As Integer)

        Dim cnt As Integer = YHn(y)
        Dim chk As Integer
        Dim x As Integer
        Dim pn As Integer

        ' Sentinel so that the scan for a 2 after the last block stops at XL.
        posR(cnt + 1) = XL + 1

        ' x ends on the leftmost 2, or XL + 1 when there is none; the first block must start at or
        ' before it.
        x = 1
        While x <= XL
            If WK(y, x) = 2 Then
                Exit While
            End If
            x = x + 1
        End While

        pn = cnt
        Dim xs As Integer = XL - YH(y, pn) + 1

        While pn > 0

            If pn = 1 Then
                If x < xs Then
                    xs = x
                End If
            Else
                While WK(y, xs - 1) = 2
                    xs = xs - 1
                End While
            End If

            Dim pos As Integer = xs + YH(y, pn)
            Dim ll As Integer = posR(pn + 1)


            chk = 0
            Dim i As Integer
            For i = xs To pos - 1
                If WK(y, i) = 1 Then
                    xs = i - YH(y, pn)
                    pos = i
                    chk = 1
                    Exit For
                End If
            Next i
            ' A 2 between this block and the next one must be covered by the next block, so pn
            ' moves forward and that block must start at i.
            For i = pos To ll - 1
                If WK(y, i) = 2 Then
                    pn = pn + 1
                    xs = i
                    chk = 1
                    Exit For
                End If
            Next i

            If chk = 0 Then
                posR(pn) = xs
                pn = pn - 1
                xs = xs - (YH(y, pn) + 1)
            End If

        End While

    End Sub

    ''' <summary>
    ''' Column counterpart of LeftSet on WK(., x): it fills posU with each block's earliest end and
    ''' returns 1 on contradiction.
    ''' </summary>
    Private Function UpSet(ByVal x As Integer) As Integer

        Dim cnt As Integer = XHn(x)
        Dim chk As Integer
        Dim y As Integer
        Dim pn As Integer

        posU(0) = 0

        y = YL
        While y >= 1
            If WK(y, x) = 2 Then
                Exit While
            End If
            y = y - 1
        End While

        If cnt = 0 Then
            If y > 0 Then
                Return 1
            Else
                Return 0
            End If
        End If

        pn = 1
        Dim ye As Integer = XH(x, pn)
        While pn <= cnt
            If ye > YL Then
                Return 1
            End If
            If pn = cnt Then

                If ye < y Then
                    ye = y
                End If

            Else
                While WK(ye + 1, x) = 2
                    ye = ye + 1
                End While
            End If

            Dim pos As Integer = ye - XH(x, pn)
            Dim ll As Integer = posU(pn - 1)


            chk = 0
            Dim i As Integer
            For i = ye To pos + 1 Step -1
                If WK(i, x) = 1 Then
                    ye = i + XH(x, pn)
                    pos = i
                    chk = 1
                    Exit For
                End If
            Next i
            For i = pos To ll + 1 Step -1
                If WK(i, x) = 2 Then
                    pn = pn - 1
                    If pn = 0 Then
                        Return 1
                    End If
                    ye = i
                    chk = 1
                    Exit For
                End If
            Next i

            If chk = 0 Then
                posU(pn) = ye
                pn = pn + 1
                ye = ye + (XH(x, pn) + 1)
            End If

        End While

        Return 0

    End Function

    ''' <summary>
    ''' Column counterpart of RightSet, filling posD; kasane calls it only after UpSet returned 0.
    ''' </summary>
    Private Sub DownSet(ByVal x As Integer)

        Dim cnt As Integer = XHn(x)
        Dim chk As Integer
        Dim y As Integer
        Dim pn As Integer

        posD(cnt + 1) = YL + 1

        y = 1
        While y <= YL
            If WK(y, x) = 2 Then
                Exit While
            End If
            y = y + 1
        End While

        pn = cnt
        Dim ys As Integer = YL - XH(x, pn) + 1

        While pn > 0

            If pn = 1 Then
                If y < ys Then
                    ys = y
                End If
            Else
                While WK(ys - 1, x) = 2
                    ys = ys - 1
                End While
            End If

            Dim pos As Integer = ys + XH(x, pn)
            Dim ll As Integer = posD(pn + 1)


            chk = 0
            Dim i As Integer
            For i = ys To pos - 1
                If WK(i, x) = 1 Then
                    ys = i - XH(x, pn)
                    pos = i
                    chk = 1
                    Exit For
                End If
            Next i
            For i = pos To ll - 1
                If WK(i, x) = 2 Then
                    pn = pn + 1
                    ys = i
                    chk = 1
                    Exit For
                End If
            Next i

            If chk = 0 Then
                posD(pn) = ys
                pn = pn - 1
                ys = ys - (XH(x, pn) + 1)
            End If

        End While

    End Sub

    ''' <summary>
    ''' Line solving to a fixed point. Each dirty column and then each dirty row gets its earliest
    ''' and latest placements; cells covered by the same block in both become 2, and cells no block
    ''' can reach become 1. Because SetMark dirties the crossing lines, the pass repeats until
    ''' nothing changes. It returns 1 as soon as UpSet or LeftSet rejects a line.
    ''' </summary>
    Private Function kasane() As Integer

        Dim chk As Integer

        Do

            chk = 0
            Dim x, y, n, c, cnt As Integer

            For x = 1 To XL
                If OPX(x) = 0 Then
                    If UpSet(x) = 1 Then
                        Return 1
                    End If
                    Call DownSet(x)
                    cnt = XHn(x)
                    For n = 1 To cnt
                        Dim y1 As Integer = posD(n)
                        Dim y2 As Integer = posU(n)
                        ' From block n's latest start to its earliest end, every placement covers
                        ' the cell; for a length of 5 with a clue of 3, only cell 3 qualifies.
                        For y = y1 To y2
                            If WK(y, x) = 0 Then
                                Call SetMark(x, y, 2)
                                chk = 1
                            End If
                        Next
                    Next

                    ' Sentinels make gap 0 cover the cells before the first block and gap cnt the
                    ' cells after the last. Gap n runs from the cell after block n's latest end to
                    ' the cell before block n+1's earliest start. With no clues, the whole column
                    ' becomes 1.
                    posD(0) = 1
                    posU(cnt + 1) = YL
                    c = 0
                    For n = 0 To cnt
                        c = c + 1
                        Dim y1 As Integer = posD(n) + XH(x, n)
                        Dim y2 As Integer = posU(c) - XH(x, c)
                        For y = y1 To y2
                            If WK(y, x) = 0 Then
                                Call SetMark(x, y, 1)
                                chk = 1
                            End If
                        Next
                    Next
                    OPX(x) = 1
                End If
            Next

            For y = 1 To YL
                If OPY(y) = 0 Then
                    If LeftSet(y) = 1 Then
                        Return 1
                    End If
                    Call RightSet(y)
                    cnt = YHn(y)
                    For n = 1 To cnt
                        Dim x1 As Integer = posR(n)
                        Dim x2 As Integer = posL(n)
                        For x = x1 To x2
                            If WK(y, x) = 0 Then
                                Call SetMark(x, y, 2)
                                chk = 1
                            End If
                        Next
                    Next

                    posR(0) = 1
                    posL(cnt + 1) = XL
                    c = 0
                    For n = 0 To cnt
                        c = c + 1
                        Dim x1 As Integer = posR(n) + YH(y, n)
                        Dim x2 As Integer = posL(c) - YH(y, c)
                        For x = x1 To x2
                            If WK(y, x) = 0 Then
                                Call SetMark(x, y, 1)
                                chk = 1
                            End If
                        Next
                    Next
                    OPY(y) = 1
                End If
            Next
        Loop While chk = 1
        Return 0

    End Function

    ''' <summary>
    ''' Runs kasane, then probes each unknown cell of a line that is already solved (state 1) as 1
    ''' and as 2, letting UpSet or LeftSet judge that one line. If both values fail it returns 1,
    ''' and if one fails the other is set through SetMark. The first line that produces a change
    ''' restarts the loop at kasane. It returns 0 once no line changes.
    ''' </summary>
    Private Function hairi1D() As Integer


        Do
            Dim chk As Integer = 0

            If kasane() = 1 Then
                Return 1
            End If

            Dim ru, rd As Integer
            Dim x, y As Integer
            For x = 1 To XL
                If OPX(x) = 1 Then
                    For y = 1 To YL
                        If WK(y, x) = 0 Then
                            ' ru is the verdict with the cell empty and rd the verdict with it
                            ' filled; the cell is back at 0 before either is acted on.
                            WK(y, x) = 1
                            ru = UpSet(x)
                            WK(y, x) = 2
                            rd = UpSet(x)
                            WK(y, x) = 0
                            If ru = 1 And rd = 1 Then
                                Return 1
                            End If
                            If rd = 1 Then
                                Call SetMark(x, y, 1)
                                chk = 1
                            ElseIf ru = 1 Then
                                Call SetMark(x, y, 2)
                                chk = 1
                            End If
                        End If
                    Next
                    ' State 2 keeps both kasane and this probe off the column until SetMark
                    ' dirties it again.
                    OPX(x) = 2
                    If chk = 1 Then
                        Exit For
                    End If
                End If
            Next

            If chk <> 1 Then

                For y = 1 To YL
                    If OPY(y) = 1 Then
                        For x = 1 To XL
                            If WK(y, x) = 0 Then
                                WK(y, x) = 1
                                ru = LeftSet(y)
                                WK(y, x) = 2
                                rd = LeftSet(y)
                                WK(y, x) = 0
                                If ru = 1 And rd = 1 Then
                                    Return 1
                                End If
                                If rd = 1 Then
                                    Call SetMark(x, y, 1)
                                    chk = 1
                                ElseIf ru = 1 Then
                                    Call SetMark(x, y, 2)
                                    chk = 1
                                End If
                            End If
                        Next
                        OPY(y) = 2
                        If chk = 1 Then
                            Exit For
                        End If
                    End If
                Next

                If chk <> 1 Then
                    Exit Do
                End If
            End If

        Loop

        Return 0

    End Function

    ''' <summary>
    ''' Recursive search. hairi1D propagates first; then the first unknown cell in row order whose
    ''' TB entry is below 3 is tried as 1 and then 2. With no such cell left the fill goes to
    ''' record, and a contradiction ends the branch. Every SetMark since entry is undone on the way
    ''' out, so the caller sees WK unchanged.
    ''' </summary>
    Private Sub backtrack()

        Dim savedPS As Integer = PS
        Dim x_, y_ As Integer
        Dim n As Integer
        If hairi1D() = 0 Then
            ' x_ walks rows and y_ walks columns. After an Exit For, y_ <= XL; x_ > YL means no
            ' cell qualified.
            For x_ = 1 To YL
                For y_ = 1 To XL
                    If WK(x_, y_) = 0 Then
                        If TB(x_ - 1, y_ - 1) < 3 Then
                            Exit For
                        End If
                    End If
                Next y_
                If y_ <= XL Then
                    Exit For
                End If
            Next x_

            If x_ > YL Then
                Call record()
            Else
                For n = 1 To 2
                    ' The branch cell is set directly rather than through SetMark, so it is not on
                    ' the trail and is reset by hand. Its column and row are dirtied so that
                    ' kasane rechecks them.
                    WK(x_, y_) = n
                    OPX(y_) = 0
                    OPY(x_) = 0
                    Call backtrack()
                    WK(x_, y_) = 0
                Next n
            End If

        End If
        Do While PS > savedPS
            PS = PS - 1
            WK(SY(PS), SX(PS)) = 0
        Loop

    End Sub

    ''' <summary>
    ''' Two-level probing. Each unknown cell next to a decided cell or the border is tried as 2,
    ''' hairi1D propagates across the whole grid, and the trail is unwound; a contradiction proves
    ''' the cell is 1, which is then set and propagated for real. Otherwise the same test is made
    ''' with 1. Any fixed cell restarts the scan, and it returns 1 if a forced value itself
    ''' contradicts.
    ''' </summary>
    Private Function hairi2D() As Integer

        Dim chk As Integer = 1

        Do While chk = 1
            chk = 0
            Dim x, y As Integer
            Dim savedPS, h1 As Integer


            For y = 1 To YL
                For x = 1 To XL

                    If WK(y, x) = 0 Then
                        ' The border holds 3, so cells in row 1 or column 1 always qualify.
                        If WK(y - 1, x) <> 0 Or WK(y + 1, x) <> 0 Or WK(y, x - 1) <> 0 Or WK(y, x + 1) <> 0 Then
                            savedPS = PS
                            Call SetMark(x, y, 2)
                            h1 = hairi1D()
                            ' Undoes the trial value and everything hairi1D set after it.
                            Do While PS > savedPS
                                PS = PS - 1
                                WK(SY(PS), SX(PS)) = 0
                            Loop
                            If h1 = 1 Then
                                Call SetMark(x, y, 1)
                                If hairi1D() = 1 Then
                                    Return 1
                                End If
                                chk = 1
                            Else
                                savedPS = PS
                                Call SetMark(x, y, 1)
                                h1 = hairi1D()
                                Do While PS > savedPS
                                    PS = PS - 1
                                    WK(SY(PS), SX(PS)) = 0
                                Loop
                                If h1 = 1 Then
                                    Call SetMark(x, y, 2)
                                    If hairi1D() = 1 Then
                                        Return 1
                                    End If
                                    chk = 1
                                End If
                            End If
                        End If
                    End If

                Next x
            Next y

        Loop

        Return 0

    End Function

#Region " IDisposable Support "

    Private disposedValue As Boolean = False        ' 重複する呼び出しを検出するには

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The worker is disposed only when called through Dispose(); afterwards disposedValue
        ' makes every later call do nothing.
        If Not Me.disposedValue Then
            If disposing Then
                BackgroundWorker1.Dispose()
            End If

        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Visual Basic によって追加されたコード。正しく実行するために変更しないでください。
    Public Sub Dispose() Implements IDisposable.Dispose
        ' このコードを変更しないでください。クリーンアップ コードを上の Dispose(ByVal disposing As Boolean) に記述します。
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region


End Class
