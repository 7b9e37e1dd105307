''' <summary>
''' Finds the rectangle of every number slot in the top band and the left band of a ruled grid
''' image, working on a BackgroundWorker. Process clones the bitmap and starts the worker. DoWork
''' then runs the stages in order: LineDetect places the six frame lines, NumBin_TOP/LEFT and
''' NumSlot derive cell boundary pairs from the grid body, LogicParam_* measures cell and line
''' width, and NumPosEstimate_* cuts strips and splits them with the NumClip routines. A stage that
''' rejects its measurements stores a value in _errorCode and returns without a result, and
''' RunWorkerCompleted reports that code; otherwise it raises EstimationFinish with both rectangle
''' grids. Button1 requests cancellation, which DoWork only sees at its checks between stages, and
''' each DebugFlag index enables one debug bitmap.
''' </summary>
Public Class NumPosEstimationBGW

    ''' <summary>
    ''' Names are appended directly, so the trailing separator is required.
    ''' </summary>
    Private debugFolder As String = System.IO.Path.Combine(Application.StartupPath, "デバッグ") & System.IO.Path.DirectorySeparatorChar

    ''' <summary>
    ''' Resets the bar and shows the form before the worker starts. The bitmap is cloned so the
    ''' worker has its own image and the caller may keep or dispose the original. The four values
    ''' travel as one Object array that DoWork unpacks by position. RunWorkerAsync throws
    ''' InvalidOperationException while a previous run is still busy, so callers must wait for
    ''' completion before calling again.
    ''' </summary>
    Public Sub Process(ByRef bmp As Bitmap, ByRef Logic As LogicFitBoxControl, ByRef ZoomW As Double, ByRef ZoomH As Double)
        ProgressBar1.Value = 0
        Me.Show()
        ' Pumps pending messages so the form and the reset bar are painted before the worker
        ' begins.
        My.Application.DoEvents()
        BackgroundWorker1.RunWorkerAsync(New Object() {CType(bmp.Clone, Bitmap), Logic, ZoomW, ZoomH})
    End Sub
    ''' <summary>
    ''' Runs on the UI thread for each ReportProgress call from DoWork and the estimation routines;
    ''' the percentage goes straight into the bar, so it has to stay inside the bar's range.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        ProgressBar1.Value = e.ProgressPercentage
    End Sub
    ''' <summary>
    ''' The order of tests matters: reading e.Result throws when the run ended with an error or a
    ''' cancel, so both cases are handled before the Result check. A run that returned early without
    ''' setting e.Result falls into the third branch and shows _errorCode. Only a complete result
    ''' raises EstimationFinish.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        '処理が終わると呼ばれる
        Me.Visible = False
        ' Hides the form and pumps messages so it is gone before any modal message box appears.
        My.Application.DoEvents()
        If Not e.Error Is Nothing Then
            MessageBox.Show(e.Error.Message & "  コード:NPE_BGW1_RWC", Application.ProductName _
                            , MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf e.Cancelled Then
            '中止ボタンがクリックされた場合
            MessageBox.Show("処理をキャンセルしました。", Application.ProductName _
                            , MessageBoxButtons.OK, MessageBoxIcon.Information)
        ElseIf IsNothing(e.Result) Then
            ' _errorCode is written on the worker thread and read here after completion. Nothing
            ' in this class resets it, so it holds the code from the most recent failing stage. It
            ' is an Integer, so the message shows a number, for example 3 for LineDetectError_Top.
            MessageBox.Show("OCR中にエラーが発生しました。" & vbCrLf & "クリップ、回転補正、画像読込などをやり直してください。" & vbCrLf & "エラーコード：" & _errorCode.ToString, Application.ProductName _
                            , MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            ' Listeners receive e.Result as an array of two Rectangle(,) grids: index 0 from the
            ' top band, index 1 from the left band.
            RaiseEvent EstimationFinish(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' Runs on the worker thread. Each stage feeds the next: LineDetect gives the frame positions,
    ''' NumBin_* turns them into boundary pairs, LogicParam_* measures those pairs, and
    ''' NumPosEstimate_* uses all three. Any exception thrown here reaches RunWorkerCompleted as
    ''' e.Error.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        'ここはInvokeRequiredの必要なし
        BackgroundWorker1.ReportProgress(0)

        ' The _L variables hold the left band's measurements. LogicParam_TOP fills only Num_Yoko,
        ' and LogicParam_LEFT fills only Num_Tate_L. The other two counts stay 0 and are only
        ' printed.
        Dim Num_Tate As Integer
        Dim LineThickness As Double
        Dim Num_Yoko As Integer
        Dim NumW As Double
        Dim Num_Tate_L As Integer
        Dim LineThickness_L As Double
        Dim Num_Yoko_L As Integer
        Dim NumW_L As Double

        ' Unpacked by the positions Process used: bitmap, control, horizontal zoom, vertical zoom.
        Dim arg() As Object = CType(e.Argument, Object())
        Dim bmp As Bitmap = arg(0)
        Dim Logic As LogicFitBoxControl = arg(1)
        Dim ZoomW As Double = arg(2)
        Dim ZoomH As Double = arg(3)

        'ライン位置特定
        Dim LinePos(,) As Integer = LineDetect(bmp, Logic, ZoomW, ZoomH)
        'デバッグ
        If _DebugFlag(0) Then CheckLogicRegion(bmp, LinePos)

        'キャンセルされたか調べる
        If BackgroundWorker1.CancellationPending Then
            ' Setting e.Cancel makes the completion handler report a cancel. Cancellation is only
            ' noticed at checks like this one, so a click during a long stage waits until that
            ' stage ends.
            e.Cancel = True
            Exit Sub
        End If

        '二値化
        Dim numBins_TOP() As Integer = NumBin_TOP(bmp, LinePos)

        '##################上部処理###################
        If numBins_TOP.Length Mod 2 <> 0 Then
            ' An odd count leaves one boundary without a partner. The gap next to each end is
            ' compared, and the end with the smaller gap is dropped. When diff1 is smaller, the
            ' copy shifts everything left over the first value and the ReDim removes the
            ' duplicated last slot; otherwise the ReDim alone drops the last value. Example:
            ' 5,20,24,40,44 gives diff1 15 and diff2 4, so 44 goes and pairs (5,20),(24,40)
            ' remain. With fewer than two values the index here throws, ending the run through
            ' e.Error.
            Dim diff1 As Integer = numBins_TOP(1) - numBins_TOP(0)
            Dim diff2 As Integer = numBins_TOP(numBins_TOP.Length - 1) - numBins_TOP(numBins_TOP.Length - 2)
            If diff1 < diff2 Then
                Array.Copy(numBins_TOP, 1, numBins_TOP, 0, numBins_TOP.Length - 1)
            End If
            ReDim Preserve numBins_TOP(numBins_TOP.Length - 2)
        End If
        If numBins_TOP.Length Mod 2 <> 0 Then
            _errorCode = ErrorCode.DetectBinError_Top
            Exit Sub
        End If
        If _DebugFlag(1) Then CheckNumBin_TOP(bmp, numBins_TOP, LinePos)

        'キャンセルされたか調べる
        If BackgroundWorker1.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        'ロジックパラメータ計算
        LogicParam_TOP(numBins_TOP, Num_Tate, Num_Yoko, LineThickness, NumW)
        Debug.Print("縦:" & Num_Tate.ToString & "  横:" & Num_Yoko.ToString & "  線:" & LineThickness.ToString & "  数:" & NumW.ToString)

        ' A line measured wider than a cell means the boundary pairs were misread. Example: pairs
        ' (5,20),(24,40) give NumW 16.5 and LineThickness 5, which passes.
        If LineThickness > NumW Then
            _errorCode = ErrorCode.LineWidthError_Top
            Exit Sub
        End If
        ' The column count must be a multiple of 5. With a single cell LineThickness is 0/0 = NaN,
        ' which passes the test above because NaN > NumW is false; 1 Mod 5 stops it here.
        If Num_Yoko Mod 5 <> 0 Then
            _errorCode = ErrorCode.NumCountError_Top
            Exit Sub
        End If

        'キャンセルされたか調べる
        If BackgroundWorker1.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        '数字領域推定
        Dim NumReg_TOP As Rectangle(,) = NumPosEstimate_TOP(bmp, numBins_TOP, LinePos, CInt(LineThickness), CInt(NumW))
        ' The widths were passed through CInt, which rounds halves to even, so 16.5 becomes 16.
        ' NumPosEstimate_TOP stores its own error code before returning Nothing, so leaving here
        ' without a result is enough for the completion handler to report it.
        If IsNothing(NumReg_TOP) Then Exit Sub

        'キャンセルされたか調べる
        If BackgroundWorker1.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        '二値化
        Dim numBins_LEFT() As Integer = NumBin_LEFT(bmp, LinePos)

        '##################左部処理###################
        If numBins_LEFT.Length Mod 2 <> 0 Then
            ' The same odd-count repair as for the top boundaries; here the pairs are rows of the
            ' grid body rather than columns.
            Dim diff1 As Integer = numBins_LEFT(1) - numBins_LEFT(0)
            Dim diff2 As Integer = numBins_LEFT(numBins_LEFT.Length - 1) - numBins_LEFT(numBins_LEFT.Length - 2)
            If diff1 < diff2 Then
                Array.Copy(numBins_LEFT, 1, numBins_LEFT, 0, numBins_LEFT.Length - 1)
            End If
            ReDim Preserve numBins_LEFT(numBins_LEFT.Length - 2)
        End If
        If numBins_LEFT.Length Mod 2 <> 0 Then
            _errorCode = ErrorCode.DetectBinError_Left
            Exit Sub
        End If
        If _DebugFlag(6) Then CheckNumBin_LEFT(bmp, numBins_LEFT, LinePos)
        'キャンセルされたか調べる
        If BackgroundWorker1.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        'ロジックパラメータ計算
        LogicParam_LEFT(numBins_LEFT, Num_Tate_L, Num_Yoko_L, LineThickness_L, NumW_L)
        Debug.Print("縦:" & Num_Tate_L.ToString & "  横:" & Num_Yoko_L.ToString & "  線:" & LineThickness_L.ToString & "  数:" & NumW_L.ToString)
        ' The same width check as the top band, using the left band's own measurements.
        If LineThickness_L > NumW_L Then
            _errorCode = ErrorCode.LineWidthError_Left
            Exit Sub
        End If
        ' The left band is measured by row count, so the multiple-of-5 rule applies to Num_Tate_L
        ' here, including the single-pair case described for the top band.
        If Num_Tate_L Mod 5 <> 0 Then
            _errorCode = ErrorCode.NumCountError_Left
            Exit Sub
        End If

        'キャンセルされたか調べる
        If BackgroundWorker1.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If

        '数字領域推定
        Dim NumReg_LEFT As Rectangle(,) = NumPosEstimate_LEFT(bmp, numBins_LEFT, LinePos, CInt(LineThickness_L), CInt(NumW_L))
        ' The worker's clone is released once both estimations have read from it; nothing after
        ' this point uses it.
        bmp.Dispose()
        If IsNothing(NumReg_LEFT) Then Exit Sub

        ' Both grids travel together. Index 0 is indexed (column, slot) for the top band, and
        ' index 1 is indexed (row, slot) for the left band, as NumPosEstimate_* fill NumReg2.
        Dim result2(1)(,) As Rectangle
        result2(0) = NumReg_TOP
        result2(1) = NumReg_LEFT
        e.Result = result2

        'キャンセルされたか調べる
        If BackgroundWorker1.CancellationPending Then
            ' A cancel requested during the left stage still wins. With e.Cancel set, the
            ' completion handler reports the cancel and never reads the result already stored.
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    '##################上部処理ルーチン###################
    Private Function NumPosEstimate_TOP(ByRef bmp As Bitmap, ByRef bin() As Integer, ByRef linepos(,) As Integer, ByRef LineW As Integer, ByRef NumW As Integer) As Rectangle(,)
        '注意：元の画像に描画してはならない

        Dim NumIndex(bin.Length / 2 - 1)() As Integer
        ' NumIndex holds, per column, the boundary rows found in that column's strip. NumIndex_top
        ' holds, per column, the finished slot rectangles.
        Dim NumIndex_top(bin.Length / 2 - 1)() As Rectangle
        Dim HokanBmp As Bitmap
        Dim HokanRect As Rectangle

        '縦幅を確定させる
        For i As Integer = 0 To bin.Length / 2 - 1 Step 1
            '領域を横につなげて1つの画像に．
            HokanRect.X = linepos(0, 0) + bin(i * 2)
            HokanRect.Y = linepos(1, 0) - 2 * LineW
            HokanRect.Width = bin(i * 2 + 1) - bin(i * 2) + 1
            HokanRect.Height = linepos(5, 1) - linepos(1, 0) + 4 * LineW + 1
            ' CheckRect trims the rectangle to the bitmap in place before cloning, because
            ' Bitmap.Clone throws for a rectangle that reaches outside the image.
            CheckRect(bmp.Size, HokanRect)
            HokanBmp = bmp.Clone(HokanRect, bmp.PixelFormat)
            If _DebugFlag(2) Then HokanBmp.Save(debugFolder & "上部_縦の塊余分" & _DebugNumber.ToString("000") & "_" & i.ToString("000") & ".bmp", System.Drawing.Imaging.ImageFormat.Bmp)

            ' NumClip_TOP returns strip rows as start/end pairs, one pair per number slot; an odd
            ' trailing value is handled by CheckNumInd_Top.
            NumIndex(i) = NumClip_TOP(HokanBmp, LineW, NumW)
            If _DebugFlag(3) Then CheckPOS_TOP(HokanBmp, NumIndex(i), i)
            HokanBmp.Dispose()
        Next

        ' Repairs each column's list in place with the same drop-the-smaller-end-gap rule used in
        ' DoWork.
        CheckNumInd_Top(NumIndex)

        Dim NumLen_Yoko As Integer

        For i As Integer = 0 To bin.Length / 2 - 1 Step 1
            If NumIndex(i).Length Mod 2 <> 0 Then
                _errorCode = ErrorCode.LineDetectError_Top
                Return Nothing
            End If
            ' Every column must have as many slots as column 0, because the results are packed
            ' into a rectangular grid at the end; one mismatch rejects the whole band.
            If i = 0 Then
                NumLen_Yoko = NumIndex(i).Length
            ElseIf NumLen_Yoko <> NumIndex(i).Length Then
                _errorCode = ErrorCode.LineDetectNotMatchError_Top
                Return Nothing
            End If

            ' One rectangle per start/end pair; an empty boundary list gives a zero-length array.
            Dim region(NumIndex(i).Length / 2 - 1) As Rectangle
            For j As Integer = 0 To NumIndex(i).Length / 2 - 1
                If i <> 0 And i <> bin.Length / 2 - 1 Then
                    HokanRect.X = linepos(0, 0) + bin(i * 2 - 1) - LineW
                    HokanRect.Y = linepos(1, 0) + NumIndex(i)(j * 2) - 2 * LineW
                    HokanRect.Width = bin(i * 2 + 2) - bin(i * 2 - 1) + 1 + 2 * LineW
                    HokanRect.Height = NumIndex(i)(j * 2 + 1) - NumIndex(i)(j * 2) + 1
                ElseIf i = 0 Then
                    HokanRect.X = linepos(0, 0) - LineW
                    HokanRect.Y = linepos(1, 0) + NumIndex(i)(j * 2) - 2 * LineW
                    HokanRect.Width = bin(2) + 2 * LineW
                    HokanRect.Height = NumIndex(i)(j * 2 + 1) - NumIndex(i)(j * 2) + 1
                ElseIf i = bin.Length / 2 - 1 Then
                    HokanRect.X = linepos(0, 0) + bin(i * 2 - 1) - LineW
                    HokanRect.Y = linepos(1, 0) + NumIndex(i)(j * 2) - 2 * LineW
                    HokanRect.Width = linepos(2, 0) - linepos(0, 0) - bin(i * 2 - 1) + 1 + 2 * LineW
                    HokanRect.Height = NumIndex(i)(j * 2 + 1) - NumIndex(i)(j * 2) + 1
                End If

                ' The trimmed rectangle is the one that is kept, since X and Width are corrected
                ' from it below.
                CheckRect(bmp.Size, HokanRect)
                HokanBmp = bmp.Clone(HokanRect, bmp.PixelFormat)

                If _DebugFlag(4) Then HokanBmp.Save(debugFolder & "上部_数字領域余分" & _DebugNumber.ToString("000") & "_" & j.ToString("000") & "_" & i.ToString("000") & ".bmp", System.Drawing.Imaging.ImageFormat.Bmp)

                ' NumClip_TOP2 returns the first and last interior columns inside this widened
                ' rectangle. Adding clipPos(0) to X and taking the inclusive span narrows the
                ' rectangle to the cell interior, while Y and Height from NumClip_TOP stay.
                Dim clipPos() As Integer = NumClip_TOP2(HokanBmp, LineW)
                HokanBmp.Dispose()
                'クロップに応じて，長方形の切り取り幅を減らす
                HokanRect.X = HokanRect.X + clipPos(0)
                HokanRect.Width = clipPos(1) - clipPos(0) + 1
                CheckRect(bmp.Size, HokanRect)

                ' Debug flag 5 saves the final slot rectangle; flag 4 above saved the widened one.
                If _DebugFlag(5) Then
                    HokanBmp = bmp.Clone(HokanRect, bmp.PixelFormat)
                    HokanBmp.Save(debugFolder & "Top_NumReg" & _DebugNumber.ToString("000") & "_" & j.ToString("000") & "_" & i.ToString("000") & ".bmp", System.Drawing.Imaging.ImageFormat.Bmp)
                    HokanBmp.Dispose()
                End If

                region(j) = HokanRect
                BackgroundWorker1.ReportProgress(CInt(Fix((i * CInt(NumIndex.Length / 2 - 1) + j) / (CInt(bin.Length / 2 - 1) * CInt(NumIndex.Length / 2 - 1))) * 50))
            Next

            NumIndex_top(i) = region
        Next

        ' Snaps outlying X and Width values within each column before packing; this changes the
        ' rectangles stored in NumIndex_top.
        CheckNumReagion_Top(NumIndex_top)

        ' Every column uses column 0's slot count, which the equal-count check guarantees.
        ' NumReg2(i, j) is column i, slot j from the top.
        Dim NumReg2(NumIndex_top.Length - 1, NumIndex_top(0).Length - 1) As Rectangle
        For i As Integer = 0 To NumIndex_top.Length - 1
            For j As Integer = 0 To NumIndex_top(0).Length - 1
                NumReg2(i, j) = NumIndex_top(i)(j)
            Next
        Next

        Return NumReg2

    End Function
    ''' <summary>
    ''' Repairs each odd-length boundary list with the end-gap rule from DoWork: the end whose gap
    ''' to its neighbour is smaller is dropped. A one-element list makes the index (1) throw.
    ''' </summary>
    Private Sub CheckNumInd_Top(ByRef NumInd As Integer()())
        For i As Integer = 0 To NumInd.GetLength(0) - 1
            If NumInd(i).Length Mod 2 <> 0 Then
                Dim diff1 As Integer = NumInd(i)(1) - NumInd(i)(0)
                Dim diff2 As Integer = NumInd(i)(NumInd(i).Length - 1) - NumInd(i)(NumInd(i).Length - 2)
                If diff1 < diff2 Then
                    Array.Copy(NumInd(i), 1, NumInd(i), 0, NumInd(i).Length - 1)
                End If
                ReDim Preserve NumInd(i)(NumInd(i).Length - 2)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Works per column: the slot X values and widths are averaged, each mean is rounded by CInt,
    ''' and only slots more than 5 pixels away are replaced. Example: X values 100,101,99,112 give
    ''' mean 103; 112 is 9 away and becomes 103, while the others stay. Rectangle is a structure, so
    ''' the assignment writes straight into the array element.
    ''' </summary>
    Private Sub CheckNumReagion_Top(ByRef reg As Rectangle()())
        '各数字の位置、幅を揃える。平均から５ピクセルを超えて外れたものだけを平均値にする
        Dim master_x As Integer
        Dim master_wid As Integer
        For i As Integer = 0 To reg.Length - 1
            master_x = 0
            master_wid = 0
            For j As Integer = 0 To reg(i).Length - 1
                master_x = master_x + reg(i)(j).X
                master_wid = master_wid + reg(i)(j).Width
            Next
            master_x = CInt(master_x / reg(i).Length)
            master_wid = CInt(master_wid / reg(i).Length)

            For j As Integer = 0 To reg(i).Length - 1
                If master_x - 5 > reg(i)(j).X OrElse master_x + 5 < reg(i)(j).X Then
                    reg(i)(j).X = master_x
                End If
                If master_wid - 5 > reg(i)(j).Width OrElse master_wid + 5 < reg(i)(j).Width Then
                    reg(i)(j).Width = master_wid
                End If
            Next
        Next
    End Sub

    '##################左部処理ルーチン###################
    Private Function NumPosEstimate_LEFT(ByRef bmp As Bitmap, ByRef bin() As Integer, ByRef linepos(,) As Integer, ByRef LineW As Integer, ByRef NumW As Integer) As Rectangle(,)
        '注意：元の画像に描画してはならない

        Dim NumIndex(bin.Length / 2 - 1)() As Integer
        Dim NumIndex_Left(bin.Length / 2 - 1)() As Rectangle
        Dim HokanBmp As Bitmap
        Dim HokanRect As Rectangle

        '縦幅を確定させる
        For i As Integer = 0 To bin.Length / 2 - 1 Step 1
            '領域を横につなげて1つの画像に．
            HokanRect.X = linepos(4, 0) - 2 * LineW
            ' Strip column c maps to image column linepos(4,0) - 2*LineW + c; that offset is
            ' reused when the slot rectangles are built.
            HokanRect.Y = linepos(5, 0) + bin(i * 2)
            HokanRect.Width = linepos(0, 1) - linepos(4, 0) + 4 * LineW + 1
            HokanRect.Height = bin(i * 2 + 1) - bin(i * 2) + 1
            CheckRect(bmp.Size, HokanRect)
            HokanBmp = bmp.Clone(HokanRect, bmp.PixelFormat)
            If _DebugFlag(7) Then HokanBmp.Save(debugFolder & "左部_縦の塊余分" & _DebugNumber.ToString("000") & "_" & i.ToString("000") & ".bmp", System.Drawing.Imaging.ImageFormat.Bmp)

            ' NumClip_LEFT returns X start/end pairs along the strip, one pair per number slot.
            NumIndex(i) = NumClip_LEFT(HokanBmp, LineW, NumW)
            If _DebugFlag(8) Then CheckPOS_LEFT(HokanBmp, NumIndex(i), i)
            HokanBmp.Dispose()
        Next

        CheckNumInd_Left(NumIndex)

        Dim NumLen_Yoko As Integer

        ' The same even-length and equal-count rules as the top band: every row must hold as many
        ' slots as row 0.
        For i As Integer = 0 To bin.Length / 2 - 1 Step 1
            If NumIndex(i).Length Mod 2 <> 0 Then
                _errorCode = ErrorCode.LineDetectError_Left
                Return Nothing
            End If
            If i = 0 Then
                NumLen_Yoko = NumIndex(i).Length
            ElseIf NumLen_Yoko <> NumIndex(i).Length Then
                _errorCode = ErrorCode.LineDetectNotMatchError_Left
                Return Nothing
            End If

            Dim region(NumIndex(i).Length / 2 - 1) As Rectangle
            For j As Integer = 0 To NumIndex(i).Length / 2 - 1
                If i <> 0 And i <> bin.Length / 2 - 1 Then
                    HokanRect.X = linepos(4, 0) + NumIndex(i)(j * 2) - 2 * LineW
                    HokanRect.Y = linepos(5, 0) + bin(i * 2 - 1) - LineW
                    HokanRect.Width = NumIndex(i)(j * 2 + 1) - NumIndex(i)(j * 2) + 1
                    HokanRect.Height = bin(i * 2 + 2) - bin(i * 2 - 1) + 1 + 2 * LineW
                ElseIf i = 0 Then
                    HokanRect.X = linepos(4, 0) + NumIndex(i)(j * 2) - 2 * LineW
                    HokanRect.Y = linepos(5, 0) - LineW
                    HokanRect.Width = NumIndex(i)(j * 2 + 1) - NumIndex(i)(j * 2) + 1
                    HokanRect.Height = bin(2) + 2 * LineW
                ElseIf i = bin.Length / 2 - 1 Then
                    HokanRect.X = linepos(4, 0) + NumIndex(i)(j * 2) - 2 * LineW
                    HokanRect.Y = linepos(5, 0) + bin(i * 2 - 1) - LineW
                    HokanRect.Width = NumIndex(i)(j * 2 + 1) - NumIndex(i)(j * 2) + 1
                    HokanRect.Height = linepos(3, 0) - linepos(5, 0) - bin(i * 2 - 1) + 1 + 2 * LineW
                End If

                CheckRect(bmp.Size, HokanRect)
                HokanBmp = bmp.Clone(HokanRect, bmp.PixelFormat)

                If _DebugFlag(9) Then HokanBmp.Save(debugFolder & "左部_数字領域余分" & _DebugNumber.ToString("000") & "_" & j.ToString("000") & "_" & i.ToString("000") & ".bmp", System.Drawing.Imaging.ImageFormat.Bmp)

                ' NumClip_LEFT2 returns the first and last interior rows of this rectangle. Y and
                ' Height are narrowed to them, and the X span from NumClip_LEFT stays.
                Dim clipPos() As Integer = NumClip_LEFT2(HokanBmp, LineW)
                HokanBmp.Dispose()
                'クロップに応じて，長方形の切り取り幅を減らす
                HokanRect.Y = HokanRect.Y + clipPos(0)
                HokanRect.Height = clipPos(1) - clipPos(0) + 1
                CheckRect(bmp.Size, HokanRect)

                If _DebugFlag(10) Then
                    HokanBmp = bmp.Clone(HokanRect, bmp.PixelFormat)
                    HokanBmp.Save(debugFolder & "Left_NumReg" & _DebugNumber.ToString("000") & "_" & j.ToString("000") & "_" & i.ToString("000") & ".bmp", System.Drawing.Imaging.ImageFormat.Bmp)
                    HokanBmp.Dispose()
                End If

                region(j) = HokanRect
                BackgroundWorker1.ReportProgress(CInt(Fix((i * CInt(NumIndex.Length / 2 - 1) + j) / (CInt(bin.Length / 2 - 1) * CInt(NumIndex.Length / 2 - 1))) * 50 + 50))
            Next
            NumIndex_Left(i) = region
        Next

        ' Only widths are aligned here, and across rows for each slot position; the top band
        ' aligns both X and Width within a column.
        CheckNumReagion_Left(NumIndex_Left)

        ' NumReg2(i, j) is row i, slot j from the left; every row has row 0's slot count.
        Dim NumReg2(NumIndex_Left.Length - 1, NumIndex_Left(0).Length - 1) As Rectangle
        For i As Integer = 0 To NumIndex_Left.Length - 1
            For j As Integer = 0 To NumIndex_Left(0).Length - 1
                NumReg2(i, j) = NumIndex_Left(i)(j)
            Next
        Next
        Return NumReg2
    End Function
    ''' <summary>
    ''' Identical to CheckNumInd_Top; the lists here are X offsets within each row strip.
    ''' </summary>
    Private Sub CheckNumInd_Left(ByRef NumInd As Integer()())
        For i As Integer = 0 To NumInd.GetLength(0) - 1
            If NumInd(i).Length Mod 2 <> 0 Then
                Dim diff1 As Integer = NumInd(i)(1) - NumInd(i)(0)
                Dim diff2 As Integer = NumInd(i)(NumInd(i).Length - 1) - NumInd(i)(NumInd(i).Length - 2)
                If diff1 < diff2 Then
                    Array.Copy(NumInd(i), 1, NumInd(i), 0, NumInd(i).Length - 1)
                End If
                ReDim Preserve NumInd(i)(NumInd(i).Length - 2)
            End If
        Next
    End Sub
    ''' <summary>
    ''' For each slot position i, the number of positions is taken from row 0. The width is averaged
    ''' over all rows, and any row whose slot i differs from the rounded mean by more than 5 pixels
    ''' takes the mean. Example: widths 14,15,16,27 give mean 18; 27 becomes 18, while 14 (4 away)
    ''' stays.
    ''' </summary>
    Private Sub CheckNumReagion_Left(ByRef reg As Rectangle()())
        '各数字の幅を揃える。平均から５ピクセルを超えて外れたものだけを平均値にする
        Dim master_wid As Integer
        For i As Integer = 0 To reg(0).Length - 1
            master_wid = 0
            For j As Integer = 0 To reg.Length - 1
                master_wid = master_wid + reg(j)(i).Width
            Next
            master_wid = CInt(master_wid / reg.Length)

            For j As Integer = 0 To reg.Length - 1
                If master_wid - 5 > reg(j)(i).Width OrElse master_wid + 5 < reg(j)(i).Width Then
                    reg(j)(i).Width = master_wid
                End If
            Next
        Next
    End Sub

    '##################共通処理###################
    Private Sub CheckPOS_TOP(ByRef bmp As Bitmap, ByRef NumInd() As Integer, ByVal num As Integer)
        Dim newBmp As Bitmap
        ' Debug flag 3 output. The strip is copied to a matrix indexed (row, column). Each
        ' boundary row from NumClip_TOP gets value 2 in its three leftmost and three rightmost
        ' columns, and the copy is saved, so the strip passed in is not drawn on. These file
        ' numbers are not zero-padded.
        Dim mtx As Byte(,) = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(bmp)
        For i As Integer = 0 To NumInd.Length - 1
            For j As Integer = 0 To 2
                mtx(NumInd(i), j) = 2
            Next
            For j As Integer = 0 To 2
                mtx(NumInd(i), bmp.Width - j - 1) = 2
            Next
        Next
        newBmp = BMPLib.MatrixtoBMP8bppIndexed(mtx, bmp.HorizontalResolution, bmp.VerticalResolution)
        newBmp.Save(debugFolder & "上部_数字領域暫定" & _DebugNumber.ToString & "_" & num.ToString & ".bmp", System.Drawing.Imaging.ImageFormat.Bmp)
    End Sub
    Private Sub CheckPOS_LEFT(ByRef bmp As Bitmap, ByRef NumInd() As Integer, ByVal num As Integer)
        Dim newBmp As Bitmap
        ' Debug flag 8 output, the same marking turned ninety degrees: each boundary column gets
        ' value 2 in its three top and three bottom rows.
        Dim mtx As Byte(,) = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(bmp)
        For i As Integer = 0 To NumInd.Length - 1
            For j As Integer = 0 To 2
                mtx(j, NumInd(i)) = 2
            Next
            For j As Integer = 0 To 2
                mtx(bmp.Height - j - 1, NumInd(i)) = 2
            Next
        Next
        newBmp = BMPLib.MatrixtoBMP8bppIndexed(mtx, bmp.HorizontalResolution, bmp.VerticalResolution)
        newBmp.Save(debugFolder & "左部_数字領域暫定" & _DebugNumber.ToString & "_" & num.ToString & ".bmp", System.Drawing.Imaging.ImageFormat.Bmp)
    End Sub

#Region "クリッピング"
    ''' <summary>
    ''' Walks down one column strip and returns slot boundaries as strip rows, alternating start and
    ''' end. It first finds where the top line ends in the strip's top 5*LineW rows. It then
    ''' repeatedly jumps NumW rows ahead and examines a 5*LineW window starting 2*LineW above that
    ''' guess, recording the current slot's end and the next slot's start. Finally it takes the last
    ''' slot end from the bottom 5*LineW rows.
    ''' </summary>
    Private Function NumClip_TOP(ByRef bmp As Bitmap, ByRef LineW As Integer, ByRef NumW As Integer) As Integer()
        '####################Magic Numbers for Template ###########################
        Dim Clipped_bmp As Bitmap
        Dim Data As Byte(,)
        Dim Sum_Dat() As Integer
        Dim LessNum() As Boolean
        Dim cnt As Integer
        Dim Cnt2 As Integer
        Dim newRect As Rectangle
        Dim maxal() As Integer
        Dim clipsel As Integer
        Dim lastIdx As Integer
        '##########################################################
        '3倍を超えた場合，4倍に対応するため
        Dim clipped(CInt(Math.Round(bmp.Height / (LineW + NumW))) * 2 + 1 + 2) As Integer
        ' clipped has room for round(height/(LineW+NumW))*2+3 entries plus one. Example: height
        ' 200, LineW 5, NumW 16 gives round(9.52) = 10, so 24 entries.
        cnt = 0
        Cnt2 = 0
        newRect.X = 0
        newRect.Y = 0
        newRect.Width = bmp.Width
        newRect.Height = (5 * LineW)

        CheckRect(bmp.Size, newRect)
        Clipped_bmp = bmp.Clone(newRect, bmp.PixelFormat)
        Data = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(Clipped_bmp)
        Sum_Dat = CalcLib.SumMatrix(Data, 2)
        maxal = CalcLib.Max(Sum_Dat)
        ' Rows whose sum is below half the window's peak are low (True); the high rows are the
        ' line. The first low row after a high one is the first row below the top line and becomes
        ' the first slot start, which is also where cnt begins.
        LessNum = find_LESS(Sum_Dat, maxal(0) / 2)

        For i As Integer = 1 To LessNum.Length - 1
            If Not (LessNum(i - 1)) And LessNum(i) Then
                clipped(Cnt2) = i
                Cnt2 = Cnt2 + 1
                cnt = cnt + i
                Exit For
            End If
        Next

        ' Each pass guesses that the next line starts NumW rows after the last slot start and
        ' searches around that guess. Example with a 25-row window: rows 0 to 8 low, 9 to 13 high,
        ' 14 to 24 low. Then clipsel is 8, leftr is found at 14, the slot end is recorded at
        ' window top + 8, and the next start at window top + 14.
        Do
            cnt = cnt + NumW
            newRect.Y = cnt - 2 * LineW
            newRect.Height = (5 * LineW)
            CheckRect(bmp.Size, newRect)
            Clipped_bmp = bmp.Clone(newRect, bmp.PixelFormat)
            Data = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(Clipped_bmp)
            Sum_Dat = CalcLib.SumMatrix(Data, 2)
            maxal = CalcLib.Max(Sum_Dat)
            LessNum = find_LESS(Sum_Dat, maxal(0) / 2)

            'Sum_Datを左右に分割
            '左側でTrueとFalseの切り替わり点（FalseからTrue）を探す．
            '右側でTrueとFalseの切り替わり点を探す．
            '左右の両方で境界が発見出来たら信頼度を求める．
            '信頼度とは，分割した場合の長い方を短い方で割ったもの．
            '小さい方が信頼できるとする．
            '信頼度が1.5以上であればどちらか短い方の端を採用する．

            clipsel = 0
            ' Scans from just above the window's middle towards its top for a low row followed by
            ' a high row. clipsel becomes that low row, the last slot row before a line. It stays
            ' 0 when no such pair exists.
            For i As Integer = CInt(Sum_Dat.Length / 2) - 1 To 1 Step -1
                If Not (LessNum(i)) And LessNum(i - 1) Then
                    clipsel = i - 1
                    Exit For
                End If
            Next

            ' The same kind of transition searched from the middle downwards; leftr defaults to
            ' the last row when none is found.
            Dim leftr As Integer = Sum_Dat.Length - 1
            For i As Integer = CInt(Sum_Dat.Length / 2) - 1 To Sum_Dat.Length - 1
                If LessNum(i - 1) And Not (LessNum(i)) Then
                    leftr = i - 1
                    Exit For
                End If
            Next
            ' Keeps whichever transition lies closer to the window's middle row, so a line near
            ' the centre of the guess is preferred over one at the window's edge.
            If (CInt(Sum_Dat.Length / 2) - 1 - clipsel) > leftr - (CInt(Sum_Dat.Length / 2) - 1) Then
                clipsel = leftr
            End If
            ' From the chosen slot end, finds the first low row after the line's high rows: the
            ' next slot's first row.
            For i As Integer = clipsel To Sum_Dat.Length - 2
                If Not (LessNum(i - 1)) And LessNum(i) Then
                    leftr = i
                    Exit For
                End If
            Next


            ' cnt - 2*LineW is the window's top row. Adding clipsel gives the slot end in strip
            ' rows, and adding leftr - clipsel then moves to the next slot start.
            cnt = cnt - 2 * LineW + clipsel
            clipped(Cnt2) = cnt
            Cnt2 = Cnt2 + 1

            cnt = cnt + (leftr - clipsel)
            clipped(Cnt2) = cnt
            Cnt2 = Cnt2 + 1

        Loop While (Not (cnt + NumW * 1.3 + LineW > bmp.Height)) AndAlso ((clipped.Length - 1 > Cnt2))
        ' The loop stopped because another slot plus a line (1.3*NumW + LineW rows) no longer fits
        ' below cnt, or because the array is nearly full. The last slot end is then taken from the
        ' bottom 5*LineW rows, scanning upward for the last low row before a high one.
        newRect.Y = bmp.Height - (5 * LineW)
        newRect.Height = (5 * LineW)
        CheckRect(bmp.Size, newRect)
        Clipped_bmp = bmp.Clone(newRect, bmp.PixelFormat)
        Data = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(Clipped_bmp)
        Sum_Dat = CalcLib.SumMatrix(Data, 2)
        maxal = CalcLib.Max(Sum_Dat)
        LessNum = find_LESS(Sum_Dat, maxal(0) / 2)
        For i As Integer = LessNum.Length - 1 To 1 Step -1
            If LessNum(i - 1) And Not (LessNum(i)) Then
                clipped(Cnt2) = bmp.Height - (5 * LineW) + i - 1
                Cnt2 = Cnt2 + 1
                Exit For
            End If
        Next

        ' Cuts the list at the first value equal to the final one. A bottom end the loop already
        ' recorded is therefore not kept twice, and anything after that first copy is dropped.
        For lastIdx = 0 To Cnt2 - 1
            If clipped(lastIdx) = clipped(Cnt2 - 1) Then Exit For
        Next
        ReDim Preserve clipped(lastIdx)
        Return clipped

    End Function

    ''' <summary>
    ''' Finds the horizontal interior of one widened slot rectangle from column sums, with a
    ''' threshold of 0.55 of the peak. The left edge is the first low column after a high one,
    ''' searched rightward from yobun (LineW) to the middle, then leftward from yobun if needed. The
    ''' right edge is the last low column before a high one, searched leftward from
    ''' Length-(yobun+1), then rightward. An edge that neither search finds stays 0.
    ''' </summary>
    Private Function NumClip_TOP2(ByRef bmp As Bitmap, ByRef yobun As Integer) As Integer()
        '####################Magic Numbers for Template ###########################
        'Ver1_36 未使用変数削除
        Dim clipped(1) As Integer
        Dim Sum_Dat() As Integer
        Dim LessNum() As Boolean
        Dim hasResult As Boolean
        Dim data As Byte(,)
        Dim maxal() As Integer
        '##########################################################
        hasResult = False
        data = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(bmp)
        Sum_Dat = CalcLib.SumMatrix(data, 1)
        maxal = CalcLib.Max(Sum_Dat)
        LessNum = find_LESS(Sum_Dat, maxal(0) * 0.55)

        ' Example: 35 columns and yobun 5: this search covers columns 5 to CInt(16.5) = 16, and
        ' the right-edge search below runs from 29 down to 16.
        For i As Integer = yobun To CInt(LessNum.Length / 2 - 1)
            If Not (LessNum(i - 1)) And LessNum(i) Then
                clipped(0) = i
                hasResult = True
                Exit For
            End If
        Next

        If Not hasResult Then
            For i As Integer = yobun To 1 Step -1
                If Not (LessNum(i - 1)) And LessNum(i) Then
                    clipped(0) = i
                    Exit For
                End If
            Next
        End If
        hasResult = False

        For i As Integer = LessNum.Length - (yobun + 1) To CInt(LessNum.Length / 2 - 1) Step -1
            If LessNum(i - 1) And Not (LessNum(i)) Then
                clipped(1) = i - 1
                hasResult = True
                Exit For
            End If
        Next
        If Not hasResult Then
            For i As Integer = LessNum.Length - (yobun + 1) To LessNum.Length - 1
                If LessNum(i - 1) And Not (LessNum(i)) Then
                    clipped(1) = i - 1
                    Exit For
                End If
            Next
        End If

        Return clipped
    End Function

    ''' <summary>
    ''' The column-wise counterpart of NumClip_TOP for one row strip: the same first-line,
    ''' jump-by-NumW and closest-transition steps, run along X with windows 5*LineW wide. Its loop
    ''' needs room for 1.5*NumW + LineW, the last end is sought in the strip's right half, and the
    ''' list is cut to Cnt2 without a duplicate check.
    ''' </summary>
    Private Function NumClip_LEFT(ByRef bmp As Bitmap, ByRef LineW As Integer, ByRef NumW As Integer) As Integer()
        ' '####################Magic Numbers for Template ###########################
        Dim Clipped_bmp As Bitmap
        Dim Data As Byte(,)
        Dim Sum_Dat() As Integer
        Dim LessNum() As Boolean
        Dim cnt As Integer
        Dim Cnt2 As Integer
        Dim newRect As Rectangle
        Dim maxal() As Integer
        Dim clipsel As Integer
        '##########################################################
        Dim clipped(CInt(Math.Round((bmp.Width + LineW) / (LineW + NumW))) * 2 - 1) As Integer
        ' clipped holds round((width+LineW)/(LineW+NumW))*2 entries. Example: width 100, LineW 5,
        ' NumW 16 gives round(5) = 5, so 10 entries; the loop stops once Cnt2 reaches 9, leaving
        ' the last one for the final end.
        cnt = 0
        Cnt2 = 0
        newRect.X = 0
        newRect.Y = 0
        newRect.Width = (5 * LineW)
        newRect.Height = bmp.Height

        CheckRect(bmp.Size, newRect)
        Clipped_bmp = bmp.Clone(newRect, bmp.PixelFormat)
        Data = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(Clipped_bmp)
        Sum_Dat = CalcLib.SumMatrix(Data)
        maxal = CalcLib.Max(Sum_Dat)
        LessNum = find_LESS(Sum_Dat, maxal(0) / 2)
        For i As Integer = 1 To LessNum.Length - 1
            If Not (LessNum(i - 1)) And LessNum(i) Then
                clipped(Cnt2) = i
                Cnt2 = Cnt2 + 1
                cnt = cnt + i
                Exit For
            End If
        Next
        Do

            cnt = cnt + NumW
            newRect.X = cnt - 2 * LineW
            newRect.Y = 0
            newRect.Width = 5 * LineW
            newRect.Height = bmp.Height

            CheckRect(bmp.Size, newRect)
            Clipped_bmp = bmp.Clone(newRect, bmp.PixelFormat)
            Data = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(Clipped_bmp)
            Sum_Dat = CalcLib.SumMatrix(Data)
            maxal = CalcLib.Max(Sum_Dat)
            LessNum = find_LESS(Sum_Dat, maxal(0) / 2)

            'clipsel位置で下に出る
            '左右に信頼度算出し，clipsalまで左から一致度を求める

            clipsel = 0
            ' Same nearest-transition choice as in NumClip_TOP, with positions along X instead of
            ' rows.
            For i As Integer = CInt(Sum_Dat.Length / 2) - 1 To 1 Step -1
                If Not (LessNum(i)) And LessNum(i - 1) Then
                    clipsel = i - 1
                    Exit For
                End If
            Next

            Dim leftr As Integer = Sum_Dat.Length - 1
            For i As Integer = CInt(Sum_Dat.Length / 2) - 1 To Sum_Dat.Length - 1
                If LessNum(i - 1) And Not (LessNum(i)) Then
                    leftr = i - 1
                    Exit For
                End If
            Next
            If (Sum_Dat.Length / 2 - 1 - clipsel) > leftr - (Sum_Dat.Length / 2 - 1) Then
                clipsel = leftr
            End If
            For i As Integer = clipsel To Sum_Dat.Length - 2
                If Not (LessNum(i - 1)) And LessNum(i) Then
                    leftr = i
                    Exit For
                End If
            Next

            ' Converts from window columns to strip columns: cnt - 2*LineW is the window's left
            ' edge.
            cnt = cnt - 2 * LineW + clipsel
            clipped(Cnt2) = cnt
            Cnt2 = Cnt2 + 1

            cnt = cnt + (leftr - clipsel)
            clipped(Cnt2) = cnt
            Cnt2 = Cnt2 + 1


            '14に1とは限らないNumWですでに除外したものは入っている．
        Loop While (Not (cnt + NumW * 1.5 + LineW > bmp.Width)) AndAlso ((clipped.Length - 1 > Cnt2))

        ' The final window is the right half of the strip (CInt of half the width, halves to
        ' even); its start is added back so the value is a strip column.
        newRect.X = bmp.Width - CInt((bmp.Width * 0.5))
        newRect.Y = 0
        newRect.Width = CInt((bmp.Width * 0.5))
        newRect.Height = bmp.Height

        CheckRect(bmp.Size, newRect)
        Clipped_bmp = bmp.Clone(newRect, bmp.PixelFormat)
        Data = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(Clipped_bmp)
        Sum_Dat = CalcLib.SumMatrix(Data)
        maxal = CalcLib.Max(Sum_Dat)
        LessNum = find_LESS(Sum_Dat, maxal(0) / 2)
        For i As Integer = LessNum.Length - 1 To 1 Step -1
            If LessNum(i - 1) And Not (LessNum(i)) Then
                clipped(Cnt2) = bmp.Width - CInt((bmp.Width * 0.5)) + i - 1
                Cnt2 = Cnt2 + 1
                Exit For
            End If
        Next
        ' Cnt2 counts the values written, so the array is cut to exactly those; with none written,
        ' ReDim to -1 leaves an empty array.
        ReDim Preserve clipped(Cnt2 - 1)
        Return clipped
    End Function
    ''' <summary>
    ''' The vertical counterpart of NumClip_TOP2: row sums of the slot rectangle, the same 0.55
    ''' threshold, and the same two-stage searches from yobun and from Length-(yobun+1), returning
    ''' the first and last interior rows.
    ''' </summary>
    Private Function NumClip_LEFT2(ByRef bmp As Bitmap, ByRef yobun As Integer) As Integer()
        '####################Magic Numbers for Template ###########################
        'Ver1_36 未使用変数削除
        Dim clipped(1) As Integer
        Dim Sum_Dat() As Integer
        Dim LessNum() As Boolean
        Dim hasResult As Boolean
        Dim data As Byte(,)
        Dim maxal() As Integer
        '##########################################################
        hasResult = False
        data = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(bmp)
        Sum_Dat = CalcLib.SumMatrix(data, 2)
        maxal = CalcLib.Max(Sum_Dat)
        LessNum = find_LESS(Sum_Dat, maxal(0) * 0.55)

        For i As Integer = yobun To CInt(LessNum.Length / 2 - 1)
            If Not (LessNum(i - 1)) And LessNum(i) Then
                clipped(0) = i
                hasResult = True
                Exit For
            End If
        Next

        If Not hasResult Then
            For i As Integer = yobun To 1 Step -1
                If Not (LessNum(i - 1)) And LessNum(i) Then
                    clipped(0) = i
                    Exit For
                End If
            Next
        End If
        hasResult = False

        For i As Integer = LessNum.Length - (yobun + 1) To CInt(LessNum.Length / 2 - 1) Step -1
            If LessNum(i - 1) And Not (LessNum(i)) Then
                clipped(1) = i - 1
                hasResult = True
                Exit For
            End If
        Next

        If Not hasResult Then
            For i As Integer = LessNum.Length - (yobun + 1) To LessNum.Length - 1
                If LessNum(i - 1) And Not (LessNum(i)) Then
                    clipped(1) = i - 1
                    Exit For
                End If
            Next
        End If

        Return clipped
    End Function

