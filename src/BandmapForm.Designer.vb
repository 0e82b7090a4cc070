<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BandmapForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BandmapForm))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.この局を削除ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.このバンドの局を全て削除ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.全ての局を削除ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.過去データの表示ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TrxButton = New System.Windows.Forms.Button
        Me.CallTextBox = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.ClipCheckBox = New System.Windows.Forms.CheckBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.TRxComboBox = New System.Windows.Forms.ComboBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.ComComboBox = New System.Windows.Forms.ComboBox
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(227, 510)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.この局を削除ToolStripMenuItem, Me.このバンドの局を全て削除ToolStripMenuItem, Me.全ての局を削除ToolStripMenuItem, Me.過去データの表示ToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(208, 92)
        '
        'この局を削除ToolStripMenuItem
        '
        Me.この局を削除ToolStripMenuItem.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.この局を削除ToolStripMenuItem.ForeColor = System.Drawing.Color.Black
        Me.この局を削除ToolStripMenuItem.Name = "この局を削除ToolStripMenuItem"
        Me.この局を削除ToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.この局を削除ToolStripMenuItem.Text = "この局を削除"
        '
        'このバンドの局を全て削除ToolStripMenuItem
        '
        Me.このバンドの局を全て削除ToolStripMenuItem.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.このバンドの局を全て削除ToolStripMenuItem.ForeColor = System.Drawing.Color.Black
        Me.このバンドの局を全て削除ToolStripMenuItem.Name = "このバンドの局を全て削除ToolStripMenuItem"
        Me.このバンドの局を全て削除ToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.このバンドの局を全て削除ToolStripMenuItem.Text = "このバンドの局を全て削除"
        '
        '全ての局を削除ToolStripMenuItem
        '
        Me.全ての局を削除ToolStripMenuItem.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.全ての局を削除ToolStripMenuItem.ForeColor = System.Drawing.Color.Black
        Me.全ての局を削除ToolStripMenuItem.Name = "全ての局を削除ToolStripMenuItem"
        Me.全ての局を削除ToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.全ての局を削除ToolStripMenuItem.Text = "全ての局を削除"
        '
        '過去データの表示ToolStripMenuItem
        '
        Me.過去データの表示ToolStripMenuItem.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.過去データの表示ToolStripMenuItem.ForeColor = System.Drawing.Color.Black
        Me.過去データの表示ToolStripMenuItem.Name = "過去データの表示ToolStripMenuItem"
        Me.過去データの表示ToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.過去データの表示ToolStripMenuItem.Text = "ワッチデータの表示"
        '
        'TrxButton
        '
        Me.TrxButton.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.TrxButton.BackColor = System.Drawing.Color.YellowGreen
        Me.TrxButton.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TrxButton.Location = New System.Drawing.Point(183, 448)
        Me.TrxButton.Margin = New System.Windows.Forms.Padding(0)
        Me.TrxButton.Name = "TrxButton"
        Me.TrxButton.Size = New System.Drawing.Size(41, 24)
        Me.TrxButton.TabIndex = 30
        Me.TrxButton.TabStop = False
        Me.TrxButton.Text = "連動"
        Me.TrxButton.UseVisualStyleBackColor = False
        '
        'CallTextBox
        '
        Me.CallTextBox.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.CallTextBox.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.CallTextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.CallTextBox.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CallTextBox.ForeColor = System.Drawing.Color.Black
        Me.CallTextBox.Location = New System.Drawing.Point(3, 449)
        Me.CallTextBox.Margin = New System.Windows.Forms.Padding(2)
        Me.CallTextBox.MaxLength = 15
        Me.CallTextBox.Name = "CallTextBox"
        Me.CallTextBox.Size = New System.Drawing.Size(178, 23)
        Me.CallTextBox.TabIndex = 31
        Me.CallTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(11, 435)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 12)
        Me.Label1.TabIndex = 32
        Me.Label1.Text = "Call Sign"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'SerialPort1
        '
        Me.SerialPort1.BaudRate = 19200
        Me.SerialPort1.DtrEnable = True
        Me.SerialPort1.ReadTimeout = 1000
        Me.SerialPort1.RtsEnable = True
        Me.SerialPort1.WriteTimeout = 1000
        '
        'Timer1
        '
        '
        'Timer2
        '
        Me.Timer2.Interval = 2
        '
        'ClipCheckBox
        '
        Me.ClipCheckBox.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.ClipCheckBox.AutoSize = True
        Me.ClipCheckBox.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ClipCheckBox.Location = New System.Drawing.Point(81, 433)
        Me.ClipCheckBox.Name = "ClipCheckBox"
        Me.ClipCheckBox.Size = New System.Drawing.Size(138, 16)
        Me.ClipCheckBox.TabIndex = 33
        Me.ClipCheckBox.Text = "Clip Boardからコピー"
        Me.ClipCheckBox.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label13.Location = New System.Drawing.Point(180, 477)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(44, 12)
        Me.Label13.TabIndex = 42
        Me.Label13.Text = "無線機"
        '
        'TRxComboBox
        '
        Me.TRxComboBox.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.TRxComboBox.BackColor = System.Drawing.SystemColors.Info
        Me.TRxComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TRxComboBox.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TRxComboBox.FormattingEnabled = True
        Me.TRxComboBox.Location = New System.Drawing.Point(81, 489)
        Me.TRxComboBox.Name = "TRxComboBox"
        Me.TRxComboBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TRxComboBox.Size = New System.Drawing.Size(143, 21)
        Me.TRxComboBox.TabIndex = 40
        Me.TRxComboBox.TabStop = False
        '
        'Label12
        '
        Me.Label12.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label12.Location = New System.Drawing.Point(14, 477)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(61, 12)
        Me.Label12.TabIndex = 41
        Me.Label12.Text = "Com Port"
        '
        'ComComboBox
        '
        Me.ComComboBox.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.ComComboBox.BackColor = System.Drawing.SystemColors.Info
        Me.ComComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComComboBox.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ComComboBox.FormattingEnabled = True
        Me.ComComboBox.Location = New System.Drawing.Point(3, 489)
        Me.ComComboBox.Name = "ComComboBox"
        Me.ComComboBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ComComboBox.Size = New System.Drawing.Size(81, 21)
        Me.ComComboBox.TabIndex = 39
        Me.ComComboBox.TabStop = False
        '
        'BandmapForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(227, 510)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.TRxComboBox)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.ComComboBox)
        Me.Controls.Add(Me.CallTextBox)
        Me.Controls.Add(Me.ClipCheckBox)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TrxButton)
        Me.Controls.Add(Me.PictureBox1)
        Me.ForeColor = System.Drawing.Color.Black
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BandmapForm"
        Me.Text = "BOT Band Map"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents この局を削除ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents このバンドの局を全て削除ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 全ての局を削除ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents 過去データの表示ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TrxButton As System.Windows.Forms.Button
    Friend WithEvents CallTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents ClipCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents TRxComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents ComComboBox As System.Windows.Forms.ComboBox

End Class
