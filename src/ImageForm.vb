' Shows a bitmap, plus an optional grayscale companion, in PictureBox1 at fixed or fit-to-window
' zoom and lets the user edit it. The user can crop with a dragged rectangle, rotate by drawing a
' line, rotate or flip by 90 degrees, and undo one step. Each edit saves clones into UndoBMP and
' UndoBMPGS before changing CurrentBMP and then adds one to ChangeTimes. The analysis runs in a
' fixed order: a two-pass automatic rotation, then placing LogicFitBox over a region, then
' cell-position estimation, whose result starts number estimation. After that, FocusCell moves
' NumBox onto one cell and raises CellBPMChange with that cell cropped from the image. Positions
' are stored in bitmap pixels and turned into display pixels by multiplying by the ratio of
' PictureBox1's client size to the bitmap size.
Imports System.ComponentModel

Public Class ImageForm

    ''' <summary>
    ''' Index of the current zoom state, using the same values ViewImage takes: 0 to 4 are fixed
    ''' rates and 5 is fit-to-window.
    ''' </summary>
    Private ZoomStNow As Integer

    Private _CurrentBMP As Bitmap
    Private _CurrentBMPGS As Bitmap
    Private _UndoBMP As Bitmap
    Private _UndoBMPGS As Bitmap
    ''' <summary>
    ''' ManualAdjustFlag becomes true only once the mouse moves during a manual-angle drag, so a
    ''' plain click does not rotate.
    ''' </summary>
    Private ManualAdjustFlag As Boolean
    Private ManualMouseDownFlag As Boolean
    Private ManualLineViewFlag As Boolean
    ''' <summary>
    ''' True while a drag has produced a clip rectangle; the mouse-down handler clears it and the
    ''' mouse-move handler sets it.
    ''' </summary>
    Private _ClipFlag As Boolean
    Private ClipMouseDownFlag As Boolean

    ''' <summary>
    ''' StartPoint, EndPoint and srec are in PictureBox1 display pixels; ImageClipRegion is the same
    ''' selection in bitmap pixels.
    ''' </summary>
    Private StartPoint As PointF
    Private EndPoint As PointF
    Private srec As Rectangle
    Private ImageClipRegion As Rectangle
    Private _ClipBoxViewFlag As Boolean
    ''' <summary>
    ''' Both sides of srec must be larger than this value for a finished drag to be kept as a clip
    ''' box.
    ''' </summary>
    Private minCSz As Single


    ''' <summary>
    ''' Ratio of displayed size to bitmap size. It is refreshed on mouse-up, on picture resize and
    ''' when the box is saved; several methods declare local variables of the same name instead.
    ''' </summary>
    Private ZoomW As Double
    Private ZoomH As Double

    Private LogicFitBox As New LogicFitBoxControl

    Private WithEvents RotateFormBGW As New RotateEstimationBGW
    Private WithEvents NumPosEstFormBGW As New NumPosEstimationBGW
    Private WithEvents NumEstFormBGW As New NumEstimationBGW

    ''' <summary>
    ''' LogicFitBoxFlag says the saved box below can be reused. The three saved values are in bitmap
    ''' pixels, and assigning CurrentBMP clears the flag.
    ''' </summary>
    Private LogicFitBoxFlag As Boolean
    Private LogicFitBoxLocationF As PointF
    Private LogicFitBoxSizeF As SizeF
    Private LogicFitBoxNumRegSizeF As PointF

    ''' <summary>
    ''' PictureBox1 client size from the previous resize, used to rescale LogicFitBox by the ratio
    ''' of new size to old size.
    ''' </summary>
    Private BeginPicSize As Size
    ''' <summary>
    ''' Set only when the second automatic rotation pass completes; region selection warns while it
    ''' is false.
    ''' </summary>
    Private AutoRotateFlag As Boolean

    Public Event NumEstimationFinished As System.EventHandler
    Public Event UndoToolStripMenuItemEnableChange As System.EventHandler

    Public Event ClipBoxViewFlagChange As System.EventHandler
    Public Event LogicFitBoxVisibleChange As System.EventHandler

    Public Event ChangeTimesChange As System.EventHandler
    Public Event CellBPMChange(ByVal bmp As Bitmap)
    Public Event NumEstInfoShow As System.EventHandler

    ''' <summary>
    ''' FocusPos is the focused cell in bitmap pixels; FocusCellFlag says whether a cell is focused
    ''' at all.
    ''' </summary>
    Private FocusPos As Rectangle
    Private FocusCellFlag As Boolean

    ''' <summary>
    ''' Holds two two-dimensional blocks of cell rectangles. FocusCellPosition joins them into one
    ''' grid by offsetting indices with the size of each block's second dimension.
    ''' </summary>
    Private PosEst As Rectangle()(,)
    Private _NumEst As NumEstimate()(,)
    Private _ChangeTimes As Integer
    ''' <summary>
    ''' True from the moment the image is replaced until number estimation finishes, so a cell is
    ''' never shown over an image the estimate was not made for.
    ''' </summary>
    Private FocusCellChenged As Boolean

    ''' <summary>
    ''' Holds the first-pass rotation result until the second pass completes.
    ''' </summary>
    Private RotateBMPTMP As Bitmap
    Private RotateBMPTMPGS As Bitmap
    ''' <summary>
    ''' True when region selection should resume after the automatic rotation finishes.
    ''' </summary>
    Private AutoRotateResFlag As Boolean

    Private WithEvents NumBox As New NumBoxControl

    Public Event ImageFromSetDebug As System.EventHandler
    Public Event RenewCurrentBMPGS As System.EventHandler

    Public isCancel As Boolean


    Public Sub New()
        InitializeComponent()
        ' These two menu items are wired here instead of with Handles, so their handlers are
        ' attached exactly once, when the form is constructed.
        AddHandler 解析開始ToolStripMenuItem.Click, AddressOf 解析開始ToolStripMenuItem_Click
        AddHandler 選択中止ToolStripMenuItem.Click, AddressOf 選択中止ToolStripMenuItem_Click
    End Sub

    Public WriteOnly Property recDir() As String
        Set(ByVal value As String)
            NumEstFormBGW.recDir = value
        End Set
    End Property

    Public ReadOnly Property desc_model() As Descriptor()
        Get
            Return NumEstFormBGW.desc_model
        End Get
    End Property


    Public Property DebugNumber() As Integer
        Get
            Return NumPosEstFormBGW.DebugNumber
        End Get
        Set(ByVal value As Integer)
            NumPosEstFormBGW.DebugNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Default indexed property, so ImageForm(i) reads or writes debug flag i of the
    ''' position-estimation worker.
    ''' </summary>
    Default Public Property DebugFlag(ByVal i As Integer) As Boolean
        Get
            Return NumPosEstFormBGW(i)
        End Get
        Set(ByVal value As Boolean)
            NumPosEstFormBGW(i) = value
        End Set
    End Property


    Public Property ChangeTimes As Integer
        Get
            Return _ChangeTimes
        End Get
        Set(ByVal value As Integer)
            ' The change event is raised on every assignment, even when the value does not change.
            _ChangeTimes = value
            RaiseEvent ChangeTimesChange(Nothing, Nothing)
        End Set
    End Property

    Public Property NumEst() As NumEstimate()(,)
        Get
            Return _NumEst
        End Get
        Set(ByVal value As NumEstimate()(,))
            _NumEst = value
        End Set
    End Property




    Public Property CurrentBMP() As Bitmap
        Get
            Return _CurrentBMP
        End Get
        Set(ByVal value As Bitmap)
            ' The old bitmap is not disposed here. Setting FocusCellChenged makes NumBoxView hide
            ' NumBox, and clearing LogicFitBoxFlag makes the next region selection be computed
            ' from the new image.
            _CurrentBMP = value
            PictureBox1.Image = value
            FocusCellChenged = True
            LogicFitBoxFlag = False
            Call NumBoxView()
        End Set
    End Property

    Public Property CurrentBMPGS() As Bitmap
        Get
            Return _CurrentBMPGS
        End Get
        Set(ByVal value As Bitmap)
            _CurrentBMPGS = value
            ' The threshold menu item is enabled only while a grayscale image exists.
            If IsNothing(value) Then
                値化の閾値ToolStripMenuItem.Enabled = False
            Else
                値化の閾値ToolStripMenuItem.Enabled = True
            End If
            RaiseEvent RenewCurrentBMPGS(Nothing, Nothing)
        End Set
    End Property


    Public Property UndoToolStripMenuItemEnable As Boolean
        Get
            Return UndoToolStripMenuItem.Enabled
        End Get
        Set(ByVal value As Boolean)
            UndoToolStripMenuItem.Enabled = value
            RaiseEvent UndoToolStripMenuItemEnableChange(Nothing, Nothing)
        End Set
    End Property

    Public Property ClipBoxViewFlag As Boolean
        Get
            Return _ClipBoxViewFlag
        End Get
        Set(ByVal value As Boolean)
            _ClipBoxViewFlag = value
            RaiseEvent ClipBoxViewFlagChange(Nothing, Nothing)
        End Set
    End Property


    Public Property UndoBMP() As Bitmap
        Get
            Return _UndoBMP
        End Get
        Set(ByVal value As Bitmap)
            _UndoBMP = value
            ' The undo menu is enabled on any assignment, including Nothing; the undo handler
            ' turns it off again afterwards.
            UndoToolStripMenuItemEnable = True
        End Set
    End Property

    Public Property UndoBMPGS() As Bitmap
        Get
            Return _UndoBMPGS
        End Get
        Set(ByVal value As Bitmap)
            _UndoBMPGS = value

        End Set
    End Property

    Public WriteOnly Property FocusCell() As Point
        Set(ByVal value As Point)
            Call FocusCellPosition(value)
        End Set
    End Property

    Public Property ChangeFlag() As Boolean
        Get
            Debug.Print("ChangeTimes:" & ChangeTimes.ToString)
            ' Any non-zero count reads as changed, including a negative count reached through
            ' undo.
            If ChangeTimes = 0 Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            ' Setting True resets the count to 1 whatever it was before, and False resets it to 0.
            If value Then
                ChangeTimes = 1
            Else
                ChangeTimes = 0
            End If
        End Set
    End Property

    Public Property LogicFitBoxVisible() As Boolean
        Get
            Return LogicFitBox.Visible
        End Get
        Set(ByVal value As Boolean)
            LogicFitBox.Visible = value
            RaiseEvent LogicFitBoxVisibleChange(Nothing, Nothing)
        End Set
    End Property


    ''' <summary>
    ''' Maps a grid point to a cell rectangle. For example, if PosEst(1).GetLength(1)=3 and
    ''' PosEst(0).GetLength(1)=2, then p=(5,1) picks PosEst(0)(2,1), p=(1,4) picks PosEst(1)(2,1),
    ''' and p=(1,1) clears the focus.
    ''' </summary>
    Private Sub FocusCellPosition(ByRef p As Point)
        'Called Outside of This Class    

        If LogicFitBox.Visible Then Exit Sub
        If _ClipFlag Then
            Exit Sub
        End If
        ' AndAlso checks FocusCellChenged first, so PosEst is indexed only after an estimate has
        ' finished for the current image.
        If Not FocusCellChenged AndAlso p.X >= PosEst(1).GetLength(1) AndAlso p.Y < PosEst(0).GetLength(1) Then
            FocusPos = PosEst(0)(p.X - PosEst(1).GetLength(1), p.Y)
            FocusCellFlag = True
        ElseIf Not FocusCellChenged AndAlso p.X < PosEst(1).GetLength(1) AndAlso p.Y >= PosEst(0).GetLength(1) Then
            FocusPos = PosEst(1)(p.Y - PosEst(0).GetLength(1), p.X)
            FocusCellFlag = True
        Else
            FocusPos = New Rectangle
            FocusCellFlag = False
            Call NumBoxView()
            Exit Sub
        End If


        Call NumBoxView()
    End Sub

    ''' <summary>
    ''' Places NumBox over FocusPos scaled to the display. For example, with a 2000-pixel-wide image
    ''' shown 1000 wide, ZoomW is 0.5, so a cell at X=400 appears at 200.
    ''' </summary>
    Private Sub NumBoxView()
        If (FocusCellChenged OrElse Not FocusCellFlag) Then
            NumBox.Visible = False
            Exit Sub
        End If

        ' NumBox is hidden while it is moved, because its LocationChanged and Resize handlers
        ' extract the cell only when it is visible. Showing it again at the end triggers a single
        ' extraction through VisibleChanged.
        NumBox.Visible = False
        NumBox.ImageBoxSize = PictureBox1.ClientSize

        Dim ZoomH As Double = PictureBox1.ClientSize.Height / CurrentBMP.Size.Height
        Dim ZoomW As Double = PictureBox1.ClientSize.Width / CurrentBMP.Size.Width

        NumBox.LocationF = New PointF(FocusPos.X * ZoomW, FocusPos.Y * ZoomH)
        NumBox.SizeF = New SizeF(FocusPos.Width * ZoomW, FocusPos.Height * ZoomH)
        Debug.Print(FocusPos.ToString)
        Call FocusCellPositionScroll()
        NumBox.Visible = True
    End Sub

    ''' <summary>
    ''' Scrolls the form so the focused cell is centred in its client area and clamps the value to
    ''' the scroll range.
    ''' </summary>
    Private Sub FocusCellPositionScroll()
        Dim posX As Double
        Dim posY As Double
        Dim ZoomH As Double = PictureBox1.ClientSize.Height / CurrentBMP.Size.Height
        Dim ZoomW As Double = PictureBox1.ClientSize.Width / CurrentBMP.Size.Width

        ' Example: a cell at X=400 and 40 wide, at zoom 0.5 in a 600-wide client, gives
        ' 200-300+10=-90. That is below the minimum, so the scroll goes to 0.
        posX = FocusPos.X * ZoomW - ClientSize.Width / 2 + FocusPos.Width * ZoomW / 2
        posY = FocusPos.Y * ZoomH - ClientSize.Height / 2 + FocusPos.Height * ZoomH / 2

        If (posX >= Me.HorizontalScroll.Minimum And posX <= Me.HorizontalScroll.Maximum) Then
            Me.HorizontalScroll.Value = posX
        ElseIf posX < 0 Then
            Me.HorizontalScroll.Value = 0
        Else
            Me.HorizontalScroll.Value = Me.HorizontalScroll.Maximum
        End If

        If (posY >= Me.VerticalScroll.Minimum And posY <= Me.VerticalScroll.Maximum) Then
            Me.VerticalScroll.Value = posY
        ElseIf posY < 0 Then
            Me.VerticalScroll.Value = 0
        Else
            Me.VerticalScroll.Value = Me.VerticalScroll.Maximum
        End If
    End Sub

    ''' <summary>
    ''' Leaves region editing by hiding the box and restoring the default picture menu.
    ''' </summary>
    Public Sub EditLogicNum()
        LogicFitBoxVisible = False
        PictureBox1.ContextMenuStrip = ContextMenuStrip1
        Exit Sub

    End Sub

    Public Sub LogicFormFinish()
        FocusPos = New Rectangle
        FocusCellFlag = False
        Call NumBoxView()
    End Sub

    ''' <summary>
    ''' Each zoom level is reachable from two menu items that share one handler.
    ''' </summary>
    Private Sub Zoom100ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Zoom100ToolStripMenuItem.Click, ToolStripMenuItem6.Click
        Call ViewImage(0)
    End Sub
    Private Sub Zoom75ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Zoom75ToolStripMenuItem.Click, ToolStripMenuItem7.Click
        Call ViewImage(1)
    End Sub

    Private Sub Zoom50ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Zoom50ToolStripMenuItem.Click, ToolStripMenuItem8.Click
        Call ViewImage(2)
    End Sub

    Private Sub Zoom25ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Zoom25ToolStripMenuItem.Click, ToolStripMenuItem9.Click
        Call ViewImage(3)
    End Sub

    Private Sub Zoom12ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Zoom12ToolStripMenuItem.Click, ToolStripMenuItem10.Click
        Call ViewImage(4)
    End Sub

    Private Sub ZoomAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoomAllToolStripMenuItem.Click, ToolStripMenuItem11.Click
        Call ViewImage(5)
    End Sub

    ''' <summary>
    ''' Values 0 to 4 pick a rate from ZoomRate and any larger value fits the window. For example,
    ''' state 1 shows a 1600x1200 image at 1200x900.
    ''' </summary>
    Public Sub ViewImage(ByVal ViewImageStates As Integer)

        Dim ZoomRate() As Double = New Double() {1, 0.75, 0.5, 0.25, 0.12}

        Me.PictureBox1.SuspendLayout()

        If ViewImageStates <= 4 Then
            ZoomCheckSet(ViewImageStates)
            Me.PictureBox1.ClientSize = New Size(CurrentBMP.Size.Width * ZoomRate(ViewImageStates), CurrentBMP.Size.Height * ZoomRate(ViewImageStates))
            AutoScroll = True


        Else
            ' Scrolling is turned off before fitting, so ZoomAll measures the client area without
            ' scroll bars.
            AutoScroll = False
            ZoomAll()
            ZoomCheckSet(ViewImageStates)
        End If

        Me.PictureBox1.ResumeLayout()

        ' The display position of the focused cell changes with the zoom, so the scroll is
        ' recomputed after resizing.
        If FocusCellFlag Then
            FocusCellPositionScroll()
        End If
    End Sub

    ''' <summary>
    ''' Unchecks the item for the old state before checking the one for the new state. Only the
    ''' ZoomXX menu items are updated, not ToolStripMenuItem6 to 11.
    ''' </summary>
    Private Sub ZoomCheckSet(ByVal ZoomSt As Integer)
        Select Case ZoomStNow
            Case 0
                Zoom100ToolStripMenuItem.Checked = False
            Case 1
                Zoom75ToolStripMenuItem.Checked = False
            Case 2
                Zoom50ToolStripMenuItem.Checked = False
            Case 3
                Zoom25ToolStripMenuItem.Checked = False
            Case 4
                Zoom12ToolStripMenuItem.Checked = False
            Case 5
                ZoomAllToolStripMenuItem.Checked = False
        End Select
        ZoomStNow = ZoomSt

        Select Case ZoomStNow
            Case 0
                Zoom100ToolStripMenuItem.Checked = True
            Case 1
                Zoom75ToolStripMenuItem.Checked = True
            Case 2
                Zoom50ToolStripMenuItem.Checked = True
            Case 3
                Zoom25ToolStripMenuItem.Checked = True
            Case 4
                Zoom12ToolStripMenuItem.Checked = True
            Case 5
                ZoomAllToolStripMenuItem.Checked = True
        End Select

    End Sub

    Private Sub ZoomAll()
        Dim ZoomRate As Double

        ' The smaller ratio keeps the whole image visible, with 2 pixels spare. For example, a
        ' client of 802x602 and an image of 1600x1200 give 0.5 and a display size of 800x600.
        ZoomRate = Math.Min((ClientSize.Width - 2) / CurrentBMP.Size.Width, (ClientSize.Height - 2) / CurrentBMP.Size.Height)
        Me.PictureBox1.ClientSize = New Size(ZoomRate * CurrentBMP.Size.Width, ZoomRate * CurrentBMP.Size.Height)

    End Sub

    Private Sub ImageForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' The overlay controls are removed before the bitmaps are released; myDispose also sets
        ' each field to Nothing.
        PictureBox1.Controls.Clear()
        Call myDispose(_CurrentBMP)
        Call myDispose(_CurrentBMPGS)
        Call myDispose(_UndoBMP)
        Call myDispose(_UndoBMPGS)
        Call myDispose(RotateBMPTMP)
        Call myDispose(RotateBMPTMPGS)

    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LogicFitBox.ContextMenuStrip = ContextMenuStrip2
        Me.DoubleBuffered = True
        NumBox.ContextMenuStrip = ContextMenuStrip4
    End Sub

    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Only the fit-to-window state depends on the form size, so only that state is recomputed
        ' here.
        If ZoomStNow = 5 Then
            Call Me.ViewImage(5)
        End If
    End Sub

    Private Sub PictureBox1_ContextMenuStripChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.ContextMenuStripChanged
        ' Keeps the form's own menu equal to the picture's, so right-clicking the area around the
        ' picture shows the same menu.
        Me.ContextMenuStrip = PictureBox1.ContextMenuStrip
    End Sub


    '--------------マウスによる領域選択------'
    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        ' Manual angle mode takes priority over clipping. While the region box is visible, a press
        ' starts nothing.
        If ManualAngleAjust.Checked Then
            ManualAdjustFlag = False
            ManualMouseDownFlag = True
            StartPoint.X = e.X
            StartPoint.Y = e.Y
            EndPoint = StartPoint
            PictureBox1.Invalidate()
            Exit Sub
        End If
        
        If LogicFitBox.Visible Then
            Exit Sub
        Else
            ' Starting a new press drops the previous clip rectangle until the mouse moves.
            _ClipFlag = False
            ClipMouseDownFlag = True
            StartPoint.X = e.X
            StartPoint.Y = e.Y
            EndPoint = StartPoint
            PictureBox1.Invalidate()
            Exit Sub

        End If


    End Sub


    Private Sub PictureBox1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        If e.Button = MouseButtons.Left And ManualMouseDownFlag Then
            ' The end point is clamped to the picture, from 0 to the size minus 1, so the line or
            ' rectangle never leaves the image.
            If e.X >= 0 And e.X < PictureBox1.ClientSize.Width Then
                EndPoint.X = e.X
            ElseIf e.X < 0 Then
                EndPoint.X = 0
            Else
                EndPoint.X = PictureBox1.ClientSize.Width - 1
            End If

            If e.Y >= 0 And e.Y < PictureBox1.ClientSize.Height Then
                EndPoint.Y = e.Y
            ElseIf e.Y < 0 Then
                EndPoint.Y = 0
            Else
                EndPoint.Y = PictureBox1.ClientSize.Height - 1
            End If
            ManualAdjustFlag = True
            PictureBox1.Invalidate()
        End If
        If e.Button = MouseButtons.Left And ClipMouseDownFlag Then
            If e.X >= 0 And e.X < PictureBox1.ClientSize.Width Then
                EndPoint.X = e.X
            ElseIf e.X < 0 Then
                EndPoint.X = 0
            Else
                EndPoint.X = PictureBox1.ClientSize.Width - 1
            End If

            If e.Y >= 0 And e.Y < PictureBox1.ClientSize.Height Then
                EndPoint.Y = e.Y
            ElseIf e.Y < 0 Then
                EndPoint.Y = 0
            Else
                EndPoint.Y = PictureBox1.ClientSize.Height - 1
            End If
            _ClipFlag = True
            Call MakeClipRec()
            PictureBox1.Invalidate()
        End If

    End Sub

    ''' <summary>
    ''' The size includes both end pixels, so a drag from (10,20) to (4,25) gives X=4, Y=20, W=7,
    ''' H=6.
    ''' </summary>
    Private Sub MakeClipRec()
        srec.Width = Math.Abs(StartPoint.X - EndPoint.X) + 1
        srec.Height = Math.Abs(StartPoint.Y - EndPoint.Y) + 1
        srec.X = Math.Min(StartPoint.X, EndPoint.X)
        srec.Y = Math.Min(StartPoint.Y, EndPoint.Y)
    End Sub

    Private Sub PictureBox1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        ManualMouseDownFlag = False
        If ManualAdjustFlag Then
            ' Y grows downwards, so the sign is flipped before rotating. For example, from (0,100)
            ' to (200,90) the result is atan(10/-200), about -2.86 degrees, and the image is
            ' rotated by 2.86. A drag that returns to its start gives 0/0 = NaN, which
            ' ImageRotateMan reports as impossible.
            Dim dgree As Double = Math.Atan((StartPoint.Y - EndPoint.Y) / (StartPoint.X - EndPoint.X)) * 180 / Math.PI
            Call ImageRotateMan(-dgree)
            ManualAdjustFlag = False
            ManualMouseDownFlag = False
            ManualLineViewFlag = False
            AutoAngleAdjust.Enabled = True
            ManualAngleAjust.Checked = False
        End If

        ClipMouseDownFlag = False
        If _ClipFlag Then
            Call MakeClipRec()
            ZoomH = PictureBox1.ClientSize.Height / CurrentBMP.Size.Height
            ZoomW = PictureBox1.ClientSize.Width / CurrentBMP.Size.Width
            ' Converts the display rectangle to bitmap pixels. For example, at zoom 0.5, srec X=50
            ' and W=101 become X=100 and W=202.
            ImageClipRegion.X = srec.X / ZoomW
            ImageClipRegion.Y = srec.Y / ZoomH
            ImageClipRegion.Width = srec.Width / ZoomW
            ImageClipRegion.Height = srec.Height / ZoomH
            Debug.Print("ImageSize:" & CurrentBMP.Size.ToString & _
                        "   BoxSize:" & PictureBox1.ClientSize.ToString & _
                        "  zoom:{" & ZoomW.ToString & "," & ZoomH.ToString & "}")
            Debug.Print("srec:" & srec.ToString & " ImageClipRegion:" & ImageClipRegion.ToString)

            ' A selection that is too small is dropped instead of being shown.
            If (srec.Width > minCSz And srec.Height > minCSz) Then
                ClipBoxViewFlag = True
            Else
                _ClipFlag = False
                ClipBoxViewFlag = False
            End If

        End If

        ' A left click without movement hides any clip box.
        If StartPoint = EndPoint And e.Button = Windows.Forms.MouseButtons.Left Then
            ClipBoxViewFlag = False
        End If

        ' The menu follows the current mode: clip box first, then region box, then the default
        ' menu.
        If _ClipBoxViewFlag Then
            PictureBox1.ContextMenuStrip = ContextMenuStrip3
        ElseIf LogicFitBoxVisible Then
            PictureBox1.ContextMenuStrip = ContextMenuStrip2
        Else
            PictureBox1.ContextMenuStrip = ContextMenuStrip1
        End If

        PictureBox1.Invalidate()
    End Sub

    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        Dim gr As Graphics = e.Graphics

        ' The red guide line is drawn during a manual-angle drag, and the rectangle while dragging
        ' or while a clip box is shown.
        If ManualLineViewFlag Or ManualAdjustFlag Then
            Using p As New Pen(Color.Red, 1)
                gr.DrawLine(p, StartPoint, EndPoint)
            End Using
        End If
        If _ClipBoxViewFlag Or _ClipFlag Then
            Using p As New Pen(Color.FromArgb(255, Color.Red), 1)
                gr.DrawRectangles(p, New RectangleF() {srec})
            End Using

        End If

    End Sub

    Private Sub PictureBox1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.Resize
        Dim dWZ As Double
        Dim dHZ As Double
        ' The zoom is refreshed only while the form is visible; otherwise the last values are
        ' kept.
        If Me.Visible Then
            ZoomH = PictureBox1.ClientSize.Height / CurrentBMP.Size.Height
            ZoomW = PictureBox1.ClientSize.Width / CurrentBMP.Size.Width
        End If

        ' Rebuilds the shown clip box from its bitmap-pixel copy, so the box stays on the same
        ' part of the image at the new zoom.
        If _ClipBoxViewFlag Then
            srec.X = ImageClipRegion.X * ZoomW
            srec.Y = ImageClipRegion.Y * ZoomH
            srec.Width = ImageClipRegion.Width * ZoomW
            srec.Height = ImageClipRegion.Height * ZoomH
        End If

        LogicFitBox.ImageBoxSize = PictureBox1.ClientSize
        If FocusCellFlag Then
            NumBoxView()
        End If

        ' Skipped while minimized or zero-sized, so the scale ratio is never taken against a
        ' collapsed size. For example, shrinking from 800 to 400 wide gives dWZ=0.5 and halves the
        ' box.
        If Me.WindowState <> FormWindowState.Minimized And ClientSize.Width <> 0 And ClientSize.Height <> 0 Then
            If LogicFitBox.Visible Then
                dWZ = PictureBox1.ClientSize.Width / BeginPicSize.Width
                dHZ = PictureBox1.ClientSize.Height / BeginPicSize.Height
                LogicFitBox.LocationF = New Drawing.PointF(dWZ * LogicFitBox.LocationF.X, dHZ * LogicFitBox.LocationF.Y)

                LogicFitBox.NumRegSizeF = New Drawing.PointF(dWZ * LogicFitBox.NumRegSizeF.X, dHZ * LogicFitBox.NumRegSizeF.Y)

                LogicFitBox.SizeF = New Drawing.SizeF(dWZ * LogicFitBox.SizeF.Width, dHZ * LogicFitBox.SizeF.Height)
            End If
            BeginPicSize = PictureBox1.ClientSize


        End If
    End Sub

    Public Sub UndoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UndoToolStripMenuItem.Click
        ' Only one undo step exists. The grayscale image is restored only if one currently exists,
        ' and the zoom is applied again because the restored image may be a different size.
        CurrentBMP = UndoBMP.Clone
        If Not IsNothing(CurrentBMPGS) Then
            CurrentBMPGS = UndoBMPGS.Clone
        End If
        UndoBMP = Nothing
        UndoBMPGS = Nothing
        ChangeTimes -= 1
        UndoToolStripMenuItemEnable = False

        ViewImage(ZoomStNow)
    End Sub

    Public Sub ManualAngleAjust_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ManualAngleAjust.Click
        ' Drawing a rotation line hides any clip box, and automatic rotation is disabled while
        ' manual mode is on.
        If _ClipBoxViewFlag Then
            ClipBoxViewFlag = False
            PictureBox1.Invalidate()
        End If
        If ManualAngleAjust.Checked Then
            AutoAngleAdjust.Enabled = True
            ManualAngleAjust.Checked = False
        Else
            AutoAngleAdjust.Enabled = False
            ManualAngleAjust.Checked = True
        End If
    End Sub


    ''' <summary>
    ''' Asks for confirmation, saves undo clones, and then rotates both images by the given number
    ''' of degrees.
    ''' </summary>
    Private Sub ImageRotateMan(ByVal dgree As Double)
        Dim mes As DialogResult
        If Double.IsNaN(dgree) Then
            MessageBox.Show("回転できません", Application.ProductName, _
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            mes = MessageBox.Show(dgree.ToString & "°回転します", Application.ProductName, _
                MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If mes = Windows.Forms.DialogResult.OK Then

                UndoBMP = CurrentBMP.Clone
                If Not IsNothing(CurrentBMPGS) Then
                    UndoBMPGS = CurrentBMPGS.Clone
                End If
                CurrentBMP = BMPLib.RotateBMP(CurrentBMP, dgree)
                If Not IsNothing(CurrentBMPGS) Then
                    CurrentBMPGS = BMPLib.RotateBMPGS(CurrentBMPGS, dgree)
                End If
                ChangeTimes += 1

            End If

        End If

    End Sub


    Public Sub TransToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TransToolStripMenuItem.Click
        Dim mes As DialogResult
        Dim ZoomW As Double
        Dim ZoomH As Double
        Dim LogicRegion() As Integer

        ' Clears the cell focus and clip box before the region box is placed.
        FocusCellFlag = False
        ClipBoxViewFlag = False
        PictureBox1.Invalidate()

        If Not AutoRotateFlag Then
            mes = MessageBox.Show("自動回転補正が行われておりません。" & vbNewLine & _
                                   "このまま続けると予期しないエラーが起こる可能性があります。" & vbNewLine & _
                                   "回転補正をしますか?", Application.ProductName, _
                                    MessageBoxButtons.YesNo, MessageBoxIcon.Information)
            ' Starts the automatic rotation and sets AutoRotateResFlag so that its second-pass
            ' handler calls this method again. The flag must be set after that call, because the
            ' call resets it.
            If mes = Windows.Forms.DialogResult.Yes Then
                Call AutoAngleAdjust_Click(Nothing, Nothing)
                AutoRotateResFlag = True
                Exit Sub
            End If
        End If

        ZoomW = PictureBox1.ClientSize.Width / CurrentBMP.Size.Width
        ZoomH = PictureBox1.ClientSize.Height / CurrentBMP.Size.Height
        Debug.Print(PictureBox1.Size.ToString & "  " & PictureBox1.ClientSize.ToString)

        ' The order of preference is the saved box, then the detected region, then a 60-pixel
        ' inset. For example, a 1000x800 image at zoom 0.5 falls back to location (30,30) and size
        ' (440,340).
        If LogicFitBoxFlag Then
            LogicFitBox.LocationF = New PointF(LogicFitBoxLocationF.X * ZoomW, LogicFitBoxLocationF.Y * ZoomH)
            LogicFitBox.SizeF = New SizeF(LogicFitBoxSizeF.Width * ZoomW, LogicFitBoxSizeF.Height * ZoomH)
            LogicFitBox.NumRegSizeF = New PointF(LogicFitBoxNumRegSizeF.X * ZoomW, LogicFitBoxNumRegSizeF.Y * ZoomH)
        Else
            LogicRegion = Me.getLogicRegion(CurrentBMP)
            If Not IsNothing(LogicRegion) Then
                LogicFitBox.LocationF = New PointF(LogicRegion(0) * ZoomW, LogicRegion(1) * ZoomH)
                LogicFitBox.SizeF = New SizeF(LogicRegion(2) * ZoomW, LogicRegion(3) * ZoomH)
                ' NumRegSizeF is taken from the box's client size, so it must come after SizeF has
                ' been set.
                LogicFitBox.NumRegSizeF = New PointF(LogicFitBox.ClientSize.Width / 4, LogicFitBox.ClientSize.Height / 4)
                
            Else
                LogicFitBox.LocationF = New PointF(60 * ZoomW, 60 * ZoomH)
                LogicFitBox.SizeF = New SizeF((CurrentBMP.Size.Width - 120) * ZoomW, (CurrentBMP.Size.Height - 120) * ZoomH)
                LogicFitBox.NumRegSizeF = New PointF(LogicFitBox.ClientSize.Width / 4, LogicFitBox.ClientSize.Height / 4)
            End If
        End If
        PictureBox1.ContextMenuStrip = ContextMenuStrip2
        LogicFitBoxVisible = True
        LogicFitBoxFlag = True

        Debug.Print("2 LocationF:" & LogicFitBox.LocationF.ToString)
        Debug.Print("2 ZoomW:" & ZoomW.ToString & "  ZoomH:" & ZoomH.ToString)


    End Sub

    ''' <summary>
    ''' Looks for a bounding region in the 8-bit image from the row and column sums, using
    ''' CalcLib.Find_MORE with a threshold of 30% of the length summed over. It returns Nothing
    ''' unless at least two indices are found, the first lies in the first 30% of the other
    ''' dimension and the last lies beyond 70%. Of the six slots, only the first four are filled: x,
    ''' y, width and height.
    ''' </summary>
    Private Function getLogicRegion(ByRef bmp As Bitmap) As Integer()
        Dim r() As Integer = New Integer(5) {} ' 座標 w x h
        Dim x() As Integer
        Dim y() As Integer
        Dim bin(,) As Byte

        bin = BMPLib.BMP8bppIndexedtoMatrix_KnownPalette(bmp)
        Dim Wsum() As Integer = CalcLib.SumMatrix(bin, 1)
        Dim Hsum() As Integer = CalcLib.SumMatrix(bin, 2)

        Debug.Print(bin.GetLength(0).ToString & "  " & bin.GetLength(1).ToString)

        x = CalcLib.Find_MORE(Wsum, bin.GetLength(0) * 0.3)
        If IsNothing(x) OrElse x.Length < 2 OrElse (x(0) > bin.GetLength(1) * 0.3 OrElse _
            x(x.Length - 1) < bin.GetLength(1) * 0.7) Then
            Return Nothing
        End If
        y = CalcLib.Find_MORE(Hsum, bin.GetLength(1) * 0.3)
        If IsNothing(y) OrElse y.Length < 2 OrElse (y(0) > bin.GetLength(0) * 0.3 OrElse _
            y(y.Length - 1) < bin.GetLength(0) * 0.7) Then
            Return Nothing
        End If

        r(0) = x(0)
        r(1) = y(0)
        r(2) = x(x.Length - 1) - x(0)
        r(3) = y(y.Length - 1) - y(0)
        Return r

    End Function

    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' The overlays are added to PictureBox1 once the form is shown, with the region box hidden
        ' first.
        LogicFitBoxVisible = False
        PictureBox1.Controls.Add(LogicFitBox)
        PictureBox1.Controls.Add(NumBox)
    End Sub

    Private Sub Form1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
    End Sub

    Public Sub トリミングToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles トリミングToolStripMenuItem.Click
        ClipBoxViewFlag = False
        _ClipFlag = False 
        ' The undo copy is taken before cropping; ImageClipRegion is in bitmap pixels, as Clone
        ' needs.
        UndoBMP = CurrentBMP.Clone
        CurrentBMP = CurrentBMP.Clone(ImageClipRegion, CurrentBMP.PixelFormat)
        If Not IsNothing(CurrentBMPGS) Then
            UndoBMPGS = CurrentBMPGS.Clone
            CurrentBMPGS = CurrentBMPGS.Clone(ImageClipRegion, CurrentBMPGS.PixelFormat)
        End If
        ChangeTimes += 1

        PictureBox1.Invalidate()

        Call ViewImage(ZoomStNow)
        PictureBox1.ContextMenuStrip = ContextMenuStrip1
    End Sub

    Public Sub 右へ90度回転ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 右へ90度回転ToolStripMenuItem.Click
        ' RotateFlip changes the current bitmap object itself, so the undo clone must be made
        ' first. Assigning it back runs the CurrentBMP setter, which refreshes the display and
        ' drops the cell focus.
        UndoBMP = CurrentBMP.Clone
        Dim bmp As Bitmap = CurrentBMP
        bmp.RotateFlip(RotateFlipType.Rotate90FlipNone)
        CurrentBMP = bmp

        If Not IsNothing(CurrentBMPGS) Then
            UndoBMPGS = CurrentBMPGS.Clone
            Dim bmpGS As Bitmap = CurrentBMPGS
            bmpGS.RotateFlip(RotateFlipType.Rotate90FlipNone)
            CurrentBMPGS = bmpGS
        End If
        ChangeTimes += 1
        Call ViewImage(ZoomStNow)
    End Sub

    Public Sub 左へ90度回転ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 左へ90度回転ToolStripMenuItem.Click
        UndoBMP = CurrentBMP.Clone
        Dim bmp As Bitmap = CurrentBMP
        bmp.RotateFlip(RotateFlipType.Rotate270FlipNone)
        CurrentBMP = bmp

        If Not IsNothing(CurrentBMPGS) Then
            UndoBMPGS = CurrentBMPGS.Clone
            Dim bmpGS As Bitmap = CurrentBMPGS
            bmpGS.RotateFlip(RotateFlipType.Rotate270FlipNone)
            CurrentBMPGS = bmpGS
        End If
        ChangeTimes += 1
        Call ViewImage(ZoomStNow)
    End Sub

    Public Sub 左右の反転ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 左右の反転ToolStripMenuItem.Click
        UndoBMP = CurrentBMP.Clone
        Dim bmp As Bitmap = CurrentBMP
        bmp.RotateFlip(RotateFlipType.RotateNoneFlipX)
        CurrentBMP = bmp

        If Not IsNothing(CurrentBMPGS) Then
            UndoBMPGS = CurrentBMPGS.Clone
            Dim bmpGS As Bitmap = CurrentBMPGS
            bmpGS.RotateFlip(RotateFlipType.RotateNoneFlipX)
            CurrentBMPGS = bmpGS
        End If
        ChangeTimes += 1
        Call ViewImage(ZoomStNow)
    End Sub

    Public Sub 上下の反転ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 上下の反転ToolStripMenuItem.Click
        UndoBMP = CurrentBMP.Clone
        Dim bmp As Bitmap = CurrentBMP
        ' Rotate180FlipX gives a vertical flip.
        bmp.RotateFlip(RotateFlipType.Rotate180FlipX)
        CurrentBMP = bmp

        If Not IsNothing(CurrentBMPGS) Then
            UndoBMPGS = CurrentBMPGS.Clone
            Dim bmpGS As Bitmap = CurrentBMPGS
            bmpGS.RotateFlip(RotateFlipType.Rotate180FlipX)
            CurrentBMPGS = bmpGS
        End If
        ChangeTimes += 1
        Call ViewImage(ZoomStNow)
    End Sub

    Private Sub NumPosEstFormBGW_EstimationFinish(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles NumPosEstFormBGW.EstimationFinish
        PosEst = CType(e.Result, Rectangle()(,))
        ' If the first block of positions is missing, number estimation is not started.
        If IsNothing(PosEst(0)) Then
            Exit Sub
        End If
        NumEstFormBGW.Location = MdiParent.PointToScreen(MdiParent.ClientRectangle.Location)
        NumEstFormBGW.Size = New Size(278, 109)
        ' Number estimation receives a full-size clone, not the bitmap being displayed.
        NumEstFormBGW.Process(CurrentBMP.Clone(New Rectangle(0, 0, CurrentBMP.Width, CurrentBMP.Height), CurrentBMP.PixelFormat), PosEst)
    End Sub

    Private Sub NumEstFormBGW_EstimationFinish(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles NumEstFormBGW.EstimationFinish
        ' Error, cancel and missing learning files end here after the dialog's own message.
        If e Is Nothing OrElse e.Result Is Nothing Then Exit Sub
        ' Clearing FocusCellChenged lets FocusCell show cells again. Undo is turned off, so the
        ' estimated positions stay matched to this image.
        _NumEst = CType(e.Result, NumEstimate()(,))
        FocusCellChenged = False
        RaiseEvent NumEstimationFinished(Nothing, Nothing)
        UndoToolStripMenuItemEnable = False
        Call NumBoxView()
    End Sub


    Public Sub AutoAngleAdjust_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoAngleAdjust.Click
        ' Region selection sets AutoRotateResFlag after this call, so a correction started alone
        ' or one that failed before does not go on to the selection.
        AutoRotateResFlag = False
        RotateFormBGW.Location = MdiParent.PointToScreen(MdiParent.ClientRectangle.Location)
        RotateFormBGW.Size = New Size(278, 109)
        ' The first pass estimates an angle on the current image, and
        ' RotateFormBGW_EstimationFinish1 continues from there.
        RotateFormBGW.Process1(CurrentBMP)

    End Sub

    Private Sub RotateFormBGW_EstimationFinish1(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles RotateFormBGW.EstimationFinish1
        ' Error or cancel: only the second pass hides the dialog, so it is hidden here.
        If e Is Nothing Then RotateFormBGW.Visible = False : Exit Sub
        Dim angle As Nullable(Of Double) = e.Result
        If angle Is Nothing Then
            RotateFormBGW.Visible = False
            MessageBox.Show("自動補正ができませんでした。手動で補正してください。", Application.ProductName, _
                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        Else
            ' With a zero angle, the temporary fields refer to the current bitmaps instead of
            ' rotated copies.
            If angle.Value = 0 Then
                RotateBMPTMP = CurrentBMP
                If Not IsNothing(CurrentBMPGS) Then
                    RotateBMPTMPGS = CurrentBMPGS
                End If
            Else
                Debug.Print("dgree    " & angle.Value.ToString)
                RotateBMPTMP = BMPLib.RotateBMP(CurrentBMP, -angle.Value, False)
                If Not IsNothing(CurrentBMPGS) Then
                    RotateBMPTMPGS = BMPLib.RotateBMPGS(CurrentBMPGS, -angle.Value, False)
                End If
            End If

        End If

        ' The second pass runs on the rotated result.
        RotateFormBGW.Process2(RotateBMPTMP)

    End Sub


    Private Sub RotateFormBGW_EstimationFinish2(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles RotateFormBGW.EstimationFinish2
        If e Is Nothing Then Exit Sub
        Dim angle As Nullable(Of Double) = e.Result
        ' A non-zero second-pass angle is corrected with the parallelogram transform; otherwise
        ' the first-pass result is used as it is. The undo copy is taken from the image before
        ' either pass, so one undo reverts the whole correction.
        If angle.HasValue AndAlso angle.Value <> 0 Then
            UndoBMP = CurrentBMP.Clone
            CurrentBMP = BMPLib.Parallelogram(RotateBMPTMP, -angle.Value)
            If Not IsNothing(CurrentBMPGS) Then
                UndoBMPGS = CurrentBMPGS.Clone
                CurrentBMPGS = BMPLib.ParallelogramGS(RotateBMPTMPGS, -angle.Value)
            End If


        Else
            UndoBMP = CurrentBMP.Clone
            CurrentBMP = RotateBMPTMP
            If Not IsNothing(CurrentBMPGS) Then
                UndoBMPGS = CurrentBMPGS.Clone
                CurrentBMPGS = RotateBMPTMPGS
            End If
        End If
        AutoRotateFlag = True

        ' Resumes the region selection that asked for this rotation; the flag is cleared first so
        ' it runs only once.
        If AutoRotateResFlag Then
            AutoRotateResFlag = False
            Call TransToolStripMenuItem_Click(Nothing, Nothing)
        End If

        ChangeTimes += 1
    End Sub

    ''' <summary>
    ''' Keeps the region box in picture pixels for the next selection, as TransToolStripMenuItem_Click
    ''' reads it back. The zoom of the picture shown is kept in ZoomW and ZoomH.
    ''' </summary>
    Private Sub LogicFitBoxSave()
        ' Example: a box at display X=150 with ZoomW=0.5 is saved as X=300.
        ZoomW = PictureBox1.ClientSize.Width / CurrentBMP.Size.Width
        ZoomH = PictureBox1.ClientSize.Height / CurrentBMP.Size.Height
        LogicFitBoxLocationF = New PointF(LogicFitBox.LocationF.X / ZoomW, LogicFitBox.LocationF.Y / ZoomH)
        LogicFitBoxSizeF = New SizeF(LogicFitBox.SizeF.Width / ZoomW, LogicFitBox.SizeF.Height / ZoomH)
        LogicFitBoxNumRegSizeF = New PointF(LogicFitBox.NumRegSizeF.X / ZoomW, LogicFitBox.NumRegSizeF.Y / ZoomH)
    End Sub

    Private Sub 解析開始ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call LogicFitBoxSave()
        NumPosEstFormBGW.Location = MdiParent.PointToScreen(MdiParent.ClientRectangle.Location)
        NumPosEstFormBGW.Size = New Size(278, 109)
        ' Starts position estimation with the current bitmap, the region box and the zoom just
        ' computed; NumPosEstFormBGW_EstimationFinish continues from there.
        NumPosEstFormBGW.Process(CurrentBMP, LogicFitBox, ZoomW, ZoomH)
    End Sub

    Private Sub 選択中止ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The box is saved before it is hidden, so the next region selection brings it back.
        Call LogicFitBoxSave()
        LogicFitBoxVisible = False
        PictureBox1.ContextMenuStrip = ContextMenuStrip1
    End Sub

    Private Sub 値化の閾値ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 値化の閾値ToolStripMenuItem.Click
        ' The containing form must be a MainWindow for this conversion to succeed; the work is
        ' done by its own handler.
        Dim f As MainWindow = Me.ParentForm
        f.値化の閾値ToolStripMenuItem_Click(Nothing, Nothing)
    End Sub

    Private Sub 詳細ウィンドウToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 詳細ウィンドウToolStripMenuItem.Click
        RaiseEvent NumEstInfoShow(Nothing, Nothing)
    End Sub


    Private Sub NumBox_LocationChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumBox.LocationChanged
        Debug.Print(NumBox.Size.ToString & " " & NumBox.Location.ToString)
        ' Extraction runs only while the box is visible, which, together with NumBoxView, limits
        ' repositioning to one extraction.
        If NumBox.Visible Then
            Call Pic2NumEst()
        End If
    End Sub

    Private Sub NumBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumBox.Resize
        Debug.Print(NumBox.Size.ToString & " " & NumBox.Location.ToString)
        If NumBox.Visible Then
            Call Pic2NumEst()
        End If
    End Sub

    Private Sub NumBox_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumBox.VisibleChanged
        ' Runs on both hiding and showing; hiding sends Nothing to listeners.
        Call Pic2NumEst()
    End Sub

    Private Sub Pic2NumEst()
        Dim img As Bitmap
        Dim rec As Rectangle
        Dim ZoomW As Double
        Dim ZoomH As Double

        If Not NumBox.Visible Then
            RaiseEvent CellBPMChange(Nothing)
            Exit Sub
        End If

        ' Converts the box back to bitmap pixels. For example, at zoom 0.5, a box at (200,100) and
        ' 20x30 becomes the rectangle (400,200,40,60), which is cropped out of the image.
        ZoomH = PictureBox1.ClientSize.Height / CurrentBMP.Size.Height
        ZoomW = PictureBox1.ClientSize.Width / CurrentBMP.Size.Width
        rec = New Rectangle( _
                             NumBox.LocationF.X / ZoomW, _
                             NumBox.LocationF.Y / ZoomH, _
                             NumBox.SizeF.Width / ZoomW, _
                             NumBox.SizeF.Height / ZoomH)
        img = CurrentBMP.Clone(rec, CurrentBMP.PixelFormat)
        Debug.Print(rec.ToString)
        RaiseEvent CellBPMChange(img)

    End Sub



    ''' <summary>
    ''' The ByRef parameter lets this set the caller's field to Nothing after disposing it.
    ''' </summary>
    Private Sub myDispose(ByRef bmp As Bitmap)
        If Not IsNothing(bmp) Then
            bmp.Dispose()
            bmp = Nothing
        End If
    End Sub


End Class
