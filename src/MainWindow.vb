''' <summary>
''' The program's MDI window. Each picture opened gets an ImageForm for its two-level image and an
''' ImageFormGS for its grey-scale one; a finished digit analysis adds a LogicForm.
''' </summary>
Public Class MainWindow
    Private WithEvents BMP2Mono As New BMP2MonoBGW

    ''' <summary>
    ''' Binarisation threshold, kept for the next picture opened.
    ''' </summary>
    Private Th As Integer = 128

    ''' <summary>
    ''' The learning files shipped beside the program.
    ''' </summary>
    Private recDir As String = Application.StartupPath & "\認識用ファイル"

    ''' <summary>
    ''' The ImageForm being re-binarised, or Nothing while a new picture is converted.
    ''' </summary>
    Private ThImageForm As ImageForm
    Private ActiveImageForm As ImageForm
    Private NumEstInfo As NumEstInfoForm

    Private Sub 画像を開くToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 画像を開くToolStripMenuItem.Click
        If OpenFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Call OpenImage(OpenFileDialog1.FileName)
        End If
    End Sub

    Public Sub OpenImage(ByVal filename As String)
        ThImageForm = Nothing
        BMP2Mono.Location = Me.PointToScreen(Me.ClientRectangle.Location)
        BMP2Mono.Process(New Bitmap(filename), Th)
    End Sub

    Public Sub 値化の閾値ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 値化の閾値ToolStripMenuItem.Click
        Dim s As String = InputBox("2値化の閾値を入力してください（0～255）", Application.ProductName, Th.ToString)
        If s = "" Then Exit Sub
        Dim value As Integer
        If Not Integer.TryParse(s, value) OrElse value < 0 OrElse value > 255 Then
            MessageBox.Show("閾値は0から255までの整数で入力してください。", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Call SetThreshold(value)
    End Sub

    ''' <summary>
    ''' Keeps the threshold and re-binarises the grey-scale image of the last active ImageForm.
    ''' </summary>
    Public Sub SetThreshold(ByVal value As Integer)
        Th = value
        If ActiveImageForm Is Nothing OrElse ActiveImageForm.IsDisposed Then Exit Sub
        ThImageForm = ActiveImageForm
        BMP2Mono.Location = Me.PointToScreen(Me.ClientRectangle.Location)
        BMP2Mono.Process(ThImageForm.CurrentBMPGS, Th, True)
    End Sub

    Private Sub MainWindow_MdiChildActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MdiChildActivate
        If TypeOf ActiveMdiChild Is ImageForm Then ActiveImageForm = CType(ActiveMdiChild, ImageForm)
    End Sub

    Private Sub BMP2Mono_BMP2MonoFinish(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BMP2Mono.BMP2MonoFinish
        Dim result() As Object = CType(e.Result, Object())
        If ThImageForm IsNot Nothing Then
            ThImageForm.UndoBMP = ThImageForm.CurrentBMP
            ThImageForm.UndoBMPGS = ThImageForm.CurrentBMPGS.Clone
            ThImageForm.CurrentBMP = result(1)
            ThImageForm.ChangeTimes += 1
            Exit Sub
        End If

        Dim f As New ImageForm
        f.MdiParent = Me
        f.recDir = recDir
        f.CurrentBMP = result(1)
        f.CurrentBMPGS = result(0)
        f.UndoToolStripMenuItemEnable = False
        AddHandler f.NumEstimationFinished, Sub(s, ev) ShowLogicForm(f)
        AddHandler f.NumEstInfoShow, Sub(s, ev) ShowNumEstInfo(f, CType(f.Tag, LogicForm))

        Dim g As New ImageFormGS
        g.MdiParent = Me
        g.Show()
        g.CurrentBMP = f.CurrentBMPGS
        AddHandler f.RenewCurrentBMPGS, Sub(s, ev) g.CurrentBMP = f.CurrentBMPGS
        ' The grey-scale window shows the ImageForm's own bitmap, which goes with the ImageForm.
        AddHandler f.FormClosed, Sub(s, ev) g.Close()

        f.Show()
        f.ViewImage(5)
    End Sub

    ''' <summary>
    ''' Opens the clues that the analysis of f read, and joins the grid's current cell to the box
    ''' that f shows on its picture.
    ''' </summary>
    Private Sub ShowLogicForm(ByVal f As ImageForm)
        Dim lf As New LogicForm
        lf.MdiParent = Me
        ' Shown before the grid is filled: Mono's grid drops its current cell when its handle is made.
        lf.Show()
        lf.NumData = f.NumEst
        lf.EstimationFlag = True
        f.Tag = lf
        Dim focus As LogicForm.CellChangeFormEventHandler = Sub(s, ev) If Not f.IsDisposed Then f.FocusCell = New Point(ev.ColumnIndex, ev.RowIndex)
        AddHandler lf.CellChangeForm, focus
        ' Mono's grid reports the loss of its current cell as the window closes, so the focus lets go first.
        AddHandler lf.FormClosing, Sub(s, ev) RemoveHandler lf.CellChangeForm, focus
        AddHandler lf.NumEstInfoShow, Sub(s, ev) ShowNumEstInfo(f, lf)
        AddHandler lf.FormClosed, Sub(s, ev) f.LogicFormFinish()
        f.EditLogicNum()
    End Sub

    Private Sub ShowNumEstInfo(ByVal f As ImageForm, ByVal lf As LogicForm)
        If lf Is Nothing OrElse lf.IsDisposed Then Exit Sub
        If NumEstInfo Is Nothing OrElse NumEstInfo.IsDisposed Then
            NumEstInfo = New NumEstInfoForm
            NumEstInfo.Owner = Me
        End If
        NumEstInfo.SetForms(f, lf)
        NumEstInfo.Show()
        NumEstInfo.Activate()
    End Sub

    Private Sub 認識用ファイルの確認ツールToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 認識用ファイルの確認ツールToolStripMenuItem.Click
        Dim t As New BoundaryFileTool
        t.recDir = recDir
        t.Show(Me)
    End Sub

    Private Sub 終了ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 終了ToolStripMenuItem.Click
        Me.Close()
    End Sub
End Class
