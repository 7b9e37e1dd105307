<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LogicForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LogicForm))
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ロジックを解くToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.解答領域のクリアToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator
        Me.判定の信頼度ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.数字解析結果の修正ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.拡大ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.縮小ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DoubleBufferDGV1 = New WindowsApplication1.DoubleBufferDGV
        Me.ContextMenuStrip1.SuspendLayout()
        CType(Me.DoubleBufferDGV1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ロジックを解くToolStripMenuItem, Me.解答領域のクリアToolStripMenuItem, Me.ToolStripMenuItem2, Me.判定の信頼度ToolStripMenuItem, Me.数字解析結果の修正ToolStripMenuItem, Me.ToolStripMenuItem1, Me.拡大ToolStripMenuItem, Me.縮小ToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(198, 170)
        '
        'ロジックを解くToolStripMenuItem
        '
        Me.ロジックを解くToolStripMenuItem.Name = "ロジックを解くToolStripMenuItem"
        Me.ロジックを解くToolStripMenuItem.Size = New System.Drawing.Size(197, 22)
        Me.ロジックを解くToolStripMenuItem.Text = "イラストロジックを解く"
        '
        '解答領域のクリアToolStripMenuItem
        '
        Me.解答領域のクリアToolStripMenuItem.Name = "解答領域のクリアToolStripMenuItem"
        Me.解答領域のクリアToolStripMenuItem.Size = New System.Drawing.Size(197, 22)
        Me.解答領域のクリアToolStripMenuItem.Text = "解答のクリア"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(194, 6)
        '
        '判定の信頼度ToolStripMenuItem
        '
        Me.判定の信頼度ToolStripMenuItem.CheckOnClick = True
        Me.判定の信頼度ToolStripMenuItem.Enabled = False
        Me.判定の信頼度ToolStripMenuItem.Name = "判定の信頼度ToolStripMenuItem"
        Me.判定の信頼度ToolStripMenuItem.Size = New System.Drawing.Size(197, 22)
        Me.判定の信頼度ToolStripMenuItem.Text = "数字解析の信頼度を表示"
        '
        '数字解析結果の修正ToolStripMenuItem
        '
        Me.数字解析結果の修正ToolStripMenuItem.Enabled = False
        Me.数字解析結果の修正ToolStripMenuItem.Name = "数字解析結果の修正ToolStripMenuItem"
        Me.数字解析結果の修正ToolStripMenuItem.Size = New System.Drawing.Size(197, 22)
        Me.数字解析結果の修正ToolStripMenuItem.Text = "数字解析結果の修正"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(194, 6)
        '
        '拡大ToolStripMenuItem
        '
        Me.拡大ToolStripMenuItem.Name = "拡大ToolStripMenuItem"
        Me.拡大ToolStripMenuItem.Size = New System.Drawing.Size(197, 22)
        Me.拡大ToolStripMenuItem.Text = "拡大"
        '
        '縮小ToolStripMenuItem
        '
        Me.縮小ToolStripMenuItem.Name = "縮小ToolStripMenuItem"
        Me.縮小ToolStripMenuItem.Size = New System.Drawing.Size(197, 22)
        Me.縮小ToolStripMenuItem.Text = "縮小"
        '
        'DoubleBufferDGV1
        '
        Me.DoubleBufferDGV1.AllowUserToAddRows = False
        Me.DoubleBufferDGV1.AllowUserToDeleteRows = False
        Me.DoubleBufferDGV1.AllowUserToResizeColumns = False
        Me.DoubleBufferDGV1.AllowUserToResizeRows = False
        Me.DoubleBufferDGV1.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.DoubleBufferDGV1.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single
        Me.DoubleBufferDGV1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DoubleBufferDGV1.ColumnHeadersVisible = False
        Me.DoubleBufferDGV1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.DoubleBufferDGV1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DoubleBufferDGV1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.DoubleBufferDGV1.EnableHeadersVisualStyles = False
        Me.DoubleBufferDGV1.GridColor = System.Drawing.Color.White
        Me.DoubleBufferDGV1.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.DoubleBufferDGV1.Location = New System.Drawing.Point(0, 0)
        Me.DoubleBufferDGV1.MultiSelect = False
        Me.DoubleBufferDGV1.Name = "DoubleBufferDGV1"
        Me.DoubleBufferDGV1.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single
        Me.DoubleBufferDGV1.RowHeadersVisible = False
        Me.DoubleBufferDGV1.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DoubleBufferDGV1.RowTemplate.Height = 21
        Me.DoubleBufferDGV1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DoubleBufferDGV1.ShowCellToolTips = False
        Me.DoubleBufferDGV1.Size = New System.Drawing.Size(687, 466)
        Me.DoubleBufferDGV1.TabIndex = 1
        '
        'LogicFormNEW
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(687, 466)
        Me.Controls.Add(Me.DoubleBufferDGV1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "LogicFormNEW"
        Me.Text = "ロジック"
        Me.ContextMenuStrip1.ResumeLayout(False)
        CType(Me.DoubleBufferDGV1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ロジックを解くToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DoubleBufferDGV1 As WindowsApplication1.DoubleBufferDGV
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents 拡大ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 縮小ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents 判定の信頼度ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 解答領域のクリアToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 数字解析結果の修正ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
