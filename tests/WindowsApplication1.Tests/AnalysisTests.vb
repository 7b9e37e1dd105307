''' <summary>
''' Jobs on the drawn puzzle of data/puzzle.png: straightening, the region box and the digit
''' analysis that opens LogicForm.
''' </summary>
Public Class AnalysisTests
    <Fact>
    Public Sub AnalysisOfADrawnPuzzleReadsItsClues()
        Dim mw As MainWindow = NewMainWindow()
        Dim f As ImageForm = OpenPicture(mw, DataFile("puzzle.png"))
        ' Messages is cleared after the picture opens, so Assert.Empty below counts only what the
        ' analysis itself raised.
        Messages.Clear()
        Analyse(f)
        Assert.Empty(Messages)
        ' NumEst(0) is the top clue block, matched to PuzzleCols, and NumEst(1) the left block,
        ' matched to PuzzleRows.
        Assert.Equal(PuzzleCols, Clues(f.NumEst(0)))
        Assert.Equal(PuzzleRows, Clues(f.NumEst(1)))
        Dim lf As LogicForm = mw.MdiChildren.OfType(Of LogicForm).Single
        ' Assert.Same shows that ShowLogicForm hands LogicForm the very array that f holds, not an
        ' equal one.
        Assert.Same(f.NumEst, lf.NumData)
        Assert.False(f.LogicFitBoxVisible)
        mw.Dispose()
    End Sub

    <Fact>
    Public Sub RegionSelectionOffersTiltCorrectionAndKeepsACancelledBox()
        Dim mw As MainWindow = NewMainWindow()
        Dim f As ImageForm = OpenPicture(mw, DataFile("puzzle.png"))
        Messages.Clear()
        ' Answer is set to No only for the question this click raises and is put back to OK after
        ' it; the box is still shown when that question is answered No.
        Answer = DialogResult.No
        f.TransToolStripMenuItem_Click(Nothing, Nothing)
        Answer = DialogResult.OK
        Assert.StartsWith("自動回転補正が行われておりません。", Messages.Single)
        Assert.True(f.LogicFitBoxVisible)
        ' While the region box is shown the picture carries ContextMenuStrip2, and cancelling puts
        ' ContextMenuStrip1 back.
        Assert.Same(f.ContextMenuStrip2, f.PictureBox1.ContextMenuStrip)

        Dim box As LogicFitBoxControl = Field(Of LogicFitBoxControl)(f, "LogicFitBox")
        ' The box moves 10 view pixels right and 5 down; kept turns its X into picture pixels by
        ' dividing by the view scale, ClientSize.Width over CurrentBMP.Width.
        box.LocationF = New PointF(box.LocationF.X + 10, box.LocationF.Y + 5)
        Dim kept As Double = box.LocationF.X / (f.PictureBox1.ClientSize.Width / f.CurrentBMP.Width)
        f.選択中止ToolStripMenuItem.PerformClick()
        Assert.False(f.LogicFitBoxVisible)
        Assert.Same(f.ContextMenuStrip1, f.PictureBox1.ContextMenuStrip)

        ' The zoom changes before the box is reopened, so its new X, scaled back with the new
        ' ratio, matching kept to one decimal place shows that the cancelled box keeps its place
        ' in picture pixels.
        f.ViewImage(2)
        f.TransToolStripMenuItem_Click(Nothing, Nothing)
        Assert.Equal(kept * f.PictureBox1.ClientSize.Width / f.CurrentBMP.Width, box.LocationF.X, 1)
        mw.Dispose()
    End Sub

    <Fact>
    Public Sub TiltCorrectionOfAPictureWithNoLinesSaysSoAndTurnsNothing()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath, "dot.png")
        Using b As New Bitmap(800, 600, Imaging.PixelFormat.Format24bppRgb)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(Color.White)
                ' A 12-pixel black disc centred on (400, 300) of an 800x600 white page leaves no
                ' line to measure a tilt from.
                g.FillEllipse(Brushes.Black, 394, 294, 12, 12)
            End Using
            b.Save(path, Imaging.ImageFormat.Png)
        End Using
        Dim mw As MainWindow = NewMainWindow()
        Dim f As ImageForm = OpenPicture(mw, path)
        Dim shown As Bitmap = f.CurrentBMP
        Messages.Clear()
        f.AutoAngleAdjust_Click(Nothing, Nothing)
        ' The condition covers both outcomes, a message or a change, so the wait ends whichever
        ' way the correction goes.
        Pump(Function() Messages.Count > 0 OrElse f.ChangeTimes > 0)
        Assert.Equal({"自動補正ができませんでした。手動で補正してください。"}, Messages)
        ' The bitmap object is unchanged and Undo stays off, so the failed correction leaves no
        ' undo step behind.
        Assert.Same(shown, f.CurrentBMP)
        Assert.False(f.UndoToolStripMenuItemEnable)
        mw.Dispose()
    End Sub

    <Fact>
    Public Sub AnalysisWithoutLearningFilesSaysSoAndOpensNothing()
        Dim mw As MainWindow = NewMainWindow()
        ' recDir points to a folder under the temp path that this test does not create.
        SetField(mw, "recDir", IO.Path.Combine(IO.Path.GetTempPath, "no-learning-files"))
        Dim f As ImageForm = OpenPicture(mw, DataFile("puzzle.png"))
        Messages.Clear()
        Analyse(f)
        Assert.Equal({"数字を認識するための学習ファイルが存在しません。"}, Messages)
        Assert.Null(f.NumEst)
        Assert.Empty(mw.MdiChildren.OfType(Of LogicForm))
        mw.Dispose()
    End Sub

    <Fact>
    Public Sub CancelledDialogsLeaveThePictureAsItWas()
        Dim mw As MainWindow = NewMainWindow()
        Dim f As ImageForm = OpenPicture(mw, DataFile("puzzle.png"))
        Dim rotate As RotateEstimationBGW = Field(Of RotateEstimationBGW)(f, "RotateFormBGW")
        f.AutoAngleAdjust_Click(Nothing, Nothing)
        ' The first rotation run is cancelled through the window's Button1, and ChangeTimes
        ' staying 0 shows the picture untouched.
        rotate.Button1.PerformClick()
        Pump(Function() Not rotate.Visible)
        Assert.Equal(0, f.ChangeTimes)

        f.AutoAngleAdjust_Click(Nothing, Nothing)
        ' The second run is left to finish; ChangeTimes reaching 1 marks it as applied before the
        ' region box is opened.
        Pump(Function() f.ChangeTimes = 1)
        f.TransToolStripMenuItem_Click(Nothing, Nothing)
        Messages.Clear()
        f.解析開始ToolStripMenuItem.PerformClick()
        ' The position window's Button1 is clicked straight after 解析開始, and the cancellation
        ' message is then expected.
        Field(Of NumPosEstimationBGW)(f, "NumPosEstFormBGW").Button1.PerformClick()
        Pump(Function() Messages.Count > 0)
        Assert.Equal({"処理をキャンセルしました。"}, Messages)

        Dim numEst As NumEstimationBGW = Field(Of NumEstimationBGW)(f, "NumEstFormBGW")
        ' The handler clicks the reading window's Button1 the moment the position stage reports it
        ' has finished, so the reading stage is cancelled as it starts.
        AddHandler Field(Of NumPosEstimationBGW)(f, "NumPosEstFormBGW").EstimationFinish, Sub(s, e) numEst.Button1.PerformClick()
        f.解析開始ToolStripMenuItem.PerformClick()
        Pump(Function() numEst.Visible)
        Pump(Function() Not numEst.Visible)
        ' 中止 stops the reading at the next line of cells.
        Assert.InRange(numEst.ProgressBar1.Value, 0, 50)
        Assert.Null(f.NumEst)
        Assert.Empty(mw.MdiChildren.OfType(Of LogicForm))
        mw.Dispose()
    End Sub

    <Fact>
    Public Sub DebugFlagSavesItsStageInTheFolderBesideTheProgram()
        Dim mw As MainWindow = NewMainWindow()
        Dim f As ImageForm = OpenPicture(mw, DataFile("puzzle.png"))
        ' The build makes the folder beside the program; a test run's program is the SDK's test host.
        Dim dir As String = IO.Path.Combine(Application.StartupPath, "デバッグ")
        ' made records whether the folder was created here, so that only in that case is it
        ' removed afterwards.
        Dim made As Boolean = Not IO.Directory.Exists(dir)
        IO.Directory.CreateDirectory(dir)
        ' With DebugNumber 7 the saved file names carry 007, zero-padded to three digits.
        f.DebugNumber = 7
        f.DebugFlag(1) = True
        f.DebugFlag(6) = True
        Messages.Clear()
        Analyse(f)
        Dim saved() As String = IO.Directory.GetFiles(dir, "上部_縦の塊007_*.bmp")
        Dim rows() As String = IO.Directory.GetFiles(dir, "左部_横の塊007_*.bmp")
        Dim rowSizes As New List(Of Size)
        For Each file As String In rows
            Using bmp As New Bitmap(file)
                rowSizes.Add(bmp.Size)
            End Using
        Next
        ' The files are deleted before any assert runs, so a failing assert leaves nothing behind
        ' in the folder.
        For Each file As String In saved.Concat(rows)
            IO.File.Delete(file)
        Next
        If made Then IO.Directory.Delete(dir)
        Assert.Empty(Messages)
        ' One picture is expected per top clue column and one per left clue row.
        Assert.Equal(PuzzleCols.Length, saved.Length)
        Assert.Equal(PuzzleRows.Length, rows.Length)
        ' A row of clues runs sideways, so each left-block picture is wider than it is high.
        Assert.All(rowSizes, Sub(s) Assert.True(s.Width > s.Height, s.ToString))
        mw.Dispose()
    End Sub
End Class
