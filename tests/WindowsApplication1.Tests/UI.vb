Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the forms as the program joins them: waits on the message loop and answers the message
''' boxes that Mono shows, keeping their texts.
''' </summary>
Module UI
    Public ReadOnly Messages As New List(Of String)
    Public Answer As DialogResult = DialogResult.OK
    Private WithEvents Closer As New Timer With {.Interval = 50, .Enabled = True}

    Private Sub Closer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Closer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
            If f.GetType.Name = "MessageBoxForm" AndAlso f.Visible Then
                Messages.Add(CStr(f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.DialogResult = Answer
            End If
        Next
    End Sub

    Public Sub Pump(ByVal done As Func(Of Boolean), Optional ByVal seconds As Integer = 120)
        Dim sw As Stopwatch = Stopwatch.StartNew
        Do Until done()
            If sw.Elapsed.TotalSeconds > seconds Then Throw New TimeoutException
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
    End Sub

    Public Function DataFile(ByVal name As String) As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name)
    End Function

    ''' <summary>
    ''' A private field; a WithEvents one lies behind an underscore.
    ''' </summary>
    Public Function Field(Of T)(ByVal o As Object, ByVal name As String) As T
        Dim fi As FieldInfo = If(o.GetType.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance), o.GetType.GetField("_" & name, BindingFlags.NonPublic Or BindingFlags.Instance))
        Return CType(fi.GetValue(o), T)
    End Function

    Public Sub SetField(ByVal o As Object, ByVal name As String, ByVal value As Object)
        o.GetType.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(o, value)
    End Sub

    ''' <summary>
    ''' The learning files that the build copies beside the program, here beside the tests: the
    ''' test host's own folder is Application.StartupPath.
    ''' </summary>
    Public ReadOnly RecDir As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "認識用ファイル")

    ''' <summary>
    ''' A MainWindow that hands out the shipped learning files.
    ''' </summary>
    Public Function NewMainWindow() As MainWindow
        Dim mw As New MainWindow
        SetField(mw, "recDir", RecDir)
        Return mw
    End Function

    Public Sub Invoke(ByVal o As Object, ByVal name As String, ParamArray args() As Object)
        o.GetType.GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(o, args)
    End Sub

    ''' <summary>
    ''' Opens a picture through MainWindow and waits for its ImageForm.
    ''' </summary>
    Public Function OpenPicture(ByVal mw As MainWindow, ByVal path As String) As ImageForm
        mw.Show()
        mw.OpenImage(path)
        Pump(Function() mw.MdiChildren.OfType(Of ImageForm).Any)
        Return mw.MdiChildren.OfType(Of ImageForm).First
    End Function

    ''' <summary>
    ''' Straightens the picture, selects the region and runs the digit analysis, as a user does
    ''' from the ImageForm menu. Returns once the analysis is over, whatever its end.
    ''' </summary>
    Public Sub Analyse(ByVal f As ImageForm)
        f.AutoAngleAdjust_Click(Nothing, Nothing)
        Pump(Function() f.ChangeTimes > 0)
        f.TransToolStripMenuItem_Click(Nothing, Nothing)
        Dim n As Integer = Messages.Count
        f.解析開始ToolStripMenuItem.PerformClick()
        Pump(Function() f.NumEst IsNot Nothing OrElse Messages.Count > n)
    End Sub

    ''' <summary>
    ''' The clues of data/puzzle.png, drawn by ../shared/tools/puzzle.py (seed 3, 1.5 degrees, cell
    ''' 80), and its one solution.
    ''' </summary>
    Public ReadOnly PuzzleCols()() As Integer = {New Integer() {6, 1, 1, 1, 1}, New Integer() {5, 1, 1, 3, 1}, New Integer() {1, 9, 2}, New Integer() {3, 1, 4}, New Integer() {2, 6}, New Integer() {5, 3, 1, 1}, New Integer() {2, 1, 3}, New Integer() {4, 4}, New Integer() {2, 9}, New Integer() {2, 3, 1, 3}, New Integer() {1, 1, 3, 2, 2}, New Integer() {4, 3, 1, 1}, New Integer() {3, 3, 6}, New Integer() {1, 1, 1, 3, 3}, New Integer() {3, 8}}
    Public ReadOnly PuzzleRows()() As Integer = {New Integer() {4, 2, 1, 1}, New Integer() {2, 2, 4, 1, 1}, New Integer() {2, 3, 4, 1, 1}, New Integer() {3, 3, 4}, New Integer() {4, 1, 3}, New Integer() {1, 1, 1, 7}, New Integer() {2, 1, 5, 1}, New Integer() {1, 1, 1, 1}, New Integer() {6, 2, 2, 2}, New Integer() {7, 5}, New Integer() {10, 4}, New Integer() {4, 3, 1, 1, 1}, New Integer() {2, 2, 7}, New Integer() {1, 1, 2, 2}, New Integer() {3, 1, 1, 3}}
    Public ReadOnly PuzzleSolution() As String = {"####..##..#..#.", "##.##.####..#.#", "##.###.####.#.#", "###..###...####", "####.#...###...", "#.#..#..#######", ".##..#..#####.#", "..#.....#...#.#", "######.##.##.##", "..#######.#####", "##########.####", ".####.###.#.#.#", "##..##..#######", "..#.#...##..##.", "###..#...#.###."}

    ''' <summary>
    ''' Clues as NumEstimate blocks, right-aligned in 5 places as in the picture: (line, place).
    ''' </summary>
    Public Function ClueBlock(ByVal lines()() As Integer) As NumEstimate(,)
        Dim r(lines.Length - 1, 4) As NumEstimate
        For i As Integer = 0 To lines.Length - 1
            For k As Integer = 0 To lines(i).Length - 1
                r(i, 5 - lines(i).Length + k).Num = lines(i)(k)
            Next
        Next
        Return r
    End Function

    ''' <summary>
    ''' The clues read from a block, blanks dropped.
    ''' </summary>
    Public Function Clues(ByVal block(,) As NumEstimate) As Integer()()
        Dim r(block.GetLength(0) - 1)() As Integer
        For i As Integer = 0 To block.GetLength(0) - 1
            Dim line As Integer = i
            r(i) = Enumerable.Range(0, block.GetLength(1)).Select(Function(k) block(line, k).Num).Where(Function(n) n <> 0).ToArray
        Next
        Return r
    End Function
End Module
