Imports System.Data.Common
Imports Com.Fennono.DigitalFilesToolKits.DataAcess
Imports Com.Fennono.DigitalFilesToolKits.Entity

Partial Public Class frmDetailScreen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes one Files row for a checked file: the plan number ("" outside an appraisal plan), the
    ''' file's path, today's date, the agency the program logs under, and the check result as
    ''' XMLFile.驗證結果訊息 gives it ("無錯誤" when nothing failed, otherwise the failed result
    ''' names). Shared, since VerifyEnveLib calls it through the class name.
    ''' </summary>
    Friend Shared Sub writeLog(ByVal planNo As String, ByVal xf As XMLFile)
        Using cnn As DbConnection = CommonDB.CreateConnection(DataAcess.configuration.連結字串)
            cnn.Open()
            Using cmd As DbCommand = cnn.CreateCommand()
                cmd.CommandText = "Insert Into Files (PlanNo,FileName,CheckDate,OrgID,ErrorMessage) Values(?,?,?,?,?)"
                For Each value As Object In New Object() {planNo, xf.fileName, DateTime.Today, AppSettings.OrgID, xf.驗證結果訊息}
                    Dim p As DbParameter = cmd.CreateParameter()
                    p.Value = value
                    cmd.Parameters.Add(p)
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Shows the current page image in picViewer at the current zoom: _currRatio percent of the
    ''' image's pixel size (so the post-object hit test, which divides the mouse position by the
    ''' same ratio, lines up). No current image clears the viewer.
    ''' </summary>
    Private Sub showThumbnailImage()
        If _currImage Is Nothing Then
            picViewer.Image = Nothing
            Return
        End If
        Dim w As Integer = Math.Max(1, CInt(_currImage.Width * _currRatio / 100))
        Dim h As Integer = Math.Max(1, CInt(_currImage.Height * _currRatio / 100))
        Dim thumbnail As New Bitmap(w, h)
        Using g As Graphics = Graphics.FromImage(thumbnail)
            g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
            g.DrawImage(_currImage, 0, 0, w, h)
        End Using
        picViewer.Image = thumbnail
    End Sub

#Region "Word 報告"
    ''' <summary>
    ''' Replaces the text of the bookmark with value.
    ''' </summary>
    Private Sub InsertBookMarkValue(ByVal doc As Microsoft.Office.Interop.Word.Document, ByVal bookMark As String, ByVal value As String)
        doc.Bookmarks.Item(bookMark).Range.Text = value
    End Sub

    ''' <summary>
    ''' Adds value after the text of the bookmark.
    ''' </summary>
    Private Sub InsertAfterBookMarkValue(ByVal doc As Microsoft.Office.Interop.Word.Document, ByVal bookMark As String, ByVal value As String)
        doc.Bookmarks.Item(bookMark).Range.InsertAfter(value)
    End Sub

    ''' <summary>
    ''' Puts dt at the bookmark as a ruled table: a header row of the column names, then one row
    ''' per data row.
    ''' </summary>
    Private Sub CreateBookMarkTable(ByVal doc As Microsoft.Office.Interop.Word.Document, ByVal bookMark As String, ByVal dt As DataTable)
        Dim table As Microsoft.Office.Interop.Word.Table = doc.Tables.Add(doc.Bookmarks.Item(bookMark).Range, dt.Rows.Count + 1, dt.Columns.Count)
        For c As Integer = 0 To dt.Columns.Count - 1
            table.Cell(1, c + 1).Range.Text = dt.Columns(c).ColumnName
        Next
        For r As Integer = 0 To dt.Rows.Count - 1
            For c As Integer = 0 To dt.Columns.Count - 1
                table.Cell(r + 2, c + 1).Range.Text = dt.Rows(r)(c).ToString
            Next
        Next
        SetTableFormat(table)
    End Sub

    Private Sub CreateAtt1Table(ByVal doc As Microsoft.Office.Interop.Word.Document, ByVal dt As DataTable)
        CreateBookMarkTable(doc, "附件一", dt)
    End Sub

    Private Sub CreateAtt3Table(ByVal doc As Microsoft.Office.Interop.Word.Document, ByVal dt As DataTable)
        CreateBookMarkTable(doc, "附件三", dt)
    End Sub

    Private Sub CreateAtt4Table(ByVal doc As Microsoft.Office.Interop.Word.Document, ByVal dt As DataTable)
        CreateBookMarkTable(doc, "附件四", dt)
    End Sub

    Private Sub CreateAtt5Table(ByVal doc As Microsoft.Office.Interop.Word.Document, ByVal dt As DataTable)
        CreateBookMarkTable(doc, "附件五", dt)
    End Sub

    Private Sub CreateAtt6Table(ByVal doc As Microsoft.Office.Interop.Word.Document, ByVal dt As DataTable)
        CreateBookMarkTable(doc, "附件六", dt)
    End Sub

    Private Sub CreateAtt7Table(ByVal doc As Microsoft.Office.Interop.Word.Document, ByVal dt As DataTable)
        CreateBookMarkTable(doc, "附件七", dt)
    End Sub

    Private Sub CreateAtt8Table(ByVal doc As Microsoft.Office.Interop.Word.Document, ByVal dt As DataTable)
        CreateBookMarkTable(doc, "附件八", dt)
    End Sub
#End Region

End Class
