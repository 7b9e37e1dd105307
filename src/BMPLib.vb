' Converts GDI+ bitmaps to and from two-dimensional matrices indexed (row, column), and rotates,
' shears and crops images by working on those matrices. The binary readers reduce 1, 4 and 8bpp
' indexed, 24bpp and 32bpp pixels to 0 or 1, with 1 for a pixel whose luma 0.299R + 0.587G +
' 0.114B is below 128. The known-palette reader instead keeps one raw byte per column, and the
' UInt32 reader packs each BGR triple into one number. Each transform reads a matrix, takes each
' output cell from a source cell or leaves it a value the matching writer shows as white, and
' passes the result to a writer that rebuilds a bitmap with the source's resolution. Readers and
' writers all lock the bitmap, copy between its stride-padded buffer and a managed array, and
' unlock before returning.
Option Strict On

Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

''' <summary>
''' Holds no fields, so calls share no state. Each function works only on the bitmap or matrix
''' passed in and returns a new array or bitmap, or Nothing from BMPtoMatrix for an unsupported
''' format.
''' </summary>
Module BMPLib
    'ビットマップの回転のラッパー関数
    Public Function RotateBMP(ByRef Source As Bitmap, ByRef Degree As Double, ByRef flag As Boolean) As Bitmap
        Dim rbmp As Bitmap = RotateBMP(Source, Degree)
        If flag = True Then
            Dim clipped As Bitmap = Clip(rbmp)
            ' Clip returns a clone, so the full-size rotated bitmap is no longer needed. Disposing
            ' it releases its GDI+ memory and leaves the caller owning only the returned bitmap.
            rbmp.Dispose()
            Return clipped
        Else
            Return rbmp
        End If
    End Function

    ''' <summary>
    ''' Same flow as the RotateBMP wrapper, but through the greyscale rotation RotateBMPGS, again
    ''' disposing the intermediate when it is cropped.
    ''' </summary>
    Public Function RotateBMPGS(ByRef Source As Bitmap, ByRef Degree As Double, ByRef flag As Boolean) As Bitmap
        Dim rbmp As Bitmap = RotateBMPGS(Source, Degree)
        If flag = True Then
            Dim clipped As Bitmap = Clip(rbmp)
            rbmp.Dispose()
            Return clipped
        Else
            Return rbmp
        End If
    End Function

    ''' <summary>
    ''' Same flow for 24bpp images: the rotated bitmap comes from Int32MatrixToBMP24bpp and is
    ''' handed to Clip in its 24bpp format.
    ''' </summary>
    Public Function RotateBMP24bpp(ByRef Source As Bitmap, ByRef Degree As Double, ByRef flag As Boolean) As Bitmap
        Dim rbmp As Bitmap = RotateBMP24bpp(Source, Degree)
        If flag = True Then
            Dim clipped As Bitmap = Clip(rbmp)
            rbmp.Dispose()
            Return clipped
        Else
            Return rbmp
        End If
    End Function

    ''' <summary>
    ''' Crops src to the box around its nonzero bytes, then widens the box by up to 10 pixels to the
    ''' right and bottom. Rows are searched from the top for the first row with content and from the
    ''' bottom for the last one, then columns likewise, and each search stops at its first hit. The
    ''' result is a new bitmap in src's pixel format, and src is left unchanged.
    ''' </summary>
    Public Function Clip(ByRef src As Bitmap) As Bitmap
        Debug.Print(Now.ToString & "    Clip:start")
        ' Reads one raw byte per column of each row. With the palette built by
        ' MatrixtoBMP8bppIndexed, index 0 is white, and every other index counts as content.
        Dim tmpMat(,) As Byte = BMP8bppIndexedtoMatrix_KnownPalette(src)

        Dim rect As Rectangle
        Dim sumline() As Integer
        ' The result is indexed here by row (0 to Height - 1), and the code treats a value above
        ' zero as a row that holds content.
        sumline = CalcLib.SumMatrix(tmpMat, 2)

        Dim i As Integer
        ' Finds the first row with content. Rectangle is a structure whose fields start at zero,
        ' so if no row qualifies, Y and Height stay 0. The padding step then turns a blank bitmap
        ' into a crop of at most 10×10 pixels at the top-left corner.
        For i = 0 To src.Height - 1
            If sumline(i) > 0 Then
                rect.Y = i
                Exit For
            End If
        Next
        ' Scans upward for the last row with content. Height counts rows inclusively, so content
        ' in rows 3 through 7 gives 7 - 3 + 1 = 5.
        For i = src.Height - 1 To 0 Step -1
            If sumline(i) > 0 Then
                rect.Height = i - rect.Y + 1
                Exit For
            End If
        Next
        ' Second pass over per-column values, which sets X and Width the same way the row pass set
        ' Y and Height.
        sumline = CalcLib.SumMatrix(tmpMat, 1)
        For i = 0 To src.Width - 1
            If sumline(i) > 0 Then
                rect.X = i
                Exit For
            End If
        Next
        For i = src.Width - 1 To 0 Step -1
            If sumline(i) > 0 Then
                rect.Width = i - rect.X + 1
                Exit For
            End If
        Next
        ' Padding is added only after the last content column. The clamp keeps the rectangle
        ' inside the bitmap so Clone can take it. With 100 columns and content in 5..94, 5 + 90 -
        ' 1 + 10 = 104 passes the last column 99, so the width becomes 95 and ends at the right edge.
        If rect.X + rect.Width - 1 + 10 > src.Width - 1 Then
            rect.Width = src.Width - rect.X
        Else
            rect.Width = rect.Width + 10
        End If
        If rect.Y + rect.Height - 1 + 10 > src.Height - 1 Then
            rect.Height = src.Height - rect.Y
        Else
            rect.Height = rect.Height + 10
        End If

        ' Clone copies the rectangle into a new bitmap of the same pixel format, which lets the
        ' wrappers dispose src afterwards.
        Return src.Clone(rect, src.PixelFormat)
    End Function
    'ビットマップ(1,8,24,32bpp)をバイト行列に変換
    Public Function BMPtoMatrix(ByRef bmp As Bitmap) As Byte(,)
        Select Case bmp.PixelFormat
            Case Imaging.PixelFormat.Format1bppIndexed
                Return BMP1bppIndexedtoMatrix(bmp)
            Case Imaging.PixelFormat.Format4bppIndexed
                Return BMP4bppIndexedtoMatrix(bmp)
            Case Imaging.PixelFormat.Format8bppIndexed
                Return BMP8bppIndexedtoMatrix(bmp)
            Case Imaging.PixelFormat.Format24bppRgb
                Return BMP24bppRgbtoMatrixNEW(bmp)
            Case Imaging.PixelFormat.Format32bppArgb
                Return BMP32bppArgbtoMatrix(bmp)
            Case Else
                Return Nothing
        End Select
    End Function

    'ビットマップ(1bpp)をバイト行列に変換
    Public Function BMP1bppIndexedtoMatrix(ByVal bmp As Bitmap) As Byte(,)
        Debug.Print(Now.ToString & "    BMP1bppIndexedtoMatrix:start")
        Dim w As Stopwatch = New Stopwatch()
        w.Start()
        Dim nheight As Integer = bmp.Height
        Dim nwidth As Integer = bmp.Width

        Dim mat(,) As Byte
        ReDim mat(nheight - 1, nwidth - 1)

        Dim bmpdata As BitmapData = bmp.LockBits(New Rectangle(0, 0, nwidth, nheight), Imaging.ImageLockMode.ReadOnly, bmp.PixelFormat)
        Dim s(bmpdata.Stride * bmp.Height - 1) As Byte
        Marshal.Copy(bmpdata.Scan0, s, 0, bmpdata.Stride * bmp.Height)
        bmp.UnlockBits(bmpdata)

        'color change table
        Dim cct(bmp.Palette.Entries.Length - 1) As Byte
        ' Builds the palette lookup. An entry whose luma 0.299R + 0.587G + 0.114B is 128 or more
        ' maps to 0, and anything darker maps to 1. White (255,255,255) gives 255 and maps to 0,
        ' while black gives 0 and maps to 1.
        For i As Integer = 0 To bmp.Palette.Entries.Length - 1
            If bmp.Palette.Entries(i).R * 0.299 + bmp.Palette.Entries(i).G * 0.587 + bmp.Palette.Entries(i).B * 0.114 >= 128 Then
                cct(i) = 0
            Else
                cct(i) = 1
            End If
        Next

        Dim y, x As Integer
        For y = 0 To nheight - 1
            For x = 0 To nwidth - 1
                ' Eight pixels share a byte, with the leftmost pixel in the most significant bit.
                ' For x = 10 the byte is Stride * y + 1 and the shift is 7 - 2 = 5. And binds
                ' looser than >>, so the shift happens before masking to one bit.
                Dim point As Integer = bmpdata.Stride * y + (x >> 3)
                mat(y, x) = cct(s(point) >> (7 - (x And 7)) And &H1)
            Next x
        Next y

        w.Stop()
        Debug.Print(w.ElapsedMilliseconds.ToString + "ms")
        Debug.Print(Now.ToString & "    BMP1bppIndexedtoMatrix:end")
        Return mat
    End Function
    'ビットマップ(4bpp)をバイト行列に変換
    Public Function BMP4bppIndexedtoMatrix(ByRef bmp As Bitmap) As Byte(,)
        Debug.Print(Now.ToString & "    BMP4bppIndexedtoMatrix:start")
        Dim w As Stopwatch = New Stopwatch()
        w.Start()
        Dim nheight As Integer = bmp.Height
        Dim nwidth As Integer = bmp.Width

        Dim mat(,) As Byte
        ReDim mat(nheight - 1, nwidth - 1)

        Dim bmpdata As BitmapData = bmp.LockBits(New Rectangle(0, 0, nwidth, nheight), Imaging.ImageLockMode.ReadOnly, bmp.PixelFormat)
        Dim s(bmpdata.Stride * bmp.Height - 1) As Byte
        Marshal.Copy(bmpdata.Scan0, s, 0, bmpdata.Stride * bmp.Height)
        bmp.UnlockBits(bmpdata)

        'color change table
        Dim cct(bmp.Palette.Entries.Length - 1) As Byte
        For i As Integer = 0 To bmp.Palette.Entries.Length - 1
            If bmp.Palette.Entries(i).R * 0.299 + bmp.Palette.Entries(i).G * 0.587 + bmp.Palette.Entries(i).B * 0.114 >= 128 Then
                cct(i) = 0
            Else
                cct(i) = 1
            End If
        Next

        Dim y, x As Integer
        For y = 0 To nheight - 1
            For x = 0 To nwidth - 1
                ' Even x takes the high nibble and odd x the low one. For x = 3 the byte is Stride
                ' * y + 1, the shift is 4 * (1 - 1) = 0, and masking with &HF keeps the low four
                ' bits.
                Dim point As Integer = bmpdata.Stride * y + (x >> 1)
                mat(y, x) = cct(s(point) >> (4 * (1 - (x And 1))) And &HF)
            Next x
        Next y

        w.Stop()
        Debug.Print(w.ElapsedMilliseconds.ToString + "ms")
        Debug.Print(Now.ToString & "    BMP4bppIndexedtoMatrix:end")

        Return mat
    End Function
    'ビットマップ(8bppindexed)をバイト行列に変換
    Public Function BMP8bppIndexedtoMatrix(ByRef bmp As Bitmap) As Byte(,)
        Debug.Print(Now.ToString & "    BMP8bppIndexedtoMatrix:start")
        Dim w As Stopwatch = New Stopwatch()
        w.Start()
        Dim nheight As Integer = bmp.Height
        Dim nwidth As Integer = bmp.Width

        Dim mat(,) As Byte
        ReDim mat(nheight - 1, nwidth - 1)

        Dim bmpdata As BitmapData = bmp.LockBits(New Rectangle(0, 0, nwidth, nheight), Imaging.ImageLockMode.ReadOnly, bmp.PixelFormat)
        Dim s(bmpdata.Stride * bmp.Height - 1) As Byte
        Marshal.Copy(bmpdata.Scan0, s, 0, bmpdata.Stride * bmp.Height)
        bmp.UnlockBits(bmpdata)
        Dim Stride As Integer = bmpdata.Stride

        'color change table
        Dim cct(bmp.Palette.Entries.Length - 1) As Byte
        For i As Integer = 0 To bmp.Palette.Entries.Length - 1
            If bmp.Palette.Entries(i).R * 0.299 + bmp.Palette.Entries(i).G * 0.587 + bmp.Palette.Entries(i).B * 0.114 >= 128 Then
                cct(i) = 0
            Else
                cct(i) = 1
            End If
        Next

        Dim y, x, point As Integer
        For y = 0 To nheight - 1
            For x = 0 To nwidth - 1
                ' Rows are Stride bytes apart, and Stride can exceed the width because GDI+ pads
                ' rows to four bytes. With width 10 and Stride 12, pixel (row 2, column 4) is byte
                ' 28, and bytes 10 and 11 of each row are never read.
                point = Stride * y + x
                mat(y, x) = cct(s(point))
            Next x
        Next y

        w.Stop()
        Debug.Print(w.ElapsedMilliseconds.ToString + "ms")
        Debug.Print(Now.ToString & "    BMP8bppIndexedtoMatrix:end")

        Return mat
    End Function
    'ビットマップ(8bppidexed)をバイト行列に変換　
    '(パレットカラー255~は白，0~はwhitethresholdを超えている場合は白にする)
    Public Function BMP8bppIndexedtoMatrix_KnownPalette(ByRef bmp As Bitmap) As Byte(,)
        Dim nheight As Integer = bmp.Height
        Dim nwidth As Integer = bmp.Width

        Dim mat(,) As Byte
        ReDim mat(nheight - 1, nwidth - 1)

        Dim bmpdata As BitmapData = bmp.LockBits(New Rectangle(0, 0, nwidth, nheight), Imaging.ImageLockMode.ReadOnly, bmp.PixelFormat)
        Dim Stride As Integer = bmpdata.Stride
        Dim s(bmpdata.Stride * bmp.Height - 1) As Byte
        Marshal.Copy(bmpdata.Scan0, s, 0, bmpdata.Stride * bmp.Height)
        bmp.UnlockBits(bmpdata)

        Dim i As Integer
        For i = 0 To nheight - 1
            ' Buffer.BlockCopy treats the Byte(,) as one row-major block, so row i of mat begins
            ' at byte i * nwidth while row i of s begins at i * Stride. With width 10 and Stride
            ' 12, row 2 copies bytes 24 to 33 into 20 to 29, which drops the padding.
            Buffer.BlockCopy(s, i * Stride, mat, i * nwidth, nwidth)
        Next


        Return mat
    End Function
    'ビットマップ(24bpp)をバイト行列に変換
    Public Function BMP24bppRgbtoMatrixNEW(ByRef bmp As Bitmap) As Byte(,)
        Debug.Print(Now.ToString & "    BMP24bppRgbtoMatrixNEW:start")
        Dim w As Stopwatch = New Stopwatch()
        w.Start()
        Dim nheight As Integer = bmp.Height
        Dim nwidth As Integer = bmp.Width

        Dim mat(,) As Byte
        ReDim mat(nheight - 1, nwidth - 1)

        Dim bmpdata As BitmapData = bmp.LockBits(New Rectangle(0, 0, nwidth, nheight), Imaging.ImageLockMode.ReadOnly, bmp.PixelFormat)
        Dim pixels(bmpdata.Stride * bmp.Height - 1) As Byte
        Marshal.Copy(bmpdata.Scan0, pixels, 0, bmpdata.Stride * bmp.Height)
        bmp.UnlockBits(bmpdata)

        Dim Stride As Integer = bmpdata.Stride
        Dim B, G, R As Byte
        Dim x, y, i As Integer
        For y = 0 To nheight - 1
            For x = 0 To nwidth - 1
                ' Each pixel takes three bytes in blue, green, red order, so pixel x of row y
                ' starts at Stride * y + 3x.
                i = Stride * y + (x * 3)
                B = pixels(i + 0)
                G = pixels(i + 1)
                R = pixels(i + 2)

                ' The Byte operands widen to Double when multiplied by the decimal weights, so the
                ' sum cannot overflow. Mid grey (128,128,128) gives 128 and becomes 0, while (R
                ' 100, G 150, B 50) gives 29.9 + 88.05 + 5.7 = 123.65 and becomes 1.
                If R * 0.299 + G * 0.587 + B * 0.114 >= 128 Then
                    mat(y, x) = 0
                Else
                    mat(y, x) = 1
                End If
            Next x
        Next y

        w.Stop()
        Debug.Print(w.ElapsedMilliseconds.ToString + "ms")
        Debug.Print(Now.ToString & "    BMP24bppRgbtoMatrixNEW:end")

        Return mat
    End Function
    'ビットマップ(24bpp)をバイト行列に変換
    Public Function BMP24bppRgbtoMatrix(ByRef bmp As Bitmap) As Byte(,)
        Debug.Print(Now.ToString & "    BMP24bppRgbtoMatrix:start")
        Dim w As Stopwatch = New Stopwatch()
        w.Start()
        Dim nheight As Integer = bmp.Height
        Dim nwidth As Integer = bmp.Width

        Dim mat(,) As Byte
        ReDim mat(nheight - 1, nwidth - 1)

        Dim bmpdata As BitmapData = bmp.LockBits(New Rectangle(0, 0, nwidth, nheight), Imaging.ImageLockMode.ReadOnly, bmp.PixelFormat)
        Dim pixels(bmpdata.Stride * bmp.Height - 1) As Byte
        Marshal.Copy(bmpdata.Scan0, pixels, 0, bmpdata.Stride * bmp.Height)
        bmp.UnlockBits(bmpdata)

        Dim Stride As Integer = bmpdata.Stride
        Dim B, G, R As Byte
        Dim x, y, i As Integer

        For y = 0 To nheight - 1
            For x = 0 To nwidth - 1
                i = Stride * y + (x * 3)
                B = pixels(i + 0)
                G = pixels(i + 1)
                R = pixels(i + 2)

                If R * 0.299 + G * 0.587 + B * 0.114 >= 128 Then
                    mat(y, x) = 0
                Else
                    mat(y, x) = 1
                End If
            Next
        Next

        w.Stop()
        Debug.Print(w.ElapsedMilliseconds.ToString + "ms")
        Debug.Print(Now.ToString & "    BMP24bppRgbtoMatrix:end")

        Return mat
    End Function
    'ビットマップ(24bpp)を32bit行列に変換
    Public Function BMP24bppToInt32Matrix(ByRef bmp As Bitmap) As UInt32(,)
        Debug.Print(Now.ToString & "    BMP24bppToInt32Matrix:start")
        Dim w As Stopwatch = New Stopwatch()
        w.Start()
        Dim nheight As Integer = bmp.Height
        Dim nwidth As Integer = bmp.Width

        Dim mat(,) As UInt32
        ReDim mat(nheight - 1, nwidth - 1)

        Dim bmpdata As BitmapData = bmp.LockBits(New Rectangle(0, 0, nwidth, nheight), Imaging.ImageLockMode.ReadOnly, bmp.PixelFormat)
        Dim pixels(bmpdata.Stride * bmp.Height - 1) As Byte
        Marshal.Copy(bmpdata.Scan0, pixels, 0, bmpdata.Stride * bmp.Height)
        bmp.UnlockBits(bmpdata)

        Dim Stride As Integer = bmpdata.Stride


        Dim B, G, R As Byte
        Dim Int32Val As UInt32
        Dim x, y, i As Integer
        For y = 0 To nheight - 1
            For x = 0 To nwidth - 1
                i = Stride * y + (x * 3)
                B = pixels(i + 0)
                G = pixels(i + 1)
                R = pixels(i + 2)
                ' Packs blue into bits 16-23, green into 8-15 and red into 0-7, so B = &H10, G =
                ' &H20, R = &H30 gives &H102030. CUInt comes before the shift because shifting a
                ' Byte would discard the bits moved past its eighth bit.
                Int32Val = (CUInt(B) << 16) Or (CUInt(G) << 8) Or CUInt(R)
                mat(y, x) = Int32Val
            Next
        Next

        w.Stop()
        Debug.Print(w.ElapsedMilliseconds.ToString + "ms")
        Debug.Print(Now.ToString & "    BMP24bppToInt32Matrix:end")

        Return mat
    End Function
    'ビットマップ(32bpp)をバイト行列に変換　
    Public Function BMP32bppArgbtoMatrix(ByRef bmp As Bitmap) As Byte(,)
        Debug.Print(Now.ToString & "    BMP32bppArgbtoMatrix:start")
        Dim w As Stopwatch = New Stopwatch()
        w.Start()
        Dim nheight As Integer = bmp.Height
        Dim nwidth As Integer = bmp.Width

        Dim mat(,) As Byte
        ReDim mat(nheight - 1, nwidth - 1)

        Dim bmpdata As BitmapData = bmp.LockBits(New Rectangle(0, 0, nwidth, nheight), Imaging.ImageLockMode.ReadOnly, bmp.PixelFormat)
        Dim pixels(bmpdata.Stride * bmp.Height - 1) As Byte
        Marshal.Copy(bmpdata.Scan0, pixels, 0, bmpdata.Stride * bmp.Height)
        bmp.UnlockBits(bmpdata)

        Dim Stride As Integer = bmpdata.Stride

        Dim B, G, R, A As Byte
        Dim x, y, i As Integer
        For y = 0 To nheight - 1
            For x = 0 To nwidth - 1
                i = Stride * y + (x * 4)
                B = pixels(i + 0)
                G = pixels(i + 1)
                R = pixels(i + 2)
                A = pixels(i + 3)

                If R * 0.299 + G * 0.587 + B * 0.114 >= 128 Then
                    mat(y, x) = 0
                Else
                    mat(y, x) = 1
                End If
                ' A fully transparent pixel counts as light whatever its colour bytes hold, so a
                ' transparent black pixel becomes 0.
                If A = 0 Then mat(y, x) = 0
            Next
        Next

        w.Stop()
        Debug.Print(w.ElapsedMilliseconds.ToString + "ms")
        Debug.Print(Now.ToString & "    BMP32bppArgbtoMatrix:end")

        Return mat
    End Function
    'バイト行列をビットマップ(32bpp)に変換
    Public Function MatrixtoBMP32bppArgb(ByRef src(,) As Byte) As Bitmap
        Debug.Print(Now.ToString & "    MatrixtoBMP32bppArgb:start")
        Dim nheight As Integer = src.GetLength(0)
        Dim nwidth As Integer = src.GetLength(1)
        Dim bmp As Bitmap = New Bitmap(nwidth, nheight, PixelFormat.Format32bppArgb)

        Dim bmpdata As BitmapData = bmp.LockBits(New Rectangle(0, 0, nwidth, nheight), Imaging.ImageLockMode.WriteOnly, bmp.PixelFormat)
        Dim pixels(bmpdata.Stride * bmp.Height - 1) As Byte

        Dim Stride As Integer = bmpdata.Stride
        Dim x, y, i As Integer
        For y = 0 To nheight - 1
            For x = 0 To nwidth - 1
                i = 4 * x + y * Stride
                ' 1 - src is computed as an Integer, so 0 gives 255 and 1 gives 0. Any other
                ' value, such as 2, gives -255, and CByte raises an OverflowException.
                pixels(i + 0) = CByte((1 - src(y, x)) * 255)
                pixels(i + 1) = CByte((1 - src(y, x)) * 255)
                pixels(i + 2) = CByte((1 - src(y, x)) * 255)
                pixels(i + 3) = 255
            Next
        Next
        Marshal.Copy(pixels, 0, bmpdata.Scan0, bmpdata.Stride * bmp.Height)
        bmp.UnlockBits(bmpdata)

        Debug.Print(Now.ToString & "    MatrixtoBMP32bppArgb:end")
        Return bmp
    End Function

    'バイト行列をビットマップ(8bpp)に変換
    Public Function MatrixtoBMP8bppIndexed(ByRef src(,) As Byte, ByRef hres As Single, ByRef vres As Single) As Bitmap
        Debug.Print(Now.ToString & "    MatrixtoBMP8bppIndexed:start")
        Dim w As Stopwatch = New Stopwatch()
        w.Start()
        Dim nheight As Integer = src.GetLength(0)
        Dim nwidth As Integer = src.GetLength(1)
        Dim bmp As Bitmap = New Bitmap(nwidth, nheight, PixelFormat.Format8bppIndexed)
        bmp.SetResolution(hres, vres)

        Dim bmpdata As BitmapData = bmp.LockBits(New Rectangle(0, 0, nwidth, nheight), Imaging.ImageLockMode.WriteOnly, bmp.PixelFormat)
        Dim pixels(bmpdata.Stride * bmp.Height - 1) As Byte
        Dim Stride As Integer = bmpdata.Stride
        ' Bitmap.Palette returns a copy, so the edited palette must be assigned back before its
        ' colours take effect. Entries above 2 keep what the new bitmap's own palette held.
        Dim pal As ColorPalette = bmp.Palette
        pal.Entries(0) = Color.White
        pal.Entries(1) = Color.Black
        pal.Entries(2) = Color.Red
        bmp.Palette = pal

        Dim i As Integer

        For i = 0 To nheight - 1
            ' Reverses the BlockCopy in the known-palette reader: row i of src starts at i *
            ' nwidth and lands at i * Stride, which leaves the padding zero.
            Buffer.BlockCopy(src, i * nwidth, pixels, i * Stride, nwidth)
        Next

        Marshal.Copy(pixels, 0, bmpdata.Scan0, bmpdata.Stride * bmp.Height)
        bmp.UnlockBits(bmpdata)

        w.Stop()

        Debug.Print(w.ElapsedMilliseconds.ToString + "ms")
        Debug.Print(Now.ToString & "    MatrixtoBMP8bppIndexed:end")
        Return bmp
    End Function
    'バイト行列をビットマップ(1bpp)に変換
    Public Function MatrixtoBMP1bppIndexed(ByRef src(,) As Byte, ByRef hres As Single, ByRef vres As Single) As Bitmap
        Debug.Print(Now.ToString & "    MatrixtoBMP1bppIndexed:start")
        Dim nheight As Integer = src.GetLength(0)
        Dim nwidth As Integer = src.GetLength(1)
        Dim bmp As Bitmap = New Bitmap(nwidth, nheight, PixelFormat.Format1bppIndexed)
        bmp.SetResolution(hres, vres)

        Dim bmpdata As BitmapData = bmp.LockBits(New Rectangle(0, 0, nwidth, nheight), Imaging.ImageLockMode.WriteOnly, bmp.PixelFormat)
        Dim pixels(bmpdata.Stride * bmp.Height - 1) As Byte

        Dim pal As ColorPalette = bmp.Palette
        pal.Entries(0) = Color.White
        pal.Entries(1) = Color.Black
        bmp.Palette = pal

        Dim y, x, point As Integer

        For y = 0 To nheight - 1
            For x = 0 To nwidth - 1
                point = y * bmpdata.Stride + (x >> 3)
                ' The buffer starts all zero, so OR-ing each pixel's bit into place builds every
                ' byte up across eight columns. For x = 10 and a value of 1, bit 7 - 2 = 5 (&H20)
                ' of byte Stride * y + 1 is set.
                pixels(point) = pixels(point) Or CByte(src(y, x) << (7 - (x And 7)))
            Next x
        Next

        Marshal.Copy(pixels, 0, bmpdata.Scan0, bmpdata.Stride * bmp.Height)
        bmp.UnlockBits(bmpdata)
        Debug.Print(Now.ToString & "    MatrixtoBMP1bppIndexed:end")
        Return bmp
    End Function
    'ビットマップ(8bppIndexed,GreyScale)を回転
    Public Function RotateBMPGS(ByRef bmp As Bitmap, ByRef n As Double) As Bitmap
        Debug.Print(Now.ToString & "   RotateMatrix1bpp:start")
        Dim src(,) As Byte = BMP8bppIndexedtoMatrix_KnownPalette(bmp)
        Dim nDegree As Double = Math.Abs(n)
        Dim Sourceheight As Integer = src.GetLength(0)
        Dim Sourcewidth As Integer = src.GetLength(1)
        ' The output size comes from |n|, so both signs give the same size. The first matrix index
        ' is the output row: dstwidth counts rows (H cos + W sin) and dstheight counts columns (W
        ' cos + H sin). At 30 degrees with H = 100 and W = 200, that is ceil(186.6) = 187 rows and
        ' ceil(223.2) = 224 columns.
        Dim dstwidth As Integer = CInt(Math.Ceiling(src.GetLength(0) * Math.Cos(nDegree * Math.PI / 180.0#) + src.GetLength(1) * Math.Sin(nDegree * Math.PI / 180.0#)))
        Dim dstheight As Integer = CInt(Math.Ceiling(src.GetLength(1) * Math.Cos(nDegree * Math.PI / 180.0#) + src.GetLength(0) * Math.Sin(nDegree * Math.PI / 180.0#)))
        Dim dstmat(dstwidth - 1, dstheight - 1) As Byte
        ' Sine and cosine are fixed-point integers scaled by 256, so each product shifted right by
        ' 8 gives a whole pixel; at 30 degrees, csin = 128 and ccos = 222. Both keep n's sign, so
        ' csin is negative for negative angles.
        Dim csin As Integer = CInt(Math.Sin(n * Math.PI / 180.0#) * 256)
        Dim ccos As Integer = CInt(Math.Cos(n * Math.PI / 180.0#) * 256)
        Dim x, y, srcx, srcy As Integer

        If n > 0 Then
            ' nx is the column offset, H sin n rounded down, that moves the rotated image into
            ' non-negative columns. For H = 100 at 30 degrees it is 12800 >> 8 = 50.
            Dim sx As Integer = CInt(src.GetLength(0) * Math.Sin(n * Math.PI / 180.0#) * 256)
            Dim nx As Integer = sx >> 8

            For x = 0 To dstwidth - 1
                For y = 0 To dstheight - 1
                    ' Inverse rotation from output (row x, column y) to source (srcy, srcx). With
                    ' the 30-degree numbers, output row 0, column 50 gives srcx = (0 * 222 + 0) >>
                    ' 8 = 0 and srcy = (0 + 0) >> 8 = 0, so the source's top-left corner lands 50
                    ' columns in on the top row.
                    srcx = ((y - nx) * ccos + x * csin) >> 8
                    srcy = ((nx - y) * csin + x * ccos) >> 8
                    ' >> on a negative Integer shifts arithmetically and rounds toward minus
                    ' infinity, so -1 >> 8 is -1. Points just left of or above the image are
                    ' therefore rejected here instead of being folded into column or row 0.
                    If srcx >= 0 And srcx < Sourcewidth And _
                       srcy >= 0 And srcy < Sourceheight Then
                        dstmat(x, y) = src(srcy, srcx)
                    Else
                        dstmat(x, y) = &HFF
                    End If
                Next
            Next
        End If
        If n < 0 Then
            ' For negative angles the offset comes from the width, W sin |n|, and applies to
            ' output rows; for W = 200 at -30 degrees, nx = 25600 >> 8 = 100.
            Dim sx As Integer = CInt(src.GetLength(1) * Math.Sin(nDegree * Math.PI / 180.0#) * 256)
            Dim nx As Integer = sx >> 8

            For x = 0 To dstwidth - 1
                For y = 0 To dstheight - 1
                    ' With csin = -128 and ccos = 222, output row 100, column 0 gives srcx = (0 +
                    ' 0 * -128) >> 8 = 0 and srcy = (0 + 0 * 222) >> 8 = 0. Here the source's
                    ' top-left corner lands 100 rows down in the first column.
                    srcx = (y * ccos + (x - nx) * csin) >> 8
                    srcy = ((-y) * csin + (x - nx) * ccos) >> 8
                    If srcx >= 0 And srcx < Sourcewidth And _
                       srcy >= 0 And srcy < Sourceheight Then
                        dstmat(x, y) = src(srcy, srcx)
                    Else
                        dstmat(x, y) = &HFF
                    End If
                Next
            Next
        End If
        If n = 0 Then
            ' At exactly 0 degrees neither loop runs, and the source matrix itself replaces the
            ' array allocated above.
            dstmat = src
        End If

        Debug.Print(Now.ToString & "   RotateMatrix1bpp:end")
        ' The writer reads GetLength(0) as the height, so the bitmap gets dstwidth rows and
        ' dstheight columns and keeps the source's resolution.
        Return MatrixGStoBMP8bppIndexed(dstmat, bmp.HorizontalResolution, bmp.VerticalResolution)
    End Function
    'ビットマップ(24bpp,GreyScale)を回転
    Public Function RotateBMP24bpp(ByRef bmp As Bitmap, ByRef n As Double) As Bitmap
        Debug.Print(Now.ToString & "   RotateBMP24bpp:start")
        Dim src(,) As UInt32 = BMP24bppToInt32Matrix(bmp)
        Dim nDegree As Double = Math.Abs(n)
        Dim Sourceheight As Integer = src.GetLength(0)
        Dim Sourcewidth As Integer = src.GetLength(1)
        Dim dstwidth As Integer = CInt(Math.Ceiling(src.GetLength(0) * Math.Cos(nDegree * Math.PI / 180.0#) + src.GetLength(1) * Math.Sin(nDegree * Math.PI / 180.0#)))
        Dim dstheight As Integer = CInt(Math.Ceiling(src.GetLength(1) * Math.Cos(nDegree * Math.PI / 180.0#) + src.GetLength(0) * Math.Sin(nDegree * Math.PI / 180.0#)))
        Dim dstmat(dstwidth - 1, dstheight - 1) As UInt32
        Dim csin As Integer = CInt(Math.Sin(n * Math.PI / 180.0#) * 256)
        Dim ccos As Integer = CInt(Math.Cos(n * Math.PI / 180.0#) * 256)
        Dim x, y, srcx, srcy As Integer

        If n > 0 Then
            Dim sx As Integer = CInt(src.GetLength(0) * Math.Sin(n * Math.PI / 180.0#) * 256)
            Dim nx As Integer = sx >> 8

            For x = 0 To dstwidth - 1
                For y = 0 To dstheight - 1
                    srcx = ((y - nx) * ccos + x * csin) >> 8
                    srcy = ((nx - y) * csin + x * ccos) >> 8
                    If srcx >= 0 And srcx < Sourcewidth And _
                       srcy >= 0 And srcy < Sourceheight Then
                        dstmat(x, y) = src(srcy, srcx)
                    Else
                        ' &HFFFFFF unpacks to blue, green and red all at 255, so uncovered corners
                        ' come out white.
                        dstmat(x, y) = &HFFFFFF
                    End If
                Next
            Next
        End If
        If n < 0 Then
            Dim sx As Integer = CInt(src.GetLength(1) * Math.Sin(nDegree * Math.PI / 180.0#) * 256)
            Dim nx As Integer = sx >> 8

            For x = 0 To dstwidth - 1
                For y = 0 To dstheight - 1
                    srcx = (y * ccos + (x - nx) * csin) >> 8
                    srcy = ((-y) * csin + (x - nx) * ccos) >> 8
                    If srcx >= 0 And srcx < Sourcewidth And _
                       srcy >= 0 And srcy < Sourceheight Then
                        dstmat(x, y) = src(srcy, srcx)
                    Else
                        dstmat(x, y) = &HFFFFFF
                    End If
                Next
            Next
        End If
        If n = 0 Then
            dstmat = src
        End If

        Debug.Print(Now.ToString & "   RotateMatrix1bpp:end")
        ' Int32MatrixToBMP24bpp unpacks the colours and sizes the bitmap from the matrix, taking
        ' the first index as rows.
        Return Int32MatrixToBMP24bpp(dstmat, bmp.HorizontalResolution, bmp.VerticalResolution)
    End Function
    'バイト行列をビットマップ(8bpp,GreyScale)に変換
    Private Function MatrixGStoBMP8bppIndexed(ByRef src(,) As Byte, ByRef hres As Single, ByRef vres As Single) As Bitmap
        Debug.Print(Now.ToString & "    MatrixGStoBMP8bppIndexed:start")
        Dim nheight As Integer = src.GetLength(0)
        Dim nwidth As Integer = src.GetLength(1)
        Dim bmp As Bitmap = New Bitmap(nwidth, nheight, PixelFormat.Format8bppIndexed)
        bmp.SetResolution(hres, vres)

        Dim bmpdata As BitmapData = bmp.LockBits(New Rectangle(0, 0, nwidth, nheight), Imaging.ImageLockMode.WriteOnly, bmp.PixelFormat)
        Dim pixels(bmpdata.Stride * bmp.Height - 1) As Byte
        Dim Stride As Integer = bmpdata.Stride
        Dim pal As ColorPalette = bmp.Palette

        ' Entry i is (i, i, i), so 0 is black and 255 is white.
        For i As Integer = 0 To 256 - 1
            pal.Entries(i) = Color.FromArgb(i, i, i)
        Next
        bmp.Palette = pal

        Dim y As Integer
        For y = 0 To nheight - 1
            Buffer.BlockCopy(src, y * nwidth, pixels, y * Stride, nwidth)
        Next y

        Marshal.Copy(pixels, 0, bmpdata.Scan0, bmpdata.Stride * bmp.Height)
        bmp.UnlockBits(bmpdata)

        Debug.Print(Now.ToString & "    MatrixGStoBMP8bppIndexed:end")
        Return bmp
    End Function
    '32bit行列をビットマップ(24bpp)に変換
    Private Function Int32MatrixToBMP24bpp(ByRef src(,) As UInt32, ByRef hres As Single, ByRef vres As Single) As Bitmap
        Debug.Print(Now.ToString & "    Int32MatrixToBMP24bpp:start")
        Dim nheight As Integer = src.GetLength(0)
        Dim nwidth As Integer = src.GetLength(1)
        Dim bmp As Bitmap = New Bitmap(nwidth, nheight, PixelFormat.Format24bppRgb)
        bmp.SetResolution(hres, vres)

        Dim bmpdata As BitmapData = bmp.LockBits(New Rectangle(0, 0, nwidth, nheight), Imaging.ImageLockMode.WriteOnly, bmp.PixelFormat)
        Dim pixels(bmpdata.Stride * bmp.Height - 1) As Byte
        Dim Stride As Integer = bmpdata.Stride

        Dim B, G, R As Byte
        Dim Int32Val As UInt32
        Dim x, y, i As Integer
        For y = 0 To nheight - 1
            For x = 0 To nwidth - 1
                i = Stride * y + (x * 3)
                Int32Val = src(y, x)
                ' Reverses the packing: &H102030 yields B = &H10, G = &H20, R = &H30, which are
                ' written back in blue, green, red byte order. The shift is applied before And, so
                ' each mask keeps exactly one byte.
                B = CByte(Int32Val >> 16 And &HFF)
                G = CByte(Int32Val >> 8 And &HFF)
                R = CByte(Int32Val And &HFF)
                pixels(i + 0) = B
                pixels(i + 1) = G
                pixels(i + 2) = R
            Next
        Next

        Marshal.Copy(pixels, 0, bmpdata.Scan0, bmpdata.Stride * bmp.Height)
        bmp.UnlockBits(bmpdata)

        Debug.Print(Now.ToString & "    Int32MatrixToBMP24bpp:end")
        Return bmp
    End Function

    'ビットマップ(1bpp,GreyScale)を回転
    Public Function RotateBMP(ByRef bmp As Bitmap, ByRef n As Double) As Bitmap
        Debug.Print(Now.ToString & "   RotateMatrix1bpp:start")
        Dim src(,) As Byte = BMP8bppIndexedtoMatrix_KnownPalette(bmp)
        Dim nDegree As Double = Math.Abs(n)
        Dim Sourceheight As Integer = src.GetLength(0)
        Dim Sourcewidth As Integer = src.GetLength(1)
        Dim dstwidth As Integer = CInt(Math.Ceiling(src.GetLength(0) * Math.Cos(nDegree * Math.PI / 180.0#) + src.GetLength(1) * Math.Sin(nDegree * Math.PI / 180.0#)))
        Dim dstheight As Integer = CInt(Math.Ceiling(src.GetLength(1) * Math.Cos(nDegree * Math.PI / 180.0#) + src.GetLength(0) * Math.Sin(nDegree * Math.PI / 180.0#)))
        Dim dstmat(dstwidth - 1, dstheight - 1) As Byte
        Dim csin As Integer = CInt(Math.Sin(n * Math.PI / 180.0#) * 256)
        Dim ccos As Integer = CInt(Math.Cos(n * Math.PI / 180.0#) * 256)
        Dim x, y, srcx, srcy As Integer

        If n > 0 Then
            Dim sx As Integer = CInt(src.GetLength(0) * Math.Sin(n * Math.PI / 180.0#) * 256)
            Dim nx As Integer = sx >> 8

            For x = 0 To dstwidth - 1
                For y = 0 To dstheight - 1
                    srcx = ((y - nx) * ccos + x * csin) >> 8
                    srcy = ((nx - y) * csin + x * ccos) >> 8
                    If srcx >= 0 And srcx < Sourcewidth And _
                       srcy >= 0 And srcy < Sourceheight Then
                        dstmat(x, y) = src(srcy, srcx)
                    Else
                        ' Index 0 is white in MatrixtoBMP8bppIndexed's palette, so uncovered
                        ' corners show as white.
                        dstmat(x, y) = &H0
                    End If
                Next
            Next
        End If
        If n < 0 Then
            Dim sx As Integer = CInt(src.GetLength(1) * Math.Sin(nDegree * Math.PI / 180.0#) * 256)
            Dim nx As Integer = sx >> 8

            For x = 0 To dstwidth - 1
                For y = 0 To dstheight - 1
                    srcx = (y * ccos + (x - nx) * csin) >> 8
                    srcy = ((-y) * csin + (x - nx) * ccos) >> 8
                    If srcx >= 0 And srcx < Sourcewidth And _
                       srcy >= 0 And srcy < Sourceheight Then
                        dstmat(x, y) = src(srcy, srcx)
                    Else
                        dstmat(x, y) = &H0
                    End If
                Next
            Next
        End If
        If n = 0 Then
            dstmat = src
        End If

        Debug.Print(Now.ToString & "   RotateMatrix1bpp:end")
        Return MatrixtoBMP8bppIndexed(dstmat, bmp.HorizontalResolution, bmp.VerticalResolution)
    End Function

    'ビットマップを平行四辺形に変形
    Public Function Parallelogram(ByRef bmp As Bitmap, ByRef n As Double) As Bitmap
        Debug.Print(Now.ToString & "   Parallelogram:start")
        Dim src(,) As Byte = BMP8bppIndexedtoMatrix_KnownPalette(bmp)
        Dim nDegree As Double = Math.Abs(n)
        Dim Sourceheight As Integer = src.GetLength(0)
        Dim Sourcewidth As Integer = src.GetLength(1)
        Dim dx, dstwidth As Integer

        ' The width grows by H tan |n|, which leaves room for the largest row shift. With W = 4
        ' and H = 3 at 45 degrees, tan is about 1, giving 7 columns.
        dstwidth = CInt(Math.Ceiling(Sourcewidth + Sourceheight * Math.Tan(nDegree * Math.PI / 180.0#)))
        Dim dstmat(Sourceheight - 1, dstwidth - 1) As Byte
        Dim y, x, xp As Integer
        If n < 0 Then
            For y = 0 To Sourceheight - 1
                ' Row y moves right by y tan |n| rounded to the nearest integer. In the 45-degree
                ' example, row 2 shifts by 2 and fills columns 2 to 5.
                dx = CInt(y * Math.Tan(nDegree * Math.PI / 180.0#))
                For x = 0 To Sourcewidth - 1
                    xp = x + dx
                    ' Cells that no row reaches keep the array's initial 0, which is white in the
                    ' output palette, so no explicit fill is needed.
                    dstmat(y, xp) = src(y, x)
                Next
            Next
        End If
        If n > 0 Then
            For y = 0 To Sourceheight - 1
                ' Mirrors the n < 0 case with the shift counted from the bottom: row 0 moves by (H
                ' - 1) tan |n| and the last row not at all. In the 45-degree example, row 0 shifts
                ' by 2.
                dx = CInt((Sourceheight - y - 1) * Math.Tan(nDegree * Math.PI / 180.0#))
                For x = 0 To Sourcewidth - 1
                    xp = x + dx
                    dstmat(y, xp) = src(y, x)
                Next
            Next
        End If
        If n = 0 Then
            dstmat = src
        End If
        Debug.Print(Now.ToString & "   Parallelogram:end")
        Return MatrixtoBMP8bppIndexed(dstmat, bmp.HorizontalResolution, bmp.VerticalResolution)
    End Function
    ''' <summary>
    ''' Same shear as Parallelogram, but the result goes to the 256-grey palette, where 0 is black.
    ''' The gaps beside each shifted row are therefore filled with 255 explicitly instead of being
    ''' left at zero.
    ''' </summary>
    Public Function ParallelogramGS(ByRef bmp As Bitmap, ByRef n As Double) As Bitmap
        Debug.Print(Now.ToString & "   ParallelogramGS:start")
        Dim src(,) As Byte = BMP8bppIndexedtoMatrix_KnownPalette(bmp)
        Dim nDegree As Double = Math.Abs(n)
        Dim Sourceheight As Integer = src.GetLength(0)
        Dim Sourcewidth As Integer = src.GetLength(1)
        Dim dx, dstwidth As Integer

        dstwidth = CInt(Math.Ceiling(Sourcewidth + Sourceheight * Math.Tan(nDegree * Math.PI / 180.0#)))
        Dim dstmat(Sourceheight - 1, dstwidth - 1) As Byte
        Dim y, x, xp As Integer
        If n < 0 Then
            For y = 0 To Sourceheight - 1
                dx = CInt(y * Math.Tan(nDegree * Math.PI / 180.0#))
                ' Fills the dx columns to the left of the shifted row; when dx is 0 the loop does
                ' not run.
                For x = 0 To dx - 1                         ' 追加
                    dstmat(y, x) = &HFF
                Next
                ' Fills from just past the row's last copied column to the right edge. In the
                ' 45-degree example, row 2 (dx = 2) fills only column 6.
                For x = Sourcewidth + dx To dstwidth - 1     ' 追加
                    dstmat(y, x) = &HFF
                Next
                For x = 0 To Sourcewidth - 1
                    xp = x + dx
                    dstmat(y, xp) = src(y, x)
                Next
            Next
        End If
        If n > 0 Then
            For y = 0 To Sourceheight - 1
                dx = CInt((Sourceheight - y - 1) * Math.Tan(nDegree * Math.PI / 180.0#))
                For x = 0 To dx - 1                         ' 追加 
                    dstmat(y, x) = &HFF
                Next
                For x = Sourcewidth + dx To dstwidth - 1     ' 追加
                    dstmat(y, x) = &HFF
                Next
                For x = 0 To Sourcewidth - 1
                    xp = x + dx
                    dstmat(y, xp) = src(y, x)
                Next
            Next
        End If
        If n = 0 Then
            dstmat = src
        End If
        Debug.Print(Now.ToString & "   Parallelogram:end")
        Return MatrixGStoBMP8bppIndexed(dstmat, bmp.HorizontalResolution, bmp.VerticalResolution)
    End Function
    ''' <summary>
    ''' Same shear on packed 24bpp colours, using &amp;HFFFFFF as the white fill for the gaps and
    ''' Int32MatrixToBMP24bpp to rebuild the bitmap.
    ''' </summary>
    Public Function Parallelogram24bpp(ByRef bmp As Bitmap, ByRef n As Double) As Bitmap
        Debug.Print(Now.ToString & "   Parallelogram24bpp:start")
        Dim src(,) As UInt32 = BMP24bppToInt32Matrix(bmp)
        Dim nDegree As Double = Math.Abs(n)
        Dim Sourceheight As Integer = src.GetLength(0)
        Dim Sourcewidth As Integer = src.GetLength(1)
        Dim dx, dstwidth As Integer

        dstwidth = CInt(Math.Ceiling(Sourcewidth + Sourceheight * Math.Tan(nDegree * Math.PI / 180.0#)))
        Dim dstmat(Sourceheight - 1, dstwidth - 1) As UInt32
        Dim y, x, xp As Integer
        If n < 0 Then
            For y = 0 To Sourceheight - 1
                dx = CInt(y * Math.Tan(nDegree * Math.PI / 180.0#))
                For x = 0 To dx - 1                         ' 追加
                    dstmat(y, x) = &HFFFFFF
                Next
                For x = Sourcewidth + dx To dstwidth - 1     ' 追加
                    dstmat(y, x) = &HFFFFFF
                Next
                For x = 0 To Sourcewidth - 1
                    xp = x + dx
                    dstmat(y, xp) = src(y, x)
                Next
            Next
        End If
        If n > 0 Then
            For y = 0 To Sourceheight - 1
                dx = CInt((Sourceheight - y - 1) * Math.Tan(nDegree * Math.PI / 180.0#))
                For x = 0 To dx - 1                         ' 追加 
                    dstmat(y, x) = &HFFFFFF
                Next
                For x = Sourcewidth + dx To dstwidth - 1     ' 追加
                    dstmat(y, x) = &HFFFFFF
                Next
                For x = 0 To Sourcewidth - 1
                    xp = x + dx
                    dstmat(y, xp) = src(y, x)
                Next
            Next
        End If
        If n = 0 Then
            dstmat = src
        End If
        Debug.Print(Now.ToString & "   Parallelogram24bpp:end")
        Return Int32MatrixToBMP24bpp(dstmat, bmp.HorizontalResolution, bmp.VerticalResolution)
    End Function

End Module
