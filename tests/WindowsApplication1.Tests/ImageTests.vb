''' <summary>
''' The picture jobs of MainWindow and ImageForm on a small picture: ink on the left half.
''' </summary>
Public Class ImageTests
    ''' <summary>
    ''' 64x32, grey 100 on the left half and 200 on the right.
    ''' </summary>
    Private Function HalfPicture() As String
        ' Each call writes the same temp file again, so two opens in one test read the same
        ' picture.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath, "half.png")
        Using b As New Bitmap(64, 32, Imaging.PixelFormat.Format24bppRgb)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(Color.FromArgb(200, 200, 200))
                ' Grey 100 fills x 0 to 31; at the starting threshold of 128 those pixels become
                ' ink (1), and grey 200 becomes paper (0).
                g.FillRectangle(New SolidBrush(Color.FromArgb(100, 100, 100)), 0, 0, 32, 32)
            End Using
            b.Save(path, Imaging.ImageFormat.Png)
        End Using
        Return path
    End Function

    Private Function Ink(ByVal bmp As Bitmap, ByVal x As Integer, ByVal y As Integer) As Byte
        ' The whole bitmap becomes a matrix indexed (row, column), so y is given first.
        Return BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(bmp)(y, x)
    End Function

    <Fact>
    Public Sub StartMakesMainWindowTheMainForm()
        Dim app As New WindowsApplication1.My.MyApplication
        ' OnCreateMainForm is Protected, so it is called by name, and MainForm is read through
        ' reflection with the NonPublic and Instance flags.
        Invoke(app, "OnCreateMainForm")
        Dim mw As MainWindow = Assert.IsType(Of MainWindow)(app.GetType.GetProperty("MainForm", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(app))
        ' The startup form must be the MDI container that holds the ImageForm and ImageFormGS
        ' windows.
        Assert.True(mw.IsMdiContainer)
    End Sub

    <Fact>
    Public Sub OpeningBinarisesAndTheThresholdRebinarisesWithUndo()
        Dim mw As MainWindow = NewMainWindow()
        Dim f As ImageForm = OpenPicture(mw, HalfPicture())
        ' The grey-scale window holds the whole 64x32 picture, not a binarised copy.
        Dim g As ImageFormGS = mw.MdiChildren.OfType(Of ImageFormGS).Single
        Assert.Equal(New Size(64, 32), g.CurrentBMP.Size)
        Assert.Equal(1, Ink(f.CurrentBMP, 5, 5))
        Assert.Equal(0, Ink(f.CurrentBMP, 50, 5))
        Assert.False(f.UndoToolStripMenuItemEnable)

        ' 220 is above both greys, 100 and 200, so the right half turns to ink; ChangeTimes
        ' reaching 1 marks that BMP2Mono_BMP2MonoFinish applied the result to f.
        mw.SetThreshold(220)
        Pump(Function() f.ChangeTimes = 1)
        Assert.Equal(1, Ink(f.CurrentBMP, 50, 5))
        ' The finish handler moved the old two-level bitmap into UndoBMP, so Undo is on and then
        ' restores paper at (50, 5).
        Assert.True(f.UndoToolStripMenuItemEnable)

        f.UndoToolStripMenuItem_Click(Nothing, Nothing)
        Assert.Equal(0, Ink(f.CurrentBMP, 50, 5))
        ' The threshold is kept for the next picture.
        Dim f2 As ImageForm = OpenPicture(New MainWindow, HalfPicture())
        Assert.Equal(0, Ink(f2.CurrentBMP, 50, 5))
        mw.Dispose()
    End Sub

    <Fact>
    Public Sub UnsupportedPixelFormatIsWarnedAndOpensNothing()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath, "four-bit.bmp")
        ' A 4-bit indexed bitmap is written, a pixel format the conversion refuses with a warning.
        Using b As New Bitmap(8, 8, Imaging.PixelFormat.Format4bppIndexed)
            b.Save(path, Imaging.ImageFormat.Bmp)
        End Using
        Dim mw As MainWindow = NewMainWindow()
        mw.Show()
        Messages.Clear()
        mw.OpenImage(path)
        ' The refusal is reported by the conversion, so the test waits for the message before
        ' checking.
        Pump(Function() Messages.Count > 0)
        Assert.Equal({"対応していないピクセルフォーマット画像です。"}, Messages)
        Assert.Empty(mw.MdiChildren)
        mw.Dispose()
    End Sub

    <Fact>
    Public Sub ThresholdOutsideZeroTo255IsRefused()
        Dim mw As MainWindow = NewMainWindow()
        Dim f As ImageForm = OpenPicture(mw, HalfPicture())
        Messages.Clear()
        ' This Windows Forms timer ticks on the UI thread while InputBox's modal loop runs, so it
        ' can fill in the dialog that the click below opens.
        Dim t As New Timer With {.Interval = 100, .Enabled = True}
        ' InputBox is a form of the VB runtime: the answer is typed into its text box.
        AddHandler t.Tick, Sub()
                               ' The InputBox window is picked as the open form whose type is
                               ' exactly Form; every window of the program is a subclass and is
                               ' passed over.
                               For Each b As Form In Application.OpenForms.Cast(Of Form).Where(Function(o) o.GetType Is GetType(Form)).ToArray
                                   b.Controls.OfType(Of TextBox).Single.Text = "300"
                                   ' 300 fails the 0 to 255 check in 値化の閾値ToolStripMenuItem_Click,
                                   ' so SetThreshold is never called and ChangeTimes stays 0.
                                   b.AcceptButton.PerformClick()
                                   t.Stop()
                               Next
                           End Sub
        mw.値化の閾値ToolStripMenuItem_Click(Nothing, Nothing)
        Assert.Equal({"閾値は0から255までの整数で入力してください。"}, Messages)
        Assert.Equal(0, f.ChangeTimes)
        mw.Dispose()
    End Sub

    <Fact>
    Public Sub ZoomScalesBothPictures()
        Dim mw As MainWindow = NewMainWindow()
        Dim f As ImageForm = OpenPicture(mw, HalfPicture())
        ' Each window takes its own zoom step: ViewImage(2) shows the 64x32 picture at half size
        ' and ViewImage(3) at a quarter.
        f.ViewImage(2)
        Assert.Equal(New Size(32, 16), f.PictureBox1.ClientSize)
        Dim g As ImageFormGS = mw.MdiChildren.OfType(Of ImageFormGS).Single
        g.ViewImage(3)
        Assert.Equal(New Size(16, 8), g.PictureBox1.ClientSize)
        mw.Dispose()
    End Sub

    <Fact>
    Public Sub CropCutsTheDraggedRectangleAndAClickCancelsIt()
        Dim mw As MainWindow = NewMainWindow()
        Dim f As ImageForm = OpenPicture(mw, HalfPicture())
        ' At this zoom the mouse coordinates map straight onto picture pixels, as the crop size
        ' below shows.
        f.ViewImage(0)
        Invoke(f, "PictureBox1_MouseDown", Nothing, New MouseEventArgs(MouseButtons.Left, 1, 20, 4, 0))
        Invoke(f, "PictureBox1_MouseMove", Nothing, New MouseEventArgs(MouseButtons.Left, 0, 50, 24, 0))
        Invoke(f, "PictureBox1_MouseUp", Nothing, New MouseEventArgs(MouseButtons.Left, 1, 50, 24, 0))
        Assert.Same(f.ContextMenuStrip3, f.PictureBox1.ContextMenuStrip)
        f.トリミングToolStripMenuItem_Click(Nothing, Nothing)
        ' The drag from (20, 4) to (50, 24) is inclusive, giving 50-20+1 = 31 by 24-4+1 = 21, and
        ' the grey-scale picture is cut the same way.
        Assert.Equal(New Size(31, 21), f.CurrentBMP.Size)
        Assert.Equal(New Size(31, 21), f.CurrentBMPGS.Size)
        ' Crop x 5 is picture x 25, still in the grey-100 half, while crop x 25 is picture x 45,
        ' which is paper.
        Assert.Equal(1, Ink(f.CurrentBMP, 5, 5))
        Assert.Equal(0, Ink(f.CurrentBMP, 25, 5))

        ' A click that goes down and up at one point hides the crop box and puts ContextMenuStrip1
        ' back.
        Invoke(f, "PictureBox1_MouseDown", Nothing, New MouseEventArgs(MouseButtons.Left, 1, 3, 3, 0))
        Invoke(f, "PictureBox1_MouseUp", Nothing, New MouseEventArgs(MouseButtons.Left, 1, 3, 3, 0))
        Assert.False(f.ClipBoxViewFlag)
        Assert.Same(f.ContextMenuStrip1, f.PictureBox1.ContextMenuStrip)
        mw.Dispose()
    End Sub

    <Fact>
    Public Sub RotationsTurnAndMirrorAndUndoGoesOneStepBack()
        Dim mw As MainWindow = NewMainWindow()
        Dim f As ImageForm = OpenPicture(mw, HalfPicture())
        f.右へ90度回転ToolStripMenuItem_Click(Nothing, Nothing)
        Assert.Equal(New Size(32, 64), f.CurrentBMP.Size)
        ' Turning right moves the left-half ink to the top half of the now 32x64 picture.
        Assert.Equal(1, Ink(f.CurrentBMP, 5, 5))
        Assert.Equal(0, Ink(f.CurrentBMP, 5, 50))
        f.左右の反転ToolStripMenuItem_Click(Nothing, Nothing)
        f.上下の反転ToolStripMenuItem_Click(Nothing, Nothing)
        ' The left-right flip leaves rows where they are, and the upside-down flip moves the ink
        ' to rows 32 to 63.
        Assert.Equal(1, Ink(f.CurrentBMP, 5, 50))
        f.UndoToolStripMenuItem_Click(Nothing, Nothing)
        ' Undo removes only the last flip, so the ink is back in the top half.
        Assert.Equal(1, Ink(f.CurrentBMP, 5, 5))
        f.左へ90度回転ToolStripMenuItem_Click(Nothing, Nothing)
        Assert.Equal(New Size(64, 32), f.CurrentBMP.Size)
        Assert.Equal(0, Ink(f.CurrentBMP, 50, 5))
        Assert.Equal(3, f.ChangeTimes)
        mw.Dispose()
    End Sub

    <Fact>
    Public Sub ClipKeepsTheContentWithItsMarginUpToTheEdges()
        ' Content from 5 to 20 in a 30x30 picture: the 10-pixel margin ends on the last pixel.
        Dim m(29, 29) As Byte
        For i As Integer = 5 To 20
            m(i, i) = 1
        Next
        Assert.Equal(New Size(25, 25), BMPLib.Clip(BMPLib.MatrixtoBMP8bppIndexed(m, 96, 96)).Size)
    End Sub

    <Fact>
    Public Sub FindMoreAndFindLessReturnEveryMatchingIndex()
        ' {0,5,5} with 5 gives 1 and 2, so Find_MORE counts equal values; {1,5,1} gives 0 and 2,
        ' so Find_LESS leaves them out, and when nothing matches Find_LESS returns Nothing, not an
        ' empty array.
        Assert.Equal({1, 2}, CalcLib.Find_MORE({0, 5, 5}, 5))
        Assert.Equal({1}, CalcLib.Find_MORE({0, 5}, 5))
        Assert.Equal({0, 2}, CalcLib.Find_LESS({1, 5, 1}, 5))
        Assert.Null(CalcLib.Find_LESS({5}, 5))
    End Sub

    <Fact>
    Public Sub ManualTiltRotatesByTheDrawnLineAndRefusesADot()
        Dim mw As MainWindow = NewMainWindow()
        Dim f As ImageForm = OpenPicture(mw, HalfPicture())
        f.ViewImage(0)
        Messages.Clear()
        ' The line from (10, 10) to (60, 0) is tilted and gives a rotation; the second pass ends
        ' where it began, a dot, which is refused.
        For Each p As Point In {New Point(60, 0), New Point(10, 10)}
            f.ManualAngleAjust_Click(Nothing, Nothing)
            Invoke(f, "PictureBox1_MouseDown", Nothing, New MouseEventArgs(MouseButtons.Left, 1, 10, 10, 0))
            Invoke(f, "PictureBox1_MouseMove", Nothing, New MouseEventArgs(MouseButtons.Left, 0, p.X, p.Y, 0))
            Invoke(f, "PictureBox1_MouseUp", Nothing, New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0))
        Next
        Assert.Equal(2, Messages.Count)
        Assert.EndsWith("°回転します", Messages(0))
        Assert.Equal("回転できません", Messages(1))
        ' The accepted rotation changes the picture size, and the grey-scale picture turns with
        ' it.
        Assert.NotEqual(New Size(64, 32), f.CurrentBMP.Size)
        Assert.Equal(f.CurrentBMP.Size, f.CurrentBMPGS.Size)
        mw.Dispose()
    End Sub
End Class
