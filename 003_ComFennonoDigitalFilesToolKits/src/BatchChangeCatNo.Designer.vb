<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BatchChangeCatNo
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BatchChangeCatNo))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.txtCatAtt8SavePath = New System.Windows.Forms.TextBox
        Me.lblCat10 = New System.Windows.Forms.Label
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.btnCatAtt8SavePath = New System.Windows.Forms.Button
        Me.txtCatAtt8SourcePath = New System.Windows.Forms.TextBox
        Me.lblCat3 = New System.Windows.Forms.Label
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.btnCatAtt8SourcePath = New System.Windows.Forms.Button
        Me.LblExample = New System.Windows.Forms.Label
        Me.lblCat7 = New System.Windows.Forms.Label
        Me.lblCat6 = New System.Windows.Forms.Label
        Me.TxtCatNoToAdd = New System.Windows.Forms.TextBox
        Me.lblCat5 = New System.Windows.Forms.Label
        Me.CboCatFix = New System.Windows.Forms.ComboBox
        Me.lblCat4 = New System.Windows.Forms.Label
        Me.lblCat8 = New System.Windows.Forms.Label
        Me.lblCat1 = New System.Windows.Forms.Label
        Me.txtCatAtt7SavePath = New System.Windows.Forms.TextBox
        Me.lblCat9 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.btnCatAtt7SavePath = New System.Windows.Forms.Button
        Me.txtCatAtt7SourcePath = New System.Windows.Forms.TextBox
        Me.lblCat2 = New System.Windows.Forms.Label
        Me.btnCatChangeCatNo = New System.Windows.Forms.Button
        Me.PictureBox12 = New System.Windows.Forms.PictureBox
        Me.btnCatMetaDataCasePath = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Panel1.Controls.Add(Me.txtCatAtt8SavePath)
        Me.Panel1.Controls.Add(Me.lblCat10)
        Me.Panel1.Controls.Add(Me.PictureBox3)
        Me.Panel1.Controls.Add(Me.btnCatAtt8SavePath)
        Me.Panel1.Controls.Add(Me.txtCatAtt8SourcePath)
        Me.Panel1.Controls.Add(Me.lblCat3)
        Me.Panel1.Controls.Add(Me.PictureBox2)
        Me.Panel1.Controls.Add(Me.btnCatAtt8SourcePath)
        Me.Panel1.Controls.Add(Me.LblExample)
        Me.Panel1.Controls.Add(Me.lblCat7)
        Me.Panel1.Controls.Add(Me.lblCat6)
        Me.Panel1.Controls.Add(Me.TxtCatNoToAdd)
        Me.Panel1.Controls.Add(Me.lblCat5)
        Me.Panel1.Controls.Add(Me.CboCatFix)
        Me.Panel1.Controls.Add(Me.lblCat4)
        Me.Panel1.Controls.Add(Me.lblCat8)
        Me.Panel1.Controls.Add(Me.lblCat1)
        Me.Panel1.Controls.Add(Me.txtCatAtt7SavePath)
        Me.Panel1.Controls.Add(Me.lblCat9)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.btnCatAtt7SavePath)
        Me.Panel1.Controls.Add(Me.txtCatAtt7SourcePath)
        Me.Panel1.Controls.Add(Me.lblCat2)
        Me.Panel1.Controls.Add(Me.btnCatChangeCatNo)
        Me.Panel1.Controls.Add(Me.PictureBox12)
        Me.Panel1.Controls.Add(Me.btnCatMetaDataCasePath)
        Me.Panel1.Location = New System.Drawing.Point(12, 12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(511, 280)
        Me.Panel1.TabIndex = 21
        '
        'txtCatAtt8SavePath
        '
        Me.txtCatAtt8SavePath.Location = New System.Drawing.Point(117, 215)
        Me.txtCatAtt8SavePath.Margin = New System.Windows.Forms.Padding(0)
        Me.txtCatAtt8SavePath.Name = "txtCatAtt8SavePath"
        Me.txtCatAtt8SavePath.Size = New System.Drawing.Size(307, 22)
        Me.txtCatAtt8SavePath.TabIndex = 39
        '
        'lblCat10
        '
        Me.lblCat10.AutoSize = True
        Me.lblCat10.Location = New System.Drawing.Point(8, 222)
        Me.lblCat10.Name = "lblCat10"
        Me.lblCat10.Size = New System.Drawing.Size(65, 12)
        Me.lblCat10.TabIndex = 37
        Me.lblCat10.Text = "另存分類表"
        '
        'PictureBox3
        '
        Me.PictureBox3.BackgroundImage = CType(resources.GetObject("PictureBox3.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PictureBox3.Location = New System.Drawing.Point(87, 215)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(23, 22)
        Me.PictureBox3.TabIndex = 38
        Me.PictureBox3.TabStop = False
        '
        'btnCatAtt8SavePath
        '
        Me.btnCatAtt8SavePath.Location = New System.Drawing.Point(436, 215)
        Me.btnCatAtt8SavePath.Margin = New System.Windows.Forms.Padding(0)
        Me.btnCatAtt8SavePath.Name = "btnCatAtt8SavePath"
        Me.btnCatAtt8SavePath.Size = New System.Drawing.Size(56, 23)
        Me.btnCatAtt8SavePath.TabIndex = 40
        Me.btnCatAtt8SavePath.Text = "瀏 覽"
        Me.btnCatAtt8SavePath.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnCatAtt8SavePath.UseVisualStyleBackColor = True
        '
        'txtCatAtt8SourcePath
        '
        Me.txtCatAtt8SourcePath.Location = New System.Drawing.Point(119, 63)
        Me.txtCatAtt8SourcePath.Margin = New System.Windows.Forms.Padding(0)
        Me.txtCatAtt8SourcePath.Name = "txtCatAtt8SourcePath"
        Me.txtCatAtt8SourcePath.Size = New System.Drawing.Size(307, 22)
        Me.txtCatAtt8SourcePath.TabIndex = 35
        '
        'lblCat3
        '
        Me.lblCat3.AutoSize = True
        Me.lblCat3.Location = New System.Drawing.Point(10, 70)
        Me.lblCat3.Name = "lblCat3"
        Me.lblCat3.Size = New System.Drawing.Size(65, 12)
        Me.lblCat3.TabIndex = 33
        Me.lblCat3.Text = "來源分類表"
        '
        'PictureBox2
        '
        Me.PictureBox2.BackgroundImage = CType(resources.GetObject("PictureBox2.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PictureBox2.Location = New System.Drawing.Point(89, 63)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(23, 22)
        Me.PictureBox2.TabIndex = 34
        Me.PictureBox2.TabStop = False
        '
        'btnCatAtt8SourcePath
        '
        Me.btnCatAtt8SourcePath.Location = New System.Drawing.Point(438, 63)
        Me.btnCatAtt8SourcePath.Margin = New System.Windows.Forms.Padding(0)
        Me.btnCatAtt8SourcePath.Name = "btnCatAtt8SourcePath"
        Me.btnCatAtt8SourcePath.Size = New System.Drawing.Size(56, 23)
        Me.btnCatAtt8SourcePath.TabIndex = 36
        Me.btnCatAtt8SourcePath.Text = "瀏 覽"
        Me.btnCatAtt8SourcePath.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnCatAtt8SourcePath.UseVisualStyleBackColor = True
        '
        'LblExample
        '
        Me.LblExample.AutoSize = True
        Me.LblExample.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LblExample.Location = New System.Drawing.Point(338, 105)
        Me.LblExample.Name = "LblExample"
        Me.LblExample.Size = New System.Drawing.Size(0, 12)
        Me.LblExample.TabIndex = 32
        '
        'lblCat7
        '
        Me.lblCat7.AutoSize = True
        Me.lblCat7.Location = New System.Drawing.Point(267, 132)
        Me.lblCat7.Name = "lblCat7"
        Me.lblCat7.Size = New System.Drawing.Size(65, 12)
        Me.lblCat7.TabIndex = 31
        Me.lblCat7.Text = "合併範例："
        '
        'lblCat6
        '
        Me.lblCat6.AutoSize = True
        Me.lblCat6.Location = New System.Drawing.Point(15, 148)
        Me.lblCat6.Name = "lblCat6"
        Me.lblCat6.Size = New System.Drawing.Size(89, 12)
        Me.lblCat6.TabIndex = 30
        Me.lblCat6.Text = "附加分類號內容"
        '
        'TxtCatNoToAdd
        '
        Me.TxtCatNoToAdd.Location = New System.Drawing.Point(119, 141)
        Me.TxtCatNoToAdd.Name = "TxtCatNoToAdd"
        Me.TxtCatNoToAdd.Size = New System.Drawing.Size(121, 22)
        Me.TxtCatNoToAdd.TabIndex = 29
        '
        'lblCat5
        '
        Me.lblCat5.AutoSize = True
        Me.lblCat5.Location = New System.Drawing.Point(14, 121)
        Me.lblCat5.Name = "lblCat5"
        Me.lblCat5.Size = New System.Drawing.Size(89, 12)
        Me.lblCat5.TabIndex = 28
        Me.lblCat5.Text = "附加分類號位於"
        '
        'CboCatFix
        '
        Me.CboCatFix.AutoCompleteCustomSource.AddRange(New String() {"原分類號前", "原分類號後"})
        Me.CboCatFix.FormattingEnabled = True
        Me.CboCatFix.Items.AddRange(New Object() {"原分類號前", "原分類號後"})
        Me.CboCatFix.Location = New System.Drawing.Point(119, 114)
        Me.CboCatFix.Name = "CboCatFix"
        Me.CboCatFix.Size = New System.Drawing.Size(121, 20)
        Me.CboCatFix.TabIndex = 27
        '
        'lblCat4
        '
        Me.lblCat4.AutoSize = True
        Me.lblCat4.ForeColor = System.Drawing.Color.Red
        Me.lblCat4.Location = New System.Drawing.Point(12, 99)
        Me.lblCat4.Name = "lblCat4"
        Me.lblCat4.Size = New System.Drawing.Size(113, 12)
        Me.lblCat4.TabIndex = 26
        Me.lblCat4.Text = "步驟二：修改分類號"
        '
        'lblCat8
        '
        Me.lblCat8.AutoSize = True
        Me.lblCat8.ForeColor = System.Drawing.Color.Red
        Me.lblCat8.Location = New System.Drawing.Point(12, 172)
        Me.lblCat8.Name = "lblCat8"
        Me.lblCat8.Size = New System.Drawing.Size(200, 12)
        Me.lblCat8.TabIndex = 25
        Me.lblCat8.Text = "步驟三：儲存修改後檔案目錄/分類表"
        '
        'lblCat1
        '
        Me.lblCat1.AutoSize = True
        Me.lblCat1.ForeColor = System.Drawing.Color.Red
        Me.lblCat1.Location = New System.Drawing.Point(12, 13)
        Me.lblCat1.Name = "lblCat1"
        Me.lblCat1.Size = New System.Drawing.Size(188, 12)
        Me.lblCat1.TabIndex = 23
        Me.lblCat1.Text = "步驟一：選擇來源檔案目錄/分類表"
        '
        'txtCatAtt7SavePath
        '
        Me.txtCatAtt7SavePath.Location = New System.Drawing.Point(117, 187)
        Me.txtCatAtt7SavePath.Margin = New System.Windows.Forms.Padding(0)
        Me.txtCatAtt7SavePath.Name = "txtCatAtt7SavePath"
        Me.txtCatAtt7SavePath.Size = New System.Drawing.Size(307, 22)
        Me.txtCatAtt7SavePath.TabIndex = 21
        '
        'lblCat9
        '
        Me.lblCat9.AutoSize = True
        Me.lblCat9.Location = New System.Drawing.Point(8, 194)
        Me.lblCat9.Name = "lblCat9"
        Me.lblCat9.Size = New System.Drawing.Size(77, 12)
        Me.lblCat9.TabIndex = 19
        Me.lblCat9.Text = "另存檔案目錄"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImage = CType(resources.GetObject("PictureBox1.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PictureBox1.Location = New System.Drawing.Point(87, 187)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(23, 22)
        Me.PictureBox1.TabIndex = 20
        Me.PictureBox1.TabStop = False
        '
        'btnCatAtt7SavePath
        '
        Me.btnCatAtt7SavePath.Location = New System.Drawing.Point(436, 187)
        Me.btnCatAtt7SavePath.Margin = New System.Windows.Forms.Padding(0)
        Me.btnCatAtt7SavePath.Name = "btnCatAtt7SavePath"
        Me.btnCatAtt7SavePath.Size = New System.Drawing.Size(56, 23)
        Me.btnCatAtt7SavePath.TabIndex = 22
        Me.btnCatAtt7SavePath.Text = "瀏 覽"
        Me.btnCatAtt7SavePath.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnCatAtt7SavePath.UseVisualStyleBackColor = True
        '
        'txtCatAtt7SourcePath
        '
        Me.txtCatAtt7SourcePath.Location = New System.Drawing.Point(119, 34)
        Me.txtCatAtt7SourcePath.Margin = New System.Windows.Forms.Padding(0)
        Me.txtCatAtt7SourcePath.Name = "txtCatAtt7SourcePath"
        Me.txtCatAtt7SourcePath.Size = New System.Drawing.Size(307, 22)
        Me.txtCatAtt7SourcePath.TabIndex = 16
        '
        'lblCat2
        '
        Me.lblCat2.AutoSize = True
        Me.lblCat2.Location = New System.Drawing.Point(10, 41)
        Me.lblCat2.Name = "lblCat2"
        Me.lblCat2.Size = New System.Drawing.Size(77, 12)
        Me.lblCat2.TabIndex = 2
        Me.lblCat2.Text = "來源檔案目錄"
        '
        'btnCatChangeCatNo
        '
        Me.btnCatChangeCatNo.Location = New System.Drawing.Point(400, 247)
        Me.btnCatChangeCatNo.Margin = New System.Windows.Forms.Padding(0)
        Me.btnCatChangeCatNo.Name = "btnCatChangeCatNo"
        Me.btnCatChangeCatNo.Size = New System.Drawing.Size(92, 23)
        Me.btnCatChangeCatNo.TabIndex = 18
        Me.btnCatChangeCatNo.Text = "修改分類號"
        Me.btnCatChangeCatNo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnCatChangeCatNo.UseVisualStyleBackColor = True
        '
        'PictureBox12
        '
        Me.PictureBox12.BackgroundImage = CType(resources.GetObject("PictureBox12.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox12.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PictureBox12.Location = New System.Drawing.Point(89, 34)
        Me.PictureBox12.Name = "PictureBox12"
        Me.PictureBox12.Size = New System.Drawing.Size(23, 22)
        Me.PictureBox12.TabIndex = 8
        Me.PictureBox12.TabStop = False
        '
        'btnCatMetaDataCasePath
        '
        Me.btnCatMetaDataCasePath.Location = New System.Drawing.Point(438, 34)
        Me.btnCatMetaDataCasePath.Margin = New System.Windows.Forms.Padding(0)
        Me.btnCatMetaDataCasePath.Name = "btnCatMetaDataCasePath"
        Me.btnCatMetaDataCasePath.Size = New System.Drawing.Size(56, 23)
        Me.btnCatMetaDataCasePath.TabIndex = 17
        Me.btnCatMetaDataCasePath.Text = "瀏 覽"
        Me.btnCatMetaDataCasePath.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.btnCatMetaDataCasePath.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(434, 305)
        Me.Button2.Margin = New System.Windows.Forms.Padding(0)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(92, 23)
        Me.Button2.TabIndex = 33
        Me.Button2.Text = "離 開"
        Me.Button2.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.Button2.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'BatchChangeCatNo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(535, 337)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "BatchChangeCatNo"
        Me.Text = "批次修改分類號"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox12, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblCat8 As System.Windows.Forms.Label
    Friend WithEvents lblCat1 As System.Windows.Forms.Label
    Friend WithEvents txtCatAtt7SavePath As System.Windows.Forms.TextBox
    Friend WithEvents lblCat9 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents btnCatAtt7SavePath As System.Windows.Forms.Button
    Friend WithEvents txtCatAtt7SourcePath As System.Windows.Forms.TextBox
    Friend WithEvents lblCat2 As System.Windows.Forms.Label
    Friend WithEvents btnCatChangeCatNo As System.Windows.Forms.Button
    Friend WithEvents PictureBox12 As System.Windows.Forms.PictureBox
    Friend WithEvents btnCatMetaDataCasePath As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lblCat5 As System.Windows.Forms.Label
    Friend WithEvents CboCatFix As System.Windows.Forms.ComboBox
    Friend WithEvents lblCat4 As System.Windows.Forms.Label
    Friend WithEvents LblExample As System.Windows.Forms.Label
    Friend WithEvents lblCat7 As System.Windows.Forms.Label
    Friend WithEvents lblCat6 As System.Windows.Forms.Label
    Friend WithEvents TxtCatNoToAdd As System.Windows.Forms.TextBox
    Friend WithEvents txtCatAtt8SourcePath As System.Windows.Forms.TextBox
    Friend WithEvents lblCat3 As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents btnCatAtt8SourcePath As System.Windows.Forms.Button
    Friend WithEvents txtCatAtt8SavePath As System.Windows.Forms.TextBox
    Friend WithEvents lblCat10 As System.Windows.Forms.Label
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents btnCatAtt8SavePath As System.Windows.Forms.Button
End Class
