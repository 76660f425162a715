<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BatchNoteForm
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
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

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BatchNoteForm))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtNoteContent = New System.Windows.Forms.TextBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.lblAtt7SourcePath2 = New System.Windows.Forms.Label()
        Me.PictureBox12 = New System.Windows.Forms.PictureBox()
        Me.txtAtt7SourcePath = New System.Windows.Forms.TextBox()
        Me.btnNoteMetaDataCasePath = New System.Windows.Forms.Button()
        Me.BtnStartAddNote = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblNoteExample = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.lblNoteNote = New System.Windows.Forms.Label()
        Me.dgvNotes = New System.Windows.Forms.DataGridView()
        Me.BtnAddNote = New System.Windows.Forms.Button()
        Me.CboNoteType = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblAtt7SavePath1 = New System.Windows.Forms.Label()
        Me.lblNoteContent = New System.Windows.Forms.Label()
        Me.lblAtt7SourcePath1 = New System.Windows.Forms.Label()
        Me.txtAtt7SavePath = New System.Windows.Forms.TextBox()
        Me.lblAtt7SavePath2 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.BtnAtt7SavePath = New System.Windows.Forms.Button()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        CType(Me.PictureBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.dgvNotes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 120)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 12)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "附註項內容："
        '
        'txtNoteContent
        '
        Me.txtNoteContent.Location = New System.Drawing.Point(81, 117)
        Me.txtNoteContent.Name = "txtNoteContent"
        Me.txtNoteContent.Size = New System.Drawing.Size(299, 22)
        Me.txtNoteContent.TabIndex = 1
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'lblAtt7SourcePath2
        '
        Me.lblAtt7SourcePath2.AutoSize = True
        Me.lblAtt7SourcePath2.Location = New System.Drawing.Point(10, 41)
        Me.lblAtt7SourcePath2.Name = "lblAtt7SourcePath2"
        Me.lblAtt7SourcePath2.Size = New System.Drawing.Size(77, 12)
        Me.lblAtt7SourcePath2.TabIndex = 2
        Me.lblAtt7SourcePath2.Text = "來源檔案目錄"
        '
        'PictureBox12
        '
        Me.PictureBox12.BackgroundImage = CType(resources.GetObject("PictureBox12.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox12.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PictureBox12.Location = New System.Drawing.Point(81, 34)
        Me.PictureBox12.Name = "PictureBox12"
        Me.PictureBox12.Size = New System.Drawing.Size(23, 22)
        Me.PictureBox12.TabIndex = 8
        Me.PictureBox12.TabStop = False
        '
        'txtAtt7SourcePath
        '
        Me.txtAtt7SourcePath.Location = New System.Drawing.Point(119, 34)
        Me.txtAtt7SourcePath.Margin = New System.Windows.Forms.Padding(0)
        Me.txtAtt7SourcePath.Name = "txtAtt7SourcePath"
        Me.txtAtt7SourcePath.Size = New System.Drawing.Size(307, 22)
        Me.txtAtt7SourcePath.TabIndex = 16
        '
        'btnNoteMetaDataCasePath
        '
        Me.btnNoteMetaDataCasePath.Location = New System.Drawing.Point(438, 34)
        Me.btnNoteMetaDataCasePath.Margin = New System.Windows.Forms.Padding(0)
        Me.btnNoteMetaDataCasePath.Name = "btnNoteMetaDataCasePath"
        Me.btnNoteMetaDataCasePath.Size = New System.Drawing.Size(56, 23)
        Me.btnNoteMetaDataCasePath.TabIndex = 17
        Me.btnNoteMetaDataCasePath.Text = "瀏 覽"
        Me.btnNoteMetaDataCasePath.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnNoteMetaDataCasePath.UseVisualStyleBackColor = True
        '
        'BtnStartAddNote
        '
        Me.BtnStartAddNote.Location = New System.Drawing.Point(400, 334)
        Me.BtnStartAddNote.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnStartAddNote.Name = "BtnStartAddNote"
        Me.BtnStartAddNote.Size = New System.Drawing.Size(92, 23)
        Me.BtnStartAddNote.TabIndex = 18
        Me.BtnStartAddNote.Text = "加入附註項"
        Me.BtnStartAddNote.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnStartAddNote.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(431, 395)
        Me.Button2.Margin = New System.Windows.Forms.Padding(0)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(92, 23)
        Me.Button2.TabIndex = 19
        Me.Button2.Text = "離 開"
        Me.Button2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Panel1.Controls.Add(Me.lblNoteExample)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.lblNoteNote)
        Me.Panel1.Controls.Add(Me.dgvNotes)
        Me.Panel1.Controls.Add(Me.BtnAddNote)
        Me.Panel1.Controls.Add(Me.CboNoteType)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.lblAtt7SavePath1)
        Me.Panel1.Controls.Add(Me.lblNoteContent)
        Me.Panel1.Controls.Add(Me.lblAtt7SourcePath1)
        Me.Panel1.Controls.Add(Me.txtAtt7SavePath)
        Me.Panel1.Controls.Add(Me.lblAtt7SavePath2)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.BtnAtt7SavePath)
        Me.Panel1.Controls.Add(Me.txtAtt7SourcePath)
        Me.Panel1.Controls.Add(Me.lblAtt7SourcePath2)
        Me.Panel1.Controls.Add(Me.txtNoteContent)
        Me.Panel1.Controls.Add(Me.BtnStartAddNote)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.PictureBox12)
        Me.Panel1.Controls.Add(Me.btnNoteMetaDataCasePath)
        Me.Panel1.Location = New System.Drawing.Point(12, 12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(511, 369)
        Me.Panel1.TabIndex = 20
        '
        'lblNoteExample
        '
        Me.lblNoteExample.AutoSize = True
        Me.lblNoteExample.ForeColor = System.Drawing.Color.Blue
        Me.lblNoteExample.Location = New System.Drawing.Point(386, 120)
        Me.lblNoteExample.Name = "lblNoteExample"
        Me.lblNoteExample.Size = New System.Drawing.Size(107, 12)
        Me.lblNoteExample.TabIndex = 32
        Me.lblNoteExample.Text = "例─徵集數量：100"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 153)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(53, 12)
        Me.Label9.TabIndex = 31
        Me.Label9.Text = "附註項："
        '
        'lblNoteNote
        '
        Me.lblNoteNote.AutoSize = True
        Me.lblNoteNote.ForeColor = System.Drawing.Color.Red
        Me.lblNoteNote.Location = New System.Drawing.Point(345, 152)
        Me.lblNoteNote.Name = "lblNoteNote"
        Me.lblNoteNote.Size = New System.Drawing.Size(147, 12)
        Me.lblNoteNote.TabIndex = 30
        Me.lblNoteNote.Text = "※選取列按鍵盤DEL鍵刪除"
        '
        'dgvNotes
        '
        Me.dgvNotes.AllowUserToAddRows = False
        Me.dgvNotes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvNotes.Location = New System.Drawing.Point(12, 168)
        Me.dgvNotes.Name = "dgvNotes"
        Me.dgvNotes.ReadOnly = True
        Me.dgvNotes.RowTemplate.Height = 24
        Me.dgvNotes.Size = New System.Drawing.Size(480, 101)
        Me.dgvNotes.TabIndex = 29
        '
        'BtnAddNote
        '
        Me.BtnAddNote.Location = New System.Drawing.Point(211, 141)
        Me.BtnAddNote.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnAddNote.Name = "BtnAddNote"
        Me.BtnAddNote.Size = New System.Drawing.Size(54, 23)
        Me.BtnAddNote.TabIndex = 28
        Me.BtnAddNote.Text = "新增"
        Me.BtnAddNote.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnAddNote.UseVisualStyleBackColor = True
        '
        'CboNoteType
        '
        Me.CboNoteType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboNoteType.FormattingEnabled = True
        Me.CboNoteType.Items.AddRange(New Object() {"檔案徵集註", "典藏歷史註"})
        Me.CboNoteType.Location = New System.Drawing.Point(81, 96)
        Me.CboNoteType.Name = "CboNoteType"
        Me.CboNoteType.Size = New System.Drawing.Size(227, 20)
        Me.CboNoteType.TabIndex = 27
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(10, 99)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(77, 12)
        Me.Label7.TabIndex = 26
        Me.Label7.Text = "附註項類別："
        '
        'lblAtt7SavePath1
        '
        Me.lblAtt7SavePath1.AutoSize = True
        Me.lblAtt7SavePath1.ForeColor = System.Drawing.Color.Red
        Me.lblAtt7SavePath1.Location = New System.Drawing.Point(10, 285)
        Me.lblAtt7SavePath1.Name = "lblAtt7SavePath1"
        Me.lblAtt7SavePath1.Size = New System.Drawing.Size(161, 12)
        Me.lblAtt7SavePath1.TabIndex = 25
        Me.lblAtt7SavePath1.Text = "步驟三：儲存修改後檔案目錄"
        '
        'lblNoteContent
        '
        Me.lblNoteContent.AutoSize = True
        Me.lblNoteContent.ForeColor = System.Drawing.Color.Red
        Me.lblNoteContent.Location = New System.Drawing.Point(10, 78)
        Me.lblNoteContent.Name = "lblNoteContent"
        Me.lblNoteContent.Size = New System.Drawing.Size(137, 12)
        Me.lblNoteContent.TabIndex = 24
        Me.lblNoteContent.Text = "步驟二：填寫附註項內容"
        '
        'lblAtt7SourcePath1
        '
        Me.lblAtt7SourcePath1.AutoSize = True
        Me.lblAtt7SourcePath1.ForeColor = System.Drawing.Color.Red
        Me.lblAtt7SourcePath1.Location = New System.Drawing.Point(12, 13)
        Me.lblAtt7SourcePath1.Name = "lblAtt7SourcePath1"
        Me.lblAtt7SourcePath1.Size = New System.Drawing.Size(149, 12)
        Me.lblAtt7SourcePath1.TabIndex = 23
        Me.lblAtt7SourcePath1.Text = "步驟一：選擇來源檔案目錄"
        '
        'txtAtt7SavePath
        '
        Me.txtAtt7SavePath.Location = New System.Drawing.Point(117, 300)
        Me.txtAtt7SavePath.Margin = New System.Windows.Forms.Padding(0)
        Me.txtAtt7SavePath.Name = "txtAtt7SavePath"
        Me.txtAtt7SavePath.Size = New System.Drawing.Size(307, 22)
        Me.txtAtt7SavePath.TabIndex = 21
        '
        'lblAtt7SavePath2
        '
        Me.lblAtt7SavePath2.AutoSize = True
        Me.lblAtt7SavePath2.Location = New System.Drawing.Point(8, 307)
        Me.lblAtt7SavePath2.Name = "lblAtt7SavePath2"
        Me.lblAtt7SavePath2.Size = New System.Drawing.Size(77, 12)
        Me.lblAtt7SavePath2.TabIndex = 19
        Me.lblAtt7SavePath2.Text = "另存檔案目錄"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImage = CType(resources.GetObject("PictureBox1.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PictureBox1.Location = New System.Drawing.Point(79, 300)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(23, 22)
        Me.PictureBox1.TabIndex = 20
        Me.PictureBox1.TabStop = False
        '
        'BtnAtt7SavePath
        '
        Me.BtnAtt7SavePath.Location = New System.Drawing.Point(436, 300)
        Me.BtnAtt7SavePath.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnAtt7SavePath.Name = "BtnAtt7SavePath"
        Me.BtnAtt7SavePath.Size = New System.Drawing.Size(56, 23)
        Me.BtnAtt7SavePath.TabIndex = 22
        Me.BtnAtt7SavePath.Text = "瀏 覽"
        Me.BtnAtt7SavePath.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.BtnAtt7SavePath.UseVisualStyleBackColor = True
        '
        'BatchNoteForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(535, 426)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Button2)
        Me.Name = "BatchNoteForm"
        Me.Text = "批次加入附註項"
        CType(Me.PictureBox12, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.dgvNotes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtNoteContent As System.Windows.Forms.TextBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lblAtt7SourcePath2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox12 As System.Windows.Forms.PictureBox
    Friend WithEvents txtAtt7SourcePath As System.Windows.Forms.TextBox
    Friend WithEvents btnNoteMetaDataCasePath As System.Windows.Forms.Button
    Friend WithEvents BtnStartAddNote As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents txtAtt7SavePath As System.Windows.Forms.TextBox
    Friend WithEvents lblAtt7SavePath2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents BtnAtt7SavePath As System.Windows.Forms.Button
    Friend WithEvents lblAtt7SavePath1 As System.Windows.Forms.Label
    Friend WithEvents lblNoteContent As System.Windows.Forms.Label
    Friend WithEvents lblAtt7SourcePath1 As System.Windows.Forms.Label
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents dgvNotes As System.Windows.Forms.DataGridView
    Friend WithEvents BtnAddNote As System.Windows.Forms.Button
    Friend WithEvents CboNoteType As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblNoteNote As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lblNoteExample As System.Windows.Forms.Label
End Class
