''' <summary>
''' One cell's reading: the number and its reliability, a match distance where smaller is closer.
''' </summary>
Public Structure NumEstimate
    Public Num As Integer
    Public Est As Double
End Structure

''' <summary>
''' Fourier coefficients of one outline, as MakeDescriptor makes them. name is the digit of a sample.
''' </summary>
Public Structure Descriptor
    Public name As Integer
    Public coReal1() As Double
    Public coImag1() As Double
    Public coReal2() As Double
    Public coImag2() As Double
End Structure

''' <summary>
''' The kind of border an AreaRect holds. OutSide_Right is the outer border of an ink component,
''' traced clockwise on screen with the ink kept on the right hand.
''' </summary>
Public Enum BorderType
    OutSide_Right
End Enum

''' <summary>
''' One outline: border holds numP points in tracing order. The bounds, size, centre (as offsets
''' from minX and minY) and ratio are filled by AreaModelCheck.
''' </summary>
Public Structure AreaRect
    Public name As Integer
    Public numP As Integer
    Public type As BorderType
    Public border() As Point
    Public minX, minY, maxX, maxY As Integer
    Public height, width As Integer
    Public centerX, centerY As Double
    Public ratio As Double
End Structure

Partial Module NumEstimationLib
    ''' <summary>
    ''' 8 neighbours clockwise on screen (y grows downward), starting west.
    ''' </summary>
    Private ReadOnly NeighbourX() As Integer = {-1, -1, 0, 1, 1, 1, 0, -1}
    Private ReadOnly NeighbourY() As Integer = {0, -1, -1, -1, 0, 1, 1, 1}

    ''' <summary>
    ''' Finds each 8-connected ink component (value 1) of a two-level cell picture and traces its
    ''' outer border. Specks whose BorderArea is under BorderAreaMin are dropped, and the rest come
    ''' back ordered left to right. A blank cell gives an empty array.
    ''' </summary>
    Public Function DetectArea(ByVal bmp As Bitmap) As AreaRect()
        Dim img(,) As Byte = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(bmp)
        Dim h As Integer = img.GetLength(0)
        Dim w As Integer = img.GetLength(1)
        Dim seen(h - 1, w - 1) As Boolean
        Dim found As New List(Of AreaRect)
        Dim x, y As Integer

        For y = 0 To h - 1
            For x = 0 To w - 1
                If img(y, x) = 1 And Not seen(y, x) Then
                    ' The raster scan meets a component first at its top-left pixel, whose west
                    ' neighbour is paper, so the trace can start from there.
                    MarkComponent(img, seen, x, y)
                    Dim ar As AreaRect
                    ar.type = BorderType.OutSide_Right
                    ar.border = TraceBorder(img, x, y)
                    ar.numP = ar.border.Length
                    found.Add(ar)
                End If
            Next
        Next

        Dim area() As AreaRect = found.ToArray
        AreaModelCheck(area)
        Dim kept As New List(Of AreaRect)
        For x = 0 To area.Length - 1
            If BorderArea(area, x) >= BorderAreaMin Then kept.Add(area(x))
        Next
        Return SortingArea(kept.ToArray)
    End Function

    Private Function IsInk(ByVal img(,) As Byte, ByVal p As Point) As Boolean
        Return p.X >= 0 AndAlso p.Y >= 0 AndAlso p.X < img.GetLength(1) AndAlso p.Y < img.GetLength(0) AndAlso img(p.Y, p.X) = 1
    End Function

    Private Sub MarkComponent(ByVal img(,) As Byte, ByVal seen(,) As Boolean, ByVal x As Integer, ByVal y As Integer)
        Dim stack As New Stack(Of Point)
        seen(y, x) = True
        stack.Push(New Point(x, y))
        Do While stack.Count > 0
            Dim p As Point = stack.Pop
            For d As Integer = 0 To 7
                Dim q As New Point(p.X + NeighbourX(d), p.Y + NeighbourY(d))
                If IsInk(img, q) AndAlso Not seen(q.Y, q.X) Then
                    seen(q.Y, q.X) = True
                    stack.Push(q)
                End If
            Next
        Loop
    End Sub

    ''' <summary>
    ''' Moore-neighbour tracing from the top-left pixel. Ends when the start pixel is about to be
    ''' left by the same step as the first one, so every border pixel is listed once per pass.
    ''' </summary>
    Private Function TraceBorder(ByVal img(,) As Byte, ByVal sx As Integer, ByVal sy As Integer) As Point()
        Dim pts As New List(Of Point)
        Dim p As New Point(sx, sy)
        Dim back As Integer = 0
        Dim first As Point = p
        pts.Add(p)
        Do
            Dim k, d As Integer
            Dim q As Point
            For k = 1 To 8
                d = (back + k) Mod 8
                q = New Point(p.X + NeighbourX(d), p.Y + NeighbourY(d))
                If IsInk(img, q) Then Exit For
            Next
            ' A single pixel has no neighbour to step to.
            If k > 8 Then Exit Do
            If p.X = sx And p.Y = sy Then
                If pts.Count > 1 And q = first Then Exit Do
                If pts.Count = 1 Then first = q
            End If
            ' The paper pixel checked just before q is the new back-tracking point; its direction
            ' seen from q is found among the neighbours.
            Dim b As New Point(p.X + NeighbourX((d + 7) Mod 8), p.Y + NeighbourY((d + 7) Mod 8))
            For back = 0 To 7
                If q.X + NeighbourX(back) = b.X And q.Y + NeighbourY(back) = b.Y Then Exit For
            Next
            p = q
            If p.X = sx And p.Y = sy Then Continue Do
            pts.Add(p)
        Loop
        ' The outline is read from its point nearest the top-left, which a slight tilt moves far
        ' less than the first pixel of the top row.
        Dim first0 As Integer = 0
        For k As Integer = 1 To pts.Count - 1
            If pts(k).X + pts(k).Y < pts(first0).X + pts(first0).Y Then first0 = k
        Next
        Dim res(pts.Count - 1) As Point
        pts.CopyTo(first0, res, 0, pts.Count - first0)
        pts.CopyTo(0, res, pts.Count - first0, first0)
        Return res
    End Function
End Module
