<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BMdisplayForm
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
        Dim DataGridViewCellStyle20 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle21 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle22 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BMdisplayForm))
        Me.DataGridView1 = New System.Windows.Forms.DataGridView
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.指定年月日に移動ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ハイライトしたデータを保存ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.フィルターToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.なしToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.年月日ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.コールサインToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.周波数ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.モードToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DateTimePicker1 = New System.Windows.Forms.DateTimePicker
        Me.ハイライトしたデータを削除ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.終了ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'DataGridView1
        '
        DataGridViewCellStyle20.BackColor = System.Drawing.Color.SeaShell
        Me.DataGridView1.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle20
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle21.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle21.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle21.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle21.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle21.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle21.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle21.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle21
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView1.Location = New System.Drawing.Point(0, 0)
        Me.DataGridView1.Name = "DataGridView1"
        DataGridViewCellStyle22.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle22.BackColor = System.Drawing.SystemColors.Menu
        DataGridViewCellStyle22.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle22.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle22.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle22.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle22.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.RowHeadersDefaultCellStyle = DataGridViewCellStyle22
        Me.DataGridView1.RowTemplate.Height = 21
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.Size = New System.Drawing.Size(741, 390)
        Me.DataGridView1.TabIndex = 0
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.指定年月日に移動ToolStripMenuItem, Me.ハイライトしたデータを保存ToolStripMenuItem, Me.フィルターToolStripMenuItem, Me.終了ToolStripMenuItem, Me.ハイライトしたデータを削除ToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(207, 136)
        '
        '指定年月日に移動ToolStripMenuItem
        '
        Me.指定年月日に移動ToolStripMenuItem.ForeColor = System.Drawing.Color.Black
        Me.指定年月日に移動ToolStripMenuItem.Name = "指定年月日に移動ToolStripMenuItem"
        Me.指定年月日に移動ToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.指定年月日に移動ToolStripMenuItem.Text = "指定年月日に移動"
        '
        'ハイライトしたデータを保存ToolStripMenuItem
        '
        Me.ハイライトしたデータを保存ToolStripMenuItem.ForeColor = System.Drawing.Color.Black
        Me.ハイライトしたデータを保存ToolStripMenuItem.Name = "ハイライトしたデータを保存ToolStripMenuItem"
        Me.ハイライトしたデータを保存ToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.ハイライトしたデータを保存ToolStripMenuItem.Text = "ハイライトしたデータを保存"
        '
        'フィルターToolStripMenuItem
        '
        Me.フィルターToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.なしToolStripMenuItem, Me.年月日ToolStripMenuItem, Me.コールサインToolStripMenuItem, Me.周波数ToolStripMenuItem, Me.モードToolStripMenuItem})
        Me.フィルターToolStripMenuItem.ForeColor = System.Drawing.Color.Black
        Me.フィルターToolStripMenuItem.Name = "フィルターToolStripMenuItem"
        Me.フィルターToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.フィルターToolStripMenuItem.Text = "フィルター"
        '
        'なしToolStripMenuItem
        '
        Me.なしToolStripMenuItem.ForeColor = System.Drawing.Color.Black
        Me.なしToolStripMenuItem.Name = "なしToolStripMenuItem"
        Me.なしToolStripMenuItem.Size = New System.Drawing.Size(132, 22)
        Me.なしToolStripMenuItem.Text = "なし"
        '
        '年月日ToolStripMenuItem
        '
        Me.年月日ToolStripMenuItem.ForeColor = System.Drawing.Color.Black
        Me.年月日ToolStripMenuItem.Name = "年月日ToolStripMenuItem"
        Me.年月日ToolStripMenuItem.Size = New System.Drawing.Size(132, 22)
        Me.年月日ToolStripMenuItem.Text = "年月日"
        '
        'コールサインToolStripMenuItem
        '
        Me.コールサインToolStripMenuItem.ForeColor = System.Drawing.Color.Black
        Me.コールサインToolStripMenuItem.Name = "コールサインToolStripMenuItem"
        Me.コールサインToolStripMenuItem.Size = New System.Drawing.Size(132, 22)
        Me.コールサインToolStripMenuItem.Text = "コールサイン"
        '
        '周波数ToolStripMenuItem
        '
        Me.周波数ToolStripMenuItem.ForeColor = System.Drawing.Color.Black
        Me.周波数ToolStripMenuItem.Name = "周波数ToolStripMenuItem"
        Me.周波数ToolStripMenuItem.Size = New System.Drawing.Size(132, 22)
        Me.周波数ToolStripMenuItem.Text = "周波数"
        '
        'モードToolStripMenuItem
        '
        Me.モードToolStripMenuItem.ForeColor = System.Drawing.Color.Black
        Me.モードToolStripMenuItem.Name = "モードToolStripMenuItem"
        Me.モードToolStripMenuItem.Size = New System.Drawing.Size(132, 22)
        Me.モードToolStripMenuItem.Text = "モード"
        '
        'DateTimePicker1
        '
        Me.DateTimePicker1.CalendarFont = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.DateTimePicker1.CalendarMonthBackground = System.Drawing.SystemColors.Info
        Me.DateTimePicker1.CalendarTitleBackColor = System.Drawing.SystemColors.Info
        Me.DateTimePicker1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.DateTimePicker1.Location = New System.Drawing.Point(290, 78)
        Me.DateTimePicker1.Name = "DateTimePicker1"
        Me.DateTimePicker1.Size = New System.Drawing.Size(155, 23)
        Me.DateTimePicker1.TabIndex = 2
        '
        'ハイライトしたデータを削除ToolStripMenuItem
        '
        Me.ハイライトしたデータを削除ToolStripMenuItem.Name = "ハイライトしたデータを削除ToolStripMenuItem"
        Me.ハイライトしたデータを削除ToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.ハイライトしたデータを削除ToolStripMenuItem.Text = "ハイライトしたデータを削除"
        '
        '終了ToolStripMenuItem
        '
        Me.終了ToolStripMenuItem.Name = "終了ToolStripMenuItem"
        Me.終了ToolStripMenuItem.Size = New System.Drawing.Size(206, 22)
        Me.終了ToolStripMenuItem.Text = "終了"
        '
        'BMdisplayForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(741, 390)
        Me.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Controls.Add(Me.DateTimePicker1)
        Me.Controls.Add(Me.DataGridView1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BMdisplayForm"
        Me.Text = "BandMonitor Data"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents 指定年月日に移動ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ハイライトしたデータを保存ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DateTimePicker1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents フィルターToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 年月日ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents コールサインToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 周波数ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents モードToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents なしToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 終了ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ハイライトしたデータを削除ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
