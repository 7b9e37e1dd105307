''' <summary>
''' LogicForm: solving, editing the grid, and the correction window after a real analysis.
''' </summary>
Public Class LogicFormTests
    Private Function NewLogicForm(ByVal cols()() As Integer, ByVal rows()() As Integer) As LogicForm
        Dim lf As New LogicForm
        ' The form is shown before NumData is set, as ShowLogicForm does, so the grid already has
        ' its handle when the clues fill it.
        lf.Show()
        ' NumData takes two blocks: the column clues first, then the row clues.
        lf.NumData = New NumEstimate()(,) {ClueBlock(cols), ClueBlock(rows)}
        Return lf
    End Function

    Private Sub Solve(ByVal lf As LogicForm)
        lf.ロジックを解くToolStripMenuItem_Click(Nothing, Nothing)
        Pump(Function() lf.ContextMenuStrip1.Enabled)
    End Sub

    <Fact>
    Public Sub SolvingDrawsTheOneSolution()
        Dim lf As LogicForm = NewLogicForm(PuzzleCols, PuzzleRows)
        Messages.Clear()
        Solve(lf)
        Assert.Empty(Messages)
        Dim ans(,) As Integer = Field(Of Integer(,))(lf, "LogicANSData")
        For y As Integer = 0 To 14
            For x As Integer = 0 To 14
                ' LogicANSData holds 2 for a filled cell and 1 for a blank one, checked over the
                ' 15x15 grid against the # marks.
                Assert.Equal(If(PuzzleSolution(y)(x) = "#"c, 2, 1), ans(y, x))
            Next
        Next
        lf.Dispose()
    End Sub

    <Theory>
    <InlineData("2,0", "2,0", 3, "解がありません")>
    <InlineData("1,1", "1,1", 4, "解が複数あります。")>
    <InlineData("1,1", "1,0", 5, "上部と左部の数字の合計が合っていません。")>
    Public Sub SolvingReportsNoneSeveralAndDifferingTotals(ByVal cols As String, ByVal rows As String, ByVal flag As Integer, ByVal message As String)
        ' Each comma gives one line, with 0 meaning no clue: cols 2,0 and rows 2,0 both total 2
        ' yet conflict (flag 3), 1,1 by 1,1 fits both diagonals (flag 4), and 1,1 by 1,0 totals 2
        ' against 1 (flag 5).
        Dim lines As Func(Of String, Integer()()) = Function(s) s.Split(","c).Select(Function(n) If(n = "0", New Integer() {}, New Integer() {CInt(n)})).ToArray
        Dim lf As LogicForm = NewLogicForm(lines(cols), lines(rows))
        Messages.Clear()
        Solve(lf)
        Assert.Equal(flag, Field(Of LogicANSNEW)(lf, "LogicANSNEW").LogicANSFlag)
        Assert.StartsWith(message, Messages(0))
        lf.Dispose()
    End Sub

    ''' <summary>
    ''' Types text into a grid cell as the user does and commits it.
    ''' </summary>
    Private Sub Type(ByVal lf As LogicForm, ByVal column As Integer, ByVal row As Integer, ByVal text As String)
        lf.DoubleBufferDGV1.CurrentCell = lf.DoubleBufferDGV1.Item(column, row)
        lf.DoubleBufferDGV1.BeginEdit(True)
        ' EditingControl exists only between BeginEdit and EndEdit, and EndEdit commits the typed
        ' text.
        lf.DoubleBufferDGV1.EditingControl.Text = text
        lf.DoubleBufferDGV1.EndEdit()
    End Sub

    <Fact>
    Public Sub EditingNarrowsDigitsKeepsSlashesAndClears()
        Dim lf As LogicForm = NewLogicForm(PuzzleCols, PuzzleRows)
        ' A clue typed into the top block: column 6 is the second answer column.
        Type(lf, 6, 0, "００７")
        Assert.Equal("7", lf.DoubleBufferDGV1.Item(6, 0).Value)
        Assert.Equal(7, lf.NumData(0)(1, 0).Num)
        Assert.Equal(-1.0, lf.NumData(0)(1, 0).Est)

        ' Only the slash survives, narrowed to /, and clearing the answer area then empties the
        ' cell.
        Type(lf, 5, 5, "x／")
        Assert.Equal("/", lf.DoubleBufferDGV1.Item(5, 5).Value)
        lf.解答領域のクリアToolStripMenuItem.PerformClick()
        Assert.Null(lf.DoubleBufferDGV1.Item(5, 5).Value)
        lf.拡大ToolStripMenuItem.PerformClick()
        Assert.Equal(16, lf.DoubleBufferDGV1.Columns(0).Width)

        ' New clues rebuild the grid while a picture listens for the current cell.
        AddHandler lf.CellChangeForm, Sub(s, e) Assert.NotNull(lf.DoubleBufferDGV1.CurrentCell)
        lf.NumData = New NumEstimate()(,) {ClueBlock(PuzzleCols), ClueBlock(PuzzleRows)}
        ' Setting NumData again replaces the 7 typed earlier with the clue from the block.
        Assert.Equal("5", lf.DoubleBufferDGV1.Item(6, 0).Value)
        lf.Dispose()
    End Sub

    <Fact>
    Public Sub CorrectionWindowStepsThroughCluesWithTheirPicturesAndWritesANumber()
        Dim mw As MainWindow = NewMainWindow()
        Dim f As ImageForm = OpenPicture(mw, DataFile("puzzle.png"))
        Analyse(f)
        Dim lf As LogicForm = mw.MdiChildren.OfType(Of LogicForm).Single
        Dim cells As New List(Of Bitmap)
        ' cells collects every picture f sends out, to compare with what the correction window
        ' shows.
        AddHandler f.CellBPMChange, Sub(b) cells.Add(b)

        lf.数字解析結果の修正ToolStripMenuItem.PerformClick()
        ' ShowNumEstInfo makes mw the window's Owner rather than its MDI parent, so it is found in
        ' OwnedForms.
        Dim w As NumEstInfoForm = mw.OwnedForms.OfType(Of NumEstInfoForm).Single
        ' SetForms set the focus again, so the window already has a picture before any step is
        ' taken.
        Assert.NotNull(w.PictureBox1.Image)
        w.ComboBox1.SelectedIndex = 3
        w.Button2.PerformClick()
        Assert.Equal(New Point(5, 1), lf.DoubleBufferDGV1.CurrentCell.Location())
        Assert.NotNull(cells.Last)
        Assert.Same(cells.Last, w.PictureBox1.Image)
        Dim pos()(,) As Rectangle = Field(Of Rectangle()(,))(f, "PosEst")
        ' Cell (5, 1) maps to block index (0, 1); the clue picture's width lies within 2 pixels of
        ' the width of that clue's box in PosEst.
        Assert.InRange(cells.Last.Width, pos(0)(0, 1).Width - 2, pos(0)(0, 1).Width + 2)

        Messages.Clear()
        w.Button3.PerformClick()
        Assert.Equal({"数字を入力してください"}, Messages)
        ' TextChanged narrows the full-width ８ to 8 before Button3 reads the box.
        w.TextBox1.Text = "８"
        w.Button3.PerformClick()
        ' The number goes to NumData(0)(0, 1), the clue behind grid cell (5, 1), with
        ' UserDefineCell as its Est.
        Assert.Equal(8, lf.NumData(0)(0, 1).Num)
        Assert.Equal(NumEstimationLib.UserDefineCell, lf.NumData(0)(0, 1).Est)
        Assert.Equal("8", lf.DoubleBufferDGV1.CurrentCell.Value)
        Assert.True(lf.ChangeFlag)

        w.Button1.PerformClick()
        Assert.Equal(New Point(5, 0), lf.DoubleBufferDGV1.CurrentCell.Location())
        mw.Dispose()
    End Sub

    <Fact>
    Public Sub ClosingThePictureAndThenItsPuzzleLeavesMainWindowRunning()
        Dim mw As MainWindow = NewMainWindow()
        Dim f As ImageForm = OpenPicture(mw, DataFile("puzzle.png"))
        Analyse(f)
        Dim lf As LogicForm = mw.MdiChildren.OfType(Of LogicForm).Single
        lf.数字解析結果の修正ToolStripMenuItem.PerformClick()
        ' Closing f also closes its ImageFormGS through the FormClosed handler that MainWindow
        ' added.
        f.Close()
        Pump(Function() f.IsDisposed)
        Assert.Empty(mw.MdiChildren.OfType(Of ImageFormGS))
        ' Stepping after f is gone must not touch the disposed picture, since the focus handler
        ' checks f.IsDisposed first.
        lf.NextCellView(3)
        ' Closing lf calls f.LogicFormFinish on the disposed f and closes the correction window
        ' through its FormClosed handler.
        lf.Close()
        For i As Integer = 1 To 20
            ' The DoEvents rounds let the queued closes run before the asserts.
            Application.DoEvents()
        Next
        Assert.Empty(mw.OwnedForms.OfType(Of NumEstInfoForm).Where(Function(w) Not w.IsDisposed))
        Assert.False(mw.IsDisposed)
        mw.Dispose()
    End Sub
End Class

Friend Module CellLocation
    <Runtime.CompilerServices.Extension>
    Public Function Location(ByVal c As DataGridViewCell) As Point
        ' Column comes first, the order that the FocusCell points in MainWindow and NumEstInfoForm
        ' use.
        Return New Point(c.ColumnIndex, c.RowIndex)
    End Function
End Module
