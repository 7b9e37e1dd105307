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
