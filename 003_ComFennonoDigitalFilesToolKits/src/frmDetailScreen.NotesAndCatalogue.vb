' Serves several tabs of the detail form. It checks one document file by converting it to PDF for
' preview and paging through its DTD errors. It batch-edits XML files, inserting note elements and
' adding text to classification numbers, and it scans a folder for transfer envelope files to
' tally validation results. It also queries run history from the database. Shared state ties the
' handlers together: _exs with labelDTDErrorDetailDI.Tag drive error paging, the notes table feeds
' note insertion, arr6 collects envelopes, and _break lets the stop button end loops that pump
' messages with Application.DoEvents.
Imports System.IO
Imports System.Threading
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.XPath
Imports Com.Fennono.DigitalFilesToolKits.DataAcess
Imports Com.Fennono.DigitalFilesToolKits.Entity

Partial Public Class frmDetailScreen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs DIChecker on the chosen file. When no parsed Document comes back, every reported error
    ''' is recorded. Otherwise it optionally previews a PDF, shows the original XML and reports DTD
    ''' errors. _exs is cleared first so error paging never shows the previous file's exceptions.
    ''' </summary>
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        _exs.Clear()
        Dim msg = "無錯誤"
        Dim filename As String = txtCheckDIPath.Text
        ' An empty or missing path stops here, before anything is written to the Files table.
        If filename = "" OrElse IO.File.Exists(filename) = False Then
            MessageBox.Show("檔案路徑不正確")
            Exit Sub

        End If

        With New Entity.DIChecker
            Dim fileResult = .checkDI(filename)
            Dim di = fileResult.Document

            '錯誤處理
            If di Is Nothing Then
                ' Each parse error becomes its own Files row and, because diFileErrorRecord shows
                ' non-empty text, its own message box.
                For i = 0 To fileResult.Errs.Count - 1
                    diFileErrorRecord(filename, fileResult.Errs(i))
                Next
            Else
                Dim err = ""

                If RadioDI.Checked Then
                    ' The PDF goes to the TEMP folder, named after the input's base name, so
                    ' C:\a\x.xml gives %temp%\x_di.pdf; an earlier file there is deleted so it
                    ' cannot be mistaken for a fresh conversion.
                    Dim temp As String = Environment.GetEnvironmentVariable("temp")
                    Dim pdfPath As String = temp & "\" & Path.GetFileNameWithoutExtension(filename) & "_di.pdf"

                    If File.Exists(pdfPath) Then
                        File.Delete(pdfPath)
                    End If
                    Try

                        ' A conversion exception is swallowed; apart from the missing-DTD message,
                        ' success is judged afterwards only by the output file.
                        DI2PDF(filename, pdfPath)
                    Catch ex As Exception
                        Dim s = ex.ToString
                        If di.DocumentType Is Nothing Then
                            MessageBox.Show("文書本文檔缺少DTD宣告")
                            Exit Try
                        End If
                    End Try

                    ' A zero-length output counts as a failed conversion, the same as no file at
                    ' all.
                    Dim isExist As Boolean = False
                    If IO.File.Exists(pdfPath) Then
                        Dim fi As IO.FileInfo = New IO.FileInfo(pdfPath)


                        If fi.Length > 0 Then
                            isExist = True
                        Else
                            isExist = False
                        End If
                    Else
                        isExist = False
                    End If

                    If isExist Then
                        PdfViewer2.UseXPDF = False
                        PdfViewer2.FileName = pdfPath
                    Else
                        ' Setting err here records the failure now and also keeps the final record
                        ' step below from writing a second row.
                        err = "無法順利將文書本文檔轉置為PDF，因此無法預覽，請確認是否有安裝JAVA執行環境(JRE)。"
                        diFileErrorRecord(filename, err)
                        If MsgBox("是否要另開啟檔案?", MsgBoxStyle.YesNo, "提示訊息") = MsgBoxResult.Yes Then
                            openExtFile(filename)
                        End If
                    End If


                End If


                ' The original document's XML is shown so that schema error line numbers can be
                ' selected in RichTextBox2.
                RichTextBox2.Text = fileResult.OrigDocument.OuterXml

                If fileResult.SchemaErrs.Count > 0 Then
                    For i = 0 To fileResult.SchemaErrs.Count - 1
                        _exs.Add(fileResult.SchemaErrs(i))
                    Next

                    ' Showing index 0 also stores 0 in the label's Tag, which the next/previous
                    ' buttons read.
                    switchDTDExDI(0)
                Else
                    labelDTDErrorDetailDI.Text = "DTD驗證格式正確"
                    labelDTDErrorDetailDI.ForeColor = Color.Green
                    labelDTDErrorCountDI.Visible = False
                End If

                ' A failed conversion has already been recorded above. Otherwise the row says whether
                ' the DTD check found errors ("無錯誤" when err stays empty), which includes the case
                ' where RadioDI is not checked.
                If err = "" Then
                    diFileErrorRecord(filename, If(fileResult.SchemaErrs.Count > 0, "DTD驗證格式錯誤", err))
                End If
            End If


        End With
    End Sub

#Region "DI檔測試用"
    ' DI檔案檢測結果
    Private Sub diFileErrorRecord(ByVal fileName As String, ByVal err As String)

        ' An empty message is stored as the no-error text without a dialog; any other message is
        ' shown to the user before it is stored.
        If err = "" Then
            err = "無錯誤"
        Else
            MessageBox.Show(err)
        End If
        ' Single quotes are doubled so a name like a'b.xml becomes a''b.xml inside the SQL
        ' literal; the date is written as yyyy/MM/dd and OrgID is inserted unquoted.
        CommonDB.ExecuteModifyQuery(String.Format("Insert Into Files (FileName,CheckDate,OrgID,ErrorMessage) Values('{0}','{1}',{2},'{3}')", If(fileName, "").Replace("'", "''"), DateTime.Now.ToString("yyyy/MM/dd"), AppSettings.OrgID, err.Replace("'", "''")))


    End Sub
    ''' <summary>
    ''' Indexes outside 0 to _exs.Count - 1 are ignored, so stepping past either end leaves both the
    ''' display and Tag unchanged.
    ''' </summary>
    Private Sub switchDTDExDI(ByVal idx As Integer)
        If idx < 0 Then
            Exit Sub
        End If
        If idx >= _exs.Count Then
            Exit Sub
        End If
        labelDTDErrorDetailDI.ForeColor = Color.Red
        labelDTDErrorCountDI.Visible = True
        ' With 3 errors and idx 0 the label reads 共有3個錯誤,目前在第1個錯誤, because the shown position is
        ' one-based.
        labelDTDErrorCountDI.Text = String.Format("共有{0}個錯誤,目前在第{1}個錯誤", _exs.Count, idx + 1)

        Dim ex = TryCast(_exs(idx), XmlSchemaException)
        ' Tag holds the current zero-based index; it is the only paging state the buttons have.
        labelDTDErrorDetailDI.Tag = idx
        labelDTDErrorDetailDI.Text = ex.Message & ";行:" & ex.LineNumber.ToString & ",位置:" & ex.LinePosition.ToString
        ' Moves the text box selection to the line reported by the schema exception.
        selectLine(RichTextBox2, ex.LineNumber)
    End Sub

    Private Sub buttonDTDNextErrDI_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonDTDNextErrDI.Click
        ' With no Tag yet the index starts at 0, so the first press of next asks for index 1.
        Dim idx As Integer = 0
        If labelDTDErrorDetailDI.Tag IsNot Nothing Then
            idx = Integer.Parse(labelDTDErrorDetailDI.Tag.ToString)
        End If

        ' Interlocked.Increment on the local adds one and returns the new value; with Tag "2" and
        ' 3 errors it asks for 3, which is rejected.
        switchDTDExDI(Threading.Interlocked.Increment(idx))
    End Sub

    Private Sub buttonDTDPreErrDI_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonDTDPreErrDI.Click
        Dim idx As Integer = 0
        If labelDTDErrorDetailDI.Tag IsNot Nothing Then
            idx = Integer.Parse(labelDTDErrorDetailDI.Tag.ToString)
        End If
        ' From index 0 this asks for -1, which switchDTDExDI ignores.
        switchDTDExDI(Threading.Interlocked.Decrement(idx))
    End Sub
#End Region

#Region "附註清單來源檔案"
    ''' <summary>
    ''' Picks the source XML whose subject elements will receive the notes.
    ''' </summary>
    Private Sub btnNoteMetaDataCasePath_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNoteMetaDataCasePath.Click
        oFileBrowser.Filter = "XML files (*.XML)|*.XML"
        If (oFileBrowser.ShowDialog() = DialogResult.OK) Then
            txtAtt7SourcePath.Text = oFileBrowser.FileName
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Picks where the note-augmented XML is written, offering new.XML as the default name.
    ''' </summary>
    Private Sub BtnAtt7SavePath_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAtt7SavePath.Click
        SaveFileDialog1.Filter = "XML files (*.XML)|*.XML"
        SaveFileDialog1.FileName = "new.XML"
        If (SaveFileDialog1.ShowDialog() = DialogResult.OK) Then
            txtAtt7SavePath.Text = SaveFileDialog1.FileName
        End If
    End Sub

    ''' <summary>
    ''' Checks the inputs, then loads the source with a resolver based on AppSettings.DTDPath. For
    ''' every 案卷/主題 element it inserts one 附註 element per notes row, directly after that subject,
    ''' and saves the result to the chosen path.
    ''' </summary>
    Private Sub BtnStartAddNote_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnStartAddNote.Click
        If txtAtt7SourcePath.Text.Equals(String.Empty) Then
            MessageBox.Show("請輸入檔案來源路徑")
            Return
        End If

        If txtAtt7SavePath.Text.Equals(String.Empty) Then
            MessageBox.Show("請輸入修改後檔案存檔路徑")
            Return
        End If

        If (notes.Rows.Count = 0) Then
            MessageBox.Show("請輸入附註項內容")
            Return
        End If

        If Not IO.File.Exists(txtAtt7SourcePath.Text) Then
            MessageBox.Show("來源檔案不存在")
            Return
        End If
        Dim xmlResolver = New myXmlResolver(AppSettings.DTDPath)
        Dim xmlDocument = New XmlDocument()
        xmlDocument.XmlResolver = xmlResolver
        Try

            xmlDocument.Load(txtAtt7SourcePath.Text)
        Catch ex As XmlException
            ' A parse failure is rethrown with its source URI prepended, and nothing here catches
            ' it.
            Throw New Exception(ex.SourceUri & ex.Message)
        End Try


        ' Matches 主題 elements that are direct children of 案卷 elements at any depth.
        Dim nodes = xmlDocument.SelectNodes("//案卷/主題")
        If nodes.Count = 0 Then
            MessageBox.Show("找不到案卷主題項，請確定附件七內包含案卷資料")
            Return
        End If

        For j = 0 To nodes.Count - 1
            ' Rows run in reverse because each InsertAfter lands right after the subject; for rows
            ' A then B, B goes in first, then A before it, giving subject, A, B in table order.
            For i = notes.Rows.Count - 1 To 0 Step -1
                Dim node = xmlDocument.CreateElement("附註")
                Dim noteTitle = ""
                ' The category picks the prefix letter: 典藏歷史註 gives F and 檔案徵集註 gives G. Any other
                ' category leaves it empty, so content abc becomes F_abc, G_abc or _abc.
                If notes.Rows(i)("類別").ToString.Trim(" ") = "典藏歷史註" Then
                    noteTitle = "F"
                End If
                If notes.Rows(i)("類別").ToString.Trim(" ") = "檔案徵集註" Then
                    noteTitle = "G"
                End If
                node.AppendChild(xmlDocument.CreateTextNode(noteTitle + "_" + notes.Rows(i)("內容").Trim(" ")))
                nodes.Item(j).ParentNode.InsertAfter(node, nodes.Item(j))
            Next
        Next

        ' Written only after every subject has received its notes; Save overwrites any existing
        ' file at that path.
        xmlDocument.Save(txtAtt7SavePath.Text)
        MessageBox.Show("批次加入附註項完成")

        Return
    End Sub
    Private Sub BtnAddNote_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnAddNote.Click
        If txtNoteContent.Text.Equals(String.Empty) Then
            MessageBox.Show("請輸入附註項內容")
            Return
        End If

        ' Queues a note with the combo's current text as category; BtnStartAddNote reads these
        ' rows.
        Dim row = notes.NewRow()
        row("類別") = CboNoteType.Text
        row("內容") = txtNoteContent.Text
        notes.Rows.Add(row)

    End Sub
    Private Sub CboNoteType_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CboNoteType.SelectedIndexChanged
        ' Changing the category clears the content box so text is not carried into a different
        ' category.
        txtNoteContent.Text = ""

    End Sub
    ''' <summary>
    ''' Checks five inputs, then adds TxtCatNoToAdd to every 分類號 in both the catalogue file and the
    ''' classification table, before or after the old value per CboCatFix. Both saves happen at the
    ''' end, so any early return writes neither file.
    ''' </summary>
    Private Sub btnCatChangeCatNo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCatChangeCatNo.Click

        If txtCatAtt7SourcePath.Text.Equals(String.Empty) Then
            MessageBox.Show("請輸入來源檔案目錄路徑")
            Return
        End If

        If txtCatAtt8SourcePath.Text.Equals(String.Empty) Then
            MessageBox.Show("請輸入來源分類表路徑")
            Return
        End If


        If txtCatAtt7SavePath.Text.Equals(String.Empty) Then
            MessageBox.Show("請輸入修改後檔案目錄存檔路徑")
            Return
        End If

        If txtCatAtt8SavePath.Text.Equals(String.Empty) Then
            MessageBox.Show("請輸入修改後分類表存檔路徑")
            Return
        End If

        If TxtCatNoToAdd.Text.Trim = "" Then
            MessageBox.Show("請輸入附加分類號內容")
            Return
        End If

        ' Only the first source is checked for existence here; a bad second source is caught when
        ' it is loaded.
        If Not IO.File.Exists(txtCatAtt7SourcePath.Text) Then
            MessageBox.Show("來源檔案不存在")
            Return
        End If

        Dim xmlResolver = New myXmlResolver(AppSettings.DTDPath)
        Dim xmlDocument = New XmlDocument()
        xmlDocument.XmlResolver = xmlResolver
        xmlDocument.Load(txtCatAtt7SourcePath.Text)

        Dim nodes = xmlDocument.SelectNodes("//分類號")
        If nodes.Count = 0 Then
            MessageBox.Show("分類號節點，請確定輸入的XML是正確的檔案目錄")
            Return
        End If

        ' Adding A to 123 gives A123 for 原分類號前 and 123A for 原分類號後; any other combo text leaves
        ' values as they are, and the file is still saved.
        For i = 0 To nodes.Count - 1
            If (CboCatFix.Text = "原分類號前") Then
                nodes(i).InnerText = TxtCatNoToAdd.Text & nodes(i).InnerText
            End If
            If (CboCatFix.Text = "原分類號後") Then
                nodes(i).InnerText = nodes(i).InnerText & TxtCatNoToAdd.Text
            End If
        Next


        Dim xmlDocument2 = New XmlDocument()
        ' The same resolver instance serves both documents.
        xmlDocument2.XmlResolver = xmlResolver
        Try
            xmlDocument2.Load(txtCatAtt8SourcePath.Text)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return
        End Try


        Dim nodes2 = xmlDocument2.SelectNodes("//分類號")
        If nodes2.Count = 0 Then
            MessageBox.Show("分類號節點，請確定輸入的XML是正確的分類表")
            Return
        End If
        For i = 0 To nodes2.Count - 1
            If (CboCatFix.Text = "原分類號前") Then
                nodes2(i).InnerText = TxtCatNoToAdd.Text & nodes2(i).InnerText
            End If
            If (CboCatFix.Text = "原分類號後") Then
                nodes2(i).InnerText = nodes2(i).InnerText & TxtCatNoToAdd.Text
            End If
        Next
        ' Both files are written only after both documents have been edited.
        xmlDocument.Save(txtCatAtt7SavePath.Text)
        xmlDocument2.Save(txtCatAtt8SavePath.Text)
        MessageBox.Show("批次加入分類號完成")

    End Sub
#Region "新增分類號：資料來源檔"
    Private Sub btnCatMetaDataCasePath_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCatMetaDataCasePath.Click
        oFileBrowser.Filter = "XML files (*.XML)|*.XML"
        If (oFileBrowser.ShowDialog() = DialogResult.OK) Then
            txtCatAtt7SourcePath.Text = oFileBrowser.FileName
        End If
    End Sub
    Private Sub btnCatAtt7SavePath_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCatAtt7SavePath.Click
        SaveFileDialog1.Filter = "XML files (*.XML)|*.XML"
        SaveFileDialog1.FileName = "new.XML"
        If (SaveFileDialog1.ShowDialog() = DialogResult.OK) Then
            txtCatAtt7SavePath.Text = SaveFileDialog1.FileName
        End If
    End Sub

#End Region
    ''' <summary>
    ''' Updates the sample label the same way TxtCatNoToAdd_TextChanged does; with X and 原分類號前 it
    ''' shows X原分類號.
    ''' </summary>
    Private Sub CboCatFix_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CboCatFix.SelectedIndexChanged

        If (CboCatFix.Text = "原分類號前") Then

            LblExample.Text = TxtCatNoToAdd.Text & "原分類號"

        End If
        If (CboCatFix.Text = "原分類號後") Then
            LblExample.Text = "原分類號" & TxtCatNoToAdd.Text
        End If
    End Sub
    ''' <summary>
    ''' Acts only on the three listed sample-format texts. It reconverts the file in txtCheckDIPath
    ''' and refreshes PdfViewer2 without any DTD validation. A Files row is recorded only when the
    ''' conversion fails, and any other exception is shown as a message.
    ''' </summary>
    Private Sub CboDateSwitchDI_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CboDateSwitchDI.SelectedIndexChanged
        If (CboDateSwitchDI.Text = "範例1：110/08/24 14:00:00") Or (CboDateSwitchDI.Text = "範例2：11008241400") Or (CboDateSwitchDI.Text = "範例3：110年08月24日 下午2時00分") Then

            Try
                Dim filename As String = txtCheckDIPath.Text
                If filename = "" OrElse IO.File.Exists(filename) = False Then
                    MessageBox.Show("檔案路徑不正確")
                    Exit Sub

                End If

                Dim err = ""

                If RadioDI.Checked Then
                    Dim temp As String = Environment.GetEnvironmentVariable("temp")
                    Dim pdfPath As String = temp & "\" & Path.GetFileNameWithoutExtension(filename) & "_di.pdf"

                    If File.Exists(pdfPath) Then
                        File.Delete(pdfPath)
                    End If
                    Try

                        ' The conversion's exception is discarded; the result is judged by the
                        ' output file below.
                        DI2PDF(filename, pdfPath)
                    Catch ex As Exception

                    End Try

                    Dim isExist As Boolean = False
                    If IO.File.Exists(pdfPath) Then
                        Dim fi As IO.FileInfo = New IO.FileInfo(pdfPath)


                        If fi.Length > 0 Then
                            isExist = True
                        Else
                            isExist = False
                        End If
                    Else
                        isExist = False
                    End If

                    If isExist Then
                        PdfViewer2.UseXPDF = False
                        PdfViewer2.FileName = pdfPath
                    Else
                        err = "無法順利將文書本文檔轉置為PDF，因此無法預覽，請確認是否有安裝JAVA執行環境(JRE)。"
                        diFileErrorRecord(filename, err)
                        If MsgBox("是否要另開啟檔案?", MsgBoxStyle.YesNo, "提示訊息") = MsgBoxResult.Yes Then
                            openExtFile(filename)
                        End If
                    End If


                End If


            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' For the three sample formats, converts cboDateSwitchDiPath to cboDateSwitchPdfPath and shows
    ''' it in PdfViewer1. Success means only that the PDF path exists afterwards; its length is not
    ''' checked.
    ''' </summary>
    Private Sub CboDateSwitch_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CboDateSwitch.SelectedIndexChanged
        If (CboDateSwitch.Text = "範例1：110/08/24 14:00:00") Or (CboDateSwitch.Text = "範例2：11008241400") Or (CboDateSwitch.Text = "範例3：110年08月24日 下午2時00分") Then

            If (System.IO.File.Exists(cboDateSwitchDiPath)) Then
                Try
                    DI2PDF(cboDateSwitchDiPath, cboDateSwitchPdfPath)


                    Dim isExist As Boolean = False
                    If IO.File.Exists(cboDateSwitchPdfPath) Then
                        isExist = True
                    Else
                        isExist = False
                    End If

                    If isExist Then
                        PdfViewer1.UseXPDF = False
                        PdfViewer1.FileName = cboDateSwitchPdfPath
                    Else

                        MessageBox.Show("無法順利將電子來文DI檔轉置為PDF，因此無法預覽，請確認是否有安裝JAVA執行環境(JRE)。")
                        If MsgBox("是否要另開啟檔案?", MsgBoxStyle.YesNo, "提示訊息") = MsgBoxResult.Yes Then
                            openExtFile(cboDateSwitchDiPath)
                        End If

                    End If

                Catch ex As Exception
                    ' A conversion exception gets the same message and the same offer to open the
                    ' file as a missing output.
                    MessageBox.Show("無法順利將電子來文DI檔轉置為PDF，因此無法預覽，請確認是否有安裝JAVA執行環境(JRE)。")
                    If MsgBox("是否要另開啟檔案?", MsgBoxStyle.YesNo, "提示訊息") = MsgBoxResult.Yes Then
                        openExtFile(cboDateSwitchDiPath)
                    End If
                End Try
            Else
                MessageBox.Show("電子來文DI檔不存在，因此無法預覽")
            End If
        End If
    End Sub
    Private Sub TxtCatNoToAdd_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TxtCatNoToAdd.TextChanged
        If (CboCatFix.Text = "原分類號前") Then

            LblExample.Text = TxtCatNoToAdd.Text & "原分類號"

        End If
        If (CboCatFix.Text = "原分類號後") Then
            LblExample.Text = "原分類號" & TxtCatNoToAdd.Text
        End If
    End Sub

    ''' <summary>
    ''' Picks the classification table to edit alongside the catalogue file.
    ''' </summary>
    Private Sub btnCatAtt8SourcePath_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCatAtt8SourcePath.Click
        oFileBrowser.Filter = "XML files (*.XML)|*.XML"
        If (oFileBrowser.ShowDialog() = DialogResult.OK) Then
            txtCatAtt8SourcePath.Text = oFileBrowser.FileName
        End If
    End Sub
    ''' <summary>
    ''' Picks where the edited classification table is written, offering new.XML as the default
    ''' name.
    ''' </summary>
    Private Sub btnCatAtt8SavePath_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCatAtt8SavePath.Click
        SaveFileDialog1.Filter = "XML files (*.XML)|*.XML"
        SaveFileDialog1.FileName = "new.XML"
        If (SaveFileDialog1.ShowDialog() = DialogResult.OK) Then
            txtCatAtt8SavePath.Text = SaveFileDialog1.FileName
        End If
    End Sub

