<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ChooseOrg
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
        Me.button2 = New System.Windows.Forms.Button()
        Me.label1 = New System.Windows.Forms.Label()
        Me.button1 = New System.Windows.Forms.Button()
        Me.textBoxOrgFullName = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'button2
        '
        Me.button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.button2.Location = New System.Drawing.Point(367, 39)
        Me.button2.Name = "button2"
        Me.button2.Size = New System.Drawing.Size(72, 29)
        Me.button2.TabIndex = 7
        Me.button2.Text = "取消"
        Me.button2.UseVisualStyleBackColor = True
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.label1.Location = New System.Drawing.Point(7, 12)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(59, 13)
        Me.label1.TabIndex = 6
        Me.label1.Text = "機關全銜"
        '
        'button1
        '
        Me.button1.Location = New System.Drawing.Point(367, 4)
        Me.button1.Name = "button1"
        Me.button1.Size = New System.Drawing.Size(72, 29)
        Me.button1.TabIndex = 5
        Me.button1.Text = "確定"
        Me.button1.UseVisualStyleBackColor = True
        '
        'textBoxOrgFullName
        '
        Me.textBoxOrgFullName.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.textBoxOrgFullName.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.textBoxOrgFullName.Location = New System.Drawing.Point(72, 9)
        Me.textBoxOrgFullName.Name = "textBoxOrgFullName"
        Me.textBoxOrgFullName.Size = New System.Drawing.Size(289, 22)
        Me.textBoxOrgFullName.TabIndex = 4
        '
        'ChooseOrg
        '
        Me.AcceptButton = Me.button1
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.button2
        Me.ClientSize = New System.Drawing.Size(447, 72)
        Me.Controls.Add(Me.button2)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.button1)
        Me.Controls.Add(Me.textBoxOrgFullName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ChooseOrg"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "選擇檔案來源機關"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents button2 As System.Windows.Forms.Button
    Private WithEvents label1 As System.Windows.Forms.Label
    Private WithEvents button1 As System.Windows.Forms.Button
    Private WithEvents textBoxOrgFullName As System.Windows.Forms.TextBox
End Class
