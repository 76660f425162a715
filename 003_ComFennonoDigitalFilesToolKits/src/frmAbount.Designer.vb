<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbount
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

  '注意: 以下為 Windows Form 設計工具所需的程序
  '可以使用 Windows Form 設計工具進行修改。
  '請不要使用程式碼編輯器進行修改。
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbount))
    Me.btnOK = New System.Windows.Forms.Button
    Me.Label1 = New System.Windows.Forms.Label
    Me.Label2 = New System.Windows.Forms.Label
    Me.PictureBox1 = New System.Windows.Forms.PictureBox
    Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
    CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'btnOK
    '
    Me.btnOK.BackColor = System.Drawing.SystemColors.Control
    Me.btnOK.Location = New System.Drawing.Point(281, 116)
    Me.btnOK.Name = "btnOK"
    Me.btnOK.Size = New System.Drawing.Size(63, 22)
    Me.btnOK.TabIndex = 0
    Me.btnOK.Text = "確 定"
    Me.btnOK.UseVisualStyleBackColor = False
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Location = New System.Drawing.Point(27, 96)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(101, 12)
    Me.Label1.TabIndex = 1
    Me.Label1.Text = "電子封裝檔工具箱"
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Location = New System.Drawing.Point(27, 121)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(67, 12)
    Me.Label2.TabIndex = 2
    Me.Label2.Text = "版本: V4.8.9"
    '
    'PictureBox1
    '
    Me.PictureBox1.BackgroundImage = My.Resources.Resources.logo
    Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
    Me.PictureBox1.Location = New System.Drawing.Point(25, 12)
    Me.PictureBox1.Name = "PictureBox1"
    Me.PictureBox1.Size = New System.Drawing.Size(318, 67)
    Me.PictureBox1.TabIndex = 3
    Me.PictureBox1.TabStop = False
    '
    'LinkLabel1
    '
    Me.LinkLabel1.AutoSize = True
    Me.LinkLabel1.Location = New System.Drawing.Point(100, 121)
    Me.LinkLabel1.Name = "LinkLabel1"
    Me.LinkLabel1.Size = New System.Drawing.Size(53, 12)
    Me.LinkLabel1.TabIndex = 4
    Me.LinkLabel1.TabStop = True
    Me.LinkLabel1.Text = "版本資訊"
    '
    'frmAbount
    '
    Me.AutoScaleBaseSize = New System.Drawing.Size(5, 15)
    Me.BackColor = System.Drawing.Color.White
    Me.ClientSize = New System.Drawing.Size(366, 148)
    Me.ControlBox = False
    Me.Controls.Add(Me.LinkLabel1)
    Me.Controls.Add(Me.PictureBox1)
    Me.Controls.Add(Me.Label2)
    Me.Controls.Add(Me.Label1)
    Me.Controls.Add(Me.btnOK)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Name = "frmAbount"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "關於本系統"
    CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents btnOK As System.Windows.Forms.Button

End Class
