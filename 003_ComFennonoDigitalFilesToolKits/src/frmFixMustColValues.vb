''' <summary>
''' Lets the user fill the required fields the metadata lacked. dsMetaData is the DataSet of
''' MetaDataProcess.GetMetaDataDS: the case and document rows that failed for a blank required
''' field (with all rows of their case) are in 附件七_案卷_錯誤 and 附件七_案件_錯誤, and a column is
''' required where the same column of 附件七_案卷 / 附件七_案件 does not allow DBNull. The grids edit
''' those rows in place, blank required cells shown in pink; OK is accepted once none is left, and
''' the caller then merges the rows back.
''' </summary>
Public Class frmFixMustColValues

    Public dsMetaData As DataSet

    Private Sub frmFixMustColValues_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A new view, because the tables' default views may still carry a RowFilter from the
        ' metadata processing.
        dataGridViewCase.DataSource = New DataView(dsMetaData.Tables("附件七_案卷_錯誤"))
        dataGridViewDoc.DataSource = New DataView(dsMetaData.Tables("附件七_案件_錯誤"))
    End Sub

    Private Function IsRequired(ByVal grid As DataGridView, ByVal columnIndex As Integer) As Boolean
        Dim table As DataTable = dsMetaData.Tables(If(grid Is dataGridViewCase, "附件七_案卷", "附件七_案件"))
        Dim name As String = grid.Columns(columnIndex).DataPropertyName
        Return table.Columns.Contains(name) AndAlso Not table.Columns(name).AllowDBNull
    End Function

    Private Sub dataGridView_CellFormatting(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs) Handles dataGridViewCase.CellFormatting, dataGridViewDoc.CellFormatting
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
        If IsRequired(CType(sender, DataGridView), e.ColumnIndex) AndAlso Convert.ToString(e.Value).Trim = "" Then
            e.CellStyle.BackColor = Color.Pink
        End If
    End Sub

    ''' <summary>
    ''' The number of blank required cells left in the grid.
    ''' </summary>
    Private Function CountBlank(ByVal grid As DataGridView) As Integer
        Dim count As Integer = 0
        For Each row As DataGridViewRow In grid.Rows
            For Each cell As DataGridViewCell In row.Cells
                If IsRequired(grid, cell.ColumnIndex) AndAlso Convert.ToString(cell.Value).Trim = "" Then count += 1
            Next
        Next
        Return count
    End Function

    Private Sub buttonOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonOK.Click
        dataGridViewCase.EndEdit()
        dataGridViewDoc.EndEdit()
        Me.BindingContext(dataGridViewCase.DataSource).EndCurrentEdit()
        Me.BindingContext(dataGridViewDoc.DataSource).EndCurrentEdit()
        Dim blank As Integer = CountBlank(dataGridViewCase) + CountBlank(dataGridViewDoc)
        If blank > 0 Then
            MessageBox.Show(String.Format("尚有{0}個必要欄位未輸入(粉紅色欄位)", blank), "提示訊息", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub buttonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
