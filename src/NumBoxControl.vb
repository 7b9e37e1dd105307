' A transparent panel, painted as a translucent red box, that the user can move or resize with the
' mouse inside an area anchored at its parent's client origin. WndProc answers WM_NCHITTEST with
' HitTest's border zones, so a left press on a border arrives as WM_NCLBUTTONDOWN and starts a
' drag. StartSizingWindow captures the mouse and records the starting geometry. Each WM_MOUSEMOVE
' then redraws an inverted outline on the screen through DrawSizingWindow and one of five DSW_
' helpers, chosen by which edge is held. The helpers keep the outline's moving corner in s_ptOld,
' which lets every step invert the old outline away before drawing the new one, and they clamp it
' to a minimum size and to the ImageBoxSize area. Only WM_LBUTTONUP commits the new Location and
' Size, which are then copied into LocationF and SizeF; losing capture ends the drag without a
' commit.
Imports System.Runtime.InteropServices

''' <summary>
''' # The Custom Control For the Number Cell.
''' </summary>
Public Class NumBoxControl
    Inherits Panel

#Region "Native Member"

    Private Const WM_NCHITTEST As Integer = &H84
    Private Const WM_MOVE As Integer = &H3
    Private Const WM_EXITSIZEMOVE As Integer = &H232
    Private Const WM_ENTERSIZEMOVE As Integer = &H231

    'from winuser.h
    Private Const WM_NCLBUTTONDOWN As Integer = &HA1
    Private Const WM_CAPTURECHANGED As Integer = &H215
    Private Const WM_DESTROY As Integer = &H2
    ' from code window help
    Private Const WM_NCRBUTTONDOWN As Integer = &HA4
    ' from winuser.h
    Private Const WM_MOUSEMOVE As Integer = &H200
    Private Const WM_LBUTTONDOWN As Integer = &H201
    Private Const WM_LBUTTONUP As Integer = &H202
    Private Const WM_LBUTTONDBLCLK As Integer = &H203
    Private Const WM_RBUTTONDOWN As Integer = &H204
    Private Const WM_RBUTTONUP As Integer = &H205
    Private Const WM_RBUTTONDBLCLK As Integer = &H206
    ' from winuser.h
    Private Const HTCLIENT As Integer = 1
    ''' <summary>
    ''' HTCAPTION selects moving the whole box rather than resizing it. HitTest never returns it, so
    ''' the move path needs a WM_NCLBUTTONDOWN whose wParam carries this code.
    ''' </summary>
    Private Const HTCAPTION As Integer = 2
    Private Const HTLEFT As Integer = 10
    Private Const HTRIGHT As Integer = 11
    Private Const HTTOP As Integer = 12
    Private Const HTTOPLEFT As Integer = 13
    Private Const HTTOPRIGHT As Integer = 14
    Private Const HTBOTTOM As Integer = 15
    Private Const HTBOTTOMLEFT As Integer = 16
    Private Const HTBOTTOMRIGHT As Integer = 17
    ' flags for DrawSizingWindow
    Private Const DS_DRAW_START As Integer = &H2
    Private Const DS_DRAW_PROGRESS As Integer = &H3
    Private Const DS_DRAW_END As Integer = &H1
    ' flags for SetWindowPos
    Private Const SWP_NOZORDER As Integer = &H4


    Public Declare Function SetCapture Lib "user32" Alias "SetCapture" (ByVal hwnd As Integer) As Integer
    Public Declare Function ReleaseCapture Lib "user32.dll" Alias "ReleaseCapture" () As Integer
    Public Declare Function SetWindowPos Lib "user32.dll" Alias "SetWindowPos" (ByVal hWnd As Integer, ByVal hWndInertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As Integer) As Integer
    Public Declare Function GetWindowRect Lib "user32.dll" Alias "GetWindowRect" (ByVal hWnd As Integer, ByRef lpRect As RECT) As Integer
    ' Function defined to get the mouse position on the screen
    Declare Function GetMessagePos Lib "user32.dll" Alias "GetMessagePos" () As Integer
    ''' <summary>
    ''' With a zero handle GetDC returns the device context of the whole screen, which is where
    ''' DrawSizingWindow draws the outline. Each GetDC here is paired with a ReleaseDC.
    ''' </summary>
    Declare Function GetDC Lib "user32.dll" (ByVal hWnd As Integer) As Integer
    Declare Function ReleaseDC Lib "user32" (ByVal hWnd As Integer, _
    ByVal hdc As Integer) As Integer
    ''' <summary>
    ''' InvertRect inverts pixel colours in place, so inverting the same rectangle twice restores
    ''' the screen. The outline uses this to erase itself without having to repaint anything.
    ''' </summary>
    Public Declare Function InvertRect Lib "user32" Alias "InvertRect" _
    (ByVal hDC As Integer, ByRef r As RECT) As Integer
    Public Declare Sub PostQuitMessage Lib "user32" (ByVal nExitCode As Integer)
    ''' <summary>
    ''' SendMessage is synchronous, so the message built in Main_OnNCRButtonDown has already been
    ''' through WndProc by the time the call returns.
    ''' </summary>
    Public Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal MSG As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    ''' <summary>
    ''' Laid out like the Win32 RECT, with four 32-bit values in order, so GetWindowRect can fill it
    ''' and InvertRect can read it. Wherever it is used here, its values are screen pixels.
    ''' </summary>
    Public Structure RECT
        Dim Left, Top, Right, Bottom As Integer
    End Structure
#End Region

#Region "Member Variables"

    ''' <summary>
    ''' Loop bound for the DSW_ helpers: For i = 0 To 1 runs two passes, one for each DS_ flag bit.
    ''' </summary>
    Private Const s_nDrawWidth As Integer = 1   ' Another Pen for Lines Drawing
    ''' <summary>
    ''' Minimum gap in pixels between a dragged edge and the opposite edge. For example, with the
    ''' left edge at 300, a right-edge drag stops at 320.
    ''' </summary>
    Private Const s_nMinNumReg As Integer = 20  ' Minimal Region for Window
    ''' <summary>
    ''' Hit-test code of the drag in progress. Zero means no drag: EndSizingWindow then returns
    ''' early, and DrawSizingWindow matches no helper and draws nothing.
    ''' </summary>
    Private s_nLastHitTest As Integer = 0
    ''' <summary>
    ''' Screen position of the outline as last drawn: its moving corner when resizing, or its
    ''' top-left when moving. It is kept between messages so that the next pass can invert the same
    ''' outline away.
    ''' </summary>
    Private s_ptOld As Point
    ''' <summary>
    ''' Offset from the cursor to the dragged edge, taken at drag start. It keeps the edge at its
    ''' original distance from the cursor instead of letting it jump to the cursor.
    ''' </summary>
    Private s_ptHotSpot As Point

    '20130314 For Problem of SpinDirection
    Private BoxLocation As Point
    ''' <summary>
    ''' BoxLocation, BoxSize and BoxWindowRECT are the parent-based bounds and the screen rectangle
    ''' captured by CalcHotSpot at drag start. EndSizingWindow adds the outline's screen-space
    ''' change to them, and the clamps read BoxWindowRECT to locate the parent's client origin.
    ''' </summary>
    Private BoxSize As Point
    Private BoxWindowRECT As RECT

    ''' <summary>
    ''' ## Stored Boeder Range for Changing Size. Updated by TeacherForm's Bodersizchanged
    ''' </summary>
    ''' <remarks>
    ''' ImageBoxSize > BodersizeChanged Event, Teacher Form
    ''' </remarks>
    Public Property ImageBoxSize As Point
    ''' <summary>
    ''' Setting LocationF also moves the control. Visual Basic converts the Single coordinates to
    ''' Integer by rounding halves to even (10.5 gives 10, 11.5 gives 12), while the getter returns
    ''' the unrounded value.
    ''' </summary>
    Public Property LocationF As PointF
        Set(value As PointF)
            _LocationF = value
            Me.Location = New Point(value.X, value.Y)
        End Set
        Get
            Return _LocationF
        End Get
    End Property
    Dim _LocationF As PointF
    ''' <summary>
    ''' Same pattern as LocationF: setting SizeF resizes the control with rounded Integer dimensions
    ''' and keeps the unrounded value for the getter.
    ''' </summary>
    Public Property SizeF As SizeF
        Set(value As SizeF)
            _SizeF = value
            Me.Size = New Size(value.Width, value.Height)
        End Set
        Get
            Return _SizeF
        End Get
    End Property
    Dim _SizeF As SizeF
#End Region

#Region "Control Function"

    ''' <summary>
    ''' UserPaint, AllPaintingInWmPaint and double buffering make OnPaint the only painter.
    ''' SupportsTransparentBackColor must be set before BackColor can be Transparent, because
    ''' WinForms rejects that colour otherwise.
    ''' </summary>
    Sub New()
        MyBase.New()
        ' Set style for userpaint
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.ResizeRedraw, True)
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.BackColor = Color.Transparent

        ' The control starts hidden. After a committed drag, EndSizingWindow makes it visible
        ' again.
        Me.Visible = False

        ' Set double buffered
        Me.DoubleBuffered = True
    End Sub


    ''' <summary>
    ''' Sends mouse and non-client messages to the drag handlers before, or instead of, the base
    ''' class.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            Case WM_NCLBUTTONDOWN
                Main_OnNCLButtonDown(m)
            Case WM_CAPTURECHANGED
                Main_OnCaptureChanged(m)
            ' Because StartSizingWindow set capture, the release arrives here as a client message
            ' even when the cursor is outside the box.
            Case WM_LBUTTONUP
                Main_OnLButtonUp(m)
            Case WM_MOUSEMOVE
                Main_OnMouseMove(m)
            Case WM_DESTROY
                MyBase.WndProc(m)
            Case WM_NCRBUTTONDOWN
                Main_OnNCRButtonDown(m)
            ' Left presses and double-clicks inside the box are dropped. Together with
            ' WM_LBUTTONUP and WM_MOUSEMOVE above, none of these left-button or move messages
            ' reach MyBase.WndProc.
            Case WM_LBUTTONDOWN, WM_LBUTTONDBLCLK
                ' do nothing
            Case Else
                MyBase.WndProc(m)
        End Select

        ' Runs after the first Select, where Case Else let the base class answer WM_NCHITTEST; the
        ' border zone computed here then replaces that answer.
        Select Case m.Msg
            Case WM_NCHITTEST
                ' LParam packs the screen cursor position with X in the low word and Y in the high
                ' word, which the Point(Integer) constructor unpacks.
                m.Result = HitTest(Me.PointToClient(New Point(m.LParam.ToInt32)))
        End Select

    End Sub

    ''' <summary>
    ''' Turns a right press on the border band into a client WM_RBUTTONDOWN. That way the base
    ''' handling for client right presses also runs when the border is clicked.
    ''' </summary>
    Private Sub Main_OnNCRButtonDown(ByRef m As Message)
        ' Call the system characteristic function. LParam holds the cursor in screen
        ' coordinates, and WM_RBUTTONDOWN takes client ones.
        Dim p As Point = Me.PointToClient(New Point(m.LParam.ToInt32))
        ' lParam packs Y into the high word and X into the low word. Masking X to 16 bits keeps a
        ' negative X from sign-extending over the Y word.
        SendMessage(Me.Handle, WM_RBUTTONDOWN, HTCAPTION, (p.Y << 16) Or (p.X And &HFFFF))
    End Sub

    ''' <summary>
    ''' Starts a drag for any edge, corner or caption code. Any other code gets the default
    ''' non-client handling.
    ''' </summary>
    Private Sub Main_OnNCLButtonDown(ByRef m As Message)
        ' Operating System Message To Responsible before Resize

        Select Case m.WParam.ToInt32
            Case HTLEFT, HTRIGHT, HTTOP, HTTOPLEFT, HTTOPRIGHT, HTBOTTOM, HTBOTTOMLEFT, HTBOTTOMRIGHT, HTCAPTION
                StartSizingWindow(m.WParam.ToInt32)
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub

    Private Sub Main_OnLButtonUp(ByRef m As Message)
        EndSizingWindow(True)
    End Sub

    ''' <summary>
    ''' Called for every mouse move. Outside a drag s_nLastHitTest is 0, so no DSW_ helper matches
    ''' and the screen DC is only taken and released.
    ''' </summary>
    Private Sub Main_OnMouseMove(ByRef m As Message)
        Dim r As RECT
        DrawSizingWindow(r, s_nLastHitTest, DS_DRAW_PROGRESS)
    End Sub

    ''' <summary>
    ''' If capture is lost to anything else, the drag ends without a commit. The ReleaseCapture
    ''' inside EndSizingWindow also lands here, which is why that method clears s_nLastHitTest
    ''' first.
    ''' </summary>
    Private Sub Main_OnCaptureChanged(ByRef m As Message)
        EndSizingWindow(False)
    End Sub

    ''' <summary>
    ''' The order matters. Capture comes first so that later mouse messages reach this control, then
    ''' the hot spot and snapshot, then the code. DS_DRAW_START has bit 0 clear, so its first pass
    ''' only positions s_ptOld and its second pass draws the first outline; nothing stale is erased.
    ''' </summary>
    Private Sub StartSizingWindow(ByVal nHitTest As Integer)
        SetCapture(Me.Handle)
        CalcHotSpot(nHitTest)
        s_nLastHitTest = nHitTest
        Dim R As RECT
        DrawSizingWindow(R, s_nLastHitTest, DS_DRAW_START)
    End Sub

    Private Sub EndSizingWindow(ByVal bCommitSize As Boolean)

        Dim rNewWindow As RECT

        If s_nLastHitTest = 0 Then
            Return
        End If
        ' DS_DRAW_END erases the last outline and fills rNewWindow with the final screen rectangle
        ' built from s_ptOld.
        DrawSizingWindow(rNewWindow, s_nLastHitTest, DS_DRAW_END)
        ' Must be cleared before ReleaseCapture. Releasing capture sends WM_CAPTURECHANGED, whose
        ' handler calls back into this method and must hit the early return rather than erase the
        ' outline a second time.
        s_nLastHitTest = 0
        ReleaseCapture()
        If bCommitSize = True Then
            ' Set new position & size

            ' 20130314 For Preventing problem when the SpinDirection, ensuring that BoxWindowRECT.Left = 0 and BoxWindowRECT.Top = 0 subtract every time
            ' The BoxWindowRECT.Left = -1 and BoxWindowRECT.Top = -X as SpinDirection
            '======================================================================================
            Me.Visible = False
            ' Parent coordinates come from the snapshot plus the screen-space change. Example:
            ' BoxLocation.X 50, BoxSize.X 100, starting rectangle 300..400, new rectangle 320..400
            ' (left edge dragged 20 right) gives X = 50 + 320 - 300 = 70 and width = 100 + 80 -
            ' 100 = 80.
            Me.Location = New Point(Me.BoxLocation.X + rNewWindow.Left - Me.BoxWindowRECT.Left, Me.BoxLocation.Y + rNewWindow.Top - Me.BoxWindowRECT.Top)
            Me.Size = New Size(Me.BoxSize.X + (rNewWindow.Right - rNewWindow.Left) - (Me.BoxWindowRECT.Right - Me.BoxWindowRECT.Left), Me.BoxSize.Y + (rNewWindow.Bottom - rNewWindow.Top) - (Me.BoxWindowRECT.Bottom - Me.BoxWindowRECT.Top))
            Me.Visible = True


            ' Keeps the Single-valued properties in step with the integer bounds just set. Their
            ' setters assign the same Location and Size again.
            Me.LocationF = Me.Location
            Me.SizeF = Me.Size
            '=====================================================================================

        End If
    End Sub

    ''' <summary>
    ''' Stores the starting bounds and derives s_ptHotSpot from the cursor position of the button
    ''' message.
    ''' </summary>
    Private Sub CalcHotSpot(ByVal nHitTest As Integer)
        ' 20130314 For Problem of SpinDirection
        Me.BoxLocation = Me.Location
        Me.BoxSize = Me.Size

        Dim r As RECT
        Dim pt As Point

        GetWindowRect(Me.Handle, r)

        ' 20130314 For Problem of SpinDirection
        BoxWindowRECT = r

        ' GetMessagePos returns the cursor position of the last retrieved message in screen
        ' coordinates, packed the same way as WM_NCHITTEST's lParam.
        pt = New Point(GetMessagePos())

        ' Only dragged axes get an offset; an edge that stays put on an axis gets 0. Example: left
        ' edge at 300 and press at 303 gives an X offset of -3, so a later cursor X of 350 puts
        ' the edge at 347.
        Select Case nHitTest

            Case HTCAPTION, HTLEFT, HTTOPLEFT, HTBOTTOMLEFT
                s_ptHotSpot.X = r.Left - pt.X

            Case HTTOP, HTBOTTOM
                s_ptHotSpot.X = 0

            Case HTRIGHT, HTTOPRIGHT, HTBOTTOMRIGHT
                s_ptHotSpot.X = r.Right - pt.X
        End Select

        Select Case nHitTest

            Case HTCAPTION, HTTOP, HTTOPLEFT, HTTOPRIGHT
                s_ptHotSpot.Y = r.Top - pt.Y

            Case HTLEFT, HTRIGHT
                s_ptHotSpot.Y = 0

            Case HTBOTTOM, HTBOTTOMLEFT, HTBOTTOMRIGHT
                s_ptHotSpot.Y = r.Bottom - pt.Y
        End Select

    End Sub

    ''' <summary>
    ''' Shifts the cursor by the hot spot and passes it, along with the window's current screen
    ''' rectangle, to the helper whose fixed corner is opposite the dragged one. lprcNewWnd is
    ''' written only on DS_DRAW_END.
    ''' </summary>
    Private Function DrawSizingWindow(ByRef lprcNewWnd As RECT, ByVal nDirection As Integer, ByVal nDrawFlag As Integer) As Boolean
        Dim hdc As Integer
        Dim wndDemoSel As IntPtr
        Dim dwMessagePos As New Point
        ' wndDemoSel is never assigned and stays zero, so the outline is drawn on the whole-screen
        ' DC in screen coordinates.
        hdc = GetDC(wndDemoSel)
        Dim ptMessage As New Point(GetMessagePos())
        dwMessagePos.X = ptMessage.X + s_ptHotSpot.X
        dwMessagePos.Y = ptMessage.Y + s_ptHotSpot.Y
        Dim lprcWindow As RECT
        GetWindowRect(Me.Handle, lprcWindow)

        ' Right, bottom and bottom-right keep the top-left fixed. Top-right keeps the bottom-left,
        ' bottom-left keeps the top-right, and left, top and top-left keep the bottom-right.
        ' Caption moves the whole box.
        Select Case nDirection
            Case HTRIGHT, HTBOTTOM, HTBOTTOMRIGHT
                DSW_TopLeftBase(hdc, dwMessagePos, lprcWindow, lprcNewWnd, nDirection, nDrawFlag)
            Case HTTOPRIGHT
                DSW_BottomLeftBase(hdc, dwMessagePos, lprcWindow, lprcNewWnd, nDirection, nDrawFlag)
            Case HTBOTTOMLEFT
                DSW_TopRightBase(hdc, dwMessagePos, lprcWindow, lprcNewWnd, nDirection, nDrawFlag)
            Case HTLEFT, HTTOP, HTTOPLEFT
                DSW_BottomRightBase(hdc, dwMessagePos, lprcWindow, lprcNewWnd, nDirection, nDrawFlag)
            Case HTCAPTION
                DSW_CenterBase(hdc, dwMessagePos, lprcWindow, lprcNewWnd, nDirection, nDrawFlag)
        End Select

        ReleaseDC(wndDemoSel, hdc)
        Return True

    End Function

    ''' <summary>
    ''' Move case: the outline keeps the window's size, and s_ptOld is its top-left corner.
    ''' </summary>
    Private Function DSW_CenterBase(ByVal hdc As Integer, ByVal dwMessagePos As Point, ByRef lprcWindow As RECT, _
    ByRef lprcNewWnd As RECT, ByVal nDirection As Integer, ByVal nDrawFlag As Integer) As Boolean
        Dim lprcSizing As RECT
        Dim i As Integer
        For i = 0 To s_nDrawWidth
            ' Pass i handles bit i of the flag: pass 0 erases the outline at the old s_ptOld and
            ' pass 1 draws it at the updated one. Each edge is inverted as a one-pixel strip.
            If ((nDrawFlag And (1 << i)) <> 0) Then
                lprcSizing.Top = s_ptOld.Y
                lprcSizing.Left = s_ptOld.X
                lprcSizing.Bottom = s_ptOld.Y + 1
                lprcSizing.Right = s_ptOld.X + lprcWindow.Right - lprcWindow.Left
                InvertRect(hdc, lprcSizing)

                lprcSizing.Top = s_ptOld.Y
                lprcSizing.Left = s_ptOld.X
                lprcSizing.Bottom = s_ptOld.Y + lprcWindow.Bottom - lprcWindow.Top
                lprcSizing.Right = s_ptOld.X + 1
                InvertRect(hdc, lprcSizing)

                lprcSizing.Top = s_ptOld.Y
                lprcSizing.Left = s_ptOld.X + lprcWindow.Right - lprcWindow.Left
                lprcSizing.Bottom = s_ptOld.Y + lprcWindow.Bottom - lprcWindow.Top
                lprcSizing.Right = s_ptOld.X + lprcWindow.Right - lprcWindow.Left - 1
                InvertRect(hdc, lprcSizing)

                lprcSizing.Top = s_ptOld.Y + lprcWindow.Bottom - lprcWindow.Top - 1
                lprcSizing.Left = s_ptOld.X
                lprcSizing.Bottom = s_ptOld.Y + lprcWindow.Bottom - lprcWindow.Top
                lprcSizing.Right = s_ptOld.X + lprcWindow.Right - lprcWindow.Left
                InvertRect(hdc, lprcSizing)
            End If

            s_ptOld.X = dwMessagePos.X

            ' BoxWindowRECT.Left - Location.X is the parent's client origin in screen X, because
            ' the window rectangle is screen-based and Location is parent-based. The top-left is
            ' kept between that origin and origin + ImageBoxSize.X - 1 - Width; e.g. origin 200,
            ' area 500 and width 100 allow 200..599. The right check runs second and wins when the
            ' box is wider than the area.
            If s_ptOld.X < Me.BoxWindowRECT.Left - Me.Location.X Then ' Left
                s_ptOld.X = Me.BoxWindowRECT.Left - Me.Location.X
            End If
            If s_ptOld.X + Me.Size.Width > Me.BoxWindowRECT.Left - Me.Location.X + _ImageBoxSize.X - 1 Then ' Right
                s_ptOld.X = Me.BoxWindowRECT.Left - Me.Location.X + _ImageBoxSize.X - 1 - Me.Size.Width
            End If

            s_ptOld.Y = dwMessagePos.Y

            If s_ptOld.Y < Me.BoxWindowRECT.Top - Me.Location.Y Then ' Top
                s_ptOld.Y = Me.BoxWindowRECT.Top - Me.Location.Y
            End If
            If s_ptOld.Y + Me.Size.Height > Me.BoxWindowRECT.Top - Me.Location.Y + _ImageBoxSize.Y - 1 Then ' Bottom
                s_ptOld.Y = Me.BoxWindowRECT.Top - Me.Location.Y + _ImageBoxSize.Y - 1 - Me.Size.Height
            End If

        Next i

        ' The final rectangle keeps the control's current Size and places it at the clamped
        ' top-left.
        If (nDrawFlag = DS_DRAW_END) Then

            lprcNewWnd.Top = s_ptOld.Y
            lprcNewWnd.Left = s_ptOld.X
            lprcNewWnd.Right = s_ptOld.X + Me.Size.Width
            lprcNewWnd.Bottom = s_ptOld.Y + Me.Size.Height
        End If
        Return True
    End Function


    ''' <summary>
    ''' Used for right, bottom and bottom-right drags. The top-left corner stays fixed and s_ptOld
    ''' is the moving bottom-right corner.
    ''' </summary>
    Private Function DSW_TopLeftBase(ByVal hdc As Integer, ByVal dwMessagePos As Point, ByRef lprcWindow As RECT, _
    ByRef lprcNewWnd As RECT, ByVal nDirection As Integer, ByVal nDrawFlag As Integer) As Boolean
        Dim lprcSizing As RECT
        Dim i As Integer
        For i = 0 To s_nDrawWidth
            ' The outline is the four one-pixel edges of the rectangle from the fixed top-left to
            ' s_ptOld. Pass 0 erases the old outline and pass 1 draws the new one.
            If ((nDrawFlag And (1 << i)) <> 0) Then
                lprcSizing.Top = lprcWindow.Top
                lprcSizing.Left = lprcWindow.Left
                lprcSizing.Bottom = lprcWindow.Top + 1
                lprcSizing.Right = s_ptOld.X
                InvertRect(hdc, lprcSizing)
                lprcSizing.Top = lprcWindow.Top
                lprcSizing.Left = lprcWindow.Left
                lprcSizing.Bottom = s_ptOld.Y
                lprcSizing.Right = lprcWindow.Left + 1
                InvertRect(hdc, lprcSizing)
                lprcSizing.Top = lprcWindow.Top
                lprcSizing.Left = s_ptOld.X
                lprcSizing.Bottom = s_ptOld.Y
                lprcSizing.Right = s_ptOld.X - 1
                InvertRect(hdc, lprcSizing)
                lprcSizing.Top = s_ptOld.Y
                lprcSizing.Left = lprcWindow.Left
                lprcSizing.Bottom = s_ptOld.Y - 1
                lprcSizing.Right = s_ptOld.X
                InvertRect(hdc, lprcSizing)
            End If

            ' Only dragged axes follow the cursor; the other coordinate is pinned to the current
            ' edge, so HTRIGHT keeps the bottom at lprcWindow.Bottom.
            If nDirection = HTBOTTOMRIGHT Or nDirection = HTRIGHT Then
                s_ptOld.X = dwMessagePos.X

                ' X is kept at least s_nMinNumReg right of the left edge and at most origin +
                ' ImageBoxSize.X - 1. For example, left edge 300 and cursor 305 gives 320.
                If s_ptOld.X < lprcWindow.Left + s_nMinNumReg Then
                    s_ptOld.X = lprcWindow.Left + s_nMinNumReg
                End If
                '20130220 Problem of ImageSend
                If s_ptOld.X >= Me.BoxWindowRECT.Left - Me.Location.X + _ImageBoxSize.X - 1 Then
                    s_ptOld.X = Me.BoxWindowRECT.Left - Me.Location.X + _ImageBoxSize.X - 1
                End If
            Else
                s_ptOld.X = lprcWindow.Right
            End If

            If nDirection = HTBOTTOMRIGHT Or nDirection = HTBOTTOM Then
                s_ptOld.Y = dwMessagePos.Y

                ' Same rule vertically: at least s_nMinNumReg below the top and at most the
                ' parent's client origin in screen Y plus ImageBoxSize.Y - 1.
                If s_ptOld.Y < lprcWindow.Top + s_nMinNumReg Then
                    s_ptOld.Y = lprcWindow.Top + s_nMinNumReg
                End If
                '20130220 Problem of ImageSend
                If s_ptOld.Y >= Me.BoxWindowRECT.Top - Me.Location.Y + _ImageBoxSize.Y - 1 Then
                    s_ptOld.Y = Me.BoxWindowRECT.Top - Me.Location.Y + _ImageBoxSize.Y - 1
                End If
            Else
                s_ptOld.Y = lprcWindow.Bottom
            End If
        Next i

        ' Combines the fixed top-left with the clamped bottom-right corner.
        If nDrawFlag = DS_DRAW_END Then
            lprcNewWnd.Top = lprcWindow.Top
            lprcNewWnd.Left = lprcWindow.Left
            lprcNewWnd.Right = s_ptOld.X
            lprcNewWnd.Bottom = s_ptOld.Y
        End If

        Return True
    End Function

    ''' <summary>
    ''' Used for top-right drags. Left and bottom stay fixed, s_ptOld.X is the right edge and
    ''' s_ptOld.Y is the top edge.
    ''' </summary>
    Private Function DSW_BottomLeftBase(ByVal hdc As Integer, ByVal dwMessagePos As Point, ByRef lprcWindow As RECT, _
    ByRef lprcNewWnd As RECT, ByVal nDirection As Integer, ByVal nDrawFlag As Integer) As Boolean
        Dim lprcSizing As RECT
        Dim i As Integer

        For i = 0 To s_nDrawWidth
            If ((nDrawFlag And (1 << i)) <> 0) Then
                lprcSizing.Top = s_ptOld.Y
                lprcSizing.Left = lprcWindow.Left
                lprcSizing.Bottom = s_ptOld.Y + 1
                lprcSizing.Right = s_ptOld.X
                InvertRect(hdc, lprcSizing)
                lprcSizing.Top = s_ptOld.Y
                lprcSizing.Left = lprcWindow.Left
                lprcSizing.Bottom = lprcWindow.Bottom
                lprcSizing.Right = lprcWindow.Left + 1
                InvertRect(hdc, lprcSizing)
                lprcSizing.Top = s_ptOld.Y
                lprcSizing.Left = s_ptOld.X
                lprcSizing.Bottom = lprcWindow.Bottom
                lprcSizing.Right = s_ptOld.X - 1
                InvertRect(hdc, lprcSizing)
                lprcSizing.Top = lprcWindow.Bottom
                lprcSizing.Left = lprcWindow.Left
                lprcSizing.Bottom = lprcWindow.Bottom - 1
                lprcSizing.Right = s_ptOld.X
                InvertRect(hdc, lprcSizing)
            End If

            ' The right edge follows the cursor, at least s_nMinNumReg from the left and at most
            ' origin + ImageBoxSize.X - 1.
            s_ptOld.X = dwMessagePos.X

            If s_ptOld.X < lprcWindow.Left + s_nMinNumReg Then
                s_ptOld.X = lprcWindow.Left + s_nMinNumReg
            End If
            '20130219 Problem of ImageSize
            If s_ptOld.X >= Me.BoxWindowRECT.Left - Me.Location.X + _ImageBoxSize.X - 1 Then
                '20130219
                s_ptOld.X = Me.BoxWindowRECT.Left - Me.Location.X + _ImageBoxSize.X - 1
            End If

            s_ptOld.Y = dwMessagePos.Y

            ' The top edge is kept at least s_nMinNumReg above the bottom and no higher than one
            ' pixel above the parent's client origin in screen Y.
            If lprcWindow.Bottom - s_nMinNumReg < s_ptOld.Y Then
                s_ptOld.Y = lprcWindow.Bottom - s_nMinNumReg
            End If
            '20130219
            If s_ptOld.Y <= Me.BoxWindowRECT.Top - Me.Location.Y - 1 Then
                '20130219
                s_ptOld.Y = Me.BoxWindowRECT.Top - Me.Location.Y - 1
            End If
        Next i

        If nDrawFlag = DS_DRAW_END Then
            lprcNewWnd.Top = s_ptOld.Y
            lprcNewWnd.Left = lprcWindow.Left
            lprcNewWnd.Right = s_ptOld.X
            lprcNewWnd.Bottom = lprcWindow.Bottom
        End If

        Return True
    End Function

    ''' <summary>
    ''' Used for left, top and top-left drags. Right and bottom stay fixed, and s_ptOld is the
    ''' moving top-left corner.
    ''' </summary>
    Private Function DSW_BottomRightBase(ByVal hdc As Integer, ByVal dwMessagePos As Point, ByRef lprcWindow As RECT, _
    ByRef lprcNewWnd As RECT, ByVal nDirection As Integer, ByVal nDrawFlag As Integer) As Boolean

        Dim lprcSizing As RECT
        Dim i As Integer

        For i = 0 To s_nDrawWidth
            If ((nDrawFlag And (1 << i)) <> 0) Then
                lprcSizing.Top = s_ptOld.Y
                lprcSizing.Left = s_ptOld.X
                lprcSizing.Bottom = s_ptOld.Y + 1
                lprcSizing.Right = lprcWindow.Right
                InvertRect(hdc, lprcSizing)
                lprcSizing.Top = s_ptOld.Y
                lprcSizing.Left = s_ptOld.X
                lprcSizing.Bottom = lprcWindow.Bottom
                lprcSizing.Right = s_ptOld.X + 1
                InvertRect(hdc, lprcSizing)
                lprcSizing.Top = s_ptOld.Y
                lprcSizing.Left = lprcWindow.Right
                lprcSizing.Bottom = lprcWindow.Bottom
                lprcSizing.Right = lprcWindow.Right - 1
                InvertRect(hdc, lprcSizing)
                lprcSizing.Top = lprcWindow.Bottom
                lprcSizing.Left = s_ptOld.X
                lprcSizing.Bottom = lprcWindow.Bottom - 1
                lprcSizing.Right = lprcWindow.Right
                InvertRect(hdc, lprcSizing)
            End If

            ' For HTTOP the left edge is pinned, and below, for HTLEFT, the top is pinned; only
            ' HTTOPLEFT moves both.
            If nDirection = HTTOPLEFT Or nDirection = HTLEFT Then
                s_ptOld.X = dwMessagePos.X

                ' The left edge is kept at least s_nMinNumReg left of the right edge and no
                ' further left than one pixel before the parent's client origin.
                If lprcWindow.Right - s_nMinNumReg < s_ptOld.X Then
                    s_ptOld.X = lprcWindow.Right - s_nMinNumReg
                End If
                '20130220 Problem of ImageSend
                If s_ptOld.X <= Me.BoxWindowRECT.Left - Me.Location.X - 1 Then
                    s_ptOld.X = Me.BoxWindowRECT.Left - Me.Location.X - 1
                End If

            Else
                s_ptOld.X = lprcWindow.Left
            End If

            If nDirection = HTTOPLEFT Or nDirection = HTTOP Then
                s_ptOld.Y = dwMessagePos.Y

                If lprcWindow.Bottom - s_nMinNumReg < s_ptOld.Y Then
                    s_ptOld.Y = lprcWindow.Bottom - s_nMinNumReg
                End If
                '20130220 Problem of ImageSend
                If s_ptOld.Y <= Me.BoxWindowRECT.Top - Me.Location.Y - 1 Then
                    s_ptOld.Y = Me.BoxWindowRECT.Top - Me.Location.Y - 1
                End If

            Else
                s_ptOld.Y = lprcWindow.Top
            End If


        Next i


        If nDrawFlag = DS_DRAW_END Then
            lprcNewWnd.Top = s_ptOld.Y
            lprcNewWnd.Left = s_ptOld.X
            lprcNewWnd.Right = lprcWindow.Right
            lprcNewWnd.Bottom = lprcWindow.Bottom
        End If
        Return True

    End Function

    ''' <summary>
    ''' Used for bottom-left drags. Top and right stay fixed, s_ptOld.X is the left edge and
    ''' s_ptOld.Y is the bottom edge.
    ''' </summary>
    Private Function DSW_TopRightBase(ByVal hdc As Integer, ByVal dwMessagePos As Point, ByRef lprcWindow As RECT, _
    ByRef lprcNewWnd As RECT, ByVal nDirection As Integer, ByVal nDrawFlag As Integer) As Boolean
        Dim lprcSizing As RECT
        Dim i As Integer
        For i = 0 To s_nDrawWidth
            If ((nDrawFlag And (1 << i)) <> 0) Then
                lprcSizing.Top = lprcWindow.Top
                lprcSizing.Left = s_ptOld.X
                lprcSizing.Bottom = lprcWindow.Top + 1
                lprcSizing.Right = lprcWindow.Right
                InvertRect(hdc, lprcSizing)
                lprcSizing.Top = lprcWindow.Top
                lprcSizing.Left = s_ptOld.X
                lprcSizing.Bottom = s_ptOld.Y
                lprcSizing.Right = s_ptOld.X + 1
                InvertRect(hdc, lprcSizing)
                lprcSizing.Top = lprcWindow.Top
                lprcSizing.Left = lprcWindow.Right
                lprcSizing.Bottom = s_ptOld.Y
                lprcSizing.Right = lprcWindow.Right - 1
                InvertRect(hdc, lprcSizing)
                lprcSizing.Top = s_ptOld.Y
                lprcSizing.Left = s_ptOld.X
                lprcSizing.Bottom = s_ptOld.Y - 1
                lprcSizing.Right = lprcWindow.Right
                InvertRect(hdc, lprcSizing)
            End If
            ' The left edge is kept at least s_nMinNumReg from the right edge and no further left
            ' than one pixel before the parent's client origin.
            s_ptOld.X = dwMessagePos.X
            If lprcWindow.Right - s_nMinNumReg < s_ptOld.X Then
                s_ptOld.X = lprcWindow.Right - s_nMinNumReg
            End If
            '20130220 Problem of ImageSend
            If s_ptOld.X <= Me.BoxWindowRECT.Left - Me.Location.X - 1 Then
                s_ptOld.X = Me.BoxWindowRECT.Left - Me.Location.X - 1
            End If
            ' 20130221 Size Changed
            s_ptOld.Y = dwMessagePos.Y

            ' The bottom edge is kept at least s_nMinNumReg below the top and at most origin +
            ' ImageBoxSize.Y - 1.
            If s_ptOld.Y < lprcWindow.Top + s_nMinNumReg Then
                s_ptOld.Y = lprcWindow.Top + s_nMinNumReg
            End If
            If s_ptOld.Y >= Me.BoxWindowRECT.Top - Me.Location.Y + _ImageBoxSize.Y - 1 Then
                s_ptOld.Y = Me.BoxWindowRECT.Top - Me.Location.Y + _ImageBoxSize.Y - 1
            End If

        Next


        If nDrawFlag = DS_DRAW_END Then
            lprcNewWnd.Top = lprcWindow.Top
            lprcNewWnd.Left = s_ptOld.X
            lprcNewWnd.Right = lprcWindow.Right
            lprcNewWnd.Bottom = s_ptOld.Y
        End If

        Return True
    End Function


    ''' <summary>
    ''' Maps a client point to a hit-test code: bands 6 pixels deep along each side, with corners
    ''' reaching 8 pixels along the edge. In a 100x50 client, (3,45) gives HTBOTTOMLEFT, (7,2) gives
    ''' HTTOPLEFT and (50,2) gives HTTOP.
    ''' </summary>
    Private Function HitTest(ByVal point As Point) As IntPtr
        If point.X < 6 Then
            If point.Y < 8 Then
                Return HTTOPLEFT
            ElseIf Me.ClientSize.Height - 1 - point.Y < 8 Then
                Return HTBOTTOMLEFT
            ElseIf point.Y >= 8 And Me.ClientSize.Height - 1 - point.Y >= 8 Then
                Return HTLEFT
            End If
        End If

        If Me.ClientSize.Width - 1 - point.X < 6 Then
            If point.Y < 8 Then
                Return HTTOPRIGHT
            ElseIf Me.ClientSize.Height - 1 - point.Y < 8 Then
                Return HTBOTTOMRIGHT
            ElseIf point.Y >= 8 And Me.ClientSize.Height - 1 - point.Y >= 8 Then
                Return HTRIGHT
            End If
        End If

        If point.Y < 6 Then
            If point.X < 8 Then
                Return HTTOPLEFT
            ElseIf Me.ClientSize.Width - 1 - point.X < 8 Then
                Return HTTOPRIGHT
            ElseIf point.X >= 8 And Me.ClientSize.Width - 1 - point.X >= 8 Then
                Return HTTOP
            End If
        End If

        If Me.ClientSize.Height - 1 - point.Y < 6 Then
            If point.X < 8 Then
                Return HTBOTTOMLEFT
            ElseIf Me.ClientSize.Width - 1 - point.X < 8 Then
                Return HTBOTTOMRIGHT
            ElseIf (point.X >= 8) And (Me.ClientSize.Width - 1 - point.X >= 8) Then
                Return HTBOTTOM
            End If
        End If

        ' Every band's three branches cover all of their cases, so a point in a band has already
        ' returned. Points reaching this line are interior and report HTCLIENT.
        If (point.X >= 6) And (point.Y >= 6) And (Me.ClientSize.Width - 1 - point.X >= 6) And (Me.ClientSize.Height - 1 - point.Y >= 6) Then
            Return HTCLIENT
        End If
    End Function

    ' Paint The Panels in Numbers, the Border is Draw by DrawSizingWindow Function
    Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(pe)

        Dim rectX, rectY As Integer
        ' Create a SolidBrush class.
        Dim g As Graphics = pe.Graphics
        Dim myBrush As Brush
        Dim alpha As Integer = 1
        Dim mycolor As Color = Color.Red
        ' Alpha 70 out of 255 paints a translucent red over whatever the transparent background
        ' shows. The brush is disposed right after the fill.
        myBrush = New SolidBrush(Drawing.Color.FromArgb(70, mycolor))

        rectX = Me.ClientSize.Width
        rectY = Me.ClientSize.Height

        ' Fill the rectangle with a solid SolidBrush.
        g.FillRectangle(myBrush, 0, 0, Me.Width, Me.Height)
        myBrush.Dispose()

    End Sub

#End Region

End Class
