' Queries checked files within a date range, optionally filtered by organisation name and error
' status, copies the rows into a DataSet1 table and binds it to the report viewer.
Imports Microsoft.Reporting.WinForms
Imports Com.Fennono.DigitalFilesToolKits.DataAcess
Imports System.Text
Imports System.Data.OleDb
Public Class Query

    Private Sub buttonQuery_Click(sender As Object, e As EventArgs) Handles buttonQuery.Click
        
        ' Clearing old sources stops repeated clicks from binding several sources to one report.
        If Me.reportViewer1.LocalReport.DataSources.Count > 0 Then
            Me.reportViewer1.LocalReport.DataSources.Clear()
        End If
        
        Dim ds As New DataSet1()
        Dim cnn = CommonDB.CreateConnection(configuration.連結字串)

        ' Both date bounds are inclusive, so equal start and end dates select that single day.
        Dim sqlCmm As New StringBuilder(String.Format("Select Files.FileName,Files.CheckDate,Files.ErrorMessage FROM Files INNER JOIN Orgs ON Files.OrgID = Orgs.OrgID Where Files.CheckDate >= #{0}# and Files.CheckDate <= #{1}#", dateTimePickerStart.Value.ToShortDateString(), dateTimePickerEnd.Value.ToShortDateString()))

        If Not textBoxOrgan.Text.Equals(String.Empty) Then
            ' The ? placeholder is filled by the parameter added below; OLE DB binds by position,
            ' not by name.
            sqlCmm.Append("  and Orgs.OrgFullName like ?")
        End If

        ' Any other combo text adds no error-status filter.
        Select Case comboBoxErrCategory.Text
            Case "成功"
                sqlCmm.Append(" and Files.ErrorMessage = '無錯誤'")
            Case "失敗"
                sqlCmm.Append(" and Files.ErrorMessage <> '無錯誤'")
        End Select

        Dim cm As Object = cnn.CreateCommand() : cm.CommandText = sqlCmm.ToString()
        If Not textBoxOrgan.Text.Equals(String.Empty) Then
            cm.Parameters.AddWithValue("@OrgFullName", "%" & textBoxOrgan.Text & "%")
        End If
        cnn.Open()
        Dim rd = cm.ExecuteReader()
        While rd.Read()
            ' Query columns are renamed into the table's FileName, Date and Result columns as
            ' strings.
            Dim dr As DataRow = ds.Tables(0).NewRow()
            dr("FileName") = rd("FileName").ToString()
            dr("Date") = rd("CheckDate").ToString()
            dr("Result") = rd("ErrorMessage").ToString()
            ds.Tables(0).Rows.Add(dr)

        End While
        rd.Close()
        cnn.Close()
        ' This name must match the dataset name the report definition expects.
        Dim rptData As New ReportDataSource("DataSet1_DataTable1", ds.Tables(0))
        Me.reportViewer1.LocalReport.DataSources.Add(rptData)

        Me.reportViewer1.RefreshReport()
        
    End Sub

    Private Sub Query_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' This text matches neither query case, so no status filter applies at start.
        comboBoxErrCategory.Text = "全部"
    End Sub

    Private Sub reportViewer1_Load(sender As Object, e As EventArgs) Handles reportViewer1.Load

    End Sub
End Class
