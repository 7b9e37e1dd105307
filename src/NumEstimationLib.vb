' Turns traced digit borders into Fourier-style descriptors and classifies them by Euclidean
' distance to model descriptors read from boundary files, where a smaller distance means a closer
' match. NumEstimationDo chains area detection, MakeDescriptor, MatchedDesc and NumEst2Num to turn
' one cell image into a number with a reliability score. AreaRectSave writes the boundary files
' that ModelDescLoad and AreaRectLoad read back. The remaining routines sort areas, measure filled
' area and draw borders or bounding boxes into 8-bit images.
Imports System.IO

Partial Module NumEstimationLib
    Private Const BorderAreaMin As Integer = 50
    ''' <summary>特徴記述子の数</summary>
    Public Const numDescriptor As Integer = 10
    ''' <summary>ユーザーが指定したセル</summary>
    Public Const UserDefineCell As Double = -1
    ''' <summary>
    ''' Reliability values are match distances, so smaller is better. ReliabilityNull lies below all
    ''' of them and marks a cell where nothing was matched.
    ''' </summary>
    Public Const ReliabilityLow As Double = 0.5
    Public Const ReliabilityMid As Double = 0.25
    Public Const ReliabilityHigh As Double = 0.0
    Public Const ReliabilityNull As Double = -0.5

    ''' <summary>
    ''' Takes the best candidate (column 0) of each row as one digit, most significant first, in
    ''' base numDescriptor. Distances below ReliabilityMid are kept. Those from Mid up to Low are
    ''' kept only if the first three candidates agree, otherwise they are raised to ReliabilityLow.
    ''' Larger distances are kept. Est is the largest result: digit 3 at 0.1 and digit 7 at 0.3 with
    ''' candidates 7, 7, 2 give Num 37, Est 0.5.
    ''' </summary>
    Public Function NumEst2Num(ByRef NumEst(,) As NumEstimate) As NumEstimate
        Dim res As NumEstimate

        Dim rdbl As Double
        Dim kx, ky, kz As Integer
        res.Num = 0
        res.Est = ReliabilityNull

        For kx = 0 To NumEst.GetLength(0) - 1
            res.Num = NumEst(kx, 0).Num + res.Num * numDescriptor
            If NumEst(kx, 0).Est < ReliabilityMid Then
                rdbl = NumEst(kx, 0).Est
            ElseIf NumEst(kx, 0).Est < ReliabilityLow Then
                ky = 0
                kz = 1
                Do While kz < NumEst.GetLength(1)
                    If NumEst(kx, 0).Num <> NumEst(kx, kz).Num Then
                        Exit Do
                    End If
                    kz = kz + 1
                Loop
                If kz >= 3 Then
                    rdbl = NumEst(kx, 0).Est
                Else
                    rdbl = ReliabilityLow
                End If
            Else
                rdbl = NumEst(kx, 0).Est
            End If
            If res.Est < rdbl Then res.Est = rdbl
        Next
        ' A zero reading from at least one row gets exactly ReliabilityLow, replacing any other
        ' value. With no rows, Num stays 0 and Est stays ReliabilityNull.
        If NumEst.GetLength(0) > 0 And res.Num = 0 Then
            res.Est = ReliabilityLow
        End If
        Return res
    End Function

    ''' <summary>
    ''' Returns Nothing when the directory or every matching file is missing. Each file holds an
    ''' Int32 digit, an Int32 point count and that many Int32 X,Y pairs, the layout AreaRectSave
    ''' writes. The result holds one descriptor per file, tagged with its digit.
    ''' </summary>
    Public Function ModelDescLoad(ByVal DirName As String, ByVal numDescriptor As Integer) As Descriptor()
        Dim filename() As String
        Dim ix As Integer
        Dim pareaL() As AreaRect
        Dim modelDesc() As Descriptor
        If System.IO.Directory.Exists(DirName) = False Then
            Return Nothing
        End If
        filename = System.IO.Directory.GetFiles(DirName, "Boundary_?_*.bnd")
        If filename.Length = 0 Then
            Return Nothing
        End If
        ReDim modelDesc(filename.Length - 1)
        For ix = 0 To filename.Length - 1
            ReDim pareaL(0)
            Using br As BinaryReader = New BinaryReader(File.OpenRead(filename(ix)))
                With br
                    pareaL(0).name = .ReadInt32

                    pareaL(0).numP = .ReadInt32
                    pareaL(0).type = 0
                    ReDim pareaL(0).border(pareaL(0).numP - 1)
                    Dim i As Integer
                    For i = 0 To pareaL(0).numP - 1
                        pareaL(0).border(i).X = .ReadInt32
                        pareaL(0).border(i).Y = .ReadInt32
                    Next
                End With
            End Using
            modelDesc(ix) = MakeDescriptor(pareaL, numDescriptor)(0)
            modelDesc(ix).name = pareaL(0).name
        Next

        ModelDescLoad = modelDesc

    End Function

    ''' <summary>
    ''' Exchange sort by ascending minX. Arrays are reference types, so the caller's array is
    ''' reordered as well as returned.
    ''' </summary>
    Private Function SortingArea(ByVal area() As AreaRect) As AreaRect()
        Dim i, j As Integer
        Dim wtemp As AreaRect
        For i = 0 To area.Length - 2
            For j = i + 1 To area.Length - 1
                If area(i).minX > area(j).minX Then
                    wtemp = area(j)
                    area(j) = area(i)
                    area(i) = wtemp
                End If
            Next
        Next
        SortingArea = area
    End Function

    ''' <summary>
    ''' Marks the border of area(num) in a grid the size of its bounding box, then adds each row's
    ''' span from leftmost to rightmost border pixel; pixels at x=2 and x=7 add 6. Returns 0 for an
    ''' index past the end.
    ''' </summary>
    Private Function BorderArea(ByVal area() As AreaRect, ByVal num As Integer) As Integer
        If area.Length <= num Then Return 0
        Dim x, y As Integer
        Dim wimg(area(num).maxY - area(num).minY, area(num).maxX - area(num).minX) As Byte
        For x = 0 To area(num).border.Length - 1
            wimg(area(num).border(x).Y - area(num).minY, area(num).border(x).X - area(num).minX) = 1
        Next
        Dim xmin, xmax As Integer
        BorderArea = 0
        For y = 0 To area(num).maxY - area(num).minY
            xmin = 1000
            xmax = -1
            For x = 0 To area(num).maxX - area(num).minX
                If wimg(y, x) = 1 Then
                    If xmin > x Then xmin = x
                    If xmax < x Then xmax = x
                End If
            Next
            BorderArea = BorderArea + (xmax - xmin + 1)
        Next
    End Function

    ''' <summary>
    ''' For each frequency n from 0 to numDescriptor, sums the np-1 steps between consecutive border
    ''' points after rotating each by theta = 2*pi*n*j/np, then divides by np. The 1 pair multiplies
    ''' step x+iy by e^(-i*theta), and the 2 pair multiplies it by e^(i*theta). Only point
    ''' differences are used, so moving a shape leaves its descriptor unchanged.
    ''' </summary>
    Public Function MakeDescriptor(ByVal area() As AreaRect, ByVal numDescriptor As Integer) As Descriptor()
        Dim ix, jx, nx, np As Integer
        Dim uveX, uveY, theta As Double

        Dim Desc(area.Length - 1) As Descriptor
        For ix = 0 To area.Length - 1
            np = area(ix).numP
            ReDim Desc(ix).coReal1(0 To numDescriptor)
            ReDim Desc(ix).coImag1(0 To numDescriptor)
            ReDim Desc(ix).coReal2(0 To numDescriptor)
            ReDim Desc(ix).coImag2(0 To numDescriptor)
            For nx = 0 To numDescriptor
                For jx = 0 To np - 2
                    uveX = area(ix).border(jx + 1).X - area(ix).border(jx).X
                    uveY = area(ix).border(jx + 1).Y - area(ix).border(jx).Y
                    theta = (2 * Math.PI * nx * jx) / np
                    Desc(ix).coReal1(nx) = Desc(ix).coReal1(nx) + (uveX * Math.Cos(theta) + uveY * Math.Sin(theta))
                    Desc(ix).coImag1(nx) = Desc(ix).coImag1(nx) + (-uveX * Math.Sin(theta) + uveY * Math.Cos(theta))
                    Desc(ix).coReal2(nx) = Desc(ix).coReal2(nx) + (uveX * Math.Cos(theta) - uveY * Math.Sin(theta))
                    Desc(ix).coImag2(nx) = Desc(ix).coImag2(nx) + (uveX * Math.Sin(theta) + uveY * Math.Cos(theta))
                Next
                Desc(ix).coReal1(nx) = Desc(ix).coReal1(nx) / np
                Desc(ix).coImag1(nx) = Desc(ix).coImag1(nx) / np
                Desc(ix).coReal2(nx) = Desc(ix).coReal2(nx) / np
                Desc(ix).coImag2(nx) = Desc(ix).coImag2(nx) / np
            Next
        Next
        Return Desc
    End Function

    Public Function MatchedDesc(ByRef test() As Descriptor, ByRef model() As Descriptor, ByVal num As Integer) As NumEstimate(,)
        ' Each shape becomes 4*num values: coefficients 1..num of the four arrays in turn.
        ' Coefficient 0, the mean step, is dropped.
        Dim desc1(4 * num - 1), desc2(4 * num - 1) As Double
        Dim ix, jx, i As Integer
        Dim sss As Double
        Dim mind() As Integer
        Dim minv() As Double
        ReDim mind(model.Length - 1)
        ReDim minv(model.Length - 1)

        Dim RetND2NumND(test.Length - 1, numDescriptor - 1) As NumEstimate
        For ix = 0 To test.Length - 1
            For jx = 0 To mind.Length - 1
                mind(jx) = jx
            Next
            For jx = 0 To num - 1
                desc1(jx) = test(ix).coReal1(jx + 1)
                desc1(jx + num) = test(ix).coImag1(jx + 1)
                desc1(jx + 2 * num) = test(ix).coReal2(jx + 1)
                desc1(jx + 3 * num) = test(ix).coImag2(jx + 1)
            Next
            For jx = 0 To model.Length - 1
                For i = 0 To num - 1
                    desc2(i) = model(jx).coReal1(i + 1)
                    desc2(i + num) = model(jx).coImag1(i + 1)
                    desc2(i + 2 * num) = model(jx).coReal2(i + 1)
                    desc2(i + 3 * num) = model(jx).coImag2(i + 1)
                Next
                sss = 0.0#

                For i = 0 To 4 * num - 1
                    sss += (desc1(i) - desc2(i)) * (desc1(i) - desc2(i))
                Next i
                minv(jx) = Math.Sqrt(sss)
            Next

            ' Sorts the distances ascending and carries the model indices along, so mind(i) names
            ' the i-th nearest model. mind is refilled for each test shape because the previous
            ' sort shuffled it.
            System.Array.Sort(minv, mind)
            ' Keeps the ten nearest models for each shape, so model must hold at least ten
            ' descriptors. Column 0 is the best match.
            For i = 0 To 9
                RetND2NumND(ix, i).Num = model(mind(i)).name
                RetND2NumND(ix, i).Est = minv(i)
            Next
        Next
        Return RetND2NumND
    End Function

    ''' <summary>
    ''' Each area from DetectArea becomes one row of the match grid in the order returned, and
    ''' NumEst2Num reads those rows as digits from most to least significant.
    ''' </summary>
    Public Function NumEstimationDo(ByRef bmp As Bitmap, ByRef desc_model() As Descriptor, ByRef numDescriptor As Integer) As NumEstimate
        Dim area() As AreaRect = DetectArea(bmp)
        Dim desc() As Descriptor = MakeDescriptor(area, numDescriptor)
        Dim num(,) As NumEstimate

        num = MatchedDesc(desc, desc_model, numDescriptor)
        NumEstimationDo = NumEst2Num(num)
    End Function

    ''' <summary>
    ''' Draws each area's bounding box into the 8-bit image matrix using palette index 2 + (i Mod
    ''' 253), which keeps indices within 2..254. Area 300, for example, is drawn with 49.
    ''' </summary>
    Public Function DetectAreaImage(ByVal bmp As Bitmap, ByVal area() As AreaRect) As Bitmap
        Dim i, j As Integer
        Dim img(,) As Byte = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(bmp)

        For i = 0 To area.Length - 1
            For j = area(i).minX To area(i).maxX
                img(area(i).minY, j) = (2 + (i Mod 253))
                img(area(i).maxY, j) = (2 + (i Mod 253))
            Next
            For j = area(i).minY To area(i).maxY
                img(j, area(i).minX) = (2 + (i Mod 253))
                img(j, area(i).maxX) = (2 + (i Mod 253))
            Next
        Next
        Return BMPLib.MatrixtoBMP8bppIndexed(img, bmp.HorizontalResolution, bmp.VerticalResolution)
    End Function

    ''' <summary>
    ''' Saves the boundary for digit name (0 to 9) under the lowest free sequence number and returns
    ''' the path. Returns an empty string when the directory is missing or the digit is out of
    ''' range.
    ''' </summary>
    Public Function AreaRectSave(ByRef ar As AreaRect, ByRef name As Integer, ByRef recDir As String) As String
        AreaRectSave = ""
        If System.IO.Directory.Exists(recDir) = False Then
            Exit Function
        End If
        If name < 0 Or 9 < name Then
            Exit Function
        End If
        Dim filename() As String = System.IO.Directory.GetFiles(recDir, "Boundary_" & name.ToString & "_*.bnd")
        Dim filename1 As String
        Dim fileLens(filename.Length - 1) As Integer
        Dim ix As Integer
        For ix = 0 To filename.Length - 1
            filename1 = IO.Path.GetFileName(filename(ix))
            ' Strips the 11-character prefix Boundary_d_ and the 4-character .bnd:
            ' Boundary_3_02.bnd has length 17, so Substring(11, 2) gives 02.
            fileLens(ix) = Integer.Parse(filename1.Substring(11, filename1.Length - 15))
        Next
        System.Array.Sort(fileLens)
        Dim saveNum As Integer = 0
        ' Finds the first gap in the sorted numbers: 0, 1, 3 gives 2; 0, 1, 2 gives 3; no files
        ' gives 0.
        For ix = 0 To filename.Length - 1
            If fileLens(ix) <> ix Then saveNum = ix : Exit For
            saveNum = ix + 1
        Next

        filename1 = recDir & "\Boundary_" & name.ToString & "_" & saveNum.ToString("00") & ".bnd"
        Using bw As BinaryWriter = New BinaryWriter(File.Create(filename1))
            With bw
                .Write(name)
                .Write(ar.border.Length)
                For ix = 0 To ar.border.Length - 1
                    .Write(ar.border(ix).X)
                    .Write(ar.border(ix).Y)
                Next
            End With
        End Using
        AreaRectSave = filename1
    End Function

    Public Function AreaRectLoad(ByRef recDir As String) As AreaRect()
        Dim filename() As String
        Dim ix As Integer
        Dim area() As AreaRect

        If System.IO.Directory.Exists(recDir) = False Then
            Return Nothing
        End If
        filename = System.IO.Directory.GetFiles(recDir, "Boundary_?_*.bnd")
        If filename.Length = 0 Then
            Return Nothing
        End If

        ReDim area(filename.Length - 1)

        For ix = 0 To filename.Length - 1
            Using br As BinaryReader = New BinaryReader(File.OpenRead(filename(ix)))
                With br
                    area(ix).name = .ReadInt32

                    area(ix).numP = .ReadInt32
                    area(ix).type = 0
                    ReDim area(ix).border(area(ix).numP - 1)
                    Dim i As Integer
                    For i = 0 To area(ix).numP - 1
                        area(ix).border(i).X = .ReadInt32
                        area(ix).border(i).Y = .ReadInt32
                    Next
                End With
            End Using
        Next

        AreaModelCheck(area)
        AreaRectLoad = area
    End Function

    ''' <summary>
    ''' Sets each area's bounds from its first numP border points. Minima start at 1000 and maxima
    ''' at 0. centerX and centerY are half the extent, measured from the minimum corner, so minX 10
    ''' and maxX 20 give centerX 5.
    ''' </summary>
    Public Sub AreaModelCheck(ByRef ar() As AreaRect)
        Dim ix, ix1 As Integer
        Dim maxY, maxX, minY, minX As Integer

        For ix = 0 To ar.Length - 1
            minY = 1000 : maxY = 0
            minX = 1000 : maxX = 0
            For ix1 = 0 To ar(ix).numP - 1
                If ar(ix).border(ix1).Y < minY Then minY = ar(ix).border(ix1).Y
                If ar(ix).border(ix1).Y > maxY Then maxY = ar(ix).border(ix1).Y
                If ar(ix).border(ix1).X < minX Then minX = ar(ix).border(ix1).X
                If ar(ix).border(ix1).X > maxX Then maxX = ar(ix).border(ix1).X
            Next
            ar(ix).minX = minX
            ar(ix).minY = minY
            ar(ix).maxX = maxX
            ar(ix).maxY = maxY
            ar(ix).height = maxY - minY + 1
            ar(ix).width = maxX - minX + 1
            ar(ix).centerX = (maxX - minX) / 2
            ar(ix).centerY = (maxY - minY) / 2
            ar(ix).ratio = ar(ix).height / ar(ix).width
        Next
    End Sub

    ''' <summary>
    ''' Puts value 1 at each border point in a grid cropped to the bounding box, so minX, minY, maxX
    ''' and maxY must already be current, for example from AreaModelCheck. The bitmap is tagged as
    ''' 96 dpi.
    ''' </summary>
    Public Function BorderImage(ByVal area As AreaRect) As Bitmap
        Dim i As Integer
        Dim img(area.maxY - area.minY, area.maxX - area.minX) As Byte
        For i = 0 To area.numP - 1
            img(area.border(i).Y - area.minY, area.border(i).X - area.minX) = &H1
        Next
        Return BMPLib.MatrixtoBMP8bppIndexed(img, 96, 96)
    End Function
End Module
