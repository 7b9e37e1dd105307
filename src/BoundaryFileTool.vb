' Form for reviewing boundary files in a folder one at a time. It lists the matching files, draws
' the current one as an image, and lets the user step through them, send one to the recycle bin,
' or save it again under a typed number. Setting recDir builds the sorted list and resets the
' position. Every button changes _fileNum or _BoFileList and then calls View, which reloads the
' current file from disk through AreaModelLoad, the same reader the save path uses.
Imports System.Text
Imports System.IO
Public Class BoundaryFileTool
    Private _recDir As String
    ''' <summary>
    ''' Sorted full paths of the files being reviewed. A delete removes the entry in memory, and a
    ''' save rebuilds the whole list from disk.
    ''' </summary>
    Private _BoFileList() As String
    ''' <summary>
    ''' Zero-based position in _BoFileList of the file on screen.
    ''' </summary>
    Private _fileNum As Integer = 0

    ''' <summary>
    ''' Assigning a folder rescans it at once and shows its first file.
    ''' </summary>
    Public WriteOnly Property recDir() As String
        Set(ByVal Value As String)
            _recDir = Value
            recDirNew()
        End Set
    End Property

    Private Sub recDirNew()
        _BoFileList = BoundaryFileList(_recDir)
        _fileNum = 0
        View()
    End Sub

    Private Sub View()
        If _BoFileList.Length = 0 Then
            PictureBox1.Image = Nothing
            TextBox1.Text = "ファイルがありません"
            TextBox2.Text = ""
        Else
            Dim ar As AreaRect
            ar = AreaModelLoad(_BoFileList(_fileNum))
            Dim a As Bitmap
            a = NumEstimationLib.BorderImage(ar)
            ' The previous bitmap is disposed before it is replaced, so repeated views release the
            ' old image.
            If PictureBox1.Image IsNot Nothing Then PictureBox1.Image.Dispose()
            PictureBox1.Image = a
            ' The counter is one-based, so index 0 of 5 files shows "(1/5)".
            TextBox1.Text = Path.GetFileName(_BoFileList(_fileNum)) & " (" & (_fileNum + 1).ToString & "/" & _BoFileList.Length.ToString & ")"
            TextBox2.Text = ar.name.ToString
        End If
        ' Lets pending paint messages run, so the new image and text appear before the handler
        ' returns.
        My.Application.DoEvents()
    End Sub

    Private Function BoundaryFileList(ByVal recdir As String) As String()
        If Directory.Exists(recdir) = False Then
            Return New String() {}
        End If
        Dim files() As String
        ' The ? stands for a single character. The result is sorted because GetFiles does not
        ' guarantee any order.
        files = System.IO.Directory.GetFiles(recdir, "Boundary_?_*.bnd")
        Array.Sort(files)
        Return files
    End Function

    ''' <summary>
    ''' The file holds the name as Int32, then the point count as Int32, then that many X,Y Int32
    ''' pairs. A missing file yields the default AreaRect.
    ''' </summary>
    Private Function AreaModelLoad(ByVal filename As String) As AreaRect
        Dim ar As AreaRect
        If File.Exists(filename) = False Then
            Return ar
        End If
        ' A one-element array is used because AreaModelCheck takes an array.
        Dim ar1(0) As AreaRect
        Using br As BinaryReader = New BinaryReader(File.OpenRead(filename))
            ar1(0).name = br.ReadInt32
            ar1(0).numP = br.ReadInt32
            ar1(0).type = BorderType.OutSide_Right
            ReDim ar1(0).border(ar1(0).numP - 1)
            Dim i As Integer
            For i = 0 To ar1(0).numP - 1
                ar1(0).border(i).X = br.ReadInt32
                ar1(0).border(i).Y = br.ReadInt32
            Next
        End Using

        NumEstimationLib.AreaModelCheck(ar1)
        Return ar1(0)
    End Function

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' Wraps around: with 3 files, going forward from index 2 lands on index 0.
        If _fileNum >= _BoFileList.Length - 1 Then
            _fileNum = 0
        Else
            _fileNum = _fileNum + 1
        End If
        View()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Wraps around: with 3 files, going back from index 0 lands on index 2.
        If _fileNum <= 0 Then
            _fileNum = _BoFileList.Length - 1
        Else
            _fileNum = _fileNum - 1
        End If
        View()

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If _BoFileList.Length = 0 Then
            View()
        Else
            My.Computer.FileSystem.DeleteFile(_BoFileList(_fileNum), FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
            Dim a() As String
            ' An upper bound of Length-2 leaves one slot fewer, so removing the only file yields
            ' an empty array.
            ReDim a(_BoFileList.Length - 2)
            ' Example: with 4 files and _fileNum 1, the first copy moves entry 0 and the second
            ' moves entries 2 and 3 into slots 1 and 2.
            Array.Copy(_BoFileList, 0, a, 0, _fileNum)
            Array.Copy(_BoFileList, _fileNum + 1, a, _fileNum, _BoFileList.Length - 1 - _fileNum)
            _BoFileList = a
            ' If the last entry was removed, the position steps back to the new last entry.
            ' Removing the only file sets it to -1, which View never indexes because the list is
            ' then empty.
            If _fileNum >= _BoFileList.Length - 1 Then
                _fileNum = _BoFileList.Length - 1
            End If
        End If
        View()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If TextBox2.Text = "" Then
            MessageBox.Show("数字を入力してください", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End If
        If _BoFileList.Length = 0 Then
            Exit Sub
        End If
        Dim ar As AreaRect
        ar = AreaModelLoad(_BoFileList(_fileNum))
        ' Nothing is done when the typed number already matches the name stored in the file.
        If ar.name = CType(TextBox2.Text, Integer) Then
            Exit Sub
        End If
        Dim a As String
        a = NumEstimationLib.AreaRectSave(ar, CType(TextBox2.Text, Integer), _recDir)
        ' AreaRectSave returns an empty string to signal failure, and the original file is then
        ' kept.
        If a = "" Then
            MessageBox.Show("保存時にエラーが発生しました。" & vbCrLf & _
                            "数字認識ファイルを保存するフォルダが存在しているか確認してください", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Question)
            Exit Sub
        End If

        ' The old file is deleted only after the save succeeded.
        My.Computer.FileSystem.DeleteFile(_BoFileList(_fileNum), FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)

        ' The list is rebuilt from disk because the save may have written a new file into the same
        ' folder.
        _BoFileList = BoundaryFileList(_recDir)
        View()
    End Sub

    Private Sub TextBox2_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.GotFocus
        TextBox2.SelectAll()
    End Sub

    Private Sub TextBox2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        ' Control characters such as Backspace still pass, so the text can still be edited.
        If Char.IsDigit(e.KeyChar) = False And Char.IsControl(e.KeyChar) = False Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox2_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextBox2.MouseClick
        TextBox2.SelectAll()
    End Sub

    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged
        Dim sb As New System.Text.StringBuilder(Me.Text.Length)
        For Each c As Char In TextBox2.Text
            ' Char.IsDigit also accepts full-width digits, which is why the check below converts
            ' them with StrConv Narrow.
            If Char.IsDigit(c) Then
                sb.Append(c)
            End If
        Next
        ' The text is rewritten only when something was stripped or a full-width digit remains.
        ' Setting Text raises this event again, but that second pass finds nothing to change.
        If TextBox2.TextLength <> sb.Length Or CalcLib.IsZenkaku(sb.ToString) Then
            ' The caret and selection are saved so they can be restored after the text is
            ' replaced.
            Dim start As Integer = TextBox2.SelectionStart
            Dim length As Integer = TextBox2.SelectionLength
            TextBox2.Text = StrConv(sb.ToString, VbStrConv.Narrow)
            If start >= 0 And length >= 0 Then
                TextBox2.SelectionStart = start
                TextBox2.SelectionLength = length
            End If
        End If
    End Sub
End Class
