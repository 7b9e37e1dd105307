' Converts a bitmap into a grayscale image, a black-and-white image and a 256-bin gray histogram
' on a BackgroundWorker, while this form shows a progress bar and a cancel button. Process clones
' the caller's bitmap and starts the worker. DoWork picks a reader for the pixel format that turns
' pixels into a gray Byte(,) matrix indexed (row, column), thresholds it into a 0/1 matrix, and
' rebuilds 8bpp indexed bitmaps from both matrices. In the GSflag path the source is read as 8bpp
' indexed data whose index bytes are thresholded directly, so no gray bitmap or histogram is made.
' The completed handler hides the form and reports failure, cancellation or an unsupported format;
' otherwise it raises BMP2MonoFinish with the worker's result.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Public Class BMP2MonoBGW

    ''' <summary>
    ''' Raised only when the worker finished without error or cancellation and returned a result.
    ''' e.Result is then the Object() {grayBMP, binBMP, GShist}, where grayBMP and GShist are
    ''' Nothing if the GSflag path ran.
    ''' </summary>
    Public Event BMP2MonoFinish(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

    ''' <summary>
    ''' Set to 1 by DoWork on the worker thread when the pixel format has no reader, and read by the
    ''' completed handler on the UI thread to choose which message to show.
    ''' </summary>
    Private _errorCode As Integer

    ''' <summary>
    ''' Behaves like the three-argument overload with GSflag False. The bitmap is cloned so the
    ''' worker owns and disposes its own copy, and the caller's bitmap is never touched from the
    ''' background thread. Show plus DoEvents lets the form paint before work begins. Calling this
    ''' again while the worker is still busy makes RunWorkerAsync throw.
    ''' </summary>
    Public Sub Process(ByRef bmp As System.Drawing.Bitmap, ByVal Th As Integer)
        ProgressBar1.Value = 0
        Me.Show()
        My.Application.DoEvents()
        BackgroundWorker1.RunWorkerAsync(New Object() {CType(bmp.Clone, System.Drawing.Bitmap), Th, False})
    End Sub

    ''' <summary>
    ''' GSflag True skips the format switch and treats bmp as 8bpp indexed, thresholding its raw
    ''' index bytes against Th. The argument array order (bitmap, threshold, flag) must match what
    ''' DoWork unpacks.
    ''' </summary>
    Public Sub Process(ByRef bmp As System.Drawing.Bitmap, ByVal Th As Integer, ByVal GSflag As Boolean)
        ProgressBar1.Value = 0
        Me.Show()
        My.Application.DoEvents()
        BackgroundWorker1.RunWorkerAsync(New Object() {CType(bmp.Clone, System.Drawing.Bitmap), Th, GSflag})
    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        ' Percentages come from the conversion routines, which split 0–100 into stages: reading
        ' pixels, thresholding, and building the black-and-white bitmap.
        ProgressBar1.Value = e.ProgressPercentage
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' Hiding first and then calling DoEvents lets the form vanish before any modal message box
        ' appears.
        Me.Visible = False
        My.Application.DoEvents()
        If e.Error IsNot Nothing Then
            MessageBox.Show(e.Error.Message & vbCrLf & "エラー発生場所：画像変換中", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf e.Cancelled = True Then
            MessageBox.Show("処理をキャンセルしました。", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        ElseIf IsNothing(e.Result) = True Then
            If _errorCode = 1 Then
                MessageBox.Show("対応していないピクセルフォーマット画像です。", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show("画像の読込中に何らかのエラーが発生しました。", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Else
            RaiseEvent BMP2MonoFinish(sender, e)
        End If

    End Sub

    ''' <summary>
    ''' Runs on the worker thread, and exceptions thrown here surface as e.Error in the completed
    ''' handler. Between stages it checks CancellationPending and sets e.Cancel, so a cancel takes
    ''' effect only at these points and never inside a row loop.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork


        Dim args As Object() = e.Argument
        Dim bmp As System.Drawing.Bitmap = CType(args(0), System.Drawing.Bitmap)
        Dim Th As Integer = CType(args(1), Integer)
        Dim GSflag As Boolean = CType(args(2), Boolean)
        Dim binBMP As System.Drawing.Bitmap = Nothing
        Dim grayBMP As System.Drawing.Bitmap = Nothing
        Dim GShist As ULong() = Nothing

        '画像をY8配列に変換
        Dim matGS As Byte(,)
        Dim matBW As Byte(,)
        If GSflag Then
            matBW = BMP8bppIndexedtoMatrixBW(bmp, Th)
            If BackgroundWorker1.CancellationPending = True Then e.Cancel = True : Exit Sub
        Else
            '例外が発生する場合、予想されるピクセルフォーマット以外は弾いてしまう
            Select Case bmp.PixelFormat
                Case Imaging.PixelFormat.Format1bppIndexed
                    matGS = BMP1bppIndexedtoMatrixGS(bmp)
                Case Imaging.PixelFormat.Format8bppIndexed
                    matGS = BMP8bppIndexedtoMatrixGS(bmp)
                Case Imaging.PixelFormat.Format24bppRgb
                    matGS = BMP24bppRgbtoMatrixGS(bmp)
                Case Imaging.PixelFormat.Format32bppArgb, Imaging.PixelFormat.Format32bppRgb
                    matGS = BMP32bppArgbtoMatrixGS(bmp)
                ' Leaving without setting e.Result makes the completed handler show the
                ' unsupported-format warning.
                Case Else
                    matGS = Nothing
                    _errorCode = 1
                    Exit Sub
            End Select
            If BackgroundWorker1.CancellationPending = True Then e.Cancel = True : Exit Sub
            ' The gray bitmap keeps the source's horizontal and vertical resolution.
            grayBMP = MatrixGStoBMP8bppIndexed(matGS, bmp.HorizontalResolution, bmp.VerticalResolution)
            If BackgroundWorker1.CancellationPending = True Then e.Cancel = True : Exit Sub
            'マトリクスを二値化
            matBW = MatrixGStoMatrixBW(matGS, Th)
            GShist = getHistgramGS(matGS)
        End If
        If BackgroundWorker1.CancellationPending = True Then e.Cancel = True : Exit Sub

        'ビットマップに変換
        binBMP = MatrixBWtoBMP8bppIndexed(matBW, bmp.HorizontalResolution, bmp.VerticalResolution)
        ' Disposes the clone made in Process; its resolution values are read just above, so this
        ' must stay after that call.
        bmp.Dispose()
        If BackgroundWorker1.CancellationPending = True Then e.Cancel = True : Exit Sub

        ' Handlers of BMP2MonoFinish index into this array, so its order (gray, binary, histogram)
        ' is fixed.
        e.Result = New Object() {grayBMP, binBMP, GShist}
    End Sub
    
    ''' <summary>
    ''' Counts how many pixels have each gray value from 0 to 255. Gray values index the bins
    ''' directly, so the bins sum to rows × columns; for example, a 100×50 matrix gives a total of
    ''' 5000.
    ''' </summary>
    Private Function getHistgramGS(ByRef matGS As Byte(,)) As ULong()
        Debug.Print(Now.ToString & "    getHistgramGS:start")
        Dim sw As New Stopwatch
        sw.Start()
        Dim j As Integer
        Dim i As Integer
        Dim y As Integer
        Dim x As Integer
        y = matGS.GetLength(0)
        x = matGS.GetLength(1)
        Dim hist(255) As ULong
        For j = 0 To y - 1
            For i = 0 To x - 1
                'ULongの最大値を超えた場合の例外制御が必要ならば以下1行を
                'Try catching
                hist(matGS(j, i)) += 1
            Next
        Next
        sw.Stop()
        Debug.Print(sw.ElapsedMilliseconds.ToString & "ms")
        Debug.Print(Now.ToString & "    getHistgramGS:end")
        Return hist
    End Function


    ''' <summary>
    ''' Pixels strictly darker than Th become 1, and all others stay at the array default of 0. With
    ''' Th 128, gray 127 becomes 1 and gray 128 becomes 0. Th 0 gives an all-0 matrix, and Th above
    ''' 255 gives an all-1 matrix. Progress runs from 25 to 50 here, following the 0–25 of the 8bpp,
    ''' 24bpp and 32bpp readers.
    ''' </summary>
    Private Function MatrixGStoMatrixBW(ByRef matGS As Byte(,), ByRef Th As Integer) As Byte(,)
        Debug.Print(Now.ToString & "    MatrixGStoMatrixBW:start")
        Dim sw As New Stopwatch
        sw.Start()
        Dim j As Integer
        Dim i As Integer
        Dim y As Integer
        Dim x As Integer
        y = matGS.GetLength(0)
        x = matGS.GetLength(1)
        Dim matBW(y - 1, x - 1) As Byte
        For j = 0 To y - 1
            For i = 0 To x - 1
                If matGS(j, i) < Th Then matBW(j, i) = 1
            Next
            BackgroundWorker1.ReportProgress(((j + 1) / y) * 25 + 25)
        Next
        sw.Stop()
        Debug.Print(sw.ElapsedMilliseconds.ToString & "ms")
        Debug.Print(Now.ToString & "    MatrixGStoMatrixBW:end")
        Return matBW
    End Function

    ''' <summary>
    ''' Copies the locked rows, including stride padding, into a managed array and unlocks before
    ''' decoding, so the pixel work runs without holding the lock. The gray value of each palette
    ''' entry is computed once and then looked up per pixel.
    ''' </summary>
    Private Function BMP1bppIndexedtoMatrixGS(ByRef bmp As System.Drawing.Bitmap) As Byte(,)
        Debug.Print(Now.ToString & "    BMP1bppIndexedtoMatrixGS:start")
        Dim sw As New Stopwatch
        sw.Start()
        Dim h As Integer
        Dim w As Integer
        h = bmp.Height
        w = bmp.Width
        Dim m(h - 1, w - 1) As Byte

        'Get the pointer to the image data.
        Dim bm As BitmapData = bmp.LockBits( _
            New Rectangle(0, 0, w, h), _
            ImageLockMode.ReadOnly, _
            bmp.PixelFormat)
        Dim src(bm.Stride * bm.Height - 1) As Byte
        Marshal.Copy(bm.Scan0, src, 0, bm.Stride * bm.Height)
        bmp.UnlockBits(bm)

        'グレースケール化
        Dim gs(bmp.Palette.Entries.Length - 1) As Byte
        Dim k As Integer
        Dim j As Integer
        Dim i As Integer
        Dim idx As Integer
        ' The luma weights 0.299, 0.587 and 0.114 sum to 1, so white gives 255 and black gives 0.
        ' CByte rounds the result; for example, pure red gives 255 × 0.299 = 76.245, which becomes
        ' 76.
        For k = 0 To bmp.Palette.Entries.Length - 1
            gs(k) = CByte(bmp.Palette.Entries(k).R * 0.299 + bmp.Palette.Entries(k).G * 0.587 + bmp.Palette.Entries(k).B * 0.114)
        Next

        For j = 0 To h - 1
            For i = 0 To w - 1
                ' Each byte holds eight pixels, most significant bit first. Pixel i=10 of a row
                ' sits in byte 1 of that row and is shifted right by 7 − 2 = 5; the resulting 0 or
                ' 1 indexes the gray table built from the palette.
                idx = bm.Stride * j + (i >> 3)
                m(j, i) = gs(((src(idx) >> (7 - (i And 7))) And 1))
            Next
            BackgroundWorker1.ReportProgress(((j + 1) / h) * 50)
        Next
        sw.Stop()
        Debug.Print(sw.ElapsedMilliseconds.ToString & "ms")
        Debug.Print(Now.ToString & "    BMP1bppIndexedtoMatrix:end")
        Return m
    End Function

    ''' <summary>
    ''' Each byte is a palette index, converted through a gray table computed from each palette
    ''' entry, so a palette that is not a gray ramp is still mapped to its real brightness.
    ''' </summary>
    Private Function BMP8bppIndexedtoMatrixGS(ByRef bmp As System.Drawing.Bitmap) As Byte(,)
        Debug.Print(Now.ToString & "    BMP8bppIndexedtoMatrixGS:start")
        Dim sw As New Stopwatch
        sw.Start()
        Dim h As Integer
        Dim w As Integer
        Dim stride As Integer
        h = bmp.Height
        w = bmp.Width
        Dim m(h - 1, w - 1) As Byte

        'Get the pointer to the image data.
        Dim bm As Imaging.BitmapData = bmp.LockBits( _
            New Rectangle(0, 0, w, h), _
            Imaging.ImageLockMode.ReadOnly, _
            bmp.PixelFormat)
        Dim src(bm.Stride * bm.Height - 1) As Byte
        Runtime.InteropServices.Marshal.Copy(bm.Scan0, src, 0, bm.Stride * bm.Height)
        bmp.UnlockBits(bm)
        stride = bm.Stride

        'グレースケール化
        Dim gs(bmp.Palette.Entries.Length - 1) As Byte
        Dim k As Integer
        Dim j As Integer
        Dim i As Integer
        Dim idx As Integer
        For k = 0 To bmp.Palette.Entries.Length - 1
            gs(k) = CByte(bmp.Palette.Entries(k).R * 0.299 + bmp.Palette.Entries(k).G * 0.587 + bmp.Palette.Entries(k).B * 0.114)
        Next

        For j = 0 To h - 1
            For i = 0 To w - 1
                ' Row j starts at stride*j, not w*j, because GDI+ pads rows to a multiple of 4
                ' bytes; for example, width 10 gives stride 12.
                idx = stride * j + i
                m(j, i) = gs(src(idx))
            Next
            ' (j+1)/h is floating-point division, so the last row reports exactly 25 whatever the
            ' height.
            BackgroundWorker1.ReportProgress(((j + 1) / h) * 25)
        Next
        sw.Stop()
        Debug.Print(sw.ElapsedMilliseconds.ToString & "ms")
        Debug.Print(Now.ToString & "    BMP8bppIndexedtoMatrixGS:end")
        Return m
    End Function

    Private Function BMP24bppRgbtoMatrixGS(ByRef bmp As System.Drawing.Bitmap) As Byte(,)
        Debug.Print(Now.ToString & "    BMP24bppRgbtoMatrixGS:start")
        Dim sw As New Stopwatch
        sw.Start()
        Dim b As Byte
        Dim g As Byte
        Dim r As Byte
        Dim w As Integer
        Dim h As Integer
        Dim stride As Integer
        Dim i As Integer
        Dim j As Integer
        Dim idx As Integer
        h = bmp.Height
        w = bmp.Width
        Dim m(h - 1, w - 1) As Byte

        'Get the pointer to the image data.
        Dim bm As Imaging.BitmapData = bmp.LockBits( _
            New Rectangle(0, 0, w, h), _
            Imaging.ImageLockMode.ReadOnly, _
            bmp.PixelFormat)
        Dim src(bm.Stride * bm.Height - 1) As Byte
        Runtime.InteropServices.Marshal.Copy(bm.Scan0, src, 0, bm.Stride * bm.Height)
        bmp.UnlockBits(bm)
        stride = bm.Stride

        'グレースケール化
        For j = 0 To h - 1
            For i = 0 To w - 1
                ' Each pixel is three bytes stored blue, green, red in that order, so offsets 0, 1
                ' and 2 are read as b, g and r.
                idx = (stride * j) + (i * 3)
                b = src(idx + 0)
                g = src(idx + 1)
                r = src(idx + 2)
                m(j, i) = CByte(r * 0.299 + g * 0.587 + b * 0.114)
            Next
            BackgroundWorker1.ReportProgress(((j + 1) / h) * 25)
        Next
        sw.Stop()
        Debug.Print(sw.ElapsedMilliseconds.ToString & "ms")
        Debug.Print(Now.ToString & "    BMP24bppRgbtoMatrixGS:end")
        Return m
    End Function

    ''' <summary>
    ''' Handles both 32bppArgb and 32bppRgb, which store four bytes per pixel in blue, green, red,
    ''' fourth-byte order.
    ''' </summary>
    Private Function BMP32bppArgbtoMatrixGS(ByRef bmp As System.Drawing.Bitmap) As Byte(,)
        Debug.Print(Now.ToString & "    BMP32bppArgbtoMatrixGS:start")
        Dim sw As New Stopwatch
        sw.Start()
        Dim a As Byte
        Dim b As Byte
        Dim g As Byte
        Dim r As Byte
        Dim w As Integer
        Dim h As Integer
        Dim stride As Integer
        Dim i As Integer
        Dim j As Integer
        Dim idx As Integer
        h = bmp.Height
        w = bmp.Width
        Dim m(h - 1, w - 1) As Byte

        'Get the pointer to the image data.
        Dim bm As Imaging.BitmapData = bmp.LockBits( _
            New Rectangle(0, 0, w, h), _
            Imaging.ImageLockMode.ReadOnly, _
            bmp.PixelFormat)
        Dim src(bm.Stride * bm.Height - 1) As Byte
        Runtime.InteropServices.Marshal.Copy(bm.Scan0, src, 0, bm.Stride * bm.Height)
        bmp.UnlockBits(bm)
        stride = bm.Stride
        ' In 32bppRgb the fourth byte is unused and often 0, so only 32bppArgb reads it as alpha.
        Dim hasAlpha As Boolean = bmp.PixelFormat = Imaging.PixelFormat.Format32bppArgb

        'グレースケール化
        For j = 0 To h - 1
            For i = 0 To w - 1
                idx = (stride * j) + (i * 4)
                b = src(idx + 0)
                g = src(idx + 1)
                r = src(idx + 2)
                a = src(idx + 3)
                m(j, i) = CByte(r * 0.299 + g * 0.587 + b * 0.114)
                ' A fully transparent Argb pixel is forced to gray 0, so it becomes 1 (black) for
                ' any threshold above 0, whatever its stored color.
                If a = 0 AndAlso hasAlpha Then
                    m(j, i) = 0
                End If
            Next
            BackgroundWorker1.ReportProgress(((j + 1) / h) * 25)
        Next
        sw.Stop()
        Debug.Print(sw.ElapsedMilliseconds.ToString & "ms")
        Debug.Print(Now.ToString & "    BMP32bppArgbtoMatrixGS:end")
        Return m
    End Function

    ''' <summary>
    ''' Builds an 8bpp indexed bitmap whose palette is a gray ramp, so each matrix byte is stored as
    ''' its own palette index and shows as that gray level. The resolution is copied from the
    ''' source.
    ''' </summary>
    Private Function MatrixGStoBMP8bppIndexed(ByRef src As Byte(,), ByRef hres As Single, ByRef vres As Single) As System.Drawing.Bitmap
        Debug.Print(Now.ToString & "    MatrixGStoBMP8bppIndexed:start")
        Dim sw As New Stopwatch
        sw.Start()
        Dim dim1 As Integer = src.GetLength(0)
        Dim dim2 As Integer = src.GetLength(1)
        Dim Gout As New Bitmap(dim2, dim1, System.Drawing.Imaging.PixelFormat.Format8bppIndexed)
        Gout.SetResolution(hres, vres)
        Dim gdat As BitmapData = Gout.LockBits _
       (New Rectangle(0, 0, dim2, dim1), ImageLockMode.WriteOnly, Gout.PixelFormat)

        Dim gdat_array(gdat.Stride * gdat.Height - 1) As Byte
        Dim stride2 As Integer
        stride2 = gdat.Stride

        Dim p As System.Drawing.Imaging.ColorPalette = Gout.Palette
        Dim k As Integer
        For k = 0 To 255
            ' Palette returns a copy, so the entries are edited on p and then assigned back to
            ' Gout for them to take effect.
            p.Entries(k) = System.Drawing.Color.FromArgb(k, k, k)
        Next
        Gout.Palette = p
        Dim i As Integer
        For i = 0 To dim1 - 1
            ' BlockCopy treats the Byte(,) as one row-major run, so row i begins at byte i*dim2.
            ' It lands at i*stride2 in the padded buffer, and the padding bytes stay zero.
            Buffer.BlockCopy(src, i * dim2, gdat_array, i * stride2, dim2)
        Next
        ' The whole padded buffer is written in one copy. UnlockBits then commits it to the
        ' bitmap.
        Runtime.InteropServices.Marshal.Copy(gdat_array, 0, gdat.Scan0, gdat.Stride * gdat.Height)
        Gout.UnlockBits(gdat)
        sw.Stop()
        Debug.Print(sw.ElapsedMilliseconds.ToString & "ms")
        Debug.Print(Now.ToString & "    MatrixGStoBMP8bppIndexed:end")
        Return Gout
    End Function

    ''' <summary>
    ''' Uses the same row layout as MatrixGStoBMP8bppIndexed, but palette entry 0 is white and entry
    ''' 1 is black, so matrix values of 1 draw as black. Reports progress from 50 to 100 as each row
    ''' is copied.
    ''' </summary>
    Private Function MatrixBWtoBMP8bppIndexed(ByRef src As Byte(,), ByRef hres As Single, ByRef vres As Single) As Bitmap
        Debug.Print(Now.ToString & "    MatrixBWtoBMP8bppIndexed:start")
        Dim sw As New Stopwatch
        sw.Start()
        Dim dim1 As Integer = src.GetLength(0)
        Dim dim2 As Integer = src.GetLength(1)
        Dim Gout As New Bitmap(dim2, dim1, System.Drawing.Imaging.PixelFormat.Format8bppIndexed)
        Gout.SetResolution(hres, vres)
        Dim gdat As BitmapData = Gout.LockBits _
       (New Rectangle(0, 0, dim2, dim1), ImageLockMode.WriteOnly, Gout.PixelFormat)

        Dim gdat_array(gdat.Stride * gdat.Height - 1) As Byte
        Dim stride2 As Integer
        stride2 = gdat.Stride

        Dim p As System.Drawing.Imaging.ColorPalette = Gout.Palette
        p.Entries(0) = System.Drawing.Color.White
        p.Entries(1) = System.Drawing.Color.Black
        p.Entries(2) = System.Drawing.Color.Red 'ごみ箱
        Gout.Palette = p
        Dim i As Integer
        For i = 0 To dim1 - 1
            Buffer.BlockCopy(src, i * dim2, gdat_array, i * stride2, dim2)
            BackgroundWorker1.ReportProgress(((i + 1) / dim1) * 50 + 50)
        Next
        Runtime.InteropServices.Marshal.Copy(gdat_array, 0, gdat.Scan0, gdat.Stride * gdat.Height)
        Gout.UnlockBits(gdat)
        sw.Stop()
        Debug.Print(sw.ElapsedMilliseconds.ToString & "ms")
        Debug.Print(Now.ToString & "    MatrixBWtoBMP8bppIndexed:end")
        Return Gout
    End Function

    ''' <summary>
    ''' Thresholds the raw index bytes without consulting the palette, so it assumes index k already
    ''' means gray level k; with Th 100, an index of 99 gives 1. The palette must have at least 256
    ''' entries, since entries 0–255 are written.
    ''' </summary>
    Private Function BMP8bppIndexedtoMatrixBW(ByRef bmp As System.Drawing.Bitmap, ByRef Th As Integer) As Byte(,)
        Debug.Print(Now.ToString & "    BMP8bppIndexedtoMatrixBW:start")
        Dim sw As New Stopwatch
        sw.Start()
        Dim h As Integer
        Dim w As Integer
        Dim stride As Integer
        h = bmp.Height
        w = bmp.Width
        Dim m(h - 1, w - 1) As Byte

        'Get the pointer to the image data.
        Dim bm As Imaging.BitmapData = bmp.LockBits( _
            New Rectangle(0, 0, w, h), _
            Imaging.ImageLockMode.ReadOnly, _
            bmp.PixelFormat)
        Dim src(bm.Stride * bm.Height - 1) As Byte
        Runtime.InteropServices.Marshal.Copy(bm.Scan0, src, 0, bm.Stride * bm.Height)
        bmp.UnlockBits(bm)
        stride = bm.Stride

        ' bmp is the worker's clone, so replacing its palette with a gray ramp leaves the caller's
        ' bitmap unchanged. The comparisons below read src, the bytes copied before this point.
        Dim p As System.Drawing.Imaging.ColorPalette = bmp.Palette
        Dim k As Integer
        For k = 0 To 255
            p.Entries(k) = System.Drawing.Color.FromArgb(k, k, k)
        Next
        bmp.Palette = p
        Dim j As Integer
        Dim i As Integer
        Dim idx As Integer
        For j = 0 To h - 1
            For i = 0 To w - 1
                idx = stride * j + i
                If src(idx) < (Th) Then
                    m(j, i) = 1
                End If
                '除算を呼び出さないで
                '8bppIndexedを変換がこれが最速
                '除算を呼び出すと
                '8bppIndexedでコントラストが5倍ほど処理時間がかかる
                '8bppIndexedをbmp.getPixel(j,i).GといってGa上の直接アクセスだと
                '処理時間が20倍ほどかかってしまう
            Next
            ' Reports 0 to 50 here, followed by 50 to 100 from MatrixBWtoBMP8bppIndexed.
            BackgroundWorker1.ReportProgress(((j + 1) / h) * 50)
        Next
        sw.Stop()
        Debug.Print(sw.ElapsedMilliseconds.ToString & "ms")
        Debug.Print(Now.ToString & "    BMP8bppIndexedtoMatrixBW:end")
        Return m
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Only requests cancellation. DoWork notices it at its next CancellationPending check,
        ' after the current stage's loops finish.
        BackgroundWorker1.CancelAsync()
    End Sub


End Class
