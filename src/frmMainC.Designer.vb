<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMainC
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
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.textBoxExportDirectory = New System.Windows.Forms.TextBox()
        Me.dataGridViewConfigPropertyData = New System.Windows.Forms.DataGridView()
        Me.Column7 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dataGridViewConfigData = New System.Windows.Forms.DataGridView()
        Me.folderBrowserDialogExport = New System.Windows.Forms.FolderBrowserDialog()
        Me.buttonRefference = New ZalvaTec.ButtonEx()
        Me.Label2 = New ZalvaTec.LabelEx()
        Me.buttonExecute = New ZalvaTec.ButtonEx()
        Me.buttonClose = New ZalvaTec.ButtonEx()
        Me.Label1 = New ZalvaTec.LabelEx()
        Me.checkBoxOverwrite = New ZalvaTec.CheckBoxEx()
        Me.Column3 = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.dataGridViewConfigPropertyData, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataGridViewConfigData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'textBoxExportDirectory
        '
        Me.textBoxExportDirectory.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.textBoxExportDirectory.Enabled = False
        Me.textBoxExportDirectory.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.textBoxExportDirectory.Location = New System.Drawing.Point(65, 445)
        Me.textBoxExportDirectory.Name = "textBoxExportDirectory"
        Me.textBoxExportDirectory.Size = New System.Drawing.Size(529, 25)
        Me.textBoxExportDirectory.TabIndex = 48
        Me.textBoxExportDirectory.Text = "C:\Pririmex_SWUtility\Pririmex_SWFtDmRename\Addins"
        '
        'dataGridViewConfigPropertyData
        '
        Me.dataGridViewConfigPropertyData.AllowUserToAddRows = False
        Me.dataGridViewConfigPropertyData.AllowUserToDeleteRows = False
        Me.dataGridViewConfigPropertyData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dataGridViewConfigPropertyData.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column7, Me.DataGridViewTextBoxColumn1, Me.DataGridViewTextBoxColumn2})
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dataGridViewConfigPropertyData.DefaultCellStyle = DataGridViewCellStyle3
        Me.dataGridViewConfigPropertyData.Location = New System.Drawing.Point(471, 41)
        Me.dataGridViewConfigPropertyData.Name = "dataGridViewConfigPropertyData"
        Me.dataGridViewConfigPropertyData.RowHeadersVisible = False
        Me.dataGridViewConfigPropertyData.RowTemplate.Height = 21
        Me.dataGridViewConfigPropertyData.Size = New System.Drawing.Size(419, 369)
        Me.dataGridViewConfigPropertyData.TabIndex = 46
        '
        'Column7
        '
        Me.Column7.HeaderText = ""
        Me.Column7.Name = "Column7"
        Me.Column7.Width = 30
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "プロパティ名"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Width = 150
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "値"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.ReadOnly = True
        Me.DataGridViewTextBoxColumn2.Width = 200
        '
        'dataGridViewConfigData
        '
        Me.dataGridViewConfigData.AllowUserToAddRows = False
        Me.dataGridViewConfigData.AllowUserToDeleteRows = False
        Me.dataGridViewConfigData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dataGridViewConfigData.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column3, Me.Column1, Me.Column2})
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dataGridViewConfigData.DefaultCellStyle = DataGridViewCellStyle4
        Me.dataGridViewConfigData.Location = New System.Drawing.Point(12, 12)
        Me.dataGridViewConfigData.MultiSelect = False
        Me.dataGridViewConfigData.Name = "dataGridViewConfigData"
        Me.dataGridViewConfigData.RowHeadersVisible = False
        Me.dataGridViewConfigData.RowTemplate.Height = 21
        Me.dataGridViewConfigData.Size = New System.Drawing.Size(437, 425)
        Me.dataGridViewConfigData.TabIndex = 45
        '
        'buttonRefference
        '
        Me.buttonRefference.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.buttonRefference.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.buttonRefference.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.buttonRefference.Location = New System.Drawing.Point(600, 446)
        Me.buttonRefference.Name = "buttonRefference"
        Me.buttonRefference.Size = New System.Drawing.Size(28, 23)
        Me.buttonRefference.TabIndex = 49
        Me.buttonRefference.Text = "..."
        Me.buttonRefference.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 447)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 17)
        Me.Label2.TabIndex = 53
        Me.Label2.Text = "出力先"
        '
        'buttonExecute
        '
        Me.buttonExecute.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.buttonExecute.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.buttonExecute.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.buttonExecute.Location = New System.Drawing.Point(680, 443)
        Me.buttonExecute.Name = "buttonExecute"
        Me.buttonExecute.Size = New System.Drawing.Size(100, 30)
        Me.buttonExecute.TabIndex = 50
        Me.buttonExecute.Text = "実行"
        Me.buttonExecute.UseVisualStyleBackColor = True
        '
        'buttonClose
        '
        Me.buttonClose.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.buttonClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.buttonClose.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.buttonClose.Location = New System.Drawing.Point(786, 443)
        Me.buttonClose.Name = "buttonClose"
        Me.buttonClose.Size = New System.Drawing.Size(100, 30)
        Me.buttonClose.TabIndex = 51
        Me.buttonClose.Text = "閉じる"
        Me.buttonClose.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(464, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(319, 17)
        Me.Label1.TabIndex = 52
        Me.Label1.Text = "分解時にユーザ定義へ移動するコンフィギュレーションプロパティ"
        '
        'checkBoxOverwrite
        '
        Me.checkBoxOverwrite.AutoSize = True
        Me.checkBoxOverwrite.Checked = True
        Me.checkBoxOverwrite.CheckState = System.Windows.Forms.CheckState.Checked
        Me.checkBoxOverwrite.Font = New System.Drawing.Font("Yu Gothic UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.checkBoxOverwrite.Location = New System.Drawing.Point(471, 416)
        Me.checkBoxOverwrite.Name = "checkBoxOverwrite"
        Me.checkBoxOverwrite.Size = New System.Drawing.Size(338, 21)
        Me.checkBoxOverwrite.TabIndex = 47
        Me.checkBoxOverwrite.Text = "同じプロパティ項目がユーザ定義にある場合は値を上書きする"
        Me.checkBoxOverwrite.UseVisualStyleBackColor = True
        '
        'Column3
        '
        Me.Column3.HeaderText = ""
        Me.Column3.Name = "Column3"
        Me.Column3.Width = 30
        '
        'Column1
        '
        Me.Column1.HeaderText = "コンフィギュレーション"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column1.Width = 200
        '
        'Column2
        '
        Me.Column2.HeaderText = "分解ファイル名"
        Me.Column2.Name = "Column2"
        Me.Column2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Column2.Width = 180
        '
        'frmMainC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(898, 485)
        Me.Controls.Add(Me.buttonRefference)
        Me.Controls.Add(Me.textBoxExportDirectory)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.buttonExecute)
        Me.Controls.Add(Me.buttonClose)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.checkBoxOverwrite)
        Me.Controls.Add(Me.dataGridViewConfigPropertyData)
        Me.Controls.Add(Me.dataGridViewConfigData)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMainC"
        Me.ShowIcon = False
        Me.Text = "コンフィギュレーション分解ツール"
        CType(Me.dataGridViewConfigPropertyData, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataGridViewConfigData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents textBoxExportDirectory As System.Windows.Forms.TextBox
    Friend WithEvents dataGridViewConfigPropertyData As System.Windows.Forms.DataGridView
    Friend WithEvents Column7 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dataGridViewConfigData As System.Windows.Forms.DataGridView
    Friend WithEvents folderBrowserDialogExport As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents buttonRefference As ZalvaTec.ButtonEx
    Friend WithEvents Label2 As ZalvaTec.LabelEx
    Friend WithEvents buttonExecute As ZalvaTec.ButtonEx
    Friend WithEvents buttonClose As ZalvaTec.ButtonEx
    Friend WithEvents Label1 As ZalvaTec.LabelEx
    Friend WithEvents checkBoxOverwrite As ZalvaTec.CheckBoxEx
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
