<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Logs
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
        Me.dataGridViewLogs = New System.Windows.Forms.DataGridView()
        Me.panelButtons = New System.Windows.Forms.Panel()
        Me.buttonClose = New System.Windows.Forms.Button()
        CType(Me.dataGridViewLogs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'dataGridViewLogs
        '
        Me.dataGridViewLogs.AllowUserToAddRows = False
        Me.dataGridViewLogs.AllowUserToDeleteRows = False
        Me.dataGridViewLogs.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.dataGridViewLogs.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dataGridViewLogs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dataGridViewLogs.Location = New System.Drawing.Point(0, 0)
        Me.dataGridViewLogs.Name = "dataGridViewLogs"
        Me.dataGridViewLogs.ReadOnly = True
        Me.dataGridViewLogs.RowTemplate.Height = 24
        Me.dataGridViewLogs.Size = New System.Drawing.Size(784, 421)
        Me.dataGridViewLogs.TabIndex = 0
        '
        'panelButtons
        '
        Me.panelButtons.Controls.Add(Me.buttonClose)
        Me.panelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelButtons.Location = New System.Drawing.Point(0, 421)
        Me.panelButtons.Name = "panelButtons"
        Me.panelButtons.Size = New System.Drawing.Size(784, 40)
        Me.panelButtons.TabIndex = 1
        '
        'buttonClose
        '
        Me.buttonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonClose.Location = New System.Drawing.Point(700, 6)
        Me.buttonClose.Name = "buttonClose"
        Me.buttonClose.Size = New System.Drawing.Size(72, 29)
        Me.buttonClose.TabIndex = 0
        Me.buttonClose.Text = "關閉"
        Me.buttonClose.UseVisualStyleBackColor = True
        '
        'Logs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.buttonClose
        Me.ClientSize = New System.Drawing.Size(784, 461)
        Me.Controls.Add(Me.dataGridViewLogs)
        Me.Controls.Add(Me.panelButtons)
        Me.Name = "Logs"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "檢測紀錄"
        CType(Me.dataGridViewLogs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents dataGridViewLogs As System.Windows.Forms.DataGridView
    Private WithEvents panelButtons As System.Windows.Forms.Panel
    Private WithEvents buttonClose As System.Windows.Forms.Button
End Class
