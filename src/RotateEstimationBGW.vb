''' <summary>
''' Estimates a bitmap's rotation angle in two background stages behind a progress window whose one
''' bar is shared: Process1 starts BackgroundWorker1 running Process1_TMP along x and fills the
''' lower half, then Process2 starts BackgroundWorker2 running Process2_TMP along y and continues
''' from 50. Each Process call hands its worker a clone of the bitmap, which the worker disposes
''' once its estimate is done. Results return through EstimationFinish1 and EstimationFinish2, whose
''' event args are the worker's completion args on success and Nothing on error or cancel. A
''' successful e.Result is a nullable angle in degrees, Nothing when no agreeing chain of estimates
''' was found. Only stage 2's completion hides the window, and Button1 asks both workers to cancel.
''' </summary>
Public Class RotateEstimationBGW

    Public Event EstimationFinish1(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
    Public Event EstimationFinish2(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

    Private Sub ProcViewer_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Button1.Enabled = True
    End Sub

    ''' <summary>
    ''' Runs on the worker thread; arg(0) is the clone made by Process1, so disposing it frees only
    ''' the worker's copy.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim arg() As Object = CType(e.Argument, Object())
        Dim bmp As Bitmap = CType(arg(0), Bitmap)
        e.Result = Process1_TMP(bmp)
        bmp.Dispose()
        ' Setting Cancel after the pass sends the completion handler down its Cancelled branch, so
        ' an estimate already computed is dropped.
        If BackgroundWorker1.CancellationPending Then e.Cancel = True
    End Sub
    Private Sub BackgroundWorker2_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker2.DoWork
        Dim arg() As Object = CType(e.Argument, Object())
        Dim bmp As Bitmap = CType(arg(0), Bitmap)
        e.Result = Process2_TMP(bmp)
        bmp.Dispose()
        If BackgroundWorker2.CancellationPending Then e.Cancel = True
    End Sub

    ''' <summary>
    ''' Worker 1 scales its reports to the lower half and worker 2 adds 50, so the single bar shows
    ''' both stages in turn.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        ProgressBar1.Value = e.ProgressPercentage
    End Sub
    Private Sub BackgroundWorker2_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker2.ProgressChanged
        ProgressBar1.Value = e.ProgressPercentage
    End Sub

    ''' <summary>
    ''' Subscribers get Nothing instead of event args on error or cancel, so they must check for
    ''' Nothing before reading e.Result, and a successful Result may itself be Nothing.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        If Not (e.Error Is Nothing) Then
            MessageBox.Show(e.Error.Message + "  コード:RE_BGW1_RWC", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            RaiseEvent EstimationFinish1(sender, Nothing)
            Exit Sub
        ElseIf (e.Cancelled) Then
            RaiseEvent EstimationFinish1(sender, Nothing)
            Exit Sub
        Else
            RaiseEvent EstimationFinish1(sender, e)
        End If
    End Sub
    Private Sub BackgroundWorker2_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker2.RunWorkerCompleted
        If Not (e.Error Is Nothing) Then
            MessageBox.Show(e.Error.Message + "  コード:RE_BGW2_RWC", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            RaiseEvent EstimationFinish2(sender, Nothing)
        ElseIf (e.Cancelled) Then
            RaiseEvent EstimationFinish2(sender, Nothing)
        Else
            RaiseEvent EstimationFinish2(sender, e)
        End If

        ' Only stage 2 hides the window, so it stays visible between stages; DoEvents lets the
        ' hide be processed before returning.
        Me.Visible = False
        My.Application.DoEvents()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' CancelAsync only raises CancellationPending, which DoWork reads once its pass is done.
        BackgroundWorker1.CancelAsync()
        BackgroundWorker2.CancelAsync()
    End Sub

    ''' <summary>
    ''' The clone keeps the caller's bitmap usable while the worker owns and disposes its copy;
    ''' calling again while worker 1 is still busy makes RunWorkerAsync throw.
    ''' </summary>
    Public Sub Process1(ByRef bmp As Bitmap)
        ProgressBar1.Value = 0
        Me.Show()
        Dim arg As Object() = {CType(bmp.Clone(), Bitmap)}
        BackgroundWorker1.RunWorkerAsync(arg)
    End Sub
    Public Sub Process2(ByRef bmp As Bitmap)
        ' Starting at 50 continues the bar where stage 1 stopped.
        ProgressBar1.Value = 50
        Me.Show()
        Dim arg As Object() = {CType(bmp.Clone(), Bitmap)}
        BackgroundWorker2.RunWorkerAsync(arg)
    End Sub

    Public Function Process1_TMP(ByRef bmp As Bitmap) As Nullable(Of Double)
        Dim conA() As Integer, x_i As Integer, array_(,) As Byte
        Dim conB() As Integer, conC() As Integer, conv() As Integer
        Dim count As Integer
        Dim deg As Double
        Dim deg_temp() As Double
        Dim rslm As Integer
        Dim vec() As Integer
        Dim x_temp As Integer, x_processed As Integer, x_all As Integer

        'estimation range
        'x coord. reading, right side
        Dim x_start As Integer = bmp.Size.Width * 0.9
        ' Width 1000: x_start = 900, x_startCount = (900 − 200) / 30 ≈ 23.3, x_all = 23.3 × 1000 /
        ' 100 → 233, a rough total of compared lines used only to scale progress.
        Dim x_startCount As Double = (x_start - (bmp.Size.Width * 0.2)) / (3000 / 100)
        x_all = x_startCount * bmp.Size.Width / 100
        x_processed = 0

        'result logging
        ReDim deg_temp(5)

        'main
        array_ = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(bmp) 'read picture as array, (0,0)=top left

        'line1
        For x_temp = bmp.Size.Width * 0.9 To bmp.Size.Width * 0.2 Step -3000 / 100
            'x line reading
            conA = CalcLib.MatrixtoArray(array_, x_temp, 2)

            'averaging count
            count = 0

            'next y line reading
            For x_i = 0 To Math.Floor((bmp.Size.Width - x_temp) / 100) - 2
                conB = CalcLib.MatrixtoArray(array_, x_temp + 100 * (x_i + 1), 2)

                'feature vector
                conv = CalcLib.Conv(conA, conB, 30 * (x_i + 1))
                ' The offset given to Conv grows by 30 per extra 100 of distance and is taken off
                ' vec(1) again; a value of 5 at distance 200 gives Atan2(5, 200) ≈ 1.43°.
                vec = CalcLib.Max(conv) : vec(1) = vec(1) - 30 * (x_i + 1)

                'degree
                deg_temp(x_i) = Math.Atan2(vec(1), 100 * (x_i + 1)) * 180 / Math.PI 'estimated degree

                ' Estimates must lie strictly within 0.3° of the previous one: 1.20 then 1.45 adds
                ' to count, 1.20 then 1.55 ends the run. An iteration only runs while count ≤ 4,
                ' so x_i never passes slot 5.
                If x_i > 0 Then 'if 2nd loop complete, three relation and result logging
                    If (deg_temp(x_i - 1) - 0.3) < deg_temp(x_i) And deg_temp(x_i) < (deg_temp(x_i - 1) + 0.3) Then
                        count += 1
                        If count = 5 Then
                            Exit For
                        End If
                    Else
                        Exit For
                    End If
                End If
            Next

            'graph of xx
            x_processed += Math.Floor((bmp.Size.Width - x_temp) / 100)
            ' Progress advances by the width of the range just scanned, not by the iterations
            ' actually run.
            BackgroundWorker1.ReportProgress((x_processed / x_all) * 50)

            'line2
            If count = 5 Then
                'average
                deg = CalcLib.Mean(deg_temp)
                ' At count 5, slots 0 to 5 hold exactly the chained estimates, so the mean covers
                ' all six.
                Exit For
            Else
                ' The backward run continues the same chain. Its first estimate is compared with
                ' slot rslm, the last forward one, and its agreements add to count. A start with no
                ' forward estimate compares with whatever slot 0 holds, so a blank column breaks here.
                rslm = count
                ' At each backward step count = rslm + x_i ≤ 4, so slot x_i + rslm + 1 stays
                ' within 0 to 5.
                For x_i = 0 To Math.Floor(x_temp / 100) - 1
                    conC = CalcLib.MatrixtoArray(array_, x_temp - (100 * (x_i + 1)), 2)

                    conv = CalcLib.Conv(conA, conC, 30 * (x_i + 1))
                    vec = CalcLib.Max(conv) : vec(1) = vec(1) - 30 * (x_i + 1)

                    ' Negated because the compared line lies on the other side of the start line,
                    ' so the same tilt yields an offset of opposite sign.
                    deg_temp(x_i + rslm + 1) = -Math.Atan2(vec(1), 100 * (x_i + 1)) * 180 / Math.PI
                    If (deg_temp(x_i - 1 + rslm + 1) - 0.3) < deg_temp(x_i + rslm + 1) And deg_temp(x_i + rslm + 1) < (deg_temp(x_i - 1 + rslm + 1) + 0.3) Then
                        count += 1
                        If count = 5 Then
                            Exit For
                        End If
                    Else
                        Exit For
                    End If
                Next
                'graph of xx
                x_processed += Math.Floor(x_temp / 100)
                BackgroundWorker1.ReportProgress((x_processed / x_all) * 50)
                'continue line2
                If count = 5 Then
                    'average
                    deg = CalcLib.Mean(deg_temp)
                    Exit For
                End If
            End If
        Next

        BackgroundWorker1.ReportProgress(50)

        ' Nothing tells the caller no start line reached six agreeing estimates; unlike
        ' Process2_TMP, the angle is negated before returning.
        If Not (count = 5) Then
            Return Nothing
        Else
            Return -deg
        End If
    End Function
    ''' <summary>
    ''' Same search as Process1_TMP, with lines read in mode 1 and stepped along the height,
    ''' reporting on the upper half of the bar and returning the mean without negation.
    ''' </summary>
    Public Function Process2_TMP(ByRef bmp As Bitmap) As Nullable(Of Double)
        Dim conA() As Integer, y_i As Integer, array_(,) As Byte
        Dim conB() As Integer, conC() As Integer, conv() As Integer
        Dim count As Integer
        Dim deg As Double
        Dim deg_temp() As Double
        Dim rslm As Integer
        Dim vec() As Integer
        Dim y_temp As Integer, y_processed As Integer, y_all As Integer

        'estimation range
        'y coord. estimation, upper side
        Dim y_start As Integer = bmp.Size.Height * 0.9
        Dim y_startCount As Double = (y_start - (bmp.Size.Height * 0.2)) / (3000 / 100)
        y_all = y_startCount * bmp.Size.Height / 100
        y_processed = 0

        'result logging
        ReDim deg_temp(5)

        'main
        array_ = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(bmp) 'read picture as array, (0,0)=top left

        'line1
        For y_temp = bmp.Size.Height * 0.9 To bmp.Size.Height * 0.2 Step -3000 / 100
            'y line reading
            conA = CalcLib.MatrixtoArray(array_, y_temp, 1)

            'averaging count
            count = 0

            'next x line reading
            For y_i = 0 To Math.Floor((bmp.Size.Height - y_temp - 1) / 100) - 1
                ' The −1 inside the bound keeps y_temp + 100 × (y_i + 1) at most Height − 1: with
                ' height 1000 and y_temp = 850, floor(149/100) − 1 = 0, so row 950 is compared.
                conB = CalcLib.MatrixtoArray(array_, y_temp + 100 * (y_i + 1), 1)

                'feature vector
                conv = CalcLib.Conv(conA, conB, 30 * (y_i + 1))
                vec = CalcLib.Max(conv) : vec(1) = vec(1) - 30 * (y_i + 1)

                'degree
                deg_temp(y_i) = Math.Atan2(vec(1), 100 * (y_i + 1)) * 180 / Math.PI 'estimated degree

                If y_i > 0 Then 'if 2nd loop complete, three relation and result logging
                    If (deg_temp(y_i - 1) - 0.3) < deg_temp(y_i) And deg_temp(y_i) < (deg_temp(y_i - 1) + 0.3) Then
                        count += 1
                        If count = 5 Then
                            Exit For
                        End If
                    Else
                        Exit For
                    End If
                End If
            Next

            'graph of yy
            y_processed += Math.Floor((bmp.Size.Height - y_temp) / 100)
            ' Adding 50 places stage 2 above stage 1's half of the bar.
            BackgroundWorker2.ReportProgress((y_processed / y_all) * 50 + 50)

            'line2
            If count = 5 Then
                'average
                deg = CalcLib.Mean(deg_temp)
                Exit For
            Else
                rslm = count
                For y_i = 0 To Math.Floor(y_temp / 100) - 1
                    conC = CalcLib.MatrixtoArray(array_, y_temp - (100 * (y_i + 1)), 1)

                    conv = CalcLib.Conv(conA, conC, 30 * (y_i + 1))
                    vec = CalcLib.Max(conv) : vec(1) = vec(1) - 30 * (y_i + 1)

                    deg_temp(y_i + rslm + 1) = -Math.Atan2(vec(1), 100 * (y_i + 1)) * 180 / Math.PI
                    If (deg_temp(y_i - 1 + rslm + 1) - 0.3) < deg_temp(y_i + rslm + 1) And deg_temp(y_i + rslm + 1) < (deg_temp(y_i - 1 + rslm + 1) + 0.3) Then
                        count += 1
                        If count = 5 Then
                            Exit For
                        End If
                    Else
                        Exit For
                    End If
                Next
                'graph of yy
                y_processed += Math.Floor(y_temp / 100)
                BackgroundWorker2.ReportProgress((y_processed / y_all) * 50 + 50)
                'continue line2
                If count = 5 Then
                    'average
                    deg = CalcLib.Mean(deg_temp)
                    Exit For
                End If
            End If
        Next

        BackgroundWorker2.ReportProgress(100)

        ' deg is only assigned when a chain completes, so the trace shows 0 whenever Nothing is
        ' returned.
        Debug.Print("estimation2 dgree:" + deg.ToString)
        If Not (count = 5) Then
            Return Nothing
        Else
            Return deg
        End If
    End Function
End Class