#End Region

    '#############################################################################################
    Private Sub LogicParam_TOP(ByRef bin() As Integer, ByRef Num_Tate As Integer, ByRef Num_Yoko As Integer, ByRef LineW As Double, ByRef NumW As Double)
        'Num_Tateは計算する余地なし値が含まれるから認識しないよう値あり－２行（全てに数字は必要ない）
        Num_Yoko = CInt(bin.Length / 2)
        ' bin holds start/end pairs, so Num_Yoko is the pair count. NumW is the mean of end -
        ' start + 1 over the pairs, and LineW the mean of next start - end + 1 between them.
        ' Example: 5,20,24,40 gives NumW (16+17)/2 = 16.5 and LineW 5/1 = 5. Num_Tate is not
        ' touched.
        LineW = 0
        NumW = 0
        For i As Integer = 0 To Num_Yoko - 1
            NumW = NumW + bin(2 * i + 1) - bin(2 * i) + 1
        Next

        NumW = NumW / Num_Yoko

        For i As Integer = 0 To Num_Yoko - 1 - 1
            LineW = LineW + bin(2 * i + 2) - bin(2 * i + 1) + 1
        Next

        LineW = LineW / (Num_Yoko - 1)
    End Sub
    Private Sub LogicParam_LEFT(ByRef bin() As Integer, ByRef Num_Tate As Integer, ByRef Num_Yoko As Integer, ByRef LineW As Double, ByRef NumW As Double)
        'Num_Tateは計算する余地なし値が含まれるから認識しないよう値あり－２行（全てに数字は必要ない）
        Num_Tate = CInt(bin.Length / 2)
        ' The same arithmetic for the left band, with the pair count in Num_Tate; Num_Yoko is not
        ' touched.
        LineW = 0
        NumW = 0
        For i As Integer = 0 To Num_Tate - 1
            NumW = NumW + bin(2 * i + 1) - bin(2 * i) + 1
        Next

        NumW = NumW / Num_Tate

        For i As Integer = 0 To Num_Tate - 1 - 1
            LineW = LineW + bin(2 * i + 2) - bin(2 * i + 1) + 1
        Next

        LineW = LineW / (Num_Tate - 1)
    End Sub

    '#############################################################################################
    Private Function find_LESS(ByRef array() As Integer, ByVal th As Double) As Boolean()
        '数値をTrue，Falseに分ける関数
        Dim i As Integer
        ' Values strictly below th give True, so a value equal to th is False; there is one flag
        ' per input. Example: 3, 10, 5 with th 5 gives True, False, False.
        Dim result((array.Length - 1)) As Boolean

        For i = 0 To array.Length - 1
            If (array(i) < th) Then
                result(i) = True
            Else
                result(i) = False
            End If
        Next
        Return result
    End Function

    '###########################################################################
    '実験済みコードからコピー

    Private Function NumSlot(ByRef sum() As Integer) As Integer()
        ' Turns a projection profile into boundary positions. The threshold is a third of med_med,
        ' the mean of what CalcLib.Cache returns for the positions Find_MORE reports against half
        ' the peak. Values below it are flagged True.
        Dim NumslotFlag() As Boolean     '領域の境界を求める

        Dim maxal() As Integer = CalcLib.Max(sum)
        Dim mori() As Integer = CalcLib.Find_MORE(sum, maxal(0) / 2)
        Dim med() As Integer = CalcLib.Cache(sum, mori)
        Dim med_med As Integer = CInt(CalcLib.Mean(med))

        NumslotFlag = find_LESS(sum, med_med / 3)
        'TrueとFalseの切り替わる場所
        Dim temparray(NumslotFlag.Length - 1) As Integer
        Dim cnt As Integer = 0
        ' Records i wherever the flag at i differs from the flag at i+1. Each entry is the last
        ' index before a change, so the entries alternate between the two kinds of change.
        For i As Integer = 0 To NumslotFlag.Length - 2
            If NumslotFlag(i + 1) Xor NumslotFlag(i) Then
                temparray(cnt) = i
                cnt += 1
            End If
        Next
        ReDim Preserve temparray(cnt - 1)

        '-------------------------------------------------
        'ノイズ除去-----------------------------------------------
        '一般的な桁の大きさを求める（例えば飛び先の数字含み）
        Dim aveslot As Double
        ' aveslot is the mean gap between consecutive entries, mixing segment and gap widths. A
        ' first or last segment narrower than that mean is dropped. Example: 3,10,12,19,21,28,29
        ' has gaps 7,2,7,2,7,1 with mean 26/6 ≈ 4.33; the last gap 1 is below it, so 29 goes,
        ' while the first gap 7 keeps 3.
        aveslot = 0
        For i As Integer = 0 To temparray.Length - 2
            aveslot += (temparray(i + 1) - temparray(i))
        Next
        aveslot = aveslot / (temparray.Length - 1)

        '右端が基準以下の大きさなら削除
        If (temparray(temparray.Length - 1) - temparray(temparray.Length - 2)) < aveslot Then
            ReDim Preserve temparray(temparray.Length - 2)
        End If

        '左端が基準以下の大きさなら削除
        If (temparray(1) - temparray(0)) < aveslot Then
            Dim temptemp(temparray.Length - 2) As Integer
            Array.Copy(temparray, 1, temptemp, 0, temparray.Length - 1)
            temparray = temptemp
        End If
        '-----------------------------------------------------------------------


        Return temparray
    End Function

    Private Function NumBin_TOP(ByRef bmp As Bitmap, ByRef LinePos(,) As Integer) As Integer()
        Dim newBinRegSize As Rectangle
        Dim spText As Byte(,)
        Dim It_Data() As Integer

        '数字領域取得用新rectangle生成--------------------------------------------
        newBinRegSize.X = LinePos(0, 0)
        newBinRegSize.Y = LinePos(5, 0)
        newBinRegSize.Width = LinePos(2, 0) - LinePos(0, 0) + 1
        newBinRegSize.Height = LinePos(3, 0) - LinePos(5, 0) + 1


        '元画像をnewBinRegSizeの大きさに切り抜き----------------------------------
        CheckRect(bmp.Size, newBinRegSize)
        Dim binBmp As Bitmap = bmp.Clone(newBinRegSize, bmp.PixelFormat)

        '切り抜いた画像を8BPPピクセル毎に行列に変換-------------------------------
        spText = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(binBmp)

        '行または列毎の和を求めるメソッド------------------------------------------
        It_Data = CalcLib.SumMatrix(spText, 2)

        '数字の塊の上端を求める----------------------------------------------------
        Dim tmp_slot() As Integer
        Dim tmp_slot2() As Integer
        tmp_slot = NumSlot(It_Data)

        '数字の塊の下端を求める----------------------------------------------------
        newBinRegSize.Y = newBinRegSize.Y + tmp_slot(0)
        ' The band ends at the end of the fifth pair, or of the last pair when fewer are found.
        ' Example: 14 entries use index 2*5-1 = 9; 6 entries use index 2*3-1 = 5.
        newBinRegSize.Height = tmp_slot(CInt(2 * Math.Min(tmp_slot.Length / 2, 5) - 1)) - tmp_slot(0) + 1
        CheckRect(bmp.Size, newBinRegSize)
        binBmp = bmp.Clone(newBinRegSize, bmp.PixelFormat)
        spText = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(binBmp)
        It_Data = CalcLib.SumMatrix(spText)
        tmp_slot2 = NumSlot(It_Data)

        Return tmp_slot2
    End Function
    ''' <summary>
    ''' Mirror of NumBin_TOP. It finds column boundaries of the grid body first, then a band from
    ''' the first boundary to the end of at most the fifth column pair, then row boundaries in that
    ''' band. These are returned as Y offsets from LinePos(5,0), since Y is never shifted here.
    ''' </summary>
    Private Function NumBin_LEFT(ByRef bmp As Bitmap, ByRef LinePos(,) As Integer) As Integer()
        Dim newBinRegSize As Rectangle
        Dim spText As Byte(,)
        Dim It_Data() As Integer

        '数字領域取得用新rectangle生成--------------------------------------------
        newBinRegSize.X = LinePos(0, 0)
        newBinRegSize.Y = LinePos(5, 0)
        newBinRegSize.Width = LinePos(2, 0) - LinePos(0, 0) + 1
        newBinRegSize.Height = LinePos(3, 0) - LinePos(5, 0) + 1


        '元画像をnewBinRegSizeの大きさに切り抜き----------------------------------
        CheckRect(bmp.Size, newBinRegSize)
        Dim binBmp As Bitmap = bmp.Clone(newBinRegSize, bmp.PixelFormat)

        '切り抜いた画像を8BPPピクセル毎に行列に変換-------------------------------
        spText = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(binBmp)

        '行または列毎の和を求めるメソッド------------------------------------------
        It_Data = CalcLib.SumMatrix(spText)

        '数字の塊の上端を求める----------------------------------------------------
        Dim tmp_slot() As Integer
        Dim tmp_slot2() As Integer
        tmp_slot = NumSlot(It_Data)

        '数字の塊の右端を求める----------------------------------------------------
        newBinRegSize.X = newBinRegSize.X + tmp_slot(0)
        ' Same five-pair limit as in NumBin_TOP, applied to the width.
        newBinRegSize.Width = tmp_slot(CInt(2 * Math.Min(tmp_slot.Length / 2, 5) - 1)) - tmp_slot(0) + 1

        CheckRect(bmp.Size, newBinRegSize)

        '切り抜いた画像を8BPPピクセル毎に行列に変換-------------------------------
        binBmp = bmp.Clone(newBinRegSize, bmp.PixelFormat)
        spText = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(binBmp)

        '行または列毎の和を求めるメソッド------------------------------------------
        It_Data = CalcLib.SumMatrix(spText, 2)
        tmp_slot2 = NumSlot(It_Data)

        Return tmp_slot2
    End Function


    Private Sub CheckNumBin_TOP(ByRef bmp As Bitmap, ByRef bin() As Integer, ByRef linepos(,) As Integer)
        '注意：元の画像に描画してはならない
        Dim binBmp As Bitmap
        Dim newBinRegSize As Rectangle
        For i As Integer = 0 To (bin.Length / 2) - 1

            newBinRegSize.X = linepos(0, 0) + bin(i * 2)
            newBinRegSize.Y = linepos(1, 0)
            newBinRegSize.Width = bin(i * 2 + 1) - bin(i * 2) + 1
            newBinRegSize.Height = linepos(5, 1) - linepos(1, 0) + 1

            binBmp = bmp.Clone(newBinRegSize, bmp.PixelFormat)
            binBmp.Save(debugFolder & "上部_縦の塊" & _DebugNumber.ToString("000") & "_" & i.ToString("000") & ".bmp", System.Drawing.Imaging.ImageFormat.Bmp)
        Next
    End Sub
    Private Sub CheckNumBin_LEFT(ByRef bmp As Bitmap, ByRef bin() As Integer, ByRef linepos(,) As Integer)
        '注意：元の画像に描画してはならない
        Dim binBmp As Bitmap
        Dim newBinRegSize As Rectangle
        For i As Integer = 0 To (bin.Length / 2) - 1

            newBinRegSize.X = linepos(4, 0)
            newBinRegSize.Y = linepos(5, 0) + bin(i * 2)
            newBinRegSize.Width = linepos(0, 1) - linepos(4, 0) + 1
            newBinRegSize.Height = bin(i * 2 + 1) - bin(i * 2) + 1

            binBmp = bmp.Clone(newBinRegSize, bmp.PixelFormat)
            binBmp.Save(debugFolder & "左部_横の塊" & _DebugNumber.ToString("000") & "_" & i.ToString("000") & ".bmp", System.Drawing.Imaging.ImageFormat.Bmp)
        Next
    End Sub

    '###########################################################################################

    Private Function LineDetect(ByRef bmp As Bitmap, ByRef Logic As LogicFitBoxControl, ByRef ZoomW As Double, ByRef ZoomH As Double) As Integer(,)
        ' LinePos(k, 0) and LinePos(k, 1) are the pixels just outside frame line k, in image
        ' coordinates. k = 0 is the vertical line NumRegSize.X right of the left edge, 1 the top,
        ' 2 the right, 3 the bottom, 4 the left, and 5 the horizontal line NumRegSize.Y below the
        ' top. Control coordinates are divided by the zoom to reach image pixels.
        Dim LinePos(5, 1) As Integer
        Dim hokan As Rectangle
        Dim hokan3() As Integer
        Dim hokan4 As Bitmap
        Dim anabiki As Integer
        ' Half-width of each search window, at least 20 pixels and more at small zoom. Example:
        ' zoom 0.2 gives 6/0.2 = 30; zoom 0.5 gives 12, so 20 is used.
        anabiki = CInt(Math.Max(20, 6 / Math.Min(ZoomW, ZoomH)))

        hokan.X = CInt((Logic.Location.X + Logic.NumRegSize.X - 1) / ZoomW - anabiki)
        hokan.Y = CInt(Logic.Location.Y / ZoomH + anabiki)
        hokan.Width = 2 * anabiki + 1
        hokan.Height = CInt(Logic.NumRegSize.Y / ZoomH - 2 * anabiki)
        CheckRect(bmp.Size, hokan)
        hokan4 = bmp.Clone(hokan, bmp.PixelFormat)

        hokan3 = LineDetect2(hokan4, 0)
        LinePos(0, 0) = hokan3(0) + hokan.X
        LinePos(0, 1) = hokan3(1) + hokan.X

        hokan.X = CInt((Logic.Location.X + Logic.NumRegSize.X - 1) / ZoomW + anabiki)
        hokan.Y = CInt(Logic.Location.Y / ZoomH - anabiki)
        hokan.Width = CInt((Logic.Width - Logic.NumRegSize.X) / ZoomW - 2 * anabiki)
        hokan.Height = 2 * anabiki + 1
        CheckRect(bmp.Size, hokan)
        hokan4 = bmp.Clone(hokan, bmp.PixelFormat)

        hokan3 = LineDetect2(hokan4, 2)
        LinePos(1, 0) = hokan3(0) + hokan.Y
        LinePos(1, 1) = hokan3(1) + hokan.Y

        hokan.X = CInt((Logic.Location.X + Logic.Width - 1) / ZoomW - anabiki)
        hokan.Y = CInt(Logic.Location.Y / ZoomH + anabiki)
        hokan.Width = 2 * anabiki + 1
        hokan.Height = CInt(Logic.Height / ZoomH - 2 * anabiki)
        CheckRect(bmp.Size, hokan)
        hokan4 = bmp.Clone(hokan, bmp.PixelFormat)

        hokan3 = LineDetect2(hokan4, 1)
        LinePos(2, 0) = hokan3(0) + hokan.X
        LinePos(2, 1) = hokan3(1) + hokan.X

        hokan.X = CInt(Logic.Location.X / ZoomW + anabiki)
        hokan.Y = CInt((Logic.Location.Y + Logic.Height - 1) / ZoomH - anabiki)
        hokan.Width = CInt(Logic.Width / ZoomW - 2 * anabiki)
        hokan.Height = 2 * anabiki + 1
        CheckRect(bmp.Size, hokan)
        hokan4 = bmp.Clone(hokan, bmp.PixelFormat)

        hokan3 = LineDetect2(hokan4, 3)
        LinePos(3, 0) = hokan3(0) + hokan.Y
        LinePos(3, 1) = hokan3(1) + hokan.Y

        hokan.X = CInt(Logic.Location.X / ZoomW - anabiki)
        hokan.Y = CInt((Logic.Location.Y + Logic.NumRegSize.Y - 1) / ZoomH + anabiki)
        hokan.Width = 2 * anabiki + 1
        hokan.Height = CInt((Logic.Height - Logic.NumRegSize.Y) / ZoomH - 2 * anabiki)
        CheckRect(bmp.Size, hokan)
        hokan4 = bmp.Clone(hokan, bmp.PixelFormat)

        hokan3 = LineDetect2(hokan4, 0)
        LinePos(4, 0) = hokan3(0) + hokan.X
        LinePos(4, 1) = hokan3(1) + hokan.X

        hokan.X = CInt(Logic.Location.X / ZoomW + anabiki)
        hokan.Y = CInt((Logic.Location.Y + Logic.NumRegSize.Y - 1) / ZoomH - anabiki)
        hokan.Width = CInt(Logic.NumRegSize.X / ZoomW - 2 * anabiki)
        hokan.Height = 2 * anabiki + 1
        CheckRect(bmp.Size, hokan)
        hokan4 = bmp.Clone(hokan, bmp.PixelFormat)

        hokan3 = LineDetect2(hokan4, 2)
        LinePos(5, 0) = hokan3(0) + hokan.Y
        LinePos(5, 1) = hokan3(1) + hokan.Y

        Return LinePos
    End Function

    ''' <summary>
    ''' Shrinks rect in place by any overhang past the bitmap's edges. Example: X -3, Width 20
    ''' becomes X 0, Width 17; X 90, Width 20 on a 100-pixel-wide image becomes Width 10.
    ''' </summary>
    Private Sub CheckRect(ByRef bmpSize As Size, ByRef rect As Rectangle)
        If rect.X < 0 Then
            rect.Width = rect.Width + rect.X
            rect.X = 0
        End If
        If rect.Y < 0 Then
            rect.Height = rect.Height + rect.Y
            rect.Y = 0
        End If
        If rect.X + rect.Width > bmpSize.Width Then
            rect.Width = bmpSize.Width - rect.X
        End If
        If rect.Y + rect.Height > bmpSize.Height Then
            rect.Height = bmpSize.Height - rect.Y
        End If
    End Sub

    ''' <summary>
    ''' Returns the two positions just outside the first line met from the scan side. A line is
    ''' where the projection reaches half its peak; columns are summed for directions 0 and 1, rows
    ''' for 2 and 3. Directions 0 and 2 scan forward, 1 and 3 backward. Example: sums 0,0,10,10,10,0
    ''' give 1 and 5 forward, and 5 and 1 backward.
    ''' </summary>
    Private Function LineDetect2(ByRef bmp As Bitmap, ByRef direction As Integer) As Integer()
        Dim retInt(1) As Integer
        Dim i As Integer
        Dim Erase_Cnt_Data() As Integer
        Dim max_al() As Integer
        Dim Matrix As Byte(,)
        Dim bmp_size As Integer

        Select Case direction
            Case 0
                '左上
                'アナビキ幅-----------------------------------------------------------------
                Matrix = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(bmp)
                Erase_Cnt_Data = CalcLib.SumMatrix(Matrix)
                max_al = CalcLib.Max(Erase_Cnt_Data)
                bmp_size = Erase_Cnt_Data.Length
                '前半分など（アナビキ領域Y軸）の閾値を超える位置を探す---------------------------
                For i = 0 To bmp_size - 1
                    ' If position 0 already reaches half the peak, retInt(0) becomes -1.
                    If Erase_Cnt_Data(i) >= max_al(0) / 2 Then
                        retInt(0) = i - 1           'アナビキ幅の開始位置
                        Exit For
                    End If
                Next

                '開始位置から後半分など（各数字の太さ）の閾値を下回る位置を探す-------------------
                For i = retInt(0) + 1 To bmp_size - 1
                    If Erase_Cnt_Data(i) <= max_al(0) / 2 Then
                        retInt(1) = i           'アナビキ幅の最後
                        Exit For
                    End If
                Next


            Case 1
                '右上
                'アナビキ幅-----------------------------------------------------------------
                Matrix = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(bmp)
                Erase_Cnt_Data = CalcLib.SumMatrix(Matrix)
                max_al = CalcLib.Max(Erase_Cnt_Data)
                bmp_size = Erase_Cnt_Data.Length

                '前半分など（アナビキ領域Y軸）の閾値を超える位置を探す---------------------------
                For i = bmp_size - 1 To 0 Step -1
                    If Erase_Cnt_Data(i) >= max_al(0) / 2 Then
                        retInt(0) = i + 1           'アナビキ幅の開始位置
                        Exit For
                    End If
                Next

                '開始位置から後半分など（各数字の太さ）の閾値を下回る位置を探す-------------------
                For i = retInt(0) - 1 To 0 Step -1
                    If Erase_Cnt_Data(i) <= max_al(0) / 2 Then

                        retInt(1) = i           'アナビキ幅の最後
                        Exit For

                    End If
                Next

            Case 2
                '左下
                'アナビキ幅-----------------------------------------------------------------
                Matrix = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(bmp)
                Erase_Cnt_Data = CalcLib.SumMatrix(Matrix, 2)
                max_al = CalcLib.Max(Erase_Cnt_Data)
                bmp_size = Erase_Cnt_Data.Length

                '前半分など（アナビキ領域Y軸）の閾値を超える位置を探す---------------------------
                For i = 0 To bmp_size - 1
                    If Erase_Cnt_Data(i) >= max_al(0) / 2 Then
                        retInt(0) = i - 1           'アナビキ幅の開始位置
                        Exit For
                    End If
                Next

                '開始位置から後半分など（各数字の太さ）の閾値を下回る位置を探す-------------------
                For i = retInt(0) + 1 To bmp_size - 1
                    If Erase_Cnt_Data(i) <= max_al(0) / 2 Then
                        retInt(1) = i           'アナビキ幅の最後
                        Exit For
                    End If
                Next


            Case 3
                '右下
                'アナビキ幅-----------------------------------------------------------------
                Matrix = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(bmp)
                Erase_Cnt_Data = CalcLib.SumMatrix(Matrix, 2)
                max_al = CalcLib.Max(Erase_Cnt_Data)
                bmp_size = Erase_Cnt_Data.Length

                '前半分など（アナビキ領域Y軸）の閾値を超える位置を探す---------------------------
                For i = bmp_size - 1 To 0 Step -1

                    If Erase_Cnt_Data(i) >= max_al(0) / 2 Then

                        retInt(0) = i + 1           'アナビキ幅の開始位置
                        Exit For

                    End If

                Next

                '開始位置から後半分など（各数字の太さ）の閾値を下回る位置を探す-------------------
                For i = retInt(0) - 1 To 0 Step -1

                    If Erase_Cnt_Data(i) <= max_al(0) / 2 Then

                        retInt(1) = i           'アナビキ幅の最後
                        Exit For

                    End If

                Next

        End Select
        Return retInt
    End Function

    Private Sub CheckLogicRegion(ByRef bmp As Bitmap, ByRef Linepos(,) As Integer)
        ' Debug image of both edges of all six lines, drawn with value 2; the matrix is indexed
        ' (row, column). Turning any flag on creates the debug folder, which the saves under every
        ' flag need.
        Dim mtx As Byte(,) = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(bmp)
        Dim i As Integer

        For i = Linepos(1, 0) To Linepos(5, 0)
            mtx(i, Linepos(0, 0)) = 2
        Next
        For i = Linepos(0, 0) To Linepos(2, 0)
            mtx(Linepos(1, 0), i) = 2
        Next
        For i = Linepos(1, 0) To Linepos(3, 0)
            mtx(i, Linepos(2, 0)) = 2
        Next
        For i = Linepos(4, 0) To Linepos(2, 0)
            mtx(Linepos(3, 0), i) = 2
        Next
        For i = Linepos(5, 0) To Linepos(3, 0)
            mtx(i, Linepos(4, 0)) = 2
        Next
        For i = Linepos(4, 0) To Linepos(0, 0)
            mtx(Linepos(5, 0), i) = 2
        Next

        For i = Linepos(1, 1) To Linepos(5, 1)
            mtx(i, Linepos(0, 1)) = 2
        Next
        For i = Linepos(0, 1) To Linepos(2, 1)
            mtx(Linepos(1, 1), i) = 2
        Next
        For i = Linepos(1, 1) To Linepos(3, 1)
            mtx(i, Linepos(2, 1)) = 2
        Next
        For i = Linepos(4, 1) To Linepos(2, 1)
            mtx(Linepos(3, 1), i) = 2
        Next
        For i = Linepos(5, 1) To Linepos(3, 1)
            mtx(i, Linepos(4, 1)) = 2
        Next
        For i = Linepos(4, 1) To Linepos(0, 1)
            mtx(Linepos(5, 1), i) = 2
        Next

        Dim newBmp As Bitmap = BMPLib.MatrixtoBMP8bppIndexed(mtx, bmp.HorizontalResolution, bmp.VerticalResolution)
        System.IO.Directory.CreateDirectory(debugFolder)
        newBmp.Save(debugFolder & "ロジック領域_" & _DebugNumber.ToString("000") & ".bmp", System.Drawing.Imaging.ImageFormat.Bmp)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Only sets CancellationPending; DoWork sees it at its next check. CancelAsync throws
        ' InvalidOperationException unless the worker's WorkerSupportsCancellation is set.
        BackgroundWorker1.CancelAsync()
    End Sub

    ''' <summary>
    ''' Values stored in _errorCode, each naming the band and the stage that rejected the image.
    ''' Because _errorCode is an Integer, users see the number: DetectBinError_Top is 0 and
    ''' LineDetectNotMatchError_Left is 9.
    ''' </summary>
    Public Enum ErrorCode
        DetectBinError_Top
        LineWidthError_Top
        NumCountError_Top
        LineDetectError_Top
        LineDetectNotMatchError_Top
        DetectBinError_Left
        LineWidthError_Left
        NumCountError_Left
        LineDetectError_Left
        LineDetectNotMatchError_Left
    End Enum

    ''' <summary>
    ''' Raised only when DoWork stored a result and neither an error nor a cancel occurred.
    ''' </summary>
    Public Event EstimationFinish(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
    ''' <summary>
    ''' The code stored by the last failing stage, as an Integer matching ErrorCode.
    ''' </summary>
    Public ReadOnly Property GetErrorCode() As Integer
        Get
            Return _errorCode
        End Get
    End Property

    ''' <summary>
    ''' Part of every debug file name, so runs with different numbers do not overwrite each other's
    ''' images; most names pad it to three digits.
    ''' </summary>
    Public Property DebugNumber() As Integer
        Get
            Return _DebugNumber
        End Get
        Set(ByVal value As Integer)
            _DebugNumber = value
        End Set
    End Property
    ''' <summary>
    ''' Indices 0 to 10, one per debug image; an index outside that range raises
    ''' IndexOutOfRangeException.
    ''' </summary>
    Default Public Property DebugFlag(ByVal i As Integer) As Boolean
        Get
            Return _DebugFlag(i)
        End Get
        Set(ByVal value As Boolean)
            _DebugFlag(i) = value
            If value Then System.IO.Directory.CreateDirectory(debugFolder)
        End Set
    End Property
    ''' <summary>
    ''' Starts at 1, so the first run's debug files use 001.
    ''' </summary>
    Private _DebugNumber As Integer = 1
    ''' <summary>
    ''' Eleven flags, all off until set through DebugFlag.
    ''' </summary>
    Private _DebugFlag(10) As Boolean
    ''' <summary>
    ''' Starts at 0, the value of DetectBinError_Top.
    ''' </summary>
    Private _errorCode As Integer
End Class
