''' <summary>
''' Reading clue cells with the shipped learning files, and the learning-file tool.
''' </summary>
Public Class RecognitionTests
    ''' <summary>
    ''' A clue cell as BMP2MonoBGW leaves it: 8bpp, 1 for ink and 0 for paper.
    ''' </summary>
    Private Function Cell(ByVal text As String, Optional ByVal speck As Boolean = False) As Bitmap
        ' The text is drawn in 24bpp and then thresholded pixel by pixel into the ink/paper
        ' matrix.
        Using b As New Bitmap(90, 80, Imaging.PixelFormat.Format24bppRgb)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(Color.White)
                Using f As New Font("DejaVu Sans", 44, FontStyle.Regular, GraphicsUnit.Pixel)
                    g.DrawString(text, f, Brushes.Black, New RectangleF(0, 0, 90, 80), New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center})
                End Using
                ' The speck is a 3x3 dot in the top-left corner, away from the centred digits, for
                ' the recognizer to ignore.
                If speck Then g.FillRectangle(Brushes.Black, 2, 2, 3, 3)
            End Using
            ' The matrix is indexed (row, column): 80 rows by 90 columns, the bitmap's height and
            ' width.
            Dim m(79, 89) As Byte
            For y As Integer = 0 To 79
                For x As Integer = 0 To 89
                    ' The drawing is black on white, so a red value below 128 counts as ink.
                    If b.GetPixel(x, y).R < 128 Then m(y, x) = 1
                Next
            Next
            Return BMPLib.MatrixtoBMP8bppIndexed(m, 96, 96)
        End Using
    End Function

    <Fact>
    Public Sub TwoDigitCellReadsAsItsNumberAndABlankCellAsZero()
        Dim model() As Descriptor = NumEstimationLib.ModelDescLoad(RecDir, NumEstimationLib.numDescriptor)
        ' The speck is added so that the reading must ignore it and still give 12.
        Dim r As NumEstimate = NumEstimationLib.NumEstimationDo(Cell("12", True), model, NumEstimationLib.numDescriptor)
        Assert.Equal(12, r.Num)
        ' The upper bound sits just under ReliabilityLow, so Est must be strictly below it.
        Assert.InRange(r.Est, 0.0, NumEstimationLib.ReliabilityLow - 0.000001)
        r = NumEstimationLib.NumEstimationDo(Cell(""), model, NumEstimationLib.numDescriptor)
        Assert.Equal(0, r.Num)
        Assert.Equal(NumEstimationLib.ReliabilityNull, r.Est)
    End Sub

    <Fact>
    Public Sub DetectAreaTracesEachDigitLeftToRightAndDropsSpecks()
        Dim a() As AreaRect = NumEstimationLib.DetectArea(Cell("47", True))
        Assert.Equal(2, a.Length)
        ' The first area's right edge lies left of the second's left edge.
        Assert.True(a(0).maxX < a(1).minX)
        For Each ar As AreaRect In a
            ' No border point repeats: the distinct count equals numP.
            Assert.Equal(ar.numP, ar.border.Distinct.Count)
            ' Each step goes to one of the 8 neighbours.
            For i As Integer = 1 To ar.numP - 1
                ' The larger of the X and Y steps must be exactly 1 between successive border
                ' points.
                Assert.InRange(Math.Max(Math.Abs(ar.border(i).X - ar.border(i - 1).X), Math.Abs(ar.border(i).Y - ar.border(i - 1).Y)), 1, 1)
            Next
        Next
    End Sub

    <Theory>
    <InlineData(0.1, 5, 9, 0.1)>
    <InlineData(0.3, 3, 3, 0.3)>
    <InlineData(0.3, 3, 5, 0.5)>
    <InlineData(0.1, 0, 0, 0.5)>
    Public Sub ReliabilityFollowsTheDistanceTheAgreeingSamplesAndZero(ByVal est As Double, ByVal second As Integer, ByVal third As Integer, ByVal expected As Double)
        Dim n(0, 9) As NumEstimate
        ' The first Num is 3 unless second is 0; in that case it is 0, and that row checks a zero
        ' reading.
        n(0, 0).Num = If(second = 0, 0, 3) : n(0, 0).Est = est
        n(0, 1).Num = second
        n(0, 2).Num = third
        ' With the first Num 3, differing second and third keep est (0.1), and a third equal to it
        ' keeps est (0.3). A third that differs while the second agrees gives 0.5, as does a first
        ' Num of 0.
        Assert.Equal(expected, NumEstimationLib.NumEst2Num(n).Est)
    End Sub

    <Fact>
    Public Sub BoundaryFileToolBrowsesRelabelsAndDeletes()
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath, "learning-files")
        ' Each run starts from an empty folder, so earlier renames and deletions cannot remain.
        If IO.Directory.Exists(dir) Then IO.Directory.Delete(dir, True)
        IO.Directory.CreateDirectory(dir)
        For Each name As String In {"Boundary_1_00.bnd", "Boundary_1_01.bnd", "Boundary_8_00.bnd"}
            IO.File.Copy(IO.Path.Combine(RecDir, name), IO.Path.Combine(dir, name))
        Next
        Dim t As New BoundaryFileTool
        ' The folder does not exist, so Button4 finds no files.
        t.recDir = IO.Path.Combine(dir, "missing")
        t.Show()
        t.Button4.PerformClick()
        Assert.Equal("ファイルがありません", t.TextBox1.Text)
        t.recDir = dir
        ' Assigning recDir reloads the list, showing the first file and its position out of the
        ' count.
        Assert.Equal("Boundary_1_00.bnd (1/3)", t.TextBox1.Text)
        t.Button3.PerformClick()
        Assert.Equal("Boundary_8_00.bnd (3/3)", t.TextBox1.Text)
        ' TextBox2 shows the digit from the file name.
        Assert.Equal("8", t.TextBox2.Text)

        Messages.Clear()
        t.TextBox2.Text = ""
        ' An empty label is refused with a message box, which the UI timer records in Messages.
        t.Button2.PerformClick()
        Assert.Equal({"数字を入力してください"}, Messages)

        t.Button4.PerformClick()
        t.TextBox2.Text = "8"
        t.Button2.PerformClick()
        ' Boundary_1_00 is relabelled as 8 and takes index 01, since 8_00 already exists.
        Assert.Equal({"Boundary_1_01.bnd", "Boundary_8_00.bnd", "Boundary_8_01.bnd"}, IO.Directory.GetFiles(dir).Select(Function(p) IO.Path.GetFileName(p)).OrderBy(Function(p) p))

        t.Button1.PerformClick()
        ' Button1 deletes the shown file, leaving two.
        Assert.Equal(2, IO.Directory.GetFiles(dir).Length)
        t.Dispose()
    End Sub
End Class
