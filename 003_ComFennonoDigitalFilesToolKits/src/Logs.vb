Imports Com.Fennono.DigitalFilesToolKits.DataAcess

''' <summary>
''' The check log: every row of the Files table, newest first.
''' </summary>
Public Class Logs

    Private Sub Logs_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        dataGridViewLogs.DataSource = CommonDB.ExecuteSelectQuery("Select * From Files Order By FileID Desc")
        For Each col As DataGridViewColumn In dataGridViewLogs.Columns
            Select Case col.DataPropertyName
                Case "FileID"
                    col.HeaderText = "序號"
                Case "FileName"
                    col.HeaderText = "檔案名稱"
                Case "CheckDate"
                    col.HeaderText = "檢測日期"
                Case "OrgID"
                    col.HeaderText = "機關代號"
                Case "ErrorMessage"
                    col.HeaderText = "檢測結果"
                Case "PlanNo"
                    col.HeaderText = "執行批號"
            End Select
        Next
    End Sub

    ''' <summary>
    ''' The columns are sized to their cells once the rows are on screen.
    ''' </summary>
    Private Sub Logs_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        dataGridViewLogs.AutoResizeColumns()
    End Sub

    Private Sub buttonClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonClose.Click
        Me.Close()
    End Sub
End Class
