''' <summary>
''' The window behind 数字解析結果の修正: the picture of the clue in focus, stepping through the
''' clues of one LogicForm by reliability level, and a corrected number written into it.
''' </summary>
Public Class NumEstInfoForm
    Private WithEvents ImageForm1 As ImageForm
    Private WithEvents LogicForm1 As LogicForm

    Public Sub SetForms(ByVal f As ImageForm, ByVal lf As LogicForm)
        ImageForm1 = f
        LogicForm1 = lf
        If ComboBox1.SelectedIndex < 0 Then ComboBox1.SelectedIndex = 0
        ' The picture of the current clue went out before this window listened, so the focus is
        ' set again to send it once more.
        Dim c As DataGridViewCell = lf.DoubleBufferDGV1.CurrentCell
        f.FocusCell = New Point(c.ColumnIndex, c.RowIndex)
    End Sub

    Private Sub ImageForm1_CellBPMChange(ByVal bmp As Bitmap) Handles ImageForm1.CellBPMChange
        PictureBox1.Image = bmp
    End Sub

    Private Sub LogicForm1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles LogicForm1.FormClosed
        Me.Close()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        LogicForm1.BeforeCellView(ComboBox1.SelectedIndex)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        LogicForm1.NextCellView(ComboBox1.SelectedIndex)
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        If TextBox1.Text = "" Then
            MessageBox.Show("数字を入力してください", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End If
        Dim n As NumEstimate
        n.Num = CInt(TextBox1.Text)
        n.Est = NumEstimationLib.UserDefineCell
        LogicForm1.CurrentCellNum = n
        LogicForm1.ChangeFlag = True
    End Sub

    Private Sub TextBox1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        ' Only digits and control keys such as Backspace reach the box.
        If Char.IsDigit(e.KeyChar) = False And Char.IsControl(e.KeyChar) = False Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        ' Pasted text is filtered too, and full-width digits are narrowed.
        Dim s As String = StrConv(New String(Array.FindAll(TextBox1.Text.ToCharArray, AddressOf Char.IsDigit)), VbStrConv.Narrow)
        If s <> TextBox1.Text Then TextBox1.Text = s
    End Sub
End Class
