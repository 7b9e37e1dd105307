<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImageForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ImageForm))
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.UndoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Zoom100ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Zoom75ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Zoom50ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Zoom25ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Zoom12ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ZoomAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.値化の閾値ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.画像の回転ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.右へ90度回転ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.左へ90度回転ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.上下の反転ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.左右の反転ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.AutoAngleAdjust = New System.Windows.Forms.ToolStripMenuItem()
        Me.ManualAngleAjust = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.TransToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ContextMenuStrip2 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.解析開始ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.選択中止ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem12 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip3 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.トリミングToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip4 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.詳細ウィンドウToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip2.SuspendLayout()
        Me.ContextMenuStrip3.SuspendLayout()
        Me.ContextMenuStrip4.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UndoToolStripMenuItem, Me.ToolStripMenuItem1, Me.ToolStripMenuItem, Me.値化の閾値ToolStripMenuItem, Me.ToolStripMenuItem3, Me.画像の回転ToolStripMenuItem, Me.ToolStripMenuItem2, Me.AutoAngleAdjust, Me.ManualAngleAjust, Me.ToolStripMenuItem4, Me.TransToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(163, 204)
        '
        'UndoToolStripMenuItem
        '
        Me.UndoToolStripMenuItem.Name = "UndoToolStripMenuItem"
        Me.UndoToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.UndoToolStripMenuItem.Text = "元に戻す"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(159, 6)
        '
        'ToolStripMenuItem
        '
        Me.ToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Zoom100ToolStripMenuItem, Me.Zoom75ToolStripMenuItem, Me.Zoom50ToolStripMenuItem, Me.Zoom25ToolStripMenuItem, Me.Zoom12ToolStripMenuItem, Me.ZoomAllToolStripMenuItem})
        Me.ToolStripMenuItem.Name = "ToolStripMenuItem"
        Me.ToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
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
        '値化の閾値ToolStripMenuItem
        '
        Me.値化の閾値ToolStripMenuItem.Name = "値化の閾値ToolStripMenuItem"
        Me.値化の閾値ToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.値化の閾値ToolStripMenuItem.Text = "2値化の閾値"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(159, 6)
        '
        '画像の回転ToolStripMenuItem
        '
        Me.画像の回転ToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.右へ90度回転ToolStripMenuItem, Me.左へ90度回転ToolStripMenuItem, Me.上下の反転ToolStripMenuItem, Me.左右の反転ToolStripMenuItem})
        Me.画像の回転ToolStripMenuItem.Name = "画像の回転ToolStripMenuItem"
        Me.画像の回転ToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.画像の回転ToolStripMenuItem.Text = "画像の回転"
        '
        '右へ90度回転ToolStripMenuItem
        '
        Me.右へ90度回転ToolStripMenuItem.Name = "右へ90度回転ToolStripMenuItem"
        Me.右へ90度回転ToolStripMenuItem.Size = New System.Drawing.Size(128, 22)
        Me.右へ90度回転ToolStripMenuItem.Text = "右へ90度"
        '
        '左へ90度回転ToolStripMenuItem
        '
        Me.左へ90度回転ToolStripMenuItem.Name = "左へ90度回転ToolStripMenuItem"
        Me.左へ90度回転ToolStripMenuItem.Size = New System.Drawing.Size(128, 22)
        Me.左へ90度回転ToolStripMenuItem.Text = "左へ90度"
        '
        '上下の反転ToolStripMenuItem
        '
        Me.上下の反転ToolStripMenuItem.Name = "上下の反転ToolStripMenuItem"
        Me.上下の反転ToolStripMenuItem.Size = New System.Drawing.Size(128, 22)
        Me.上下の反転ToolStripMenuItem.Text = "上下の反転"
        '
        '左右の反転ToolStripMenuItem
        '
        Me.左右の反転ToolStripMenuItem.Name = "左右の反転ToolStripMenuItem"
        Me.左右の反転ToolStripMenuItem.Size = New System.Drawing.Size(128, 22)
        Me.左右の反転ToolStripMenuItem.Text = "左右の反転"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(159, 6)
        '
        'AutoAngleAdjust
        '
        Me.AutoAngleAdjust.Name = "AutoAngleAdjust"
        Me.AutoAngleAdjust.Size = New System.Drawing.Size(162, 22)
        Me.AutoAngleAdjust.Text = "自動回転補正"
        '
        'ManualAngleAjust
        '
        Me.ManualAngleAjust.Name = "ManualAngleAjust"
        Me.ManualAngleAjust.Size = New System.Drawing.Size(162, 22)
        Me.ManualAngleAjust.Text = "手動回転補正"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(159, 6)
        '
        'TransToolStripMenuItem
        '
        Me.TransToolStripMenuItem.Name = "TransToolStripMenuItem"
        Me.TransToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.TransToolStripMenuItem.Text = "ロジック領域の選択"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Cross
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(263, 261)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'ContextMenuStrip2
        '
        Me.ContextMenuStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.解析開始ToolStripMenuItem, Me.選択中止ToolStripMenuItem, Me.ToolStripMenuItem12, Me.ToolStripMenuItem5})
        Me.ContextMenuStrip2.Name = "ContextMenuStrip2"
        Me.ContextMenuStrip2.Size = New System.Drawing.Size(197, 76)
        '
        '解析開始ToolStripMenuItem
        '
        Me.解析開始ToolStripMenuItem.Name = "解析開始ToolStripMenuItem"
        Me.解析開始ToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.解析開始ToolStripMenuItem.Text = "数字解析の開始"
        '
        '選択中止ToolStripMenuItem
        '
        Me.選択中止ToolStripMenuItem.Name = "選択中止ToolStripMenuItem"
        Me.選択中止ToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.選択中止ToolStripMenuItem.Text = "ロジック領域の選択の中止"
        '
        'ToolStripMenuItem12
        '
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        Me.ToolStripMenuItem12.Size = New System.Drawing.Size(193, 6)
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem6, Me.ToolStripMenuItem7, Me.ToolStripMenuItem8, Me.ToolStripMenuItem9, Me.ToolStripMenuItem10, Me.ToolStripMenuItem11})
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(196, 22)
        Me.ToolStripMenuItem5.Text = "ズーム"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(106, 22)
        Me.ToolStripMenuItem6.Text = "１００％"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(106, 22)
        Me.ToolStripMenuItem7.Text = "　７５％"
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        Me.ToolStripMenuItem8.Size = New System.Drawing.Size(106, 22)
        Me.ToolStripMenuItem8.Text = "　５０％"
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        Me.ToolStripMenuItem9.Size = New System.Drawing.Size(106, 22)
        Me.ToolStripMenuItem9.Text = "　２５％"
        '
        'ToolStripMenuItem10
        '
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        Me.ToolStripMenuItem10.Size = New System.Drawing.Size(106, 22)
        Me.ToolStripMenuItem10.Text = "　１２％"
        '
        'ToolStripMenuItem11
        '
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        Me.ToolStripMenuItem11.Size = New System.Drawing.Size(106, 22)
        Me.ToolStripMenuItem11.Text = "　全体"
        '
        'ContextMenuStrip3
        '
        Me.ContextMenuStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.トリミングToolStripMenuItem})
        Me.ContextMenuStrip3.Name = "ContextMenuStrip3"
        Me.ContextMenuStrip3.Size = New System.Drawing.Size(111, 26)
        '
        'トリミングToolStripMenuItem
        '
        Me.トリミングToolStripMenuItem.Name = "トリミングToolStripMenuItem"
        Me.トリミングToolStripMenuItem.Size = New System.Drawing.Size(110, 22)
        Me.トリミングToolStripMenuItem.Text = "トリミング"
        '
        'ContextMenuStrip4
        '
        Me.ContextMenuStrip4.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.詳細ウィンドウToolStripMenuItem})
        Me.ContextMenuStrip4.Name = "ContextMenuStrip4"
        Me.ContextMenuStrip4.Size = New System.Drawing.Size(177, 26)
        '
        '詳細ウィンドウToolStripMenuItem
        '
        Me.詳細ウィンドウToolStripMenuItem.Name = "詳細ウィンドウToolStripMenuItem"
        Me.詳細ウィンドウToolStripMenuItem.Size = New System.Drawing.Size(176, 22)
        Me.詳細ウィンドウToolStripMenuItem.Text = "数字解析結果の修正"
        '
        'ImageForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(445, 360)
        Me.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Controls.Add(Me.PictureBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ImageForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "画像"
        Me.ContextMenuStrip1.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip2.ResumeLayout(False)
        Me.ContextMenuStrip3.ResumeLayout(False)
        Me.ContextMenuStrip4.ResumeLayout(False)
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
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents UndoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AutoAngleAdjust As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ManualAngleAjust As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TransToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip2 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents 解析開始ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 選択中止ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuStrip3 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents トリミングToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 画像の回転ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 右へ90度回転ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 左へ90度回転ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 上下の反転ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 左右の反転ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents 値化の閾値ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem11 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ContextMenuStrip4 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents 詳細ウィンドウToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
