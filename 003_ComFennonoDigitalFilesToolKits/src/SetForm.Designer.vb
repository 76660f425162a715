<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SetForm
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    Friend WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents btSave As System.Windows.Forms.Button
    Friend WithEvents txContent As System.Windows.Forms.TextBox
    Friend WithEvents ddlSystemList As System.Windows.Forms.ComboBox
    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.label1 = New System.Windows.Forms.Label
        Me.btSave = New System.Windows.Forms.Button
        Me.txContent = New System.Windows.Forms.TextBox
        Me.ddlSystemList = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'label1
        '
        Me.label1.Location = New System.Drawing.Point(8, 40)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(112, 16)
        Me.label1.TabIndex = 13
        Me.label1.Text = "預設建議事項："
        '
        'btSave
        '
        Me.btSave.BackColor = System.Drawing.SystemColors.Control
        Me.btSave.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.btSave.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btSave.Location = New System.Drawing.Point(206, 8)
        Me.btSave.Name = "btSave"
        Me.btSave.Size = New System.Drawing.Size(96, 29)
        Me.btSave.TabIndex = 12
        Me.btSave.Text = "儲存"
        Me.btSave.UseVisualStyleBackColor = False
        '
        'txContent
        '
        Me.txContent.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.txContent.Location = New System.Drawing.Point(0, 56)
        Me.txContent.Multiline = True
        Me.txContent.Name = "txContent"
        Me.txContent.Size = New System.Drawing.Size(312, 248)
        Me.txContent.TabIndex = 11
        '
        'ddlSystemList
        '
        Me.ddlSystemList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddlSystemList.Location = New System.Drawing.Point(6, 12)
        Me.ddlSystemList.Name = "ddlSystemList"
        Me.ddlSystemList.Size = New System.Drawing.Size(192, 20)
        Me.ddlSystemList.TabIndex = 10
        '
        'SetForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 15)
        Me.ClientSize = New System.Drawing.Size(312, 304)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.btSave)
        Me.Controls.Add(Me.txContent)
        Me.Controls.Add(Me.ddlSystemList)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "SetForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "設定建議事項"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