#Region "電子檔案機關歸檔檢查"

    ''' <summary>
    ''' Counts the XML files to size the progress bar, locks the buttons and collects transfer
    ''' envelopes into arr6 via countFiles1. It then totals found, expected and invalid items at
    ''' three levels and shows them in labels.
    ''' </summary>
    Private Sub BtnEnveStartCheck_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnEnveStartCheck.Click
        If Not Directory.Exists(TxtEnvePath.Text) Then
            MessageBox.Show("指定路徑不存在")
            Exit Sub

        End If
        ' Cleared so a rerun does not count envelopes from the previous scan twice.
        arr6.Clear()

        Dim num = countFiles(TxtEnvePath.Text)
        pBarEnve.Visible = True
        pBarEnve.Minimum = 1
        ' Math.Max keeps Maximum at least equal to Minimum 1 when no XML files are found.
        pBarEnve.Maximum = Math.Max(num, 1)
        pBarEnve.Value = 1
        pBarEnve.Step = 1
        Me.BtnEnveSelectFolder.Enabled = False
        Me.BtnEnveStopCheck.Enabled = True
        Me.BtnEnveStartCheck.Enabled = False
        ' countFiles1 pumps messages, so the stop button can set _break while it runs; the check
        ' below then resets and leaves.
        countFiles1(TxtEnvePath.Text)

        If _break Then
            ResetEnveCheck()
            Exit Sub
        End If

        Dim iME = 0
        Dim iEFE = 0
        Dim shouldIEE = 0
        Dim shouldME = 0
        Dim errIEE = 0
        Dim errME = 0
        Dim errTE = 0
        Dim txt As String
        Dim txt2 As String
        With Me
            For Each te As TransferEnvelope In arr6

                Application.DoEvents()
                ' A transfer envelope counts as an error unless its validation result is 有效.
                If te.xMLFile驗證結果 <> xMLFile驗證結果類別.有效 Then
                    errTE = errTE + 1
                End If


                'MediaEnvelope
                iME = iME + te.MediaEnvelope.Count
                ' MediaEnvelopeCount is the expected number, while MediaEnvelope.Count is the
                ' number actually found.
                shouldME = shouldME + te.MediaEnvelopeCount
                For j = 0 To te.MediaEnvelope.Count - 1
                    Dim me1 = CType(te.MediaEnvelope(j), MediaEnvelope)
                    If me1.xMLFile驗證結果 <> xMLFile驗證結果類別.有效 Then
                        errME = errME + 1
                    End If

                    'ElectronicFileEnvelope電子檔案封裝袋
                    iEFE = iEFE + me1.ElectronicFileEnvelope.Count
                    shouldIEE = shouldIEE + me1.ElectronicFileEnvelopeCount

                    For k = 0 To me1.ElectronicFileEnvelope.Count - 1
                        Dim xm = CType(me1.ElectronicFileEnvelope(k), XMLFile)
                        If xm.xMLFile驗證結果 <> xMLFile驗證結果類別.有效 Then
                            errIEE = errIEE + 1
                        End If
                    Next

                Next
                If _break Then
                    ResetEnveCheck()
                    Exit Sub
                End If

            Next

            txt = ""
            txt2 = ""
            txt = txt & "(應檢數量：" & shouldIEE.ToString & ")"
            txt2 = txt2 & "(應檢數量：" & shouldME.ToString & ")"  '前面是實際到場

            ' Missing envelopes count as errors: with 10 expected, 8 found and 1 invalid, the
            ' label shows 受檢數量：8，錯誤數量：3(應檢數量：10).
            Me.LblElectronicEnvelopeCount.Text = "受檢數量：" & iEFE.ToString & "，錯誤數量：" & (errIEE + shouldIEE - iEFE).ToString & txt
            Me.LblMediaEnvelopeCount.Text = "受檢數量：" & iME.ToString & "，錯誤數量：" & (errME + shouldME - iME).ToString & txt2
            ' Transfer envelopes have no expected count, so only the invalid ones count as errors.
            Me.LblTransferEnvelopeCount.Text = "受檢數量：" & arr6.Count.ToString & "，錯誤數量：" & errTE.ToString
            ' The bar is filled to the end because countFiles1 steps only on envelope files, while
            ' Maximum counts every XML file.
            While Me.pBarEnve.Value < Me.pBarEnve.Maximum
                Me.pBarEnve.PerformStep()
            End While
            Me.lblEnveCheckDone.Visible = True
            Me.BtnEnveSelectFolder.Enabled = True
            Me.BtnEnveStopCheck.Enabled = False
            Me.BtnEnveStartCheck.Enabled = True
        End With
    End Sub
    ''' <summary>
    ''' Choosing a folder resets the check state; cancelling leaves everything as it was.
    ''' </summary>
    Private Sub BtnEnveSelectFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnEnveSelectFolder.Click

        If oFolderBrowser.ShowDialog() = DialogResult.OK Then
            Me.TxtEnvePath.Text = oFolderBrowser.SelectedPath
            ResetEnveCheck()
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Recursively counts files with an .xml extension, compared case-insensitively, in path and
    ''' all its subfolders; 2 at the root and 3 in a subfolder give 5.
    ''' </summary>
    Private Function countFiles(ByVal path As String) As Integer
        Dim di As DirectoryInfo = New DirectoryInfo(path)

        Dim dia() As DirectoryInfo = di.GetDirectories()
        Dim cnt = 0
        For j = 0 To dia.Length - 1
            cnt = cnt + countFiles(dia(j).FullName)
        Next

        Dim afi() As FileInfo
        afi = Array.FindAll(di.GetFiles(), Function(f) f.Extension.Equals(".xml", StringComparison.OrdinalIgnoreCase))
        Return (cnt + afi.Length)
    End Function

    ''' <summary>
    ''' Walks the same tree, subfolders before the folder's own files. Only files that Util.是否為封裝檔
    ''' classifies as 移轉交電子媒體封裝檔格式 are added to arr6 and step the bar. _break is checked after each
    ''' subfolder and each file, ending the walk early.
    ''' </summary>
    Private Sub countFiles1(ByVal path As String)
        Dim di As DirectoryInfo = New DirectoryInfo(path)

        Dim dia() As DirectoryInfo = di.GetDirectories()
        For j = 0 To dia.Length - 1
            countFiles1(dia(j).FullName)
            If _break Then
                Exit Sub
            End If
        Next

        Dim afi() As FileInfo
        afi = Array.FindAll(di.GetFiles(), Function(f) f.Extension.Equals(".xml", StringComparison.OrdinalIgnoreCase))

        For i = 0 To afi.Length - 1
            Application.DoEvents()
            Dim tp = Util.是否為封裝檔(afi(i).FullName)
            If tp = 封裝檔類型.移轉交電子媒體封裝檔格式 Then
                arr6.Add(New TransferEnvelope(afi(i).FullName, afi(i).DirectoryName, pBarEnve))
                pBarEnve.PerformStep()
            End If

            If _break Then
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Resolves a path with .. segments against fromDirectory. It counts every .. in toPath, drops
    ''' that many trailing segments of fromDirectory, then appends toPath from that index on. From
    ''' C:\a\b\c and ..\..\d\e.xml, position 2 leaves C:\a, and the result is C:\a\d\e.xml.
    ''' </summary>
    Public Shared Function RelativePathTo(ByVal fromDirectory As String, ByVal toPath As String) As String

        'First we break all directories into arrays spliting by the Directory Separator Char
        Dim toDirectories() As String = toPath.TrimEnd(Path.DirectorySeparatorChar).Split(Path.DirectorySeparatorChar)
        Dim position As Integer = 0
        'Count how many times we need to get back into the directory structure ("..\")
        For di As Integer = 0 To toDirectories.Length - 1
            If toDirectories(di) = ".." Then
                position = position + 1
            End If
        Next
        Dim fromDirectories() As String = fromDirectory.Split(Path.DirectorySeparatorChar)
        'Now we resize the array to fit the common path
        If fromDirectories.Length > position Then
            Array.Resize(Of String)(fromDirectories, fromDirectories.Length - position)
        End If
        Dim returnPath As String
        returnPath = ""
        'Now we can walk back into the directory structure to the beginning of the last directory
        For di As Integer = 0 To fromDirectories.Length - 1
            returnPath += fromDirectories(di) & Path.DirectorySeparatorChar
        Next
        'Finally after we have the base for the path, we can add the remaining path
        For i As Integer = position To toDirectories.Length - 1
            returnPath += toDirectories(i) & Path.DirectorySeparatorChar
        Next
        'Trim the path for any leftover path delimiters.
        returnPath = returnPath.TrimEnd(Path.DirectorySeparatorChar)
        Return returnPath
    End Function

    ''' <summary>
    ''' Restores the buttons, clears both envelope lists, rewinds the bar and hides the done label.
    ''' It also clears _break, without which the next run would stop at its first check.
    ''' </summary>
    Private Sub ResetEnveCheck()
        Me.BtnEnveStartCheck.Enabled = True
        Me.BtnEnveStopCheck.Enabled = False
        Me.BtnEnveSelectFolder.Enabled = True
        arr6.Clear()
        transferEnvelopes.Clear()
        Me.pBarEnve.Value = Me.pBarEnve.Minimum
        Me.lblEnveCheckDone.Visible = False
        Me._break = False
    End Sub
    Private Sub BtnEnveStopCheck_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnEnveStopCheck.Click
        ' Only raises the flag; the scanning loops notice it at their next check.
        Me._break = True
    End Sub
