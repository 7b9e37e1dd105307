''' <summary>
''' LogicFitBoxControl
''' </summary>
Public Class LogicFitBoxControl
    Inherits System.Windows.Forms.Panel

    ' -----------------------------------------------
    ' form draging APIs
    ' -----------------------------------------------
    Public Declare Function SetCapture Lib "user32" (ByVal hwnd As Integer) As Integer
    Public Declare Function ReleaseCapture Lib "user32.dll" () As Integer
    Public Declare Function SetWindowPos Lib "user32.dll" (ByVal hWnd As Integer, ByVal hWndInertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Integer) As Integer
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure
    ''' <summary>
    ''' GetWindowRect fills the RECT with the control's current bounds in screen pixels. Every drag
    ''' routine works in screen coordinates and converts back to Location, Size or client offsets
    ''' only at commit.
    ''' </summary>
    Public Declare Function GetWindowRect Lib "user32.dll" (ByVal hWnd As Integer, ByRef lpRect As RECT) As Integer
    ''' <summary>
    ''' GetMessagePos packs the cursor's screen position at the time of the last retrieved message
    ''' into one Integer. Each caller unpacks it with New Point(Integer), which takes X from the low
    ''' word and Y from the high word.
    ''' </summary>
    Public Declare Function GetMessagePos Lib "user32.dll" () As Integer
    ''' <summary>
    ''' A window handle of zero gives a device context for the whole screen. That lets the drag
    ''' frame be drawn beyond the control's own bounds.
    ''' </summary>
    Public Declare Function GetDC Lib "user32.dll" (ByVal hWnd As Integer) As Integer
    Public Declare Function ReleaseDC Lib "user32.dll" (ByVal hWnd As Integer, ByVal hdc As Integer) As Integer
    ''' <summary>
    ''' InvertRect flips the pixels in the rectangle. Inverting the same rectangle a second time
    ''' restores them, and that is how every drag frame or divider line is erased before it is
    ''' redrawn.
    ''' </summary>
    Public Declare Function InvertRect Lib "user32" (ByVal hDC As Integer, ByRef r As RECT) As Integer
    Public Declare Sub PostQuitMessage Lib "user32" (ByVal nExitCode As Integer)
    Public Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal MSG As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Private Const WM_NCHITTEST As Integer = &H84

    Private Const WM_MOVE As Integer = 3
    Private Const WM_EXITSIZEMOVE As Integer = &H232
    Private Const WM_ENTERSIZEMOVE As Integer = &H231
    Private Const WM_NCLBUTTONDOWN As Integer = &HA1
    Private Const WM_CAPTURECHANGED As Integer = &H215
    Private Const WM_LBUTTONUP As Integer = &H202
    Private Const WM_MOUSEMOVE As Integer = 512
    Private Const WM_DESTROY As Integer = 2
    Private Const WM_RBUTTONDOWN As Integer = &H204
    Private Const WM_NCRBUTTONDOWN As Integer = &HA4
    Private Const HTCLIENT As Integer = 1
    Private Const HTCAPTION As Integer = 2
    ''' <summary>
    ''' These border codes are what HitTest returns for WM_NCHITTEST. Windows then hands the chosen
    ''' code back in WParam of WM_NCLBUTTONDOWN, and the drag routines switch on it.
    ''' </summary>
    Private Const HTLEFT As Integer = 10
    Private Const HTRIGHT As Integer = 11
    Private Const HTTOP As Integer = 12
    Private Const HTTOPLEFT As Integer = 13
    Private Const HTTOPRIGHT As Integer = 14
    Private Const HTBOTTOM As Integer = 15
    Private Const HTBOTTOMLEFT As Integer = 16
    Private Const HTBOTTOMRIGHT As Integer = 17
    ''' <summary>
    ''' The draw flags are bit masks read by the two-step loops. Bit 0 erases the frame drawn last
    ''' and bit 1 draws the new one, so START (2) only draws, PROGRESS (3) erases and redraws, and
    ''' END (1) only erases.
    ''' </summary>
    Private Const DS_DRAW_START As Integer = &H2
    Private Const DS_DRAW_PROGRESS As Integer = &H3
    Private Const DS_DRAW_END As Integer = &H1
    Private Const SWP_NOZORDER As Integer = &H4
    ''' <summary>
    ''' One-pixel thickness, used both for the inverted drag lines and for the pens in OnPaint.
    ''' </summary>
    Private Const s_nDrawWidth As Integer = 1
    ''' <summary>
    ''' Minimum gap, in pixels, kept between a divider line and the box edges, or between a box edge
    ''' and a divider, while dragging.
    ''' </summary>
    Private Const s_nMinNumReg As Integer = 30   'No. Regイメージを選択する際の最小値
    ''' <summary>
    ''' Zero means no drag is active. Any other value is the hit-test code of the drag in progress,
    ''' and the End routines use it to act only once.
    ''' </summary>
    Private s_nLastHitTest As Integer = 0
    ''' <summary>
    ''' Screen position of the frame or line that is currently inverted on screen. It must always
    ''' match what was last drawn, or the next inversion leaves stray pixels instead of erasing
    ''' them.
    ''' </summary>
    Private s_ptOld As Point
    ''' <summary>
    ''' Offset from the cursor to the edge or line being dragged, taken at the press. Adding it to
    ''' the cursor yields where that edge now sits, so the frame does not jump to the cursor.
    ''' </summary>
    Private s_ptHotSpot As Point

    ''' <summary>
    ''' Location at drag start. EndSizingWindow adds the screen-space shift to it to get the new
    ''' Location.
    ''' </summary>
    Private BoxLocation As Point
    ''' <summary>
    ''' Width and height at drag start, stored as a Point. The new Size is this plus the change in
    ''' the screen rectangle's width and height.
    ''' </summary>
    Private BoxSize As Point
    ''' <summary>
    ''' Screen rectangle at drag start. BoxWindowRECT.Left - Location.X and BoxWindowRECT.Top -
    ''' Location.Y give the screen origin that Location is measured from, which the clamps build on.
    ''' </summary>
    Private BoxWindowRECT As RECT       ' ボックスの座標

    ' -----------------------------------------------
    ' コンストラクタ
    ' -----------------------------------------------
    Public Sub New()
        ' The styles are set before BackColor is assigned, because WinForms accepts
        ' Color.Transparent only once SupportsTransparentBackColor is enabled.
        MyBase.New()
        ' コントロールのスタイル情報を設定
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.ResizeRedraw, True)
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)

        ' 背景色＝透明
        MyBase.BackColor = Color.Transparent
        ' The control starts hidden. In this class only a committed box drag sets Visible back to
        ' True.
        Me.Visible = False
    End Sub


    ' -----------------------------------------------
    ' フィールド
    ' -----------------------------------------------
    Private _ImageBoxSize As Point      ' イメージボックスの大きさ
    ''' <summary>
    ''' Client-pixel offsets of the two divider lines: X is the vertical line and Y the horizontal
    ''' one. HitTest, OnPaint and the resize clamps all read it.
    ''' </summary>
    Private _NumRegSize As Point        ' ナンバーレジスタの大きさ
    Private _NumRegSizeF As PointF      ' 暫定的なものです。
    Private _LocationF As PointF        ' 暫定的なものです。
    Private _SizeF As SizeF             ' 暫定的なものです。

    ''' <summary>
    ''' Set by the most recent HitTest. The mouse handlers read them to decide whether a press or
    ''' drag moves a divider or the whole box.
    ''' </summary>
    Private NRTopFlag As Boolean
    Private NRLeftFlag As Boolean

    ' -----------------------------------------------
    ' プロパティ
    ' -----------------------------------------------
    ' イメージボックスの大きさ に関するプロパティ
    Public Property ImageBoxSize() As Point
        Get
            ' Extent, from the origin Location is measured in, up to which the box's right and
            ' bottom edges may reach during moves and resizes.
            Return _ImageBoxSize
        End Get
        Set(ByVal Value As Point)
            _ImageBoxSize = Value
        End Set
    End Property

    ' ナンバーレジスタの大きさ に関するプロパティ
    Public Property NumRegSize() As Point
        Get
            Return _NumRegSize
        End Get
        Set(ByVal Value As Point)
            _NumRegSize = Value
        End Set
    End Property

    ' ナンバーレジスタの大きさ（暫定的なもの） に関するプロパティ
    Public Property NumRegSizeF() As PointF
        Get
            Return _NumRegSizeF
        End Get
        Set(ByVal Value As PointF)
            _NumRegSizeF = Value
            ' Assigning Single values to a Point converts them with Visual Basic rounding, which
            ' goes half to even. For example 12.5 becomes 12 and 13.5 becomes 14, so NumRegSize
            ' always holds whole pixels.
            Me.NumRegSize = New Point(Value.X, Value.Y)
        End Set
    End Property

    ' 位置（暫定的なもの） に関するプロパティ
    Public Property LocationF() As PointF
        Get
            Return _LocationF
        End Get
        Set(ByVal Value As PointF)
            _LocationF = Value
            ' Setting Location here actually moves the control, so assigning LocationF repositions
            ' it as well as storing the float copy.
            Me.Location = New Point(Value.X, Value.Y)
        End Set
    End Property

    ' 大きさ（暫定的なもの） に関するプロパティ
    Public Property SizeF() As SizeF
        Get
            Return _SizeF
        End Get
        Set(ByVal Value As SizeF)
            _SizeF = Value
            ' Likewise, setting Size resizes the control and raises a repaint through the
            ' ResizeRedraw style.
            Me.Size = New Size(Value.Width, Value.Height)
        End Set
    End Property


    ' -----------------------------------------------
    ' オーバライドメソッド
    ' -----------------------------------------------
    ' ウィンドウプロシージャ
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' The mouse messages listed here run the control's own drag loop and never reach the base
        ' procedure. WM_DESTROY and all other messages go to MyBase.WndProc.
        Select Case m.Msg
            Case WM_NCLBUTTONDOWN
                Main_OnNCLButtonDown(m)
            Case WM_CAPTURECHANGED
                Main_OnCaptureChanged(m)
            Case WM_LBUTTONUP
                Main_OnLButtonUp(m)
            Case WM_MOUSEMOVE
                Main_OnMouseMove(m)
            Case WM_DESTROY
                MyBase.WndProc(m)
            Case WM_NCRBUTTONDOWN
                Main_OnNCRButtonDown(m)
            Case Else
                MyBase.WndProc(m)
        End Select

        ' WM_NCHITTEST has already passed through Case Else, so the base class computed a result
        ' first. This second Select overwrites that result with HitTest's answer, which makes
        ' borders, divider bands and the interior report non-client codes instead of the client
        ' area.
        Select Case m.Msg
            Case WM_NCHITTEST
                ' LParam packs the cursor's screen coordinates. New Point(Integer) splits them,
                ' and PointToClient moves them into the client pixels HitTest expects.
                m.Result = HitTest(PointToClient(New Point(m.LParam.ToInt32())))
        End Select
    End Sub

    Private Sub Main_OnNCRButtonDown(ByRef m As Message)
        ' LParam holds the cursor in screen coordinates, and WM_RBUTTONDOWN takes client ones.
        Dim p As Point = PointToClient(New Point(m.LParam.ToInt32()))
        ' The y value is shifted into the high word and x is masked into the low word. For
        ' example, client point (30,5) packs to (5 << 16) Or 30. The value 2 in wParam matches the
        ' MK_RBUTTON key-state flag.
        Call SendMessage(Me.Handle, WM_RBUTTONDOWN, HTCAPTION, (p.Y << 16) Or (p.X And &HFFFF))
    End Sub
    Private Sub Main_OnNCLButtonDown(ByRef m As Message)
        Select Case m.WParam.ToInt32
            ' For these codes the base procedure is not called, so Windows' own move or size loop
            ' never starts. The control takes capture and draws its own frame instead.
            Case HTCAPTION, HTLEFT, HTRIGHT, HTTOP, HTTOPLEFT, HTTOPRIGHT, HTBOTTOM, HTBOTTOMLEFT, HTBOTTOMRIGHT
                ' The flags left by the last HitTest decide the route. A press on a divider band
                ' drags that line, while any other border or interior press resizes or moves the
                ' box.
                If NRLeftFlag = True Or NRTopFlag = True Then
                    StartSizingWindow_NumReg(m.WParam.ToInt32)
                Else
                    StartSizingWindow(m.WParam.ToInt32)
                End If
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub

    Private Sub Main_OnLButtonUp(ByRef m As Message)
        ' Capture taken at drag start routes the button-up here even when the cursor is outside
        ' the control, and this commits the result.
        If NRLeftFlag = True Or NRTopFlag = True Then
            EndSizingWindow_NumReg(True) ' commit size
        Else
            EndSizingWindow(True) ' commit size
        End If
    End Sub

    Private Sub Main_OnMouseMove(ByRef m As Message)
        ' During a drag, each move erases the previous frame and draws the new one. With no drag
        ' active, s_nLastHitTest is 0, neither draw routine matches a case, and nothing is drawn.
        If NRLeftFlag = True Or NRTopFlag = True Then
            DrawSizingWindow_NumReg(New RECT, s_nLastHitTest, DS_DRAW_PROGRESS)
        Else
            DrawSizingWindow(New RECT, s_nLastHitTest, DS_DRAW_PROGRESS)
        End If

    End Sub

    ''' <summary>
    ''' Capture lost mid-drag discards the result. ReleaseCapture in the End routines also sends
    ''' this message, but s_nLastHitTest is already 0 by then, so that nested call does nothing.
    ''' </summary>
    Private Sub Main_OnCaptureChanged(ByRef m As Message)
        If NRLeftFlag = True Or NRTopFlag = True Then
            EndSizingWindow_NumReg(False) ' don’t commit size
        Else
            EndSizingWindow(False) ' don’t commit size
        End If
    End Sub

#Region "ＮｕｍＲｅｇ"

    ' -----------------------------------------------
    Private Sub StartSizingWindow(ByVal nHitTest As Integer)
        ' Capture is taken first so that mouse moves and the button-up keep arriving as
        ' WM_MOUSEMOVE and WM_LBUTTONUP while the cursor leaves the control.
        SetCapture(Me.Handle)
        ' The hot spot and the start-of-drag snapshot must exist before the first draw, because
        ' DrawSizingWindow adds s_ptHotSpot and the clamps read BoxWindowRECT.
        CalcHotSpot(nHitTest)
        s_nLastHitTest = nHitTest

        Dim rcDummy As RECT = New RECT()
        ' START only draws the first frame. rcDummy stays unfilled, since only END writes the
        ' output rectangle.
        DrawSizingWindow(rcDummy, s_nLastHitTest, DS_DRAW_START)
    End Sub

    ' ============================================================================
    Private Sub StartSizingWindow_NumReg(ByVal nHitTest As Integer)
        SetCapture(Me.Handle)
        ' This snapshots the box and sets the hot spot relative to the divider line rather than to
        ' an edge of the box.
        CalcHotSpot_NumReg(nHitTest)
        s_nLastHitTest = nHitTest

        Dim rcDummy As RECT = New RECT()
        DrawSizingWindow_NumReg(rcDummy, s_nLastHitTest, DS_DRAW_START)
    End Sub

    ' ============================================================================
    Private Function DrawSizingWindow_NumReg(ByRef lprcNewWnd As RECT, _
                                             ByVal nDirection As Integer, _
                                             ByVal nDrawFlag As Integer) As Boolean
        ' A screen-wide DC is fetched and released on every call, so no DC is held across
        ' messages.
        Dim hdc As Integer = GetDC(IntPtr.Zero)
        Dim dwMessagePos As New Point(GetMessagePos())
        Dim ptMessagePos As Point
        ' Adding the hot spot turns the cursor position into the position of the line being
        ' dragged.
        ptMessagePos.X = dwMessagePos.X + s_ptHotSpot.X
        ptMessagePos.Y = dwMessagePos.Y + s_ptHotSpot.Y

        Dim lprcWindow As RECT
        ' The window rectangle stays fixed while a divider is dragged. Both line routines draw
        ' across it and clamp the line inside it.
        GetWindowRect(Me.Handle, lprcWindow)

        ' Only HTTOP and HTLEFT can arrive here, because HitTest sets a divider flag only together
        ' with one of those two codes.
        Select Case nDirection
            Case HTTOP
                DSW_NumReg_Top(hdc, ptMessagePos, lprcWindow, lprcNewWnd, nDirection, nDrawFlag)
            Case HTLEFT
                DSW_NumReg_Left(hdc, ptMessagePos, lprcWindow, lprcNewWnd, nDirection, nDrawFlag)
            Case Else
        End Select

        ReleaseDC(IntPtr.Zero, hdc)
        Return True
    End Function

    ' ============================================================================
    '   x座標は変化しない
    '   
    '   Top,Bottom,Rightを変えて到達点を矩形内に収める。
    ' ============================================================================
    Private Function DSW_NumReg_Top(ByVal hdc As Integer, _
                                    ByVal dwMessagePos As Point, _
                                    ByRef lprcWindow As RECT, _
                                    ByRef lprcNewWnd As RECT, _
                                    ByVal nDirection As Integer, _
                                    ByVal nDrawFlag As Integer) As Boolean
        Dim nStep As Integer
        ' Step 0 erases the line at the old s_ptOld when bit 0 is set. s_ptOld is then updated and
        ' clamped, and step 1 draws at the new value when bit 1 is set. The update runs on both
        ' steps, so END still records the final cursor position.
        For nStep = 0 To 1
            If (nDrawFlag And (1 << nStep)) Then
                Dim rc As RECT
                rc.Top = s_ptOld.Y
                rc.Left = lprcWindow.Left
                rc.Bottom = s_ptOld.Y + s_nDrawWidth
                rc.Right = lprcWindow.Right
                InvertRect(hdc, rc)
            End If

            '----------にゅーポイント（ｘ座標は常にlprcWindow.Leftのままということ）----------
            s_ptOld.Y = dwMessagePos.Y

            '----------到達点を矩形内に収める----------
            If (s_ptOld.Y < lprcWindow.Top + s_nMinNumReg) Then
                s_ptOld.Y = (lprcWindow.Top + s_nMinNumReg)
            End If
            ' The line is held between Top + 30 and Bottom - 30. For Top 200 and Bottom 400 it
            ' stays in 230..370, so a cursor at 215 gives 230. If the box is shorter than 60, this
            ' second clamp wins.
            If (s_ptOld.Y >= lprcWindow.Bottom - s_nMinNumReg) Then
                s_ptOld.Y = (lprcWindow.Bottom - s_nMinNumReg)
            End If
        Next

        ' Only END reports a result: the window rectangle with Top replaced by the line's screen
        ' Y.
        If (nDrawFlag = DS_DRAW_END) Then
            lprcNewWnd.Top = s_ptOld.Y
            lprcNewWnd.Left = lprcWindow.Left
            lprcNewWnd.Right = lprcWindow.Right
            lprcNewWnd.Bottom = lprcWindow.Bottom
        End If
        Return True
    End Function

    ' ============================================================================
    '   y座標は変化しない
    '   
    '   Left,Top,Bottomを変えて到達点を矩形内に収める
    ' ============================================================================
    Private Function DSW_NumReg_Left(ByVal hdc As Integer, _
                                    ByVal dwMessagePos As Point, _
                                    ByRef lprcWindow As RECT, _
                                    ByRef lprcNewWnd As RECT, _
                                    ByVal nDirection As Integer, _
                                    ByVal nDrawFlag As Integer) As Boolean
        Dim nStep As Integer
        For nStep = 0 To 1
            If (nDrawFlag And (1 << nStep)) Then
                Dim rc As RECT
                rc.Top = lprcWindow.Top
                rc.Left = s_ptOld.X
                rc.Bottom = lprcWindow.Bottom
                rc.Right = s_ptOld.X + s_nDrawWidth
                InvertRect(hdc, rc)
            End If

            '----------にゅーポイント（ｙ座標は常にlprcWindow.Topのままということ）----------
            s_ptOld.X = dwMessagePos.X

            '----------到達点を矩形内に収める----------
            If (s_ptOld.X < lprcWindow.Left + s_nMinNumReg) Then
                s_ptOld.X = (lprcWindow.Left + s_nMinNumReg)
            End If
            ' The same clamp applies horizontally. For Left 100 and Right 300 the vertical line
            ' stays in 130..270.
            If (s_ptOld.X >= lprcWindow.Right - s_nMinNumReg) Then
                s_ptOld.X = (lprcWindow.Right - s_nMinNumReg)
            End If
        Next

        ' END returns the window rectangle with Left replaced by the line's screen X.
        If (nDrawFlag = DS_DRAW_END) Then
            lprcNewWnd.Top = lprcWindow.Top
            lprcNewWnd.Left = s_ptOld.X
            lprcNewWnd.Right = lprcWindow.Right
            lprcNewWnd.Bottom = lprcWindow.Bottom
        End If
        Return True
    End Function

    ' ============================================================================
    Private Sub EndSizingWindow_NumReg(ByVal bCommitSize As Boolean)
        ' The guard makes the routine act once per drag, even if button-up and a capture change
        ' both arrive.
        If (s_nLastHitTest <> 0) Then
            Dim rcDummy As RECT
            DrawSizingWindow_NumReg(rcDummy, s_nLastHitTest, DS_DRAW_END)
            ' s_nLastHitTest is cleared before ReleaseCapture. The WM_CAPTURECHANGED that
            ' ReleaseCapture triggers then finds no active drag.
            s_nLastHitTest = 0
            ReleaseCapture()

            ' False only erases the last line and leaves NumRegSize untouched.
            If (bCommitSize) Then
                If NRTopFlag Then
                    ' The line's screen position becomes a client offset. For example,
                    ' BoxWindowRECT.Top 200 and a line at 260 give NumRegSize.Y = 60.
                    _NumRegSize.Y = (rcDummy.Top - BoxWindowRECT.Top)
                Else
                    _NumRegSize.X = (rcDummy.Left - BoxWindowRECT.Left)
                End If
                ' Repaints so OnPaint draws the dividers at the new offset.
                Me.Invalidate()

                ' NumRegSize widens to PointF, and the setter writes it back unchanged, which
                ' keeps the float copy in step.
                Me.NumRegSizeF = Me.NumRegSize
            End If
        End If
    End Sub

    ' ============================================================================
    Private Sub CalcHotSpot_NumReg(ByVal nHitTest As Integer)
        ' The same snapshot as CalcHotSpot. BoxWindowRECT is what EndSizingWindow_NumReg subtracts
        ' to turn the final line position into a client offset.
        Me.BoxLocation = Me.Location
        Me.BoxSize = Me.Size
        Dim lprcWindow As RECT
        GetWindowRect(Me.Handle, lprcWindow)
        Me.BoxWindowRECT = lprcWindow

        Dim dwMessagePos As New Point(GetMessagePos())

        If (nHitTest = HTLEFT) Then
            ' The hot spot measures from the cursor to the vertical divider's screen X. With Left
            ' 100, NumRegSize.X 50 and the cursor at 152, the hot spot is -2, so a later cursor at
            ' 180 places the line at 178.
            s_ptHotSpot.X = lprcWindow.Left + _NumRegSize.X - dwMessagePos.X
            s_ptHotSpot.Y = 0
        Else
            s_ptHotSpot.X = 0
            ' The horizontal divider is treated the same way along Y, and the unused axis gets a
            ' zero offset.
            s_ptHotSpot.Y = lprcWindow.Top + _NumRegSize.Y - dwMessagePos.Y
        End If
    End Sub


#End Region

#Region "イメージボックス"

    ' -----------------------------------------------
    Private Sub EndSizingWindow(ByVal bCommitSize As Boolean)
        ' As with the divider drag, this runs only while a drag is active. Clearing s_nLastHitTest
        ' before ReleaseCapture makes the WM_CAPTURECHANGED triggered here a no-op.
        If (s_nLastHitTest <> 0) Then
            Dim rcDummy As RECT
            DrawSizingWindow(rcDummy, s_nLastHitTest, DS_DRAW_END)
            s_nLastHitTest = 0
            ReleaseCapture()
            If (bCommitSize) Then
                ' The control is hidden while Location and Size are both set, so it is shown again
                ' only at its final bounds.
                Me.Visible = False
                ' The screen shift is added to the start Location. With BoxLocation (10,20),
                ' BoxWindowRECT Left 300 and Top 400, and a new rectangle at Left 320 and Top 390,
                ' Location becomes (30,10).
                Me.Location = New Point(Me.BoxLocation.X + rcDummy.Left - BoxWindowRECT.Left, Me.BoxLocation.Y + rcDummy.Top - BoxWindowRECT.Top)
                ' The size changes by the difference in the screen rectangle's width and height.
                ' With BoxSize width 100, old width 100 and new width 130, the width becomes 130.
                Me.Size = New Size(Me.BoxSize.X + (rcDummy.Right - rcDummy.Left) - (BoxWindowRECT.Right - BoxWindowRECT.Left), _
                                    Me.BoxSize.Y + (rcDummy.Bottom - rcDummy.Top) - (BoxWindowRECT.Bottom - BoxWindowRECT.Top))
                Me.Visible = True

                ' The float copies are refreshed from the committed integer bounds.
                Me.LocationF = Me.Location
                Me.SizeF = Me.Size
            End If
        End If
    End Sub

    ' HitTestに関する数値は定数で定義
    Private Sub CalcHotSpot(ByVal nHitTest As Integer)
        Me.BoxLocation = Me.Location
        Me.BoxSize = Me.Size
        Dim lprcWindow As RECT
        GetWindowRect(Me.Handle, lprcWindow)
        Me.BoxWindowRECT = lprcWindow

        Dim dwMessagePos As New Point(GetMessagePos())
        ' The X offset points at whichever vertical edge the code drags, or at the left edge for
        ' HTCAPTION. For HTBOTTOMRIGHT with Right 400 and the cursor at 397, the offset is 3, so a
        ' cursor at 450 puts the edge at 453.
        Select Case nHitTest
            Case HTCAPTION, HTLEFT, HTTOPLEFT, HTBOTTOMLEFT
                s_ptHotSpot.X = (lprcWindow.Left - dwMessagePos.X)
                '----------
            Case HTBOTTOM, HTTOP
                s_ptHotSpot.X = 0
                '----------
            Case HTRIGHT, HTTOPRIGHT, HTBOTTOMRIGHT
                s_ptHotSpot.X = (lprcWindow.Right - dwMessagePos.X)
        End Select

        ' The Y offset works the same way on the horizontal edges. For HTCAPTION both offsets
        ' point at the top-left corner, so the adjusted position is the box's new top-left.
        Select Case (nHitTest)
            Case HTCAPTION, HTTOP, HTTOPLEFT, HTTOPRIGHT
                s_ptHotSpot.Y = (lprcWindow.Top - dwMessagePos.Y)
                '----------
            Case HTLEFT, HTRIGHT
                s_ptHotSpot.Y = 0
                '----------
            Case HTBOTTOM, HTBOTTOMLEFT, HTBOTTOMRIGHT
                s_ptHotSpot.Y = (lprcWindow.Bottom - dwMessagePos.Y)
        End Select
    End Sub

    Private Function DrawSizingWindow(ByRef lprcNewWnd As RECT, _
                                        ByVal nDirection As Integer, _
                                        ByVal nDrawFlag As Integer) As Boolean
        ' The DC covers the whole screen and is released after the chosen routine draws.
        Dim hdc As Integer = GetDC(IntPtr.Zero)

        '----------移動分は加味する----------
        Dim dwMessagePos As New Point(GetMessagePos())
        Dim ptMessagePos As Point
        ptMessagePos.X = dwMessagePos.X + s_ptHotSpot.X
        ptMessagePos.Y = dwMessagePos.Y + s_ptHotSpot.Y

        Dim lprcWindow As RECT
        GetWindowRect(Me.Handle, lprcWindow)
        ' Each routine is named for the corner that stays fixed. Right, bottom and bottom-right
        ' drags keep the top-left; left, top and top-left drags keep the bottom-right.
        Select Case nDirection
            Case HTRIGHT, _
                HTBOTTOM, _
                HTBOTTOMRIGHT
                DSW_TopLeftBase(hdc, ptMessagePos, lprcWindow, lprcNewWnd, nDirection, nDrawFlag)
            ' A top-right drag keeps the bottom-left corner, and a bottom-left drag keeps the
            ' top-right corner.
            Case HTTOPRIGHT
                DSW_BottomLeftBase(hdc, ptMessagePos, lprcWindow, lprcNewWnd, nDirection, nDrawFlag)
            Case HTBOTTOMLEFT
                DSW_TopRightBase(hdc, ptMessagePos, lprcWindow, lprcNewWnd, nDirection, nDrawFlag)
            Case HTLEFT, _
                 HTTOP, _
                 HTTOPLEFT
                DSW_BottomRightBase(hdc, ptMessagePos, lprcWindow, lprcNewWnd, nDirection, nDrawFlag)
            ' A caption drag moves all four sides and keeps the size.
            Case HTCAPTION
                DSW_CenterBase(hdc, ptMessagePos, lprcWindow, lprcNewWnd, nDirection, nDrawFlag)
            Case Else
                '何もしない。
        End Select

        ReleaseDC(IntPtr.Zero, hdc)
        Return True
    End Function

    '-------------------------------------------------------------------
    ' HTCAPTION（＝ボックスを動かす時）は４辺すべてが変わる。
    '-------------------------------------------------------------------
    Private Function DSW_CenterBase(ByVal hdc As Integer, _
                                    ByVal dwMessagePos As Point, _
                                    ByRef lprcWindow As RECT, _
                                    ByRef lprcNewWnd As RECT, _
                                    ByVal nDirection As Integer, _
                                    ByVal nDrawFlag As Integer) As Boolean
        '----------すべての点が動く----------
        Dim nStep As Integer
        ' A frame the size of the current window is inverted with its top-left at s_ptOld, once to
        ' erase and once to draw, following the draw-flag bits.
        For nStep = 0 To 1
            If (nDrawFlag And (1 << nStep)) Then
                '----------枠１：変わる上端----------
                Dim rc As RECT
                rc.Top = s_ptOld.Y
                rc.Left = s_ptOld.X
                rc.Bottom = s_ptOld.Y + s_nDrawWidth
                rc.Right = s_ptOld.X + (lprcWindow.Right - lprcWindow.Left)
                InvertRect(hdc, rc)

                '----------枠１：変わる左端----------
                rc.Top = s_ptOld.Y
                rc.Left = s_ptOld.X
                rc.Bottom = s_ptOld.Y + (lprcWindow.Bottom - lprcWindow.Top)
                rc.Right = s_ptOld.X + s_nDrawWidth
                InvertRect(hdc, rc)

                '----------枠１：変わる右端----------
                rc.Top = s_ptOld.Y
                rc.Left = s_ptOld.X + (lprcWindow.Right - lprcWindow.Left)
                rc.Bottom = s_ptOld.Y + (lprcWindow.Bottom - lprcWindow.Top)
                rc.Right = s_ptOld.X + (lprcWindow.Right - lprcWindow.Left) - 1
                InvertRect(hdc, rc)

                '----------枠１：変わる下端----------
                rc.Top = s_ptOld.Y + (lprcWindow.Bottom - lprcWindow.Top) - 1
                rc.Left = s_ptOld.X
                rc.Bottom = s_ptOld.Y + (lprcWindow.Bottom - lprcWindow.Top)
                rc.Right = s_ptOld.X + (lprcWindow.Right - lprcWindow.Left)
                InvertRect(hdc, rc)

            End If

            '----------にゅーポイント----------
            s_ptOld.X = dwMessagePos.X
            s_ptOld.Y = dwMessagePos.Y

            '----------到達点を矩形内に収める----------
            'Left
            If (s_ptOld.X < BoxWindowRECT.Left - Me.Location.X) Then
                ' The left edge may not pass the origin Location is measured from. For example,
                ' with that origin at screen X 500 the frame's X stays at 500 or more.
                s_ptOld.X = BoxWindowRECT.Left - Me.Location.X
            End If
            'Right
            If ((s_ptOld.X + Me.Size.Width) > (BoxWindowRECT.Left - Me.Location.X + _ImageBoxSize.X - 1)) Then
                ' The right edge may not pass origin + ImageBoxSize.X - 1. With origin 500,
                ' ImageBoxSize.X 400 and width 100, X is capped at 699. If the box is wider than
                ' ImageBoxSize.X - 1, this clamp runs last and puts X left of the origin.
                s_ptOld.X = (BoxWindowRECT.Left - Me.Location.X + _ImageBoxSize.X - 1) - Me.Size.Width
            End If
            'Top
            If (s_ptOld.Y < BoxWindowRECT.Top - Me.Location.Y) Then
                s_ptOld.Y = BoxWindowRECT.Top - Me.Location.Y
            End If
            'Bottom
            If ((s_ptOld.Y + Me.Size.Height) > (BoxWindowRECT.Top - Me.Location.Y + _ImageBoxSize.Y - 1)) Then
                ' The same caps apply vertically: top at the origin Y, bottom at origin Y +
                ' ImageBoxSize.Y - 1.
                s_ptOld.Y = BoxWindowRECT.Top - Me.Location.Y + _ImageBoxSize.Y - 1 - Me.Size.Height
            End If

        Next

        ' The rectangle keeps the current size at the new top-left. EndSizingWindow turns its
        ' offset from BoxWindowRECT into the new Location.
        If (nDrawFlag = DS_DRAW_END) Then
            lprcNewWnd.Top = s_ptOld.Y
            lprcNewWnd.Left = s_ptOld.X
            lprcNewWnd.Right = s_ptOld.X + Me.Size.Width
            lprcNewWnd.Bottom = s_ptOld.Y + Me.Size.Height
        End If
        Return True
    End Function

    '-------------------------------------------------------------------
    ' 右下を基準とし、上辺と左辺が変わる。
    '-------------------------------------------------------------------
    Private Function DSW_BottomRightBase(ByVal hdc As Integer, _
                                          ByVal dwMessagePos As Point, _
                                          ByRef lprcWindow As RECT, _
                                          ByRef lprcNewWnd As RECT, _
                                          ByVal nDirection As Integer, _
                                          ByVal nDrawFlag As Integer) As Boolean
        Dim nStep As Integer
        For nStep = 0 To 1
            ' The frame runs from s_ptOld to the fixed bottom-right of the window.
            If (nDrawFlag And (1 << nStep)) Then
                '----------枠１：変わる上端----------
                Dim rc As RECT
                rc.Top = s_ptOld.Y
                rc.Left = s_ptOld.X
                rc.Bottom = s_ptOld.Y + s_nDrawWidth
                rc.Right = lprcWindow.Right
                InvertRect(hdc, rc)

                '----------枠１：変わる左端----------
                rc.Top = s_ptOld.Y
                rc.Left = s_ptOld.X
                rc.Bottom = lprcWindow.Bottom
                rc.Right = s_ptOld.X + s_nDrawWidth
                InvertRect(hdc, rc)

                '----------枠１：変わる右端----------
                rc.Top = s_ptOld.Y
                rc.Left = lprcWindow.Right
                rc.Bottom = lprcWindow.Bottom
                rc.Right = lprcWindow.Right - s_nDrawWidth
                InvertRect(hdc, rc)

                '----------枠１：変わる下端----------
                rc.Top = lprcWindow.Bottom
                rc.Left = s_ptOld.X
                rc.Bottom = lprcWindow.Bottom - s_nDrawWidth
                rc.Right = lprcWindow.Right
                InvertRect(hdc, rc)
            End If

            '----------にゅーポイント----------
            If (nDirection = HTTOPLEFT) Or (nDirection = HTLEFT) Then
                ' Only HTLEFT and HTTOPLEFT move the left edge. For HTTOP it stays at the window's
                ' Left.
                s_ptOld.X = dwMessagePos.X

                '----------必要な到達点の矩形への補正----------
                'Right（ＮｕｍＲＥＣＴと反転）
                If ((lprcWindow.Left + _NumRegSize.X - s_nMinNumReg) < s_ptOld.X) Then
                    ' The new left edge may lie at most s_nMinNumReg left of the vertical
                    ' divider's current screen X. With Left 100 and NumRegSize.X 50 that is 120.
                    s_ptOld.X = (lprcWindow.Left + _NumRegSize.X - s_nMinNumReg)
                End If
                'Left（ＢｏｘＷｉｎｄｏｗＲＥＣＴと反転）
                If (s_ptOld.X <= ((BoxWindowRECT.Left - Me.Location.X) - 1)) Then
                    ' The left edge cannot go below one pixel left of the origin. With the origin
                    ' at 500 its minimum is 499.
                    s_ptOld.X = (BoxWindowRECT.Left - Me.Location.X) - 1
                End If
            Else
                s_ptOld.X = lprcWindow.Left
            End If


            If (nDirection = HTTOPLEFT) Or (nDirection = HTTOP) Then
                s_ptOld.Y = dwMessagePos.Y

                '----------必要な到達点の矩形への補正----------
                'Bottom（ＮｕｍＲＥＣＴと反転）
                If ((lprcWindow.Top + _NumRegSize.Y - s_nMinNumReg) < s_ptOld.Y) Then
                    ' The top edge follows the same rules: at most 30 above the horizontal
                    ' divider, and no higher than one pixel above the origin Y.
                    s_ptOld.Y = (lprcWindow.Top + _NumRegSize.Y - s_nMinNumReg)
                End If
                'Top（ＢｏｘＷｉｎｄｏｗＲＥＣＴと反転）
                If (s_ptOld.Y <= ((BoxWindowRECT.Top - Me.Location.Y) - 1)) Then
                    s_ptOld.Y = (BoxWindowRECT.Top - Me.Location.Y) - 1
                End If
            Else
                s_ptOld.Y = lprcWindow.Top
            End If
        Next

        ' END returns the rectangle from s_ptOld to the unchanged bottom-right corner.
        If (nDrawFlag = DS_DRAW_END) Then
            lprcNewWnd.Top = s_ptOld.Y
            lprcNewWnd.Left = s_ptOld.X
            lprcNewWnd.Right = lprcWindow.Right
            lprcNewWnd.Bottom = lprcWindow.Bottom
        End If
        Return True
    End Function

    '-------------------------------------------------------------------
    Private Function DSW_TopLeftBase(ByVal hdc As Integer, _
                                     ByVal dwMessagePos As Point, _
                                     ByRef lprcWindow As RECT, _
                                     ByRef lprcNewWnd As RECT, _
                                     ByVal nDirection As Integer, _
                                     ByVal nDrawFlag As Integer) As Boolean
        Dim nStep As Integer
        For nStep = 0 To 1
            If (nDrawFlag And (1 << nStep)) Then
                '----------枠１：変わる上端----------
                Dim rc As RECT
                ' The frame runs from the fixed top-left of the window to s_ptOld, which here is
                ' the moving bottom-right corner.
                rc.Top = lprcWindow.Top
                rc.Left = lprcWindow.Left
                rc.Bottom = lprcWindow.Top + s_nDrawWidth
                rc.Right = s_ptOld.X
                InvertRect(hdc, rc)

                '----------枠１：変わる左端----------
                rc.Top = lprcWindow.Top
                rc.Left = lprcWindow.Left
                rc.Bottom = s_ptOld.Y
                rc.Right = lprcWindow.Left + s_nDrawWidth
                InvertRect(hdc, rc)

                '----------枠１：変わる右端----------
                rc.Top = lprcWindow.Top
                rc.Left = s_ptOld.X
                rc.Bottom = s_ptOld.Y
                rc.Right = s_ptOld.X - s_nDrawWidth
                InvertRect(hdc, rc)

                '----------枠１：変わる下端----------
                rc.Top = s_ptOld.Y
                rc.Left = lprcWindow.Left
                rc.Bottom = s_ptOld.Y - s_nDrawWidth
                rc.Right = s_ptOld.X
                InvertRect(hdc, rc)
            End If

            '----------にゅーポイント----------
            If (nDirection = HTBOTTOMRIGHT) Or (nDirection = HTRIGHT) Then
                ' Only HTRIGHT and HTBOTTOMRIGHT move the right edge. For HTBOTTOM it stays at the
                ' window's Right.
                s_ptOld.X = dwMessagePos.X

                '----------必要な到達点の矩形への補正----------
                'Left
                If (s_ptOld.X < (lprcWindow.Left + _NumRegSize.X + s_nMinNumReg)) Then
                    ' The right edge must lie at least 30 right of the vertical divider. With Left
                    ' 100 and NumRegSize.X 50, that means 180 or more.
                    s_ptOld.X = (lprcWindow.Left + _NumRegSize.X + s_nMinNumReg)
                End If
                'Right（ＢｏｘＷｉｎｄｏｗＲＥＣＴで代用）
                If (s_ptOld.X >= ((BoxWindowRECT.Left - Me.Location.X) + _ImageBoxSize.X - 1)) Then
                    ' The right edge is capped at origin + ImageBoxSize.X - 1, which is 899 for
                    ' origin 500 and extent 400. When both limits conflict, this later cap wins.
                    s_ptOld.X = (BoxWindowRECT.Left - Me.Location.X) + _ImageBoxSize.X - 1
                End If
            Else
                s_ptOld.X = lprcWindow.Right
            End If


            If (nDirection = HTBOTTOMRIGHT) Or (nDirection = HTBOTTOM) Then
                s_ptOld.Y = dwMessagePos.Y

                '----------必要な到達点の矩形への補正----------
                'Top
                If (s_ptOld.Y < (lprcWindow.Top + _NumRegSize.Y + s_nMinNumReg)) Then
                    ' The bottom edge is held between 30 below the horizontal divider and origin Y
                    ' + ImageBoxSize.Y - 1.
                    s_ptOld.Y = (lprcWindow.Top + _NumRegSize.Y + s_nMinNumReg)
                End If
                'Bottom（ＢｏｘＷｉｎｄｏｗＲＥＣＴで代用）
                If (s_ptOld.Y >= ((BoxWindowRECT.Top - Me.Location.Y) + _ImageBoxSize.Y - 1)) Then
                    s_ptOld.Y = (BoxWindowRECT.Top - Me.Location.Y) + _ImageBoxSize.Y - 1
                End If
            Else
                s_ptOld.Y = lprcWindow.Bottom
            End If
        Next

        ' END keeps the top-left corner and takes the new bottom-right from s_ptOld.
        If (nDrawFlag = DS_DRAW_END) Then
            lprcNewWnd.Top = lprcWindow.Top
            lprcNewWnd.Left = lprcWindow.Left
            lprcNewWnd.Right = s_ptOld.X
            lprcNewWnd.Bottom = s_ptOld.Y
        End If
        Return True
    End Function

    '-------------------------------------------------------------------
    Private Function DSW_BottomLeftBase(ByVal hdc As Integer, _
                                        ByVal dwMessagePos As Point, _
                                        ByRef lprcWindow As RECT, _
                                        ByRef lprcNewWnd As RECT, _
                                        ByVal nDirection As Integer, _
                                        ByVal nDrawFlag As Integer) As Boolean
        Dim nStep As Integer
        For nStep = 0 To 1
            ' Only HTTOPRIGHT reaches this routine, so both axes follow the cursor without
            ' checking nDirection. X is the new right edge and Y the new top.
            If (nDrawFlag And (1 << nStep)) Then
                '----------枠１：変わる上端----------
                Dim rc As RECT
                rc.Top = s_ptOld.Y
                rc.Left = lprcWindow.Left
                rc.Bottom = s_ptOld.Y + s_nDrawWidth
                rc.Right = s_ptOld.X
                InvertRect(hdc, rc)

                '----------枠１：変わる左端----------
                rc.Top = s_ptOld.Y
                rc.Left = lprcWindow.Left
                rc.Bottom = lprcWindow.Bottom
                rc.Right = lprcWindow.Left + s_nDrawWidth
                InvertRect(hdc, rc)

                '----------枠１：変わる右端----------
                rc.Top = s_ptOld.Y
                rc.Left = s_ptOld.X
                rc.Bottom = lprcWindow.Bottom
                rc.Right = s_ptOld.X - s_nDrawWidth
                InvertRect(hdc, rc)

                '----------枠１：変わる下端----------
                rc.Top = lprcWindow.Bottom
                rc.Left = lprcWindow.Left
                rc.Bottom = lprcWindow.Bottom - s_nDrawWidth
                rc.Right = s_ptOld.X
                InvertRect(hdc, rc)
            End If

            '----------にゅーポイント----------
            s_ptOld.X = dwMessagePos.X
            '----------必要な到達点の矩形への補正----------
            'Left（ＮｕｍＲＥＣＴと反転）
            If (s_ptOld.X < (lprcWindow.Left + _NumRegSize.X + s_nMinNumReg)) Then
                ' The right edge gets the same limits as DSW_TopLeftBase: at least 30 past the
                ' vertical divider, and no more than the ImageBoxSize extent.
                s_ptOld.X = (lprcWindow.Left + _NumRegSize.X + s_nMinNumReg)
            End If
            'Right（ＢｏｘＷｉｎｄｏｗＲＥＣＴと反転）
            If (s_ptOld.X >= ((BoxWindowRECT.Left - Me.Location.X) + _ImageBoxSize.X - 1)) Then
                s_ptOld.X = (BoxWindowRECT.Left - Me.Location.X) + _ImageBoxSize.X - 1
            End If

            s_ptOld.Y = dwMessagePos.Y
            '----------必要な到達点の矩形への補正----------
            'Top（ＢｏｘＷｉｎｄｏｗＲＥＣＴと反転）
            If ((lprcWindow.Top + _NumRegSize.Y - s_nMinNumReg) < s_ptOld.Y) Then
                ' The top edge gets the same limits as DSW_BottomRightBase: at most 30 above the
                ' horizontal divider, and at least one pixel above the origin Y.
                s_ptOld.Y = (lprcWindow.Top + _NumRegSize.Y - s_nMinNumReg)
            End If
            'Bottom（ＮｕｍＲＥＣＴと反転）
            If (s_ptOld.Y <= ((BoxWindowRECT.Top - Me.Location.Y) - 1)) Then
                s_ptOld.Y = (BoxWindowRECT.Top - Me.Location.Y) - 1
            End If
        Next

        ' END keeps the left and bottom edges and takes the new top and right from s_ptOld.
        If (nDrawFlag = DS_DRAW_END) Then
            lprcNewWnd.Top = s_ptOld.Y
            lprcNewWnd.Left = lprcWindow.Left
            lprcNewWnd.Right = s_ptOld.X
            lprcNewWnd.Bottom = lprcWindow.Bottom
        End If
        Return True
    End Function

    '-------------------------------------------------------------------
    Private Function DSW_TopRightBase(ByVal hdc As Integer, _
                                      ByVal dwMessagePos As Point, _
                                      ByRef lprcWindow As RECT, _
                                      ByRef lprcNewWnd As RECT, _
                                      ByVal nDirection As Integer, _
                                      ByVal nDrawFlag As Integer) As Boolean
        Dim nStep As Integer
        For nStep = 0 To 1
            ' Only HTBOTTOMLEFT reaches this routine. X is the new left edge and Y the new bottom,
            ' while the top and right stay fixed.
            If (nDrawFlag And (1 << nStep)) Then
                '----------枠１：変わる上端----------
                Dim rc As RECT
                rc.Top = lprcWindow.Top
                rc.Left = s_ptOld.X
                rc.Bottom = lprcWindow.Top + s_nDrawWidth
                rc.Right = lprcWindow.Right
                InvertRect(hdc, rc)

                '----------枠１：変わる左端----------
                rc.Top = lprcWindow.Top
                rc.Left = s_ptOld.X
                rc.Bottom = s_ptOld.Y
                rc.Right = s_ptOld.X + s_nDrawWidth
                InvertRect(hdc, rc)

                '----------枠１：変わる右端----------
                rc.Top = lprcWindow.Top
                rc.Left = lprcWindow.Right
                rc.Bottom = s_ptOld.Y
                rc.Right = lprcWindow.Right - s_nDrawWidth
                InvertRect(hdc, rc)

                '----------枠１：変わる下端----------
                rc.Top = s_ptOld.Y
                rc.Left = s_ptOld.X
                rc.Bottom = s_ptOld.Y - s_nDrawWidth
                rc.Right = lprcWindow.Right
                InvertRect(hdc, rc)
            End If

            '----------にゅーポイント----------
            s_ptOld.X = dwMessagePos.X
            '----------必要な到達点の矩形への補正----------
            'Left
            If ((lprcWindow.Left + _NumRegSize.X - s_nMinNumReg) < s_ptOld.X) Then
                ' The left edge may lie at most 30 left of the vertical divider, and no further
                ' left than one pixel before the origin X.
                s_ptOld.X = (lprcWindow.Left + _NumRegSize.X - s_nMinNumReg)
            End If
            'Right（ＢｏｘＷｉｎｄｏｗＲＥＣＴと反転）
            If (s_ptOld.X <= ((BoxWindowRECT.Left - Me.Location.X) - 1)) Then
                s_ptOld.X = (BoxWindowRECT.Left - Me.Location.X) - 1
            End If

            s_ptOld.Y = dwMessagePos.Y
            '----------必要な到達点の矩形への補正----------
            'Top
            If (s_ptOld.Y < (lprcWindow.Top + _NumRegSize.Y + s_nMinNumReg)) Then
                ' The bottom edge stays at least 30 below the horizontal divider and within the
                ' ImageBoxSize extent.
                s_ptOld.Y = (lprcWindow.Top + _NumRegSize.Y + s_nMinNumReg)
            End If
            'Bottom（ＢｏｘＷｉｎｄｏｗＲＥＣＴで代用）
            If (s_ptOld.Y >= ((BoxWindowRECT.Top - Me.Location.Y) + _ImageBoxSize.Y - 1)) Then
                s_ptOld.Y = (BoxWindowRECT.Top - Me.Location.Y) + _ImageBoxSize.Y - 1
            End If
        Next

        ' END keeps the top and right edges and takes the new left and bottom from s_ptOld.
        If (nDrawFlag = DS_DRAW_END) Then
            lprcNewWnd.Top = lprcWindow.Top
            lprcNewWnd.Left = s_ptOld.X
            lprcNewWnd.Right = lprcWindow.Right
            lprcNewWnd.Bottom = s_ptOld.Y
        End If
        Return True
    End Function

#End Region

    ' -----------------------------------------------
    Private Const ImageBoxRange As Integer = 8           ' イメージボックスの境界線の幅（片側）
    ''' <summary>
    ''' Because NumRegRange is Double, the divider band test runs in floating point. The band covers
    ''' NumRegSize - 4 up to, but not including, NumRegSize + 4, which is 8 pixels.
    ''' </summary>
    Private Const NumRegRange As Double = 4              ' ナンバーレジスタの境界線の幅（片側）
    ''' <summary>
    ''' A point in a border band that lies within 15 pixels of a corner along that band gets the
    ''' corner code.
    ''' </summary>
    Private Const CornerRange As Integer = 15
    ' -----------------------------------------------
    Private Function HitTest(ByVal pt As Point) As IntPtr
        ' Both flags are cleared on every hit test, so they describe only the most recent one.
        NRTopFlag = False
        NRLeftFlag = False
        ' 左上角判定
        If (pt.X < ImageBoxRange) Then
            ' The left band is 8 pixels wide. For a 200x100 client area, (3,10) gives HTTOPLEFT,
            ' (3,50) gives HTLEFT because 50 >= 15 and 99 - 50 = 49 >= 15, and (3,90) gives
            ' HTBOTTOMLEFT. Every point in this band returns here.
            If (pt.Y < CornerRange) Then
                Return CType(HTTOPLEFT, IntPtr)
                ' 左下角判定
            ElseIf ((Me.ClientSize.Height - 1 - pt.Y) < CornerRange) Then
                Return CType(HTBOTTOMLEFT, IntPtr)
                ' 左辺判定
            ElseIf (pt.Y >= CornerRange) And ((Me.ClientSize.Height - 1 - pt.Y) >= CornerRange) Then
                Return CType(HTLEFT, IntPtr)

            End If
        End If
        ' 右上角判定
        If ((Me.ClientSize.Width - 1 - pt.X) < ImageBoxRange) Then

            ' The right band is handled the same way. If the control is narrow enough for both
            ' bands to overlap, the left band's answer is returned first.
            If (pt.Y < CornerRange) Then
                Return CType(HTTOPRIGHT, IntPtr)
                ' 右下角判定
            ElseIf ((Me.ClientSize.Height - 1 - pt.Y) < CornerRange) Then
                Return CType(HTBOTTOMRIGHT, IntPtr)
                ' 右辺判定
            ElseIf (pt.Y >= CornerRange) And ((Me.ClientSize.Height - 1 - pt.Y) >= CornerRange) Then
                Return CType(HTRIGHT, IntPtr)
            End If
        End If

        ' 上辺判定
        If (pt.Y < ImageBoxRange) Then
            ' 左上角判定
            If (pt.X < CornerRange) Then
                ' Points with X from 8 to 14 in the top band still count as a corner. Each corner
                ' zone is therefore L-shaped: 8 by 15 plus 15 by 8.
                Return CType(HTTOPLEFT, IntPtr)
            ElseIf ((Me.ClientSize.Width - 1 - pt.X) < CornerRange) Then
                ' 右上角判定
                Return CType(HTTOPRIGHT, IntPtr)
            ElseIf (pt.X >= CornerRange) And ((Me.ClientSize.Width - 1 - pt.X) >= CornerRange) Then
                ' 上辺判定
                Return CType(HTTOP, IntPtr)
            End If
        End If
        ' 下辺判定
        If ((Me.ClientSize.Height - 1 - pt.Y) < ImageBoxRange) Then
            ' 左下角判定
            If (pt.X < CornerRange) Then
                ' The bottom band mirrors the top band. Like the side bands, it returns for every
                ' point inside it.
                Return CType(HTBOTTOMLEFT, IntPtr)
                ' 右下角判定
            ElseIf ((Me.ClientSize.Width - 1 - pt.X) < CornerRange) Then
                Return CType(HTBOTTOMRIGHT, IntPtr)
                ' 下辺判定
            ElseIf (pt.X >= CornerRange) And ((Me.ClientSize.Width - 1 - pt.X) >= CornerRange) Then
                Return CType(HTBOTTOM, IntPtr)
            End If
        End If

        ' ナンバーレジスタの境界線をクリックした時（上辺）
        If (pt.Y >= (_NumRegSize.Y - NumRegRange)) And (pt.Y < (_NumRegSize.Y + NumRegRange)) Then
            ' With NumRegSize.Y at 60, any Y from 56 to 63 sets NRTopFlag and returns HTTOP, which
            ' drags the divider instead of resizing. This test comes first, so the crossing point
            ' of both dividers picks the horizontal line.
            NRTopFlag = True
            Return CType(HTTOP, IntPtr)
        End If

        ' ナンバーレジスタの境界線をクリックした時（左辺）
        If (pt.X >= (_NumRegSize.X - NumRegRange)) And (pt.X < (_NumRegSize.X + NumRegRange)) Then
            ' The vertical divider works the same way. It returns HTLEFT with NRLeftFlag set, and
            ' DrawSizingWindow_NumReg then moves the line instead of the left edge.
            NRLeftFlag = True
            Return CType(HTLEFT, IntPtr)
        End If

        ' 移動が優先される内部領域Bounds
        If (pt.X >= ImageBoxRange) And (pt.Y >= ImageBoxRange) And ((Me.ClientSize.Width - 1 - pt.X) >= ImageBoxRange) And ((Me.ClientSize.Height - 1 - pt.Y) >= ImageBoxRange) Then
            ' Every point that reaches this test lies outside all four bands, so the condition
            ' always holds. The interior therefore drags the whole box as if it were a caption.
            Return CType(HTCAPTION, IntPtr)
        End If
    End Function

    ' -----------------------------------------------
    Protected Overrides Sub OnPaint(ByVal pe As PaintEventArgs)
        ' OnPaint draws the red box outline and the divider lines with alpha 175, so the pixels
        ' underneath still show through.
        MyBase.OnPaint(pe)

        ' 描画するPenオブジェクト宣言
        Dim dashPen As Pen
        Dim nBottom As Integer
        Dim nRight As Integer

        Dim nItrSize As Integer = 1
        Dim LogicalFitColor As Color = Color.Red

        ' nBottom holds the client width and nRight the client height. Because nItrSize is 1, both
        ' nItrSize - 1 and -nItrSize + 1 come to 0.
        nBottom = Me.ClientSize.Width
        nRight = Me.ClientSize.Height

        ' 赤線
        Dim solidPen As New Pen(Color.FromArgb(175, LogicalFitColor), s_nDrawWidth)
        ' A solid top edge is drawn from the vertical divider to the right, then a solid right
        ' edge at x = width - 1.
        pe.Graphics.DrawLine(solidPen, _
                             _NumRegSize.X, nItrSize - 1, _
                             nBottom, nItrSize - 1)
        pe.Graphics.DrawLine(solidPen, _
                             nBottom - nItrSize, 0, _
                             nBottom - nItrSize, nRight)
        ' A solid left edge is drawn from the horizontal divider down, then a solid bottom edge at
        ' y = height - 1.
        pe.Graphics.DrawLine(solidPen, _
                             nItrSize - 1, _NumRegSize.Y, _
                             nItrSize - 1, nRight)
        pe.Graphics.DrawLine(solidPen, _
                             0, nRight - nItrSize, _
                             nBottom, nRight - nItrSize)
        ' Both dividers are drawn across the full client width or height, at the offsets held in
        ' NumRegSize.
        pe.Graphics.DrawLine(solidPen, _
                             0, _NumRegSize.Y - nItrSize + 1, _
                             nBottom, _NumRegSize.Y - nItrSize + 1)
        pe.Graphics.DrawLine(solidPen, _
                             _NumRegSize.X - nItrSize + 1, 0, _
                             _NumRegSize.X - nItrSize + 1, nRight)

        ' 破線
        dashPen = New Pen(Color.FromArgb(175, LogicalFitColor), s_nDrawWidth)
        dashPen.DashStyle = Drawing2D.DashStyle.Dash
        ' Dashed segments cover the top edge left of the vertical divider and the left edge above
        ' the horizontal divider. Together with the solid lines they close the outline.
        pe.Graphics.DrawLine(dashPen, 0, nItrSize - 1, _NumRegSize.X - nItrSize + 1, nItrSize - 1)
        pe.Graphics.DrawLine(dashPen, nItrSize - 1, 0, nItrSize - 1, _NumRegSize.Y - nItrSize + 1)
        ' Both pens are created on every paint and disposed before it returns.
        solidPen.Dispose()
        dashPen.Dispose()
    End Sub
End Class
