<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFixMustColValues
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
        Me.labelHint = New System.Windows.Forms.Label()
        Me.splitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.groupBoxCase = New System.Windows.Forms.GroupBox()
        Me.dataGridViewCase = New System.Windows.Forms.DataGridView()
        Me.groupBoxDoc = New System.Windows.Forms.GroupBox()
        Me.dataGridViewDoc = New System.Windows.Forms.DataGridView()
        Me.panelButtons = New System.Windows.Forms.Panel()
        Me.buttonOK = New System.Windows.Forms.Button()
        Me.buttonCancel = New System.Windows.Forms.Button()
        Me.splitContainer1.Panel1.SuspendLayout()
        Me.splitContainer1.Panel2.SuspendLayout()
        Me.splitContainer1.SuspendLayout()
        Me.groupBoxCase.SuspendLayout()
        CType(Me.dataGridViewCase, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupBoxDoc.SuspendLayout()
        CType(Me.dataGridViewDoc, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'labelHint
        '
        Me.labelHint.Dock = System.Windows.Forms.DockStyle.Top
        Me.labelHint.Location = New System.Drawing.Point(0, 0)
        Me.labelHint.Name = "labelHint"
        Me.labelHint.Padding = New System.Windows.Forms.Padding(6, 6, 6, 0)
        Me.labelHint.Size = New System.Drawing.Size(784, 28)
        Me.labelHint.TabIndex = 0
        Me.labelHint.Text = "下列詮釋資料有必要欄位未輸入，請於粉紅色欄位輸入資料後按「確定」；按「取消」則不修正。"
        '
        'splitContainer1
        '
        Me.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitContainer1.Location = New System.Drawing.Point(0, 28)
        Me.splitContainer1.Name = "splitContainer1"
        Me.splitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitContainer1.Panel1
        '
        Me.splitContainer1.Panel1.Controls.Add(Me.groupBoxCase)
        '
        'splitContainer1.Panel2
        '
        Me.splitContainer1.Panel2.Controls.Add(Me.groupBoxDoc)
        Me.splitContainer1.Size = New System.Drawing.Size(784, 453)
        Me.splitContainer1.SplitterDistance = 200
        Me.splitContainer1.TabIndex = 1
        '
        'groupBoxCase
        '
        Me.groupBoxCase.Controls.Add(Me.dataGridViewCase)
        Me.groupBoxCase.Dock = System.Windows.Forms.DockStyle.Fill
        Me.groupBoxCase.Location = New System.Drawing.Point(0, 0)
        Me.groupBoxCase.Name = "groupBoxCase"
        Me.groupBoxCase.Size = New System.Drawing.Size(784, 200)
        Me.groupBoxCase.TabIndex = 0
        Me.groupBoxCase.TabStop = False
        Me.groupBoxCase.Text = "案卷"
        '
        'dataGridViewCase
        '
        Me.dataGridViewCase.AllowUserToAddRows = False
        Me.dataGridViewCase.AllowUserToDeleteRows = False
        Me.dataGridViewCase.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dataGridViewCase.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dataGridViewCase.Location = New System.Drawing.Point(3, 18)
        Me.dataGridViewCase.Name = "dataGridViewCase"
        Me.dataGridViewCase.RowTemplate.Height = 24
        Me.dataGridViewCase.Size = New System.Drawing.Size(778, 179)
        Me.dataGridViewCase.TabIndex = 0
        '
        'groupBoxDoc
        '
        Me.groupBoxDoc.Controls.Add(Me.dataGridViewDoc)
        Me.groupBoxDoc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.groupBoxDoc.Location = New System.Drawing.Point(0, 0)
        Me.groupBoxDoc.Name = "groupBoxDoc"
        Me.groupBoxDoc.Size = New System.Drawing.Size(784, 249)
        Me.groupBoxDoc.TabIndex = 0
        Me.groupBoxDoc.TabStop = False
        Me.groupBoxDoc.Text = "案件"
        '
        'dataGridViewDoc
        '
        Me.dataGridViewDoc.AllowUserToAddRows = False
        Me.dataGridViewDoc.AllowUserToDeleteRows = False
        Me.dataGridViewDoc.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dataGridViewDoc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dataGridViewDoc.Location = New System.Drawing.Point(3, 18)
        Me.dataGridViewDoc.Name = "dataGridViewDoc"
        Me.dataGridViewDoc.RowTemplate.Height = 24
        Me.dataGridViewDoc.Size = New System.Drawing.Size(778, 228)
        Me.dataGridViewDoc.TabIndex = 0
        '
        'panelButtons
        '
        Me.panelButtons.Controls.Add(Me.buttonOK)
        Me.panelButtons.Controls.Add(Me.buttonCancel)
        Me.panelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelButtons.Location = New System.Drawing.Point(0, 481)
        Me.panelButtons.Name = "panelButtons"
        Me.panelButtons.Size = New System.Drawing.Size(784, 40)
        Me.panelButtons.TabIndex = 2
        '
        'buttonOK
        '
        Me.buttonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonOK.Location = New System.Drawing.Point(622, 6)
        Me.buttonOK.Name = "buttonOK"
        Me.buttonOK.Size = New System.Drawing.Size(72, 29)
        Me.buttonOK.TabIndex = 0
        Me.buttonOK.Text = "確定"
        Me.buttonOK.UseVisualStyleBackColor = True
        '
        'buttonCancel
        '
        Me.buttonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancel.Location = New System.Drawing.Point(700, 6)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(72, 29)
        Me.buttonCancel.TabIndex = 1
        Me.buttonCancel.Text = "取消"
        Me.buttonCancel.UseVisualStyleBackColor = True
        '
        'frmFixMustColValues
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.buttonCancel
        Me.ClientSize = New System.Drawing.Size(784, 521)
        Me.Controls.Add(Me.splitContainer1)
        Me.Controls.Add(Me.labelHint)
        Me.Controls.Add(Me.panelButtons)
        Me.Name = "frmFixMustColValues"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "修正詮釋資料必要欄位"
        Me.splitContainer1.Panel1.ResumeLayout(False)
        Me.splitContainer1.Panel2.ResumeLayout(False)
        Me.splitContainer1.ResumeLayout(False)
        Me.groupBoxCase.ResumeLayout(False)
        CType(Me.dataGridViewCase, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupBoxDoc.ResumeLayout(False)
        CType(Me.dataGridViewDoc, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents labelHint As System.Windows.Forms.Label
    Private WithEvents splitContainer1 As System.Windows.Forms.SplitContainer
    Private WithEvents groupBoxCase As System.Windows.Forms.GroupBox
    Private WithEvents dataGridViewCase As System.Windows.Forms.DataGridView
    Private WithEvents groupBoxDoc As System.Windows.Forms.GroupBox
    Private WithEvents dataGridViewDoc As System.Windows.Forms.DataGridView
    Private WithEvents panelButtons As System.Windows.Forms.Panel
    Private WithEvents buttonOK As System.Windows.Forms.Button
    Private WithEvents buttonCancel As System.Windows.Forms.Button
End Class
