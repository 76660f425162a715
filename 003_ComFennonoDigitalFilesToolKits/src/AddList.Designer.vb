<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddList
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
        Me.labelCategory = New System.Windows.Forms.Label()
        Me.ddlCategory = New System.Windows.Forms.ComboBox()
        Me.labelName = New System.Windows.Forms.Label()
        Me.txName = New System.Windows.Forms.TextBox()
        Me.labelContent = New System.Windows.Forms.Label()
        Me.txContent = New System.Windows.Forms.TextBox()
        Me.btSave = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'labelCategory
        '
        Me.labelCategory.Location = New System.Drawing.Point(8, 12)
        Me.labelCategory.Name = "labelCategory"
        Me.labelCategory.Size = New System.Drawing.Size(56, 16)
        Me.labelCategory.TabIndex = 0
        Me.labelCategory.Text = "類別："
        '
        'ddlCategory
        '
        Me.ddlCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddlCategory.Items.AddRange(New Object() {"作業系統", "IIS版本", "NET版本", "資料庫"})
        Me.ddlCategory.Location = New System.Drawing.Point(64, 9)
        Me.ddlCategory.Name = "ddlCategory"
        Me.ddlCategory.Size = New System.Drawing.Size(160, 20)
        Me.ddlCategory.TabIndex = 1
        '
        'labelName
        '
        Me.labelName.Location = New System.Drawing.Point(8, 40)
        Me.labelName.Name = "labelName"
        Me.labelName.Size = New System.Drawing.Size(56, 16)
        Me.labelName.TabIndex = 2
        Me.labelName.Text = "名稱："
        '
        'txName
        '
        Me.txName.Location = New System.Drawing.Point(64, 37)
        Me.txName.Name = "txName"
        Me.txName.Size = New System.Drawing.Size(240, 22)
        Me.txName.TabIndex = 3
        '
        'labelContent
        '
        Me.labelContent.Location = New System.Drawing.Point(8, 68)
        Me.labelContent.Name = "labelContent"
        Me.labelContent.Size = New System.Drawing.Size(112, 16)
        Me.labelContent.TabIndex = 4
        Me.labelContent.Text = "預設建議事項："
        '
        'txContent
        '
        Me.txContent.Location = New System.Drawing.Point(8, 88)
        Me.txContent.Multiline = True
        Me.txContent.Name = "txContent"
        Me.txContent.Size = New System.Drawing.Size(296, 160)
        Me.txContent.TabIndex = 5
        '
        'btSave
        '
        Me.btSave.Location = New System.Drawing.Point(152, 256)
        Me.btSave.Name = "btSave"
        Me.btSave.Size = New System.Drawing.Size(72, 29)
        Me.btSave.TabIndex = 6
        Me.btSave.Text = "確定"
        Me.btSave.UseVisualStyleBackColor = True
        '
        'btCancel
        '
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.Location = New System.Drawing.Point(232, 256)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(72, 29)
        Me.btCancel.TabIndex = 7
        Me.btCancel.Text = "取消"
        Me.btCancel.UseVisualStyleBackColor = True
        '
        'AddList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btCancel
        Me.ClientSize = New System.Drawing.Size(312, 293)
        Me.Controls.Add(Me.labelCategory)
        Me.Controls.Add(Me.ddlCategory)
        Me.Controls.Add(Me.labelName)
        Me.Controls.Add(Me.txName)
        Me.Controls.Add(Me.labelContent)
        Me.Controls.Add(Me.txContent)
        Me.Controls.Add(Me.btSave)
        Me.Controls.Add(Me.btCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "AddList"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "新增選項"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents labelCategory As System.Windows.Forms.Label
    Private WithEvents ddlCategory As System.Windows.Forms.ComboBox
    Private WithEvents labelName As System.Windows.Forms.Label
    Private WithEvents txName As System.Windows.Forms.TextBox
    Private WithEvents labelContent As System.Windows.Forms.Label
    Private WithEvents txContent As System.Windows.Forms.TextBox
    Private WithEvents btSave As System.Windows.Forms.Button
    Private WithEvents btCancel As System.Windows.Forms.Button
End Class
