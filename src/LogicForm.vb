' Shows a nonogram-style puzzle in one DataGridView. The top-left block of the grid is blank, the
' top rows and left columns hold the clue numbers from _NumData, and the remaining cells form the
' answer area. Setting NumData rebuilds the grid through init and Num2STRarray. From then on,
' every handler maps grid coordinates back into _NumData(0) or _NumData(1) by subtracting the left
' clue width _NumData(1).GetLength(1) or the top clue depth _NumData(0).GetLength(1). Edited clue
' cells are written back with Est set to NumEstimationLib.UserDefineCell, and answer cells accept
' only "/" marks. The solve menu item passes the clues and marks to a LogicANSNEW instance and
' paints its LogicANS result once LogicANSFinish arrives.
Option Strict On

Public Class LogicForm
    ''' <summary>
    ''' Raised from CurrentCellChanged with the column and row of the new current cell, in grid
    ''' coordinates that include the clue rows and columns.
    ''' </summary>
    Public Event CellChangeForm(ByVal sender As Object, ByVal e As CellEventArgs)

    'LogicForm

    'LogicSize:ロジックの一辺の大きさ
    'NumData:数字のデータ
    'NumData[0]:上部の数字
    'NumData[1]:左部の数字
    'NumDataの数字は左、上から

    'LogicANSData:解いたロジックのデータ

    Private _NumData As NumEstimate()(,)
    ''' <summary>
    ''' Side length in pixels of every grid cell, applied to column widths and row heights; FontSize
    ''' also divides it to size clue text. Starts at 15.
    ''' </summary>
    Private _LogicSize As Integer = 15
    ''' <summary>
    ''' Floor for LogicSize, and the MinimumWidth and MinimumHeight given to each column and to the
    ''' row template, so shrinking never goes below 5 pixels.
    ''' </summary>
    Private Const LogicMinSize As Integer = 5

    ''' <summary>
    ''' Declared WithEvents so LogicANS_LogicANSFinish stays attached whenever a new solver instance
    ''' is assigned here. Its own LogicANSFlag member is an integer result code, unlike this form's
    ''' Boolean of the same name.
    ''' </summary>
    WithEvents LogicANSNEW As WindowsApplication1.LogicANSNEW
    ''' <summary>
    ''' True once a solver result is stored in LogicANSData; CellPainting then draws answer cells
    ''' from that array instead of from their "/" text. Cleared by 解答領域のクリアToolStripMenuItem_Click.
    ''' </summary>
    Private LogicANSFlag As Boolean = False
    ''' <summary>
    ''' Solver output indexed (puzzle row, puzzle column); CellPainting draws code 2 as black, 1 as
    ''' a diagonal line and 3 as red, and leaves any other value plain.
    ''' </summary>
    Private LogicANSData(,) As Integer
    ''' <summary>
    ''' Only stored and returned through ChangeFlag; nothing else in this class sets or reads it.
    ''' </summary>
    Private _ChangeFlag As Boolean = False
    Private _EstimationFlag As Boolean = False

    Public isCancel As Boolean = False

    ''' <summary>
    ''' Raised by 数字解析結果の修正ToolStripMenuItem_Click with Nothing for both sender and arguments, so
    ''' handlers cannot rely on either.
    ''' </summary>
    Public Event NumEstInfoShow As EventHandler

    ''' <summary>
    ''' i picks the threshold: 0 gives ReliabilityLow, 1 ReliabilityMid, 2 ReliabilityHigh and 3
    ''' UserDefineCell. Any other value leaves th at its default of 0.0.
    ''' </summary>
    Public Sub NextCellView(ByRef i As Integer)
        ' An unmapped i leaves th at 0.0, so GetNextCell then accepts any clue whose Est is zero
        ' or more.
        Dim th As Double

        If i = 0 Then
            th = NumEstimationLib.ReliabilityLow
        ElseIf i = 1 Then
            th = NumEstimationLib.ReliabilityMid
        ElseIf i = 2 Then
            th = NumEstimationLib.ReliabilityHigh
        ElseIf i = 3 Then
            th = NumEstimationLib.UserDefineCell
        End If

        ' GetNextCell falls off its end without a Return when no clue passes th, which yields the
        ' default Point (0,0), the top-left blank corner cell.
        Dim n As Point = GetNextCell(th)

        ' Item takes (column, row), so Point.X is the grid column and Point.Y the grid row.
        DoubleBufferDGV1.CurrentCell = DoubleBufferDGV1.Item(n.X, n.Y)

    End Sub

    ''' <summary>
    ''' Mirror of NextCellView: i maps to the same four thresholds, any other value leaves th at
    ''' 0.0, and the selection moves to the previous matching clue found by GetBeforeCell.
    ''' </summary>
    Public Sub BeforeCellView(ByRef i As Integer)
        Dim th As Double

        If i = 0 Then
            th = NumEstimationLib.ReliabilityLow
        ElseIf i = 1 Then
            th = NumEstimationLib.ReliabilityMid
        ElseIf i = 2 Then
            th = NumEstimationLib.ReliabilityHigh
        ElseIf i = 3 Then
            th = NumEstimationLib.UserDefineCell
        End If

        Dim n As Point = GetBeforeCell(th)

        DoubleBufferDGV1.CurrentCell = DoubleBufferDGV1.Item(n.X, n.Y)
    End Sub

    ''' <summary>
    ''' Reads and writes the number in the current cell. The getter fills only Num, leaving Est at
    ''' its default of zero, and converts the cell text with CInt.
    ''' </summary>
    Public Property CurrentCellNum() As NumEstimate
        Get
            Dim r As NumEstimate

            r.Num = CInt(DoubleBufferDGV1.CurrentCell.Value)

            Return r
        End Get
        Set(ByVal value As NumEstimate)
            ' The cell text changes wherever the current cell is; only the two branches below also
            ' store the value into a clue array.
            DoubleBufferDGV1.CurrentCell.Value = value.Num.ToString()

            ' Top clue area: the grid column minus the left clue width gives the puzzle column,
            ' and the grid row is the clue depth. With a left width of 4, grid cell (6,1) stores
            ' into _NumData(0)(2,1).
            If DoubleBufferDGV1.CurrentCell.ColumnIndex >= _NumData(1).GetLength(1) AndAlso DoubleBufferDGV1.CurrentCell.RowIndex < _NumData(0).GetLength(1) Then
                _NumData(0)(DoubleBufferDGV1.CurrentCell.ColumnIndex - _NumData(1).GetLength(1), DoubleBufferDGV1.CurrentCell.RowIndex) = value
            End If
            ' Left clue area: the grid row minus the top clue depth gives the puzzle row, and the
            ' grid column is the clue position. With a top depth of 3, grid cell (1,5) stores into
            ' _NumData(1)(2,1). Corner and answer cells match neither branch.
            If DoubleBufferDGV1.CurrentCell.ColumnIndex < _NumData(1).GetLength(1) AndAlso DoubleBufferDGV1.CurrentCell.RowIndex >= _NumData(0).GetLength(1) Then
                _NumData(1)(DoubleBufferDGV1.CurrentCell.RowIndex - _NumData(0).GetLength(1), DoubleBufferDGV1.CurrentCell.ColumnIndex) = value
            End If

        End Set
    End Property

    Public Property NumData() As NumEstimate()(,)
        Get
            Return _NumData
        End Get
        Set(ByVal Value As NumEstimate()(,))
            _NumData = Value
            ' Assigning Nothing stores the null but leaves the existing grid columns and rows
            ' untouched.
            If Not (Value Is Nothing) Then
                init()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Write-only: the value is kept in _EstimationFlag and enables or disables both estimation
    ''' menu items together.
    ''' </summary>
    Public WriteOnly Property EstimationFlag() As Boolean
        Set(ByVal value As Boolean)
            _EstimationFlag = value
            判定の信頼度ToolStripMenuItem.Enabled = value
            数字解析結果の修正ToolStripMenuItem.Enabled = value
        End Set
    End Property

    Public Property ChangeFlag() As Boolean
        Get
            Return _ChangeFlag
        End Get
        Set(ByVal value As Boolean)
            _ChangeFlag = value
        End Set
    End Property

    Public Property LogicSize() As Integer
        Get
            Return _LogicSize
        End Get
        Set(ByVal value As Integer)
            ' Values below the minimum are clamped, so 縮小 at 5 tries 4 and stores 5. This branch
            ' only stores the value; existing columns and rows are resized only in the Else
            ' branch.
            If value < LogicMinSize Then
                _LogicSize = LogicMinSize
            Else
                _LogicSize = value
                ' Resizes every existing column and row; the RowTemplate height set in init only
                ' affects rows created later.
                For i As Integer = 0 To DoubleBufferDGV1.ColumnCount - 1
                    DoubleBufferDGV1.Columns(i).Width = _LogicSize
                Next

                For i As Integer = 0 To DoubleBufferDGV1.RowCount - 1
                    DoubleBufferDGV1.Rows(i).Height = _LogicSize
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the whole grid from _NumData as W + C columns and H + R rows. W is the left clue
    ''' width _NumData(1).GetLength(1), C the puzzle column count _NumData(0).GetLength(0), H the
    ''' top clue depth _NumData(0).GetLength(1) and R the puzzle row count _NumData(1).GetLength(0).
    ''' </summary>
    Private Sub init()
        ' Old columns go first so that a puzzle of another size starts from an empty layout.
        DoubleBufferDGV1.Columns.Clear()

        DoubleBufferDGV1.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        DoubleBufferDGV1.DefaultCellStyle.Padding = New Padding(0)
        DoubleBufferDGV1.RowTemplate.Height = _LogicSize
        DoubleBufferDGV1.RowTemplate.MinimumHeight = LogicMinSize

        ' Array length is C + W; with 10 puzzle columns and 4 left clue columns this creates 14
        ' columns named "0" to "13".
        Dim c(_NumData(0).GetLength(0) + _NumData(1).GetLength(1) - 1) As DataGridViewColumn
        For i As Integer = 0 To c.Length - 1
            Dim clm As New DataGridViewTextBoxColumn()
            clm.Name = i.ToString()
            clm.Width = _LogicSize
            clm.MinimumWidth = LogicMinSize
            c(i) = clm
        Next
        DoubleBufferDGV1.Columns.AddRange(c)

        'DoubleBufferDGV1の行を作成する
        Dim r()() As String
        ' Each string array is one full grid row, so Rows.Add fills every column of that row at
        ' once.
        r = Num2STRarray(_NumData)

        For i As Integer = 0 To r.Length - 1
            DoubleBufferDGV1.Rows.Add(r(i))
        Next

        '上部の数字の推定確率設定
        For j As Integer = 0 To _NumData(0).GetLength(1) - 1
            ' Only non-zero top clues get a tooltip with Est to two decimals; blank clue slots get
            ' none. Whether tooltips show is switched in 判定の信頼度ToolStripMenuItem_CheckedChanged.
            For i As Integer = 0 To _NumData(0).GetLength(0) - 1
                If (_NumData(0)(i, j).Num <> 0) Then
                    Dim x As DataGridViewCell = DoubleBufferDGV1.Item(i + _NumData(1).GetLength(1), j)
                    x.ToolTipText = _NumData(0)(i, j).Est.ToString("0.00")
                End If
            Next
        Next

        '左部の数字の推定確率設定
        For j As Integer = 0 To _NumData(1).GetLength(0) - 1
            For i As Integer = 0 To _NumData(1).GetLength(1) - 1
                If (_NumData(1)(j, i).Num <> 0) Then
                    Dim x As DataGridViewCell = DoubleBufferDGV1.Item(i, j + _NumData(0).GetLength(1))
                    x.ToolTipText = _NumData(1)(j, i).Est.ToString("0.00")
                End If
            Next
        Next

        ' Starts the selection on the first top clue cell, row 0 of the first puzzle column, which
        ' raises CurrentCellChanged and so CellChangeForm when the cell changes.
        DoubleBufferDGV1.CurrentCell = DoubleBufferDGV1.Item(_NumData(1).GetLength(1), 0)
    End Sub

    ''' <summary>
    ''' Builds H + R rows of C + W strings. Top rows leave their first W entries Nothing and put
    ''' _NumData(0)(i, j) at index W + i. Left rows put _NumData(1)(i, j) at index j and leave the
    ''' answer entries Nothing. Sizes are read partly from Num and partly from _NumData, which agree
    ''' because init passes _NumData.
    ''' </summary>
    Private Function Num2STRarray(ByRef Num As NumEstimate()(,)) As String()()
        Dim r(Num(0).GetLength(1) + Num(1).GetLength(0) - 1)() As String

        '上部
        For j As Integer = 0 To Num(0).GetLength(1) - 1
            Dim cr((_NumData(0).GetLength(0) + Num(1).GetLength(1) - 1)) As String

            For i As Integer = 0 To Num(0).GetLength(0) - 1
                cr(_NumData(1).GetLength(1) + i) = Num2Str(Num(0)(i, j).Num)
            Next

            r(j) = cr
        Next

        '左部
        For i As Integer = 0 To Num(1).GetLength(0) - 1
            Dim cr((_NumData(0).GetLength(0) + Num(1).GetLength(1) - 1)) As String

            For j As Integer = 0 To Num(1).GetLength(1) - 1
                cr(j) = Num2Str(Num(1)(i, j).Num)
            Next

            r(Num(0).GetLength(1) + i) = cr
        Next

        Return r
    End Function

    ''' <summary>
    ''' Zero marks an empty clue slot and is shown as a blank cell; CellParsing turns a typed 0 back
    ''' into a blank the same way.
    ''' </summary>
    Private Function Num2Str(ByRef i As Integer) As String
        If (i <> 0) Then
            Return i.ToString()
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns a font size in points for text of dig characters so that it fits the cell. One
    ''' character gets half the cell size, and longer text gets the cell size divided by its length,
    ''' never below 1. With LogicSize 15, "3" gives CInt(7.5) = 8 by rounding to even, and "12"
    ''' gives Floor(7.5) = 7.
    ''' </summary>
    Private Function FontSize(ByRef dig As Integer) As Integer
        Dim r As Integer
        ' An empty clue string has length 0; the size does not matter then, but it must stay
        ' positive for the Font constructor.
        If (dig = 0) Then
            r = 1
        ElseIf (dig = 1) Then
            r = CInt(_LogicSize / 2)
        Else
            r = CInt(Math.Floor(_LogicSize / dig))
        End If

        If (r <= 0) Then r = 1

        Return r
    End Function

    ''' <summary>
    ''' Cancels editing only in the blank top-left corner block; clue and answer cells stay
    ''' editable.
    ''' </summary>
    Private Sub DoubleBufferDGV1_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles DoubleBufferDGV1.CellBeginEdit
        If e.ColumnIndex < _NumData(1).GetLength(1) AndAlso e.RowIndex < _NumData(0).GetLength(1) Then
            e.Cancel = True
        End If
    End Sub


    ''' <summary>
    ''' Paints every cell by hand and sets e.Handled, so the grid's own drawing never runs. Each
    ''' part handled here (background, border, content) is removed from parts, and the closing
    ''' e.Paint draws only what remains.
    ''' </summary>
    Private Sub DoubleBufferDGV1_CellPainting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles DoubleBufferDGV1.CellPainting
        Dim parts As DataGridViewPaintParts = e.PaintParts

        '背景(Background)の描画
        If (e.PaintParts And DataGridViewPaintParts.Background) = DataGridViewPaintParts.Background Then
            Dim backPaintParts As DataGridViewPaintParts = e.PaintParts And DataGridViewPaintParts.Background
            ' The default background is drawn first so that the overlays below paint on top of it.
            e.Paint(e.ClipBounds, backPaintParts)

            ' Solver result in answer cells; the grid indices are shifted by H and W to reach
            ' LogicANSData(puzzle row, puzzle column).
            If (LogicANSFlag) AndAlso (e.ColumnIndex >= _NumData(1).GetLength(1)) AndAlso (e.RowIndex >= _NumData(0).GetLength(1)) Then
                If LogicANSData(e.RowIndex - _NumData(0).GetLength(1), e.ColumnIndex - _NumData(1).GetLength(1)) = 2 Then
                    e.Graphics.FillRectangle(Brushes.Black, e.CellBounds)
                ElseIf LogicANSData(e.RowIndex - _NumData(0).GetLength(1), e.ColumnIndex - _NumData(1).GetLength(1)) = 1 Then
                    e.Graphics.DrawLine(Pens.Black, e.CellBounds.Left, e.CellBounds.Bottom, e.CellBounds.Right, e.CellBounds.Top)
                ElseIf LogicANSData(e.RowIndex - _NumData(0).GetLength(1), e.ColumnIndex - _NumData(1).GetLength(1)) = 3 Then
                    e.Graphics.FillRectangle(Brushes.Red, e.CellBounds)
                End If
            End If

            ' Without a solver result, an answer cell holding "/" is drawn as a diagonal line,
            ' because ContentForeground is never drawn for answer cells below.
            If (LogicANSFlag = False) AndAlso (e.ColumnIndex >= _NumData(1).GetLength(1)) AndAlso (e.RowIndex >= _NumData(0).GetLength(1)) Then
                If Not IsNothing(e.Value) Then
                    If e.Value.ToString() = "/" Then
                        e.Graphics.DrawLine(Pens.Black, e.CellBounds.Left, e.CellBounds.Bottom, e.CellBounds.Right, e.CellBounds.Top)
                    End If
                End If
            End If

            '数字の推定信頼性を表示
            If (判定の信頼度ToolStripMenuItem.Checked = True) AndAlso (e.ColumnIndex >= _NumData(1).GetLength(1)) AndAlso (e.RowIndex < _NumData(0).GetLength(1)) Then
                ' The three tests run in order and the first match wins: Est at or above
                ' ReliabilityLow is red, otherwise at or above ReliabilityMid is yellow, otherwise
                ' exactly UserDefineCell is sky blue. A cell that matches none keeps the plain
                ' background.
                If _NumData(0)(e.ColumnIndex - _NumData(1).GetLength(1), e.RowIndex).Est >= NumEstimationLib.ReliabilityLow Then
                    e.Graphics.FillRectangle(Brushes.Red, e.CellBounds)
                ElseIf _NumData(0)(e.ColumnIndex - _NumData(1).GetLength(1), e.RowIndex).Est >= NumEstimationLib.ReliabilityMid Then
                    e.Graphics.FillRectangle(Brushes.Yellow, e.CellBounds)
                ElseIf _NumData(0)(e.ColumnIndex - _NumData(1).GetLength(1), e.RowIndex).Est = NumEstimationLib.UserDefineCell Then
                    e.Graphics.FillRectangle(Brushes.SkyBlue, e.CellBounds)
                End If
            End If

            If (判定の信頼度ToolStripMenuItem.Checked = True) AndAlso (e.ColumnIndex < _NumData(1).GetLength(1)) AndAlso (e.RowIndex >= _NumData(0).GetLength(1)) Then
                ' Same colour rules for left clue cells, read from _NumData(1)(puzzle row, clue
                ' position).
                If _NumData(1)(e.RowIndex - _NumData(0).GetLength(1), e.ColumnIndex).Est >= NumEstimationLib.ReliabilityLow Then
                    e.Graphics.FillRectangle(Brushes.Red, e.CellBounds)
                ElseIf _NumData(1)(e.RowIndex - _NumData(0).GetLength(1), e.ColumnIndex).Est >= NumEstimationLib.ReliabilityMid Then
                    e.Graphics.FillRectangle(Brushes.Yellow, e.CellBounds)
                ElseIf _NumData(1)(e.RowIndex - _NumData(0).GetLength(1), e.ColumnIndex).Est = NumEstimationLib.UserDefineCell Then
                    e.Graphics.FillRectangle(Brushes.SkyBlue, e.CellBounds)
                End If
            End If

            ' Selected cells get a translucent navy wash (alpha 100 of 255) over whatever was
            ' painted, so the colours beneath stay visible.
            If ((e.PaintParts And DataGridViewPaintParts.SelectionBackground) = DataGridViewPaintParts.SelectionBackground) AndAlso ((e.State And DataGridViewElementStates.Selected) = DataGridViewElementStates.Selected) Then
                Dim b As New SolidBrush(Color.FromArgb(100, 0, 0, 128))
                e.Graphics.FillRectangle(b, e.CellBounds)
                ' The brush is disposed at once because this code runs for every painted cell.
                b.Dispose()
            End If

            ' Background has been handled here, so the closing e.Paint must not repaint it over
            ' the overlays.
            parts = parts And Not DataGridViewPaintParts.Background
        End If

        '境界(Border)の描画
        If (e.PaintParts And DataGridViewPaintParts.Border) = DataGridViewPaintParts.Border Then
            '数字と解答領域の境界
            If (e.ColumnIndex >= _NumData(1).GetLength(1)) AndAlso (e.RowIndex < _NumData(0).GetLength(1)) Then
                ' Dashed line along the top of each top clue cell separates the stacked clue
                ' numbers.
                Using p As New Pen(Color.Black, 1.0F)
                    p.DashStyle = Drawing2D.DashStyle.Dash
                    e.Graphics.DrawLine(p, e.CellBounds.Left, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Top)
                End Using
            End If

            '太い境界線を描く(横)
            If ((e.RowIndex - _NumData(0).GetLength(1) + 1) Mod 5 = 0) AndAlso e.RowIndex >= _NumData(0).GetLength(1) - 1 Then
                ' Reached for the last clue row and for every fifth puzzle row. With H = 3, row 2
                ' gives (2 - 3 + 1) Mod 5 = 0 and draws the line under the clue block, and row 7
                ' gives 5 Mod 5 = 0. With H = 6, row 0 gives -5 Mod 5 = 0 but fails the second
                ' test.
                Using p As New Pen(Color.Black, 1.0F)
                    e.Graphics.DrawLine(p, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                End Using
            End If
            ' Every row from the first puzzle row on gets a plain top line. Next to the bottom
            ' line drawn above, each fifth boundary ends up two pixels thick.
            If e.RowIndex >= _NumData(0).GetLength(1) Then
                Using p As New Pen(Color.Black, 1.0F)
                    e.Graphics.DrawLine(p, e.CellBounds.Left, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Top)
                End Using
            End If

            '最後の行の時は、一番下に太い境界線を描く
            If e.RowIndex = DoubleBufferDGV1.RowCount - 1 Then
                ' A 2-pixel pen closes the grid along the bottom of the last row.
                Using p As New Pen(Color.Black, 2.0F)
                    e.Graphics.DrawLine(p, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right, e.CellBounds.Bottom - 1)
                End Using
            End If

            '数字と解答領域の境界
            If (e.ColumnIndex < _NumData(1).GetLength(1)) AndAlso (e.RowIndex >= _NumData(0).GetLength(1)) Then
                ' Dashed line at the left of each left clue cell separates the clue numbers in a
                ' row.
                Using p As New Pen(Color.Black, 1.0F)
                    p.DashStyle = Drawing2D.DashStyle.Dash
                    e.Graphics.DrawLine(p, e.CellBounds.Left, e.CellBounds.Top, e.CellBounds.Left, e.CellBounds.Bottom - 1)
                End Using
            End If

            '太い境界線を描く(縦)
            If ((e.ColumnIndex - _NumData(1).GetLength(1) + 1) Mod 5 = 0) AndAlso e.ColumnIndex >= _NumData(1).GetLength(1) - 1 Then
                ' Vertical counterpart of the row rule: the last left clue column and every fifth
                ' puzzle column get a line at their right edge, with W in place of H.
                Using p As New Pen(Color.Black, 1.0F)
                    e.Graphics.DrawLine(p, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                End Using
            End If
            ' Plain left line for every column from the first puzzle column on.
            If e.ColumnIndex >= _NumData(1).GetLength(1) Then
                Using p As New Pen(Color.Black, 1.0F)
                    e.Graphics.DrawLine(p, e.CellBounds.Left, e.CellBounds.Top, e.CellBounds.Left, e.CellBounds.Bottom - 1)
                End Using
            End If

            '最後の列の時は、一番右に太い境界線を描く
            If e.ColumnIndex = DoubleBufferDGV1.ColumnCount - 1 Then
                ' A 2-pixel pen closes the grid along the right of the last column.
                Using p As New Pen(Color.Black, 2.0F)
                    e.Graphics.DrawLine(p, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)
                End Using
            End If

            ' The grid's own border lines are never drawn, so only the lines drawn above appear.
            parts = parts And Not DataGridViewPaintParts.Border
        End If

        '内容(ContentForeground)の描画
        If (e.PaintParts And DataGridViewPaintParts.ContentForeground) = DataGridViewPaintParts.ContentForeground Then
            ' White text on selected cells keeps it readable on the navy wash.
            Dim d As Color = Color.Black
            If ((e.State And DataGridViewElementStates.Selected) = DataGridViewElementStates.Selected) Then
                d = Color.White
            Else
                d = Color.Black
            End If

            ' Only clue cells draw text; answer and corner cells never do, so a "/" shows only as
            ' the diagonal line drawn earlier. init, CellParsing and CurrentCellNum store strings
            ' in clue cells, blank for zero.
            If e.ColumnIndex >= _NumData(1).GetLength(1) AndAlso e.RowIndex < _NumData(0).GetLength(1) Then
                Dim s As String = e.Value.ToString()

                Using form As New StringFormat()
                    ' Font size shrinks with the number of digits so that longer clues still fit;
                    ' see FontSize.
                    Using font = New Font("Arial", FontSize(s.Length))
                        form.LineAlignment = StringAlignment.Center
                        form.Alignment = StringAlignment.Center

                        Using b As New SolidBrush(d)
                            e.Graphics.DrawString(s, font, b, e.CellBounds, form)
                        End Using
                    End Using
                End Using
            End If

            ' Same text drawing for left clue cells.
            If e.ColumnIndex < _NumData(1).GetLength(1) AndAlso e.RowIndex >= _NumData(0).GetLength(1) Then
                Dim s As String = e.Value.ToString()

                Using form As New StringFormat()
                    Using font = New Font("Arial", FontSize(s.Length))
                        form.LineAlignment = StringAlignment.Center
                        form.Alignment = StringAlignment.Center

                        Using b As New SolidBrush(d)
                            e.Graphics.DrawString(s, font, b, e.CellBounds, form)
                        End Using
                    End Using
                End Using
            End If

            parts = parts And Not DataGridViewPaintParts.ContentForeground
        End If

        '描画されていない部分は、e.Paintで実行してくれます
        e.Paint(e.ClipBounds, parts)

        ' Handled stops the grid from painting the cell again over this work.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Normalizes typed text before it is stored. In corner and answer cells only the first
    ''' character is kept, so "//" becomes "/". In clue cells the text is turned into a number that
    ''' is also written to _NumData.
    ''' </summary>
    Private Sub DoubleBufferDGV1_CellParsing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellParsingEventArgs) Handles DoubleBufferDGV1.CellParsing
        If ((((DoubleBufferDGV1.CurrentCell.ColumnIndex < _NumData(1).GetLength(1)) AndAlso (DoubleBufferDGV1.CurrentCell.RowIndex < _NumData(0).GetLength(1))) OrElse ((DoubleBufferDGV1.CurrentCell.ColumnIndex >= _NumData(1).GetLength(1)) AndAlso (DoubleBufferDGV1.CurrentCell.RowIndex >= _NumData(0).GetLength(1))))) Then
            '答えのテキストボックス
            If e.Value.ToString().Length > 1 Then
                e.Value = e.Value.ToString().Chars(0)
                e.ParsingApplied = True
            End If
        Else
            '数字
            Dim i As Integer
            ' Empty text, or any value equal to 0 such as "00", becomes a blank cell with Num 0.
            ' Otherwise the number is rewritten, so "007" is stored as "7".
            If e.Value.ToString() = "" OrElse CInt(e.Value) = 0 Then
                e.Value = ""
                i = 0
            Else
                i = CInt(e.Value)
                e.Value = i.ToString()
            End If
            e.ParsingApplied = True

            '上の数字が変更された時の処理
            If e.ColumnIndex >= _NumData(1).GetLength(1) AndAlso e.RowIndex < _NumData(0).GetLength(1) Then
                ' A hand edit sets Est to UserDefineCell. The cell is then painted sky blue, its
                ' tooltip shows "--", and the next/previous search finds it only with that threshold.
                _NumData(0)(e.ColumnIndex - _NumData(1).GetLength(1), e.RowIndex).Num = i
                _NumData(0)(e.ColumnIndex - _NumData(1).GetLength(1), e.RowIndex).Est = NumEstimationLib.UserDefineCell
                Me.DoubleBufferDGV1.Item(e.ColumnIndex, e.RowIndex).ToolTipText = "--"
            End If

            '左の数字が変更された時の処理
            If e.ColumnIndex < _NumData(1).GetLength(1) AndAlso e.RowIndex >= _NumData(0).GetLength(1) Then
                ' Left clue edits are stored at _NumData(1)(grid row - H, grid column) with the
                ' same UserDefineCell mark and tooltip.
                _NumData(1)(e.RowIndex - _NumData(0).GetLength(1), e.ColumnIndex).Num = i
                _NumData(1)(e.RowIndex - _NumData(0).GetLength(1), e.ColumnIndex).Est = NumEstimationLib.UserDefineCell
                Me.DoubleBufferDGV1.Item(e.ColumnIndex, e.RowIndex).ToolTipText = "--"
            End If
        End If
    End Sub

    Private Sub DoubleBufferDGV1_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DoubleBufferDGV1.CurrentCellChanged
        ' CellChangeFormEvent is the delegate field VB generates for CellChangeForm; the check
        ' skips building the arguments when nobody listens.
        ' Columns being rebuilt leave no current cell, and there is nothing to report then.
        If Object.Equals(CellChangeFormEvent, Nothing) = False AndAlso DoubleBufferDGV1.CurrentCell IsNot Nothing Then
            Dim ep As New CellEventArgs()
            ep.ColumnIndex = DoubleBufferDGV1.CurrentCell.ColumnIndex
            ep.RowIndex = DoubleBufferDGV1.CurrentCell.RowIndex

            RaiseEvent CellChangeForm(Me, ep)
        End If
    End Sub

    ''' <summary>
    ''' Solves the current puzzle in a new LogicANSNEW instance. The previous solver is disposed
    ''' first, and the context menu stays disabled until LogicANS_LogicANSFinish enables it again.
    ''' </summary>
    Public Sub ロジックを解くToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ロジックを解くToolStripMenuItem.Click
        'イラストロジックを解く
        If Not (IsNothing(LogicANSNEW)) Then LogicANSNEW.Dispose()

        Dim j As Integer
        Dim i As Integer
        ' NotTable is R by C, indexed (puzzle row, puzzle column), unlike _NumData(0), which puts
        ' the column first. It holds 1 where the user marked an answer cell with "/", and 0
        ' everywhere else.
        Dim NotTable(_NumData(1).GetLength(0) - 1, _NumData(0).GetLength(0) - 1) As Integer
        For j = 0 To _NumData(1).GetLength(0) - 1
            For i = 0 To _NumData(0).GetLength(0) - 1
                ' IsNothing guards answer cells that hold Nothing, as left by init or by 解答領域のクリア.
                If Not (IsNothing(Me.DoubleBufferDGV1.Item(i + _NumData(1).GetLength(1), j + _NumData(0).GetLength(1)).Value)) AndAlso Me.DoubleBufferDGV1.Item(i + _NumData(1).GetLength(1), j + _NumData(0).GetLength(1)).Value.ToString() = "/" Then
                    NotTable(j, i) = 1
                End If
            Next
        Next

        ' The solver receives _NumData and NotTable, and Start begins solving; results come back
        ' through the LogicANSFinish event.
        LogicANSNEW = New LogicANSNEW
        LogicANSNEW.NumData = _NumData
        LogicANSNEW.NotTable = NotTable
        LogicANSNEW.Start()

        Me.ContextMenuStrip1.Enabled = False
    End Sub

    ''' <summary>
    ''' Handles the solver's result code. Code 5 reports that the top and left sums, CountSum(0) and
    ''' CountSum(1), differ; 3 reports no solution; 4 reports several solutions after showing one.
    ''' Every code except 3, including 5, stores LogicANS and repaints.
    ''' </summary>
    Private Sub LogicANS_LogicANSFinish(ByVal sender As Object, ByVal e As System.EventArgs) Handles LogicANSNEW.LogicANSFinish
        ' Enabled again before any message is shown, so the menu works whatever the outcome.
        Me.ContextMenuStrip1.Enabled = True
        If (LogicANSNEW.LogicANSFlag = 5) Then
            Dim cs() As Integer = LogicANSNEW.CountSum
            MessageBox.Show("上部と左部の数字の合計が合っていません。" & vbCrLf & _
                            "もう一度確かめてください。" & vbCrLf & _
                            "上部の合計：" & cs(0).ToString() & "　左部の合計：" & cs(1).ToString(), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        If (LogicANSNEW.LogicANSFlag = 3) Then
            MessageBox.Show("解がありません", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Exits before LogicANSData and LogicANSFlag change, so the answer display that
            ' existed before stays.
            Exit Sub
        End If

        LogicANSData = LogicANSNEW.LogicANS
        ' Switches CellPainting to draw answer cells from LogicANSData; Invalidate forces that
        ' repaint.
        LogicANSFlag = True
        Me.DoubleBufferDGV1.Invalidate()

        If (LogicANSNEW.LogicANSFlag = 4) Then
            MessageBox.Show("解が複数あります。", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Each click grows the cells by one pixel through LogicSize, which also resizes existing
    ''' columns and rows.
    ''' </summary>
    Public Sub 拡大ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 拡大ToolStripMenuItem.Click
        Me.LogicSize += 1
    End Sub

    ''' <summary>
    ''' Shrinks the cells by one pixel; LogicSize clamps the result at LogicMinSize.
    ''' </summary>
    Public Sub 縮小ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 縮小ToolStripMenuItem.Click
        Me.LogicSize -= 1
    End Sub

    ''' <summary>
    ''' Sets the input filters on the text box used to edit the current cell. The editing control
    ''' can be reused from cell to cell, so both kinds of handler are removed before one is added. A
    ''' box then never keeps the other mode's filters or gets the same handler twice, and removing a
    ''' handler that is not attached does nothing.
    ''' </summary>
    Private Sub DoubleBufferDGV1_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles DoubleBufferDGV1.EditingControlShowing
        ' Every column is a DataGridViewTextBoxColumn, whose editing control derives from TextBox,
        ' so the cast holds.
        Dim txt As TextBox = CType(e.Control, TextBox)

        ' Corner and answer cells take "/" marks and clue cells take digits; CellParsing uses the
        ' same area test.
        If ((((DoubleBufferDGV1.CurrentCell.ColumnIndex < _NumData(1).GetLength(1)) AndAlso (DoubleBufferDGV1.CurrentCell.RowIndex < _NumData(0).GetLength(1))) OrElse ((DoubleBufferDGV1.CurrentCell.ColumnIndex >= _NumData(1).GetLength(1)) AndAlso (DoubleBufferDGV1.CurrentCell.RowIndex >= _NumData(0).GetLength(1))))) Then
            '答えの時の入力制限
            RemoveHandler txt.KeyPress, AddressOf TextBox_KeyPress_Num
            RemoveHandler txt.KeyPress, AddressOf TextBox_KeyPress_ANS
            AddHandler txt.KeyPress, AddressOf TextBox_KeyPress_ANS

            RemoveHandler txt.TextChanged, AddressOf TextBox_TextChanged_Num
            RemoveHandler txt.TextChanged, AddressOf TextBox_TextChanged_ANS
            AddHandler txt.TextChanged, AddressOf TextBox_TextChanged_ANS
            Exit Sub
        Else
            '数字の時の入力制限
            RemoveHandler txt.KeyPress, AddressOf TextBox_KeyPress_ANS
            RemoveHandler txt.KeyPress, AddressOf TextBox_KeyPress_Num
            AddHandler txt.KeyPress, AddressOf TextBox_KeyPress_Num

            RemoveHandler txt.TextChanged, AddressOf TextBox_TextChanged_ANS
            RemoveHandler txt.TextChanged, AddressOf TextBox_TextChanged_Num
            AddHandler txt.TextChanged, AddressOf TextBox_TextChanged_Num
        End If
    End Sub

    ''' <summary>
    ''' Strips everything except digits from the edit text, then rewrites it with StrConv Narrow.
    ''' Char.IsDigit also accepts full-width digits, so the narrowing step matters even when nothing
    ''' was removed.
    ''' </summary>
    Private Sub TextBox_TextChanged_Num(ByVal sender As Object, ByVal e As EventArgs)
        Dim newText As New System.Text.StringBuilder(Me.Text.Length)
        Dim tb = CType(sender, TextBox)
        For Each c As Char In tb.Text
            If Char.IsDigit(c) Then newText.Append(c)
        Next

        ' Rewrites only when something was dropped or CalcLib.IsZenkaku reports true. Setting
        ' tb.Text raises TextChanged again, and that call sees only digits, so it rewrites again
        ' only if IsZenkaku still reports true.
        If tb.TextLength <> newText.Length Or CalcLib.IsZenkaku(newText.ToString()) Then
            ' The selection is saved because assigning Text resets it.
            Dim tempSelectionStart = tb.SelectionStart
            Dim tempSelectionLength = tb.SelectionLength

            tb.Text = StrConv(newText.ToString(), VbStrConv.Narrow)

            If tempSelectionStart >= 0 And tempSelectionLength >= 0 Then
                tb.SelectionStart = tempSelectionStart
                tb.SelectionLength = tempSelectionLength
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reduces the edit text to a single "/" if it contains an ASCII or full-width slash anywhere,
    ''' and to empty text otherwise, so text from any source ends as a valid mark or nothing.
    ''' </summary>
    Private Sub TextBox_TextChanged_ANS(ByVal sender As Object, ByVal e As EventArgs)
        Dim newText As New System.Text.StringBuilder(Me.Text.Length)
        Dim tb = CType(sender, TextBox)
        For Each c As Char In tb.Text
            If (c = "/"c) OrElse (c = CChar("／")) Then
                tb.Text = "/"
                Exit Sub
            End If
        Next

        tb.Text = ""
    End Sub

    ''' <summary>
    ''' Blocks typed keys that are neither digits nor control characters. Control characters such as
    ''' Backspace and Ctrl+V pass, so pasted text is filtered by TextBox_TextChanged_Num instead.
    ''' </summary>
    Private Sub TextBox_KeyPress_Num(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Not (Char.IsDigit(e.KeyChar) Or Char.IsControl(e.KeyChar)) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Lets only "/" and control characters through as typed keys; a full-width slash is accepted
    ''' only through TextBox_TextChanged_ANS.
    ''' </summary>
    Private Sub TextBox_KeyPress_ANS(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Not (e.KeyChar = "/"c Or Char.IsControl(e.KeyChar)) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Repaints so that CellPainting adds or drops the reliability colours, and shows the Est
    ''' tooltips only while the item is checked.
    ''' </summary>
    Private Sub 判定の信頼度ToolStripMenuItem_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 判定の信頼度ToolStripMenuItem.CheckedChanged
        Me.DoubleBufferDGV1.Invalidate()
        Me.DoubleBufferDGV1.ShowCellToolTips = Me.判定の信頼度ToolStripMenuItem.Checked
    End Sub

    ''' <summary>
    ''' Empties every answer cell (rows H to H + R - 1, columns W to W + C - 1) and drops the solver
    ''' display. LogicANSData keeps its contents but is ignored until LogicANSFlag is set again.
    ''' </summary>
    Private Sub 解答領域のクリアToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 解答領域のクリアToolStripMenuItem.Click
        For y As Integer = _NumData(0).GetLength(1) To _NumData(0).GetLength(1) + _NumData(1).GetLength(0) - 1
            For x As Integer = _NumData(1).GetLength(1) To _NumData(1).GetLength(1) + _NumData(0).GetLength(0) - 1
                Me.DoubleBufferDGV1.Item(x, y).Value = Nothing
            Next
        Next

        LogicANSFlag = False
        Me.DoubleBufferDGV1.Invalidate()
    End Sub

    ''' <summary>
    ''' Finds the next clue cell whose Est is at least th and returns its grid coordinates. The
    ''' search walks a cycle: top clues column by column, each from top to bottom, then left clues
    ''' row by row, each from left to right, then back to the top clues.
    ''' </summary>
    Private Function GetNextCell(ByRef th As Double) As Point
        Dim x As Integer = DoubleBufferDGV1.CurrentCell.ColumnIndex
        Dim y As Integer = DoubleBufferDGV1.CurrentCell.RowIndex

        Dim tf As Boolean
        ' From a corner or answer cell, the search restarts as if (W, 0), the first top clue, were
        ' selected. tf chooses the top-clue branch; False means the current cell is a left clue.
        If (((x < _NumData(1).GetLength(1)) And (y < _NumData(0).GetLength(1))) Or ((x >= _NumData(1).GetLength(1)) And (y >= _NumData(0).GetLength(1)))) Then
            x = _NumData(1).GetLength(1)
            y = 0
            tf = True
        ElseIf (x >= _NumData(1).GetLength(1)) Then
            tf = True
        Else
            tf = False
        End If

        If tf Then
            Dim i, j, n As Integer

            '選択されているセルより後にある上部の数字を探す
            j = x - _NumData(1).GetLength(1)
            ' Starts below the current cell in its own column. With W = 4, H = 3 and grid cell
            ' (6,1) selected, it checks _NumData(0)(2,2), then the whole of column 3, and so on.
            ' After the corner reset to (W, 0), that first clue is skipped here and is reached
            ' only in the wrap-around step.
            i = y + 1
            While j < _NumData(0).GetLength(0)
                While i < _NumData(0).GetLength(1)
                    If (_NumData(0)(j, i).Est >= th) Then
                        Dim r As New Point(j + _NumData(1).GetLength(1), i)
                        Return r
                    End If
                    i += 1
                End While
                ' Later columns are scanned from their first clue row.
                i = 0
                j += 1
            End While

            '左部の数字を探す
            j = 0
            ' All left clues come after the top ones in this direction.
            i = 0
            While j < _NumData(1).GetLength(0)
                While i < _NumData(1).GetLength(1)
                    If (_NumData(1)(j, i).Est >= th) Then
                        Dim r As New Point(i, j + _NumData(0).GetLength(1))
                        Return r
                    End If
                    i += 1
                End While
                i = 0
                j += 1
            End While

            '先頭から選択されているセルまでの上部の数字を探す
            j = 0
            ' Wrap-around: earlier columns are checked in full, then the current column up to and
            ' including the current cell (n = y + 1). If the current cell is the only match, it is
            ' returned itself.
            i = 0
            While j <= x - _NumData(1).GetLength(1)
                n = If(j = x - _NumData(1).GetLength(1), y + 1, _NumData(0).GetLength(1))
                While i < n
                    If (_NumData(0)(j, i).Est >= th) Then
                        Dim r As New Point(j + _NumData(1).GetLength(1), i)
                        Return r
                    End If
                    i += 1
                End While
                i = 0
                j += 1
            End While

        Else
            Dim i, j, n As Integer

            '選択されているセルより後にある左部の数字を探す
            i = y - _NumData(0).GetLength(1)
            ' Left branch: continues to the right of the current cell in its row, then through
            ' later rows from column 0.
            j = x + 1
            While i < _NumData(1).GetLength(0)
                While j < _NumData(1).GetLength(1)
                    If (_NumData(1)(i, j).Est >= th) Then
                        Dim r As New Point(j, i + _NumData(0).GetLength(1))
                        Return r
                    End If
                    j += 1
                End While
                j = 0
                i += 1
            End While

            '上部の数字を探す
            i = 0
            ' All top clues follow the left clues in this direction too.
            j = 0
            While i < _NumData(0).GetLength(0)
                While j < _NumData(0).GetLength(1)
                    If (_NumData(0)(i, j).Est >= th) Then
                        Dim r As New Point(i + _NumData(1).GetLength(1), j)
                        Return r
                    End If
                    j += 1
                End While
                j = 0
                i += 1
            End While

            '先頭から選択されているセルまでの左部の数字を探す
            i = 0
            ' Wrap-around over the left clues from the first row up to and including the current
            ' cell (n = x + 1 in the current row).
            j = 0
            While i <= y - _NumData(0).GetLength(1)
                n = If(i = y - _NumData(0).GetLength(1), x + 1, _NumData(1).GetLength(1))
                While j < n
                    If (_NumData(1)(i, j).Est >= th) Then
                        Dim r As New Point(j, i + _NumData(0).GetLength(1))
                        Return r
                    End If
                    j += 1
                End While
                j = 0
                i += 1
            End While
        End If
    End Function

    ''' <summary>
    ''' Backward counterpart of GetNextCell over the same cycle, with the same reset to (W, 0) for
    ''' corner and answer cells. First it checks cells above the current one in its column and
    ''' earlier columns bottom-up. Then it checks left clues from the last row, right to left, and
    ''' finally top clues from the last column back to the current cell inclusive.
    ''' </summary>
    Private Function GetBeforeCell(ByRef th As Double) As Point
        Dim x As Integer = DoubleBufferDGV1.CurrentCell.ColumnIndex
        Dim y As Integer = DoubleBufferDGV1.CurrentCell.RowIndex

        Dim tf As Boolean
        If (((x < _NumData(1).GetLength(1)) And (y < _NumData(0).GetLength(1))) Or ((x >= _NumData(1).GetLength(1)) And (y >= _NumData(0).GetLength(1)))) Then
            x = _NumData(1).GetLength(1)
            y = 0
            tf = True
        ElseIf (x >= _NumData(1).GetLength(1)) Then
            tf = True
        Else
            tf = False
        End If

        If tf Then
            Dim i, j, n As Integer

            '選択されているセルより前にある上部の数字を探す
            j = x - _NumData(1).GetLength(1)
            ' Begins one row above the current cell, and earlier columns restart at the bottom
            ' clue row H - 1. After the corner reset, i starts at -1 and j soon reaches -1, so
            ' this step finds nothing.
            i = y - 1
            While j >= 0
                While i >= 0
                    If (_NumData(0)(j, i).Est >= th) Then
                        Dim r As New Point(j + _NumData(1).GetLength(1), i)
                        Return r
                    End If
                    i -= 1
                End While
                i = _NumData(0).GetLength(1) - 1
                j -= 1
            End While

            '左部の数字を後ろから探す
            j = _NumData(1).GetLength(0) - 1
            i = _NumData(1).GetLength(1) - 1
            While j >= 0
                While i >= 0
                    If (_NumData(1)(j, i).Est >= th) Then
                        Dim r As New Point(i, j + _NumData(0).GetLength(1))
                        Return r
                    End If
                    i -= 1
                End While
                i = _NumData(1).GetLength(1) - 1
                j -= 1
            End While

            '最後から選択されているセルまでの上部の数字を探す
            j = _NumData(0).GetLength(0) - 1
            ' Wrap-around from the last top clue column back to row y of the current column, the
            ' current cell included (n = y).
            i = _NumData(0).GetLength(1) - 1
            While j >= x - _NumData(1).GetLength(1)
                n = If(j = x - _NumData(1).GetLength(1), y, 0)
                While i >= n
                    If (_NumData(0)(j, i).Est >= th) Then
                        Dim r As New Point(j + _NumData(1).GetLength(1), i)
                        Return r
                    End If
                    i -= 1
                End While
                i = _NumData(0).GetLength(1) - 1
                j -= 1
            End While

        Else
            Dim i, j, n As Integer

            '選択されているセルより前にある左部の数字を探す
            i = y - _NumData(0).GetLength(1)
            ' Left branch: cells to the left of the current one in its row, then earlier rows from
            ' their last clue column.
            j = x - 1
            While i >= 0
                While j >= 0
                    If (_NumData(1)(i, j).Est >= th) Then
                        Dim r As New Point(j, i + _NumData(0).GetLength(1))
                        Return r
                    End If
                    j -= 1
                End While
                j = _NumData(1).GetLength(1) - 1
                i -= 1
            End While

            '上部の数字を後ろから探す
            i = _NumData(0).GetLength(0) - 1
            ' All top clues, last column first and bottom to top within each column.
            j = _NumData(0).GetLength(1) - 1
            While i >= 0
                While j >= 0
                    If (_NumData(0)(i, j).Est >= th) Then
                        Dim r As New Point(i + _NumData(1).GetLength(1), j)
                        Return r
                    End If
                    j -= 1
                End While
                j = _NumData(0).GetLength(1) - 1
                i -= 1
            End While

            '最後から選択されているセルまでの左部の数字を探す
            i = _NumData(1).GetLength(0) - 1
            ' Wrap-around from the last left clue row back to the current cell, inclusive (n = x
            ' in the current row).
            j = _NumData(1).GetLength(1) - 1
            While i >= y - _NumData(0).GetLength(1)
                n = If(i = y - _NumData(0).GetLength(1), x, 0)
                While j >= n
                    If (_NumData(1)(i, j).Est >= th) Then
                        Dim r As New Point(j, i + _NumData(0).GetLength(1))
                        Return r
                    End If
                    j -= 1
                End While
                j = _NumData(1).GetLength(1) - 1
                i -= 1
            End While
        End If
    End Function

    ''' <summary>
    ''' Only raises NumEstInfoShow; the correction itself happens in whatever listens. The item is
    ''' enabled through EstimationFlag.
    ''' </summary>
    Private Sub 数字解析結果の修正ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 数字解析結果の修正ToolStripMenuItem.Click
        RaiseEvent NumEstInfoShow(Nothing, Nothing)
    End Sub

End Class
