Imports System.Windows.Forms
Imports System.ComponentModel
Public Class DoubleBufferDGV
    Inherits DataGridView

    Public Sub New()
        MyBase.New()

        ' Set optimization flags
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        ' Painting through a buffer, all in WM_PAINT, stops the grid flickering.
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
    End Sub

    ''' <summary>
    ''' Mono's grid ends an edit without raising CellParsing, where LogicForm takes a typed clue into
    ''' its data, so there the grid raises it itself once the edit ends.
    ''' </summary>
    Protected Overrides Sub OnCellEndEdit(ByVal e As DataGridViewCellEventArgs)
        If Type.GetType("Mono.Runtime") IsNot Nothing Then
            Dim c As DataGridViewCell = Me.Item(e.ColumnIndex, e.RowIndex)
            Dim p As New DataGridViewCellParsingEventArgs(e.RowIndex, e.ColumnIndex, If(c.Value, ""), GetType(String), c.InheritedStyle)
            OnCellParsing(p)
            If p.ParsingApplied Then c.Value = p.Value
        End If
        MyBase.OnCellEndEdit(e)
    End Sub

    Private Sub InitializeComponent()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DoubleBufferDGV
        '
        Me.RowTemplate.Height = 21
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

End Class
