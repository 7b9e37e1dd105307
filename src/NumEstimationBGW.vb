''' <summary>
''' Runs digit recognition over two grids of cell rectangles on a background worker while this form
''' shows progress and a cancel button. The caller sets recDir and calls Process. The worker loads
''' model descriptors from recDir, classifies each cropped cell with NumEstimationDo and returns one
''' estimate grid per input grid. On completion the form hides and EstimationFinish fires, carrying
''' the completion arguments only on success.
''' </summary>
Public Class NumEstimationBGW
    Public Event EstimationFinish(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

    ReadOnly Property desc_model() As Descriptor()
        Get
            Return _desc_model
        End Get
    End Property
    Private _desc_model() As Descriptor

    ''' <summary>
    ''' The worker reads this when it starts, so it must be set before Process.
    ''' </summary>
    WriteOnly Property recDir() As String
        Set(ByVal value As String)
            _recDir = value
        End Set
    End Property
    Private _recDir As String

    ReadOnly Property ErrorCode() As Integer
        Get
            Return _errorCode
        End Get
    End Property

    Private _errorCode As Integer = 0

    ''' <summary>
    ''' The worker gets its own clone of the bitmap, and DoEvents lets the form paint before the
    ''' work starts.
    ''' </summary>
    Public Sub Process(ByRef bmp As Bitmap, ByRef pos()(,) As Rectangle)
        ProgressBar1.Value = 0
        Me.Show()
        Application.DoEvents()
        BackgroundWorker1.RunWorkerAsync(New Object() {CType(bmp.Clone, Bitmap), pos})
    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        ProgressBar1.Value = e.ProgressPercentage
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' Subscribers receive Nothing on error or cancel, so they must test e before reading
        ' e.Result. On success e.Result is itself Nothing when no model file was found.
        Me.Visible = False : My.Application.DoEvents()
        If e.Error IsNot Nothing Then
            MessageBox.Show(e.Error.Message & "  コード:NE_BGW1_RWC", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            RaiseEvent EstimationFinish(sender, Nothing)
        ElseIf e.Cancelled Then
            RaiseEvent EstimationFinish(sender, Nothing)
        Else
            RaiseEvent EstimationFinish(sender, e)
        End If
    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim arr() As Object = e.Argument
        Dim bmp As Bitmap = arr(0)
        Dim ix, iy As Integer
        Dim pos()(,) As Rectangle = arr(1)

        _desc_model = ModelDescLoad(_recDir, numDescriptor)
        If IsNothing(_desc_model) Then MessageBox.Show("数字を認識するための学習ファイルが存在しません。", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning) : e.Result = Nothing : Exit Sub

        ' Counts cells, not pixels: a 3x4 first grid and a 2x4 second grid give 20, the
        ' denominator of every progress percentage.
        Dim sumPix As Integer = pos(0).GetLength(0) * pos(0).GetLength(1) + pos(1).GetLength(0) * pos(1).GetLength(1)

        Dim rp0(pos(0).GetLength(0) - 1, pos(0).GetLength(1) - 1) As NumEstimate
        For ix = 0 To pos(0).GetLength(0) - 1
            If BackgroundWorker1.CancellationPending Then e.Cancel = True : Exit Sub
            For iy = 0 To pos(0).GetLength(1) - 1
                rp0(ix, iy) = NumEstimationDo(bmp.Clone(pos(0)(ix, iy), bmp.PixelFormat), _desc_model, numDescriptor)
                ' In that example, first-grid cell (1,2) reports Fix((1*4+2)/20*100) = 30.
                BackgroundWorker1.ReportProgress(Fix((ix * pos(0).GetLength(1) + iy) / (sumPix) * 100))
            Next
        Next

        Dim rp1(pos(1).GetLength(0) - 1, pos(1).GetLength(1) - 1) As NumEstimate
        For ix = 0 To pos(1).GetLength(0) - 1
            If BackgroundWorker1.CancellationPending Then e.Cancel = True : Exit Sub
            For iy = 0 To pos(1).GetLength(1) - 1

                rp1(ix, iy) = NumEstimationDo(bmp.Clone(pos(1)(ix, iy), bmp.PixelFormat), _desc_model, numDescriptor)
                ' Second-grid cells are offset by the first grid's 12 cells, so cell (0,0) of the
                ' 2x4 grid reports Fix(12/20*100) = 60.
                BackgroundWorker1.ReportProgress(Fix((ix * pos(1).GetLength(1) + iy + pos(0).GetLength(0) * pos(0).GetLength(1)) / (sumPix) * 100))
            Next
        Next

        bmp.Dispose()
        ' 中止 is read before each line of cells and once every cell is done.
        If BackgroundWorker1.CancellationPending Then e.Cancel = True : Exit Sub
        e.Result = New NumEstimate()(,) {rp0, rp1}

    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Only requests cancellation; the worker stops at its next row check, so the row in
        ' progress still finishes.
        BackgroundWorker1.CancelAsync()
    End Sub
End Class
