' Shows two local reports over one shared collection of validated XML files: a list of files,
' filtered by the combo box, and a count of successes and failures. The collection is kept from
' construction and passed in again each time a report is built. makeReport shows one viewer, hides
' the other, swaps that viewer's data source and refreshes it. The two buttons toggle the view,
' each disabling itself and enabling the other. XMLFileC filters the files for the list, and
' StatisticsC reduces them to a single row of totals.
Imports Com.Fennono.DigitalFilesToolKits.Entity
Public Class Report
    Dim _xfc As XMLFileCollection

    Public Sub New(ByVal xfc As XMLFileCollection)
        _xfc = xfc
        ' 此為設計工具所需的呼叫。
        InitializeComponent()
        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
    End Sub
    Private Sub Report_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' The filter text must be set before the first build because XMLFileC matches this exact
        ' string, and any text that matches none of its cases yields an empty list.
        Me.comboBoxFilter.Text = "列出所有檔案"
        Me.button2.Enabled = False
        Me.button1.Enabled = True
        makeReport(1)
        reportViewer2.RefreshReport()
    End Sub
    ''' <summary>
    ''' A repid of 1 builds the filtered file list in reportViewer1; any other value builds the
    ''' statistics in reportViewer2.
    ''' </summary>
    Private Sub makeReport(ByVal repid As Integer)
        If repid.Equals(1) Then
            Me.reportViewer1.Visible = True
            Me.reportViewer2.Visible = False
            ' Only the first data source is removed before a new one is added, so repeated
            ' rebuilds keep the viewer at one source. The name given to ReportDataSource must
            ' match the dataset name the report definition uses.
            If (Me.reportViewer1.LocalReport.DataSources.Count > 0) Then
                Me.reportViewer1.LocalReport.DataSources.Remove(Me.reportViewer1.LocalReport.DataSources(0))
            End If
            Dim xmlfc As New XMLFileC(_xfc, comboBoxFilter.Text)
            Me.reportViewer1.LocalReport.DataSources.Add(New Microsoft.Reporting.WinForms.ReportDataSource("Com_Fennono_DigitalFilesToolKits_Entity_XMLFile", xmlfc.GetXMLFiles))

            Me.reportViewer1.RefreshReport()
        Else
            Me.reportViewer2.Visible = True
            Me.reportViewer1.Visible = False
            If (Me.reportViewer2.LocalReport.DataSources.Count > 0) Then
                Me.reportViewer2.LocalReport.DataSources.Remove(Me.reportViewer2.LocalReport.DataSources(0))
            End If
            Dim statisticsc As New StatisticsC(_xfc)
            Me.reportViewer2.LocalReport.DataSources.Add(New Microsoft.Reporting.WinForms.ReportDataSource("Com_Fennono_DigitalFilesToolKits_Statistics", statisticsc.GetStatistics))

            Me.reportViewer2.RefreshReport()
        End If
    End Sub


    Private Sub comboBoxFilter_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles comboBoxFilter.SelectedIndexChanged
        makeReport(1)
    End Sub

    Private Sub button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles button1.Click
        Me.button1.Enabled = False
        Me.button2.Enabled = True
        makeReport(2)
    End Sub

    Private Sub button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles button2.Click
        Me.button2.Enabled = False
        Me.button1.Enabled = True
        makeReport(1)
    End Sub
End Class
Public Class XMLFileC
    Private _XMLFiles As List(Of XMLFile) = New List(Of XMLFile)
    Public Sub New(ByVal xfc As XMLFileCollection, ByVal filter As String)
        For Index As Integer = 0 To xfc.Count - 1
            ' The result is tested as bit flags: a file whose result includes the
            ' decompression-failure flag is left out under every filter, even if other flags are
            ' also set.
            If (xfc.Item(Index).xMLFile驗證結果 And EnumModule.XMLFile驗證結果.解壓縮失敗) <> EnumModule.XMLFile驗證結果.解壓縮失敗 Then
                Select Case filter
                    Case "列出所有檔案"

                        _XMLFiles.Add(xfc.Item(Index))
                    Case "僅列出成功的檔案"
                        If xfc.Item(Index).xMLFile驗證結果 = EnumModule.XMLFile驗證結果.無錯誤 Then
                            _XMLFiles.Add(xfc.Item(Index))
                        End If
                    Case "僅列出失敗的檔案"
                        If xfc.Item(Index).xMLFile驗證結果 <> EnumModule.XMLFile驗證結果.無錯誤 Then
                            _XMLFiles.Add(xfc.Item(Index))
                        End If
                End Select
            End If
        Next
    End Sub
    Public Function GetXMLFiles() As List(Of XMLFile)
        Return _XMLFiles
    End Function
End Class
Public Class StatisticsC
    Private _Statistics As List(Of Statistics)
    Private _successed As Integer = 0
    Private _failed As Integer = 0
    Public Sub New(ByVal xfc As XMLFileCollection)
        _Statistics = New List(Of Statistics)
        For index As Integer = 0 To xfc.Count - 1
            ' Files whose result is 外部檔案不符規定 are counted as successes here, while the list filter
            ' puts them among failures. Unlike XMLFileC, files that failed decompression are not
            ' skipped and fall into the failed count.
            If xfc.Item(index).xMLFile驗證結果 = EnumModule.XMLFile驗證結果.無錯誤 Or xfc.Item(index).xMLFile驗證結果 = EnumModule.XMLFile驗證結果.外部檔案不符規定 Then
                _successed += 1
            Else
                _failed += 1
            End If
        Next
        ' The two totals are wrapped in a one-element list so the report data source receives a
        ' collection holding a single row.
        _Statistics.Add(New Statistics(_successed, _failed))
    End Sub
    Public Function GetStatistics() As List(Of Statistics)
        Return _Statistics
    End Function
End Class
''' <summary>
''' Holds a fixed pair of totals, exposed through read-only properties that the statistics report
''' binds to.
''' </summary>
Public Class Statistics
    Private _successed As Integer = 0
    Private _failed As Integer = 0
    Public Sub New(ByVal successed As Integer, ByVal failed As Integer)
        _successed = successed
        _failed = failed
    End Sub
    Public ReadOnly Property Successed() As Integer
        Get
            Return _successed
        End Get

    End Property
    Public ReadOnly Property Failed() As Integer
        Get
            Return _failed
        End Get

    End Property

End Class
