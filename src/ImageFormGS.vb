''' <summary>
''' Shows a bitmap in a PictureBox on a scrolling form, either at one of five fixed ratios or scaled
''' to fit the form. The image setter, each zoom menu click and, in fit mode, every form resize all
''' go through ViewImage with an index from 0 to 5. ZoomCheckSet moves the menu check mark and
''' stores that index in ZoomStNow, which later image assignments and resizes reuse.
''' </summary>
Public Class ImageFormGS

    ''' <summary>
    ''' Zoom index: 0 to 4 select a fixed ratio and 5 means fit to form. It starts at 0, which is
    ''' 100%.
    ''' </summary>
    Private ZoomStNow As Integer = 0

    Public Property CurrentBMP As Bitmap
        Set(value As Bitmap)
            _CurrentBMP = value
            PictureBox1.Image = value
            ' Reapplies the current zoom to the new image. _CurrentBMP must be assigned first
            ' because ViewImage reads CurrentBMP.
            ViewImage(ZoomStNow)
        End Set
        Get
            Return _CurrentBMP
        End Get
    End Property
    Private _CurrentBMP As Bitmap

    '全てのズーム
    Private Sub Zoom100ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Zoom100ToolStripMenuItem.Click
        ViewImage(0)
    End Sub

    Private Sub Zoom75ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Zoom75ToolStripMenuItem.Click
        ViewImage(1)

    End Sub

    Private Sub Zoom50ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Zoom50ToolStripMenuItem.Click
        ViewImage(2)
    End Sub

    Private Sub Zoom25ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Zoom25ToolStripMenuItem.Click
        ViewImage(3)
    End Sub

    Private Sub Zoom12ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Zoom12ToolStripMenuItem.Click
        ViewImage(4)
    End Sub

    Private Sub ZoomAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoomAllToolStripMenuItem.Click
        ViewImage(5)
    End Sub

    '指定の縮小表示
    Public Sub ViewImage(ByVal ViewImageStates As Integer)
        ' Indexes 0 to 4 pick a ratio here. For example, an 800x600 image at index 3 gets a
        ' 200x150 client size.
        Dim ViewImageRatios = New Double() {1.0, 0.75, 0.5, 0.25, 0.12}
        PictureBox1.SuspendLayout()
        If ViewImageStates <= 4 Then
            ZoomCheckSet(ViewImageStates)
            PictureBox1.ClientSize = New Size(CInt(CurrentBMP.Size.Width * ViewImageRatios(ViewImageStates)), CInt(CurrentBMP.Size.Height * ViewImageRatios(ViewImageStates)))
            Me.AutoScroll = True
        Else
            ' Scrolling is turned off in fit mode. ZoomAll then sizes the image from the form's
            ' ClientSize.
            Me.AutoScroll = False
            ZoomAll()
            ZoomCheckSet(ViewImageStates)
        End If
        PictureBox1.ResumeLayout()
    End Sub

    '選択されてるによる表示の切り替え
    Private Sub ZoomCheckSet(ByVal ZoomSt As Integer)
        ' Unchecks the previous item using the old index before ZoomStNow is overwritten.
        Select Case ZoomStNow
            Case 0 : Zoom100ToolStripMenuItem.Checked = False
            Case 1 : Zoom75ToolStripMenuItem.Checked = False
            Case 2 : Zoom50ToolStripMenuItem.Checked = False
            Case 3 : Zoom25ToolStripMenuItem.Checked = False
            Case 4 : Zoom12ToolStripMenuItem.Checked = False
            Case 5 : ZoomAllToolStripMenuItem.Checked = False
        End Select
        ZoomStNow = ZoomSt
        Select Case ZoomStNow
            Case 0 : Zoom100ToolStripMenuItem.Checked = True
            Case 1 : Zoom75ToolStripMenuItem.Checked = True
            Case 2 : Zoom50ToolStripMenuItem.Checked = True
            Case 3 : Zoom25ToolStripMenuItem.Checked = True
            Case 4 : Zoom12ToolStripMenuItem.Checked = True
            Case 5 : ZoomAllToolStripMenuItem.Checked = True
        End Select
    End Sub

    '全体表示
    Private Sub ZoomAll()
        ' Takes the smaller scale so both sides fit, inside a 2-pixel margin. For a 602x402 client
        ' and a 1200x600 image: min(0.5, 0.667) = 0.5, giving 600x300.
        Dim ZoomPer As Double = Math.Min((Me.ClientSize.Width - 2) / CurrentBMP.Size.Width, (Me.ClientSize.Height - 2) / CurrentBMP.Size.Height)
        PictureBox1.ClientSize = New Size(CInt(ZoomPer * CurrentBMP.Size.Width), CInt(ZoomPer * CurrentBMP.Size.Height))
    End Sub

    'リサイズ時に全体表示なら全体表示
    Private Sub Form1_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Only fit mode depends on the form size, so other zooms ignore resizes.
        If ZoomStNow = 5 Then ViewImage(5)
    End Sub
End Class
