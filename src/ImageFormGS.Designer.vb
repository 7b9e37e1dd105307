<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImageFormGS
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ImageFormGS))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Zoom100ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Zoom75ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Zoom50ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Zoom25ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Zoom12ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.画像を保存ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Cross
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(274, 262)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem, Me.画像を保存ToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(128, 48)
        '
        'ToolStripMenuItem
        '
        Me.ToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Zoom100ToolStripMenuItem, Me.Zoom75ToolStripMenuItem, Me.Zoom50ToolStripMenuItem, Me.Zoom25ToolStripMenuItem, Me.Zoom12ToolStripMenuItem, Me.ZoomAllToolStripMenuItem})
        Me.ToolStripMenuItem.Name = "ToolStripMenuItem"
        Me.ToolStripMenuItem.Size = New System.Drawing.Size(127, 22)
        Me.ToolStripMenuItem.Text = "ズーム"
        '
        'Zoom100ToolStripMenuItem
        '
        Me.Zoom100ToolStripMenuItem.Name = "Zoom100ToolStripMenuItem"
        Me.Zoom100ToolStripMenuItem.Size = New System.Drawing.Size(106, 22)
        Me.Zoom100ToolStripMenuItem.Text = "１００％"
        '
        'Zoom75ToolStripMenuItem
        '
        Me.Zoom75ToolStripMenuItem.Name = "Zoom75ToolStripMenuItem"
        Me.Zoom75ToolStripMenuItem.Size = New System.Drawing.Size(106, 22)
        Me.Zoom75ToolStripMenuItem.Text = "　７５％"
        '
        'Zoom50ToolStripMenuItem
        '
        Me.Zoom50ToolStripMenuItem.Name = "Zoom50ToolStripMenuItem"
        Me.Zoom50ToolStripMenuItem.Size = New System.Drawing.Size(106, 22)
        Me.Zoom50ToolStripMenuItem.Text = "　５０％"
        '
        'Zoom25ToolStripMenuItem
        '
        Me.Zoom25ToolStripMenuItem.Name = "Zoom25ToolStripMenuItem"
        Me.Zoom25ToolStripMenuItem.Size = New System.Drawing.Size(106, 22)
        Me.Zoom25ToolStripMenuItem.Text = "　２５％"
        '
        'Zoom12ToolStripMenuItem
        '
        Me.Zoom12ToolStripMenuItem.Name = "Zoom12ToolStripMenuItem"
        Me.Zoom12ToolStripMenuItem.Size = New System.Drawing.Size(106, 22)
        Me.Zoom12ToolStripMenuItem.Text = "　１２％"
        '
        'ZoomAllToolStripMenuItem
        '
        Me.ZoomAllToolStripMenuItem.Name = "ZoomAllToolStripMenuItem"
        Me.ZoomAllToolStripMenuItem.Size = New System.Drawing.Size(106, 22)
        Me.ZoomAllToolStripMenuItem.Text = "　全体"
        '
        '画像を保存ToolStripMenuItem
        '
        Me.画像を保存ToolStripMenuItem.Name = "画像を保存ToolStripMenuItem"
        Me.画像を保存ToolStripMenuItem.Size = New System.Drawing.Size(127, 22)
        Me.画像を保存ToolStripMenuItem.Text = "画像を保存"
        Me.画像を保存ToolStripMenuItem.Visible = False
        '
        'ImageFormGS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(496, 426)
        Me.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Controls.Add(Me.PictureBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ImageFormGS"
        Me.Text = "グレイスケール画像"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom100ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom75ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom50ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom25ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom12ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ZoomAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 画像を保存ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