#End Region


    ''' <summary>
    ''' Forwards the click to btnSampling_Click.
    ''' </summary>
    Private Sub btnSampling_Click_1(sender As Object, e As EventArgs) Handles btnSampling.Click
        btnSampling_Click(sender, e)
    End Sub

#Region "執行紀錄:查詢"
    ''' <summary>
    ''' Shows the query panel and resets the query and sampling inputs. resetAll is always True, so
    ''' the reset runs on every click.
    ''' </summary>
    Private Sub lblSubMenu2_6_Click(sender As Object, e As EventArgs) Handles lblSubMenu2_6.Click
        pnlSubMenu2_0Content.Visible = False
        pnlSubMenu2_1Content.Visible = False
        pnlSubMenu2_6Content.Visible = True
        Dim resetAll As Boolean = True
        If resetAll = True Then
            txtQueryPlanNo.Text = ""
            txQueryOutPath.Text = ""
            QueryHistoryDT.Clear()
            arrFileInfo.Clear()
            u_arrType2.Clear()
            u_arrType3.Clear()
            rbType33.Checked = True
            rbAll1.Checked = True
            rbRtype11.Checked = True
            txNum1.Text = "5"
            ' The sampling rows are cleared before the reference is dropped.
            If Not IsNothing(SamplingDT) Then
                SamplingDT.Rows.Clear()
            End If

            SamplingDT = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Selects distinct plan/run-date pairs either within a date range or for one plan number. It
    ''' appends each to QueryHistoryDT.DT and then calls GetHistoryQuery.
    ''' </summary>
    Private Sub btnHistoryQuery_Click(sender As Object, e As EventArgs) Handles btnHistoryQuery.Click
        Dim strsql As String = ""
        If rbQueryDate.Checked Then
            ' Dates are built as unpadded year/month/day, such as 2021/8/4, and wrapped in #
            ' literals for the BETWEEN test.
            Dim ds As String = dtQueryDate.Value.Year.ToString & "/" & dtQueryDate.Value.Month.ToString & "/" & dtQueryDate.Value.Day.ToString
            Dim de As String = dtQueryDateE.Value.Year.ToString & "/" & dtQueryDateE.Value.Month.ToString & "/" & dtQueryDateE.Value.Day.ToString
            strsql = "Select DISTINCT PlanNo,RunDate From DataMate Where RunDate BETWEEN #" + ds + "# AND #" + de + "#"
        Else
            ' Quotes in the plan number are doubled before it is placed in the literal.
            strsql = "Select DISTINCT PlanNo,RunDate From DataMate Where PlanNO='" & txtQueryPlanNo.Text.Replace("'", "''") & "'"

        End If

        Dim dt = New DataTable
        dt = CommonDB.ExecuteSelectQuery(strsql)
        If dt.Rows.Count > 0 Then
            Dim row As DataRow

            Dim strarr() As String
            For i = 0 To dt.Rows.Count - 1
                row = QueryHistoryDT.DT.NewRow
                ' Numbering continues from rows already in the table, so a second query goes on
                ' from where the first stopped.
                row("NUM") = (QueryHistoryDT.DT.Rows.Count + 1)
                row("HistoryPlanNo") = dt.Rows(i)("PlanNo")
                ' The RunDate text is cut at the first space, so 2021/8/24 14:00:00 keeps only
                ' 2021/8/24.
                strarr = dt.Rows(i)("RunDate").ToString.Split(" ")
                row("HistoryDate") = strarr(0)
                ' Both range columns receive the plan number.
                row("HistoryRangeS") = dt.Rows(i)("PlanNo")
                row("HistoryRangeE") = dt.Rows(i)("PlanNo")
                ' Both amounts come from the text boxes and are the same for every appended row.
                row("HistoryOnLineAmount") = CIntSafe(txtHistoryOnLineAmount.Text.Trim)
                row("HistoryPaperAmount") = CIntSafe(txtHistoryPaperAmount.Text.Trim)
                row("CHECK") = True
                QueryHistoryDT.DT.Rows.Add(row)
            Next
            ' Runs only when the query returned at least one row.
            GetHistoryQuery()
        End If
    End Sub
    Private Sub dg2_MouseUp(sender As Object, e As MouseEventArgs) Handles dg2.MouseUp

    End Sub

    Private Sub dg2_DataSourceChanged(sender As Object, e As EventArgs) Handles dg2.DataSourceChanged

    End Sub

#End Region

End Class
