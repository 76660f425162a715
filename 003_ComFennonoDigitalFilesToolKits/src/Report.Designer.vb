<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Report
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
        Me.components = New System.ComponentModel.Container()
        Dim ReportDataSource3 As Microsoft.Reporting.WinForms.ReportDataSource = New Microsoft.Reporting.WinForms.ReportDataSource()
        Dim ReportDataSource4 As Microsoft.Reporting.WinForms.ReportDataSource = New Microsoft.Reporting.WinForms.ReportDataSource()
        Me.reportViewer2 = New Microsoft.Reporting.WinForms.ReportViewer()
        Me.reportViewer1 = New Microsoft.Reporting.WinForms.ReportViewer()
        Me.button1 = New System.Windows.Forms.Button()
        Me.label1 = New System.Windows.Forms.Label()
        Me.panel1 = New System.Windows.Forms.Panel()
        Me.comboBoxFilter = New System.Windows.Forms.ComboBox()
        Me.button2 = New System.Windows.Forms.Button()
        Me.StatisticsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.XMLFileBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.panel1.SuspendLayout()
        CType(Me.StatisticsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XMLFileBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'reportViewer2
        '
        Me.reportViewer2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        ReportDataSource3.Name = "電子檔案封裝檔檢測及瀏覽器_Statistics"
        ReportDataSource3.Value = Me.StatisticsBindingSource
        Me.reportViewer2.LocalReport.DataSources.Add(ReportDataSource3)
        Me.reportViewer2.LocalReport.ReportEmbeddedResource = "Com.Fennono.DigitalFilesToolKits.ReportSessionStatistics.rdlc"
        Me.reportViewer2.Location = New System.Drawing.Point(0, 39)
        Me.reportViewer2.Name = "reportViewer2"
        Me.reportViewer2.Size = New System.Drawing.Size(520, 297)
        Me.reportViewer2.TabIndex = 9
        '
        'reportViewer1
        '
        Me.reportViewer1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        ReportDataSource4.Name = "Com_Fennono_DigitalFilesToolKits_Statistics"
        ReportDataSource4.Value = Me.XMLFileBindingSource
        Me.reportViewer1.LocalReport.DataSources.Add(ReportDataSource4)
        Me.reportViewer1.LocalReport.ReportEmbeddedResource = "Com.Fennono.DigitalFilesToolKits.ReportCheck.rdlc"
        Me.reportViewer1.Location = New System.Drawing.Point(0, 39)
        Me.reportViewer1.Name = "reportViewer1"
        Me.reportViewer1.Size = New System.Drawing.Size(520, 297)
        Me.reportViewer1.TabIndex = 6
        '
        'button1
        '
        Me.button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.button1.Location = New System.Drawing.Point(416, 9)
        Me.button1.Name = "button1"
        Me.button1.Size = New System.Drawing.Size(92, 24)
        Me.button1.TabIndex = 8
        Me.button1.Text = "檢視統計圖"
        Me.button1.UseVisualStyleBackColor = True
        '
        'label1
        '
        Me.label1.Font = New System.Drawing.Font("新細明體", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.label1.Location = New System.Drawing.Point(10, 9)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(37, 23)
        Me.label1.TabIndex = 2
        Me.label1.Text = "篩選"
        Me.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'panel1
        '
        Me.panel1.Controls.Add(Me.label1)
        Me.panel1.Controls.Add(Me.comboBoxFilter)
        Me.panel1.Location = New System.Drawing.Point(0, 0)
        Me.panel1.Name = "panel1"
        Me.panel1.Size = New System.Drawing.Size(251, 39)
        Me.panel1.TabIndex = 7
        '
        'comboBoxFilter
        '
        Me.comboBoxFilter.FormattingEnabled = True
        Me.comboBoxFilter.Items.AddRange(New Object() {"列出所有檔案", "僅列出成功的檔案", "僅列出失敗的檔案"})
        Me.comboBoxFilter.Location = New System.Drawing.Point(53, 12)
        Me.comboBoxFilter.Name = "comboBoxFilter"
        Me.comboBoxFilter.Size = New System.Drawing.Size(182, 20)
        Me.comboBoxFilter.TabIndex = 1
        '
        'button2
        '
        Me.button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.button2.Location = New System.Drawing.Point(318, 9)
        Me.button2.Name = "button2"
        Me.button2.Size = New System.Drawing.Size(92, 24)
        Me.button2.TabIndex = 10
        Me.button2.Text = "檢視報表"
        Me.button2.UseVisualStyleBackColor = True
        '
        'StatisticsBindingSource
        '
        Me.StatisticsBindingSource.DataMember = "Statistics"
        '
        'XMLFileBindingSource
        '
        Me.XMLFileBindingSource.DataSource = GetType(Com.Fennono.DigitalFilesToolKits.Entity.XMLFile)
        '
        'Report
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(520, 336)
        Me.Controls.Add(Me.button1)
        Me.Controls.Add(Me.panel1)
        Me.Controls.Add(Me.button2)
        Me.Controls.Add(Me.reportViewer1)
        Me.Controls.Add(Me.reportViewer2)
        Me.Name = "Report"
        Me.Text = "Report"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.panel1.ResumeLayout(False)
        CType(Me.StatisticsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XMLFileBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents reportViewer2 As Microsoft.Reporting.WinForms.ReportViewer
    Friend WithEvents reportViewer1 As Microsoft.Reporting.WinForms.ReportViewer
    Private WithEvents button1 As System.Windows.Forms.Button
    Private WithEvents label1 As System.Windows.Forms.Label
    Private WithEvents panel1 As System.Windows.Forms.Panel
    Private WithEvents comboBoxFilter As System.Windows.Forms.ComboBox
    Private WithEvents button2 As System.Windows.Forms.Button
    Friend WithEvents StatisticsBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents XMLFileBindingSource As System.Windows.Forms.BindingSource
End Class
