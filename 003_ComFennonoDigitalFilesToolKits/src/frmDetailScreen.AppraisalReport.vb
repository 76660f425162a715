' Builds two HTML files from XML-formed templates in the startup folder: a technical appraisal
' report and a per-document file-type detail list. Each report section is found by a SPAN ID and
' its fields by itemprop. Repeating rows are made by deep-cloning a template TR with ID CONTEXTS,
' filling the clone, inserting it, and removing the template afterwards. Data comes from form
' controls, form-level tables and arrays, and, when QueryHistoryDT lists earlier runs, from
' database tables queried by plan number. The detail list is built only after the report has been
' saved, and both files share one timestamp so the report can link to the list.
Imports Com.Fennono.DigitalFilesToolKits.DataAcess
Imports Com.Fennono.DigitalFilesToolKits.Entity

Partial Public Class frmDetailScreen
    Inherits Form

    ''' <summary>
    ''' Returns True when both files were written. Returns False after showing an error message if
    ''' either phase throws. A failure in the report phase skips the detail-list phase entirely.
    ''' </summary>
    Private Function GetHtmlDate(ByVal strHtmlPath As String) As Boolean
        Dim bResult As Boolean = True
        Dim dataT As DataTable
        Dim dataR As DataRow
        ' The timestamp is taken once so the report name, the detail-list name and the link placed
        ' in the report all carry the same value.
        Dim NowDateTim As String = GetNowDateTime(2)
        ' The detail-list path is fixed before anything is built because the report embeds it as a
        ' link near the end of the first phase, and the second phase saves to exactly this path.
        Dim myDetailURL As String = strHtmlPath & "\檔案類型清查詳細清單" & NowDateTim & ".html"

        ' m_Ds is replaced on every call, so tables from an earlier report are dropped. Att1 and
        ' Att3 are added to it below, and later sections read them back from it by name.
        m_Ds = New DataSet
        Try
            Dim myXMLT As New Xml.XmlDocument
            ' The template is parsed with XmlDocument, so it must be well-formed XML. A load
            ' failure falls straight to the first Catch, and no file is saved.
            myXMLT.Load(Application.StartupPath & "\技術鑑定報告範本.html")

            '=' 應用系統說明
            Dim myXMLTAppSrv As Xml.XmlNode = myXMLT.SelectSingleNode("//SPAN[@ID='應用程式伺服機']")

            ' Each SelectSingleNode assumes the span exists in the template. A missing itemprop
            ' yields Nothing, the assignment then throws, and the whole report phase aborts into
            ' the Catch.
            myXMLTAppSrv.SelectSingleNode(".//SPAN[@itemprop='作業系統']").InnerText = GetDdlSelected(ddlAppOs)
            myXMLTAppSrv.SelectSingleNode(".//SPAN[@itemprop='IIS']").InnerText = GetDdlSelected(ddlAppIis)
            myXMLTAppSrv.SelectSingleNode(".//SPAN[@itemprop='程式語言版本']").InnerText = GetDdlSelected(ddlAppNet)
            myXMLTAppSrv.SelectSingleNode(".//SPAN[@itemprop='CPU']").InnerText = txAppCpu.Text
            myXMLTAppSrv.SelectSingleNode(".//SPAN[@itemprop='主記憶體']").InnerText = txAppRam.Text
            myXMLTAppSrv.SelectSingleNode(".//SPAN[@itemprop='資料硬碟']").InnerText = txAppHd.Text
            myXMLTAppSrv.SelectSingleNode(".//SPAN[@itemprop='資料硬碟總容量']").InnerText = txAppHdTotal.Text
            ' The usage rate is not typed in. CalcRate derives it from the total and used capacity
            ' fields.
            myXMLTAppSrv.SelectSingleNode(".//SPAN[@itemprop='資料硬碟使用率']").InnerText = CalcRate(txAppHdTotal.Text, txAppHdUsed.Text)
            myXMLTAppSrv.SelectSingleNode(".//SPAN[@itemprop='每月平均成長資料量']").InnerText = txAppHdAvg.Text
            ' The warning-time field is derived from four inputs: the warning threshold, the
            ' monthly growth, the total capacity and the used capacity.
            myXMLTAppSrv.SelectSingleNode(".//SPAN[@itemprop='預估達警戒容量時間']").InnerText = CalcWarningTime(txAppHdWarn.Text, txAppHdAvg.Text, txAppHdTotal.Text, txAppHdUsed.Text)

            '=' 建議事項
            Dim myAppAdvice As New ArrayList(3)
            ' Each advice line is a fixed label joined to the selected drop-down text.
            myAppAdvice.Add("作業系統" & GetDdlSelected(ddlAppOs))
            myAppAdvice.Add("IIS版本" & GetDdlSelected(ddlAppIis))
            myAppAdvice.Add("NET版本" & GetDdlSelected(ddlAppNet))
            Dim itemNo As Integer = 1
            Dim sAdvice As String = ""
            For Each item As String In myAppAdvice
                If item.Trim <> "" Then
                    ' The counter advances only for kept items, so numbering stays consecutive.
                    ' With three kept items the text becomes "1、…", "2、…" and "3、…", each ending
                    ' in CR LF. Because it is assigned as InnerText, the line breaks are stored as
                    ' text rather than markup.
                    sAdvice = sAdvice & itemNo.ToString & "、" & item & Chr(13) & Chr(10)
                    itemNo = itemNo + 1
                End If
            Next
            myXMLTAppSrv.SelectSingleNode(".//SPAN[@itemprop='建議事項']").InnerText = sAdvice

            Dim myXMLTDbSrv As Xml.XmlNode = myXMLT.SelectSingleNode("//SPAN[@ID='資料庫伺服機']")

            myXMLTDbSrv.SelectSingleNode(".//SPAN[@itemprop='作業系統']").InnerText = GetDdlSelected(ddlDbOs)
            myXMLTDbSrv.SelectSingleNode(".//SPAN[@itemprop='資料庫']").InnerText = GetDdlSelected(ddlDbDataBase)
            myXMLTDbSrv.SelectSingleNode(".//SPAN[@itemprop='CPU']").InnerText = txDbCpu.Text
            myXMLTDbSrv.SelectSingleNode(".//SPAN[@itemprop='主記憶體']").InnerText = txDbRam.Text
            myXMLTDbSrv.SelectSingleNode(".//SPAN[@itemprop='資料硬碟']").InnerText = txDbHd.Text
            myXMLTDbSrv.SelectSingleNode(".//SPAN[@itemprop='資料硬碟總容量']").InnerText = txDbHdTotal.Text
            myXMLTDbSrv.SelectSingleNode(".//SPAN[@itemprop='資料硬碟使用率']").InnerText = CalcRate(txDbHdTotal.Text, txDbHdUsed.Text)
            myXMLTDbSrv.SelectSingleNode(".//SPAN[@itemprop='每月平均成長資料量']").InnerText = txDbHdAvg.Text
            myXMLTDbSrv.SelectSingleNode(".//SPAN[@itemprop='預估達警戒容量時間']").InnerText = CalcWarningTime(txDbHdWarn.Text, txDbHdAvg.Text, txDbHdTotal.Text, txDbHdUsed.Text)

            ' The database-server advice follows the same scheme with two items. itemNo is reset
            ' below so this list starts again at 1.
            Dim myDbAdvice As New ArrayList(2)
            myDbAdvice.Add("作業系統" & GetDdlSelected(ddlDbOs))
            myDbAdvice.Add("資料庫" & GetDdlSelected(ddlDbDataBase))
            itemNo = 1
            Dim sDbAdvice As String = ""
            For Each item As String In myDbAdvice
                If item.Trim <> "" Then
                    sDbAdvice = sDbAdvice & itemNo.ToString & "、" & item & Chr(13) & Chr(10)
                    itemNo = itemNo + 1
                End If
            Next
            myXMLTDbSrv.SelectSingleNode(".//SPAN[@itemprop='建議事項']").InnerText = sDbAdvice

            '=' 電子媒體說明
            Dim myXMLTMedia As Xml.XmlNode = myXMLT.SelectSingleNode("//SPAN[@ID='電子媒體']")

            ' Each CR LF pair typed into the multi-line box becomes a single Chr(11) character
            ' before the fixed media label is prefixed. A lone CR or LF is left unchanged.
            myXMLTMedia.SelectSingleNode(".//SPAN[@itemprop='磁帶']").InnerText = "磁帶" & txTypeFormat.Text.Replace(Chr(13) & Chr(10), Chr(11))
            myXMLTMedia.SelectSingleNode(".//SPAN[@itemprop='光碟']").InnerText = "光碟" & txCdromFormat.Text.Replace(Chr(13) & Chr(10), Chr(11))
            myXMLTMedia.SelectSingleNode(".//SPAN[@itemprop='磁碟']").InnerText = "磁碟" & txDiskFormat.Text.Replace(Chr(13) & Chr(10), Chr(11))
            '=' 檔案總數表
            Dim arrAttFileType As New ArrayList
            Dim arrAttFileVer As New ArrayList
            Dim arrAttFileFormat As New ArrayList
            ' Gathers the distinct file types, versions and envelope formats in the order they
            ' first appear in EnvelopeDT. Attachment 1 below and the retention table near the end
            ' both iterate these lists.
            For i As Integer = 0 To EnvelopeDT.Rows.Count - 1
                '==統計 檔案類別
                If arrAttFileType.Contains(EnvelopeDT.Rows(i).Item("EnveFileType")) = False Then
                    arrAttFileType.Add(EnvelopeDT.Rows(i).Item("EnveFileType"))
                End If
                '==統計 檔案版別
                If arrAttFileVer.Contains(EnvelopeDT.Rows(i).Item("EnveVer")) = False Then
                    arrAttFileVer.Add(EnvelopeDT.Rows(i).Item("EnveVer"))
                End If
                '==統計 封裝檔格式
                If arrAttFileFormat.Contains(EnvelopeDT.Rows(i).Item("EnveFormatType")) = False Then
                    arrAttFileFormat.Add(EnvelopeDT.Rows(i).Item("EnveFormatType"))
                End If
            Next
            '===============================================================================================(技術鑑定報告附件1:電子媒體雕購及案管軟體提供清單)
            dataT = CreateTable("Att1")
            Dim nCNT As Integer = 0
            Dim myAttachNode As Xml.XmlNode
            myAttachNode = myXMLT.SelectSingleNode("//SPAN[@ID='fileAmountStatistics']")

            '=('附件1'抓取XMLT檔中Table部份的XML節點-----spanTable
            Dim spanTable As Xml.XmlNode = myAttachNode.SelectSingleNode(".//TABLE")
            '=('附件1'抓取XMLT檔中Table模組(TR)-----spanTR
            Dim spanTR As Xml.XmlNode = spanTable.SelectSingleNode(".//TR[@ID='CONTEXTS']")
            ' Every type × version × format combination is tried. Combinations with no envelope
            ' rows are skipped, so only combinations that actually occur produce a row. For
            ' example, 2 types × 3 versions × 2 formats means 12 filters, but perhaps only 4 rows.
            For i As Integer = 0 To arrAttFileType.Count - 1
                For j As Integer = 0 To arrAttFileVer.Count - 1
                    For k As Integer = 0 To arrAttFileFormat.Count - 1
                        EnvelopeDT.DefaultView.RowFilter = "EnveFileType='" & arrAttFileType(i) & "' and EnveVer='" & arrAttFileVer(j) & "' and EnveFormatType='" & arrAttFileFormat(k) & "'"
                        If EnvelopeDT.DefaultView.Count = 0 Then Continue For
                        ' CloneNode(True) copies the whole template row with its spans, so each
                        ' data row gets its own fillable copy.
                        Dim spanTRClone As Xml.XmlNode = spanTR.CloneNode(True)
                        dataR = dataT.NewRow
                        ' Type codes map to labels as follows: EnveElecFile gives 電子檔案,
                        ' EnveElecPhoto gives 紙本檔案, and any other value gives 非封裝檔. The same label
                        ' is stored in SIGN_TYPE, which Attachment 4 maps back to a code.
                        If arrAttFileType(i).ToString = "EnveElecFile" Then
                            spanTRClone.SelectSingleNode(".//SPAN[@itemprop='檔案類別']").InnerText = "電子檔案"
                            dataR("SIGN_TYPE") = "電子檔案"
                        ElseIf arrAttFileType(i) = "EnveElecPhoto" Then
                            spanTRClone.SelectSingleNode(".//SPAN[@itemprop='檔案類別']").InnerText = "紙本檔案"
                            dataR("SIGN_TYPE") = "紙本檔案"
                        Else
                            spanTRClone.SelectSingleNode(".//SPAN[@itemprop='檔案類別']").InnerText = "非封裝檔"
                            dataR("SIGN_TYPE") = "非封裝檔"
                        End If
                        '==修改封裝檔格式 
                        If arrAttFileFormat(k).ToString = "EnveElecFile" Then
                            spanTRClone.SelectSingleNode(".//SPAN[@itemprop='封裝檔格式']").InnerText = "電子檔案格式"
                            dataR("ENVE_FORMAT") = "電子檔案格式"
                        Else
                            spanTRClone.SelectSingleNode(".//SPAN[@itemprop='封裝檔格式']").InnerText = "電子影音檔案格式"
                            dataR("ENVE_FORMAT") = "電子影音檔案格式"
                        End If
                        '==修改封裝檔版別
                        If arrAttFileVer(j).ToString = "" Then
                            spanTRClone.SelectSingleNode(".//SPAN[@itemprop='封裝檔版別']").InnerText = "無法判定版本"
                            dataR("ENVE_VER") = "無法判定版本"
                        Else
                            spanTRClone.SelectSingleNode(".//SPAN[@itemprop='封裝檔版別']").InnerText = arrAttFileVer(j)
                            dataR("ENVE_VER") = arrAttFileVer(j)
                        End If
                        EnvelopeDT.DefaultView.RowFilter = "EnveFileType='" & arrAttFileType(i).ToString & "' and EnveVer='" & arrAttFileVer(j).ToString & "' and EnveFormatType='" & arrAttFileFormat(k).ToString & "'"
                        spanTRClone.SelectSingleNode(".//SPAN[@itemprop='數量']").InnerText = EnvelopeDT.DefaultView.Count
                        dataR("CNT") = EnvelopeDT.DefaultView.Count
                        dataT.Rows.Add(dataR)
                        ' nCNT accumulates the per-combination counts and becomes the grand total
                        ' written into the SUM row.
                        nCNT = nCNT + EnvelopeDT.DefaultView.Count
                        '===='附件1'新建資料附加於XMLTDoc的封裝檔數節點(TR)裏
                        spanTable.InsertAfter(spanTRClone, spanTR)
                    Next
                Next
            Next
            ' Att1 must be in m_Ds before Attachment 4, which builds one row per Att1 row.
            m_Ds.Tables.Add(dataT)
            '=====移除"電子媒體雕購及案管軟體提供清單"的範例(Ex:<TR ID="CONTENTS">)
            spanTable.RemoveChild(spanTR)


            '=' 封裝檔數總表
            Dim attNode As Xml.XmlNode = spanTable.SelectSingleNode("//TR[@ID='SUM']")
            ' The SUM lookup just above starts with //, so it searches the whole document rather
            ' than only this table, and takes the first TR with ID SUM in document order.
            attNode.SelectSingleNode(".//SPAN[@itemprop='合計']").InnerText = nCNT.ToString

            '===============================================================================================(技術鑑定報告附件3:檔案總數檢核結果表)
            Dim nItem As Integer = 1

            ' Att3 holds the validity-check errors. The same rows are written into the HTML table
            ' and, on the no-history path, inserted into CheckResult.
            dataT = CreateTable("Att3")
            Dim arrAttDoc As New ArrayList
            Dim arrAttError As New ArrayList
            Dim arrAttErrorFilePath As New ArrayList
            Dim dtAttError As New DataTable
            Dim nDocTotal As Integer = 0
            Dim strDocNo As String

            myAttachNode = myXMLT.SelectSingleNode("//SPAN[@ID='validityCheck']")

            '=('附件3'抓取XMLT檔中Table部份的XML節點-----spanTable
            spanTable = myAttachNode.SelectSingleNode(".//TABLE")
            
            '=('附件3'抓取XMLT檔中Table模組(TR)-----spanTR
            spanTR = spanTable.SelectSingleNode(".//TR[@ID='CONTEXTS']")

            '若有執行紀錄則依執行過的批號取出結果，否則指會輸出
            If QueryHistoryDT.DT.Rows.Count > 0 Then
                ' History path: for each earlier plan number, the document list comes from
                ' DataMate and the stored errors from CheckResult. Single quotes are doubled so
                ' the plan number stays inside its SQL literal.
                For i As Integer = 0 To QueryHistoryDT.DT.Rows.Count - 1
                    dtAttError = CommonDB.ExecuteSelectQuery("Select DocNo From DataMate where PlanNo='" & QueryHistoryDT.DT.Rows(i)("HistoryPlanNo").ToString.Replace("'", "''") & "'")
                    ' nDocTotal counts DataMate rows across all listed plans and is the document
                    ' total used in the summary sentence.
                    nDocTotal = nDocTotal + dtAttError.Rows.Count
                    For x As Integer = 0 To dtAttError.Rows.Count - 1
                        arrAttDoc.Add(dtAttError.Rows(x).Item("DocNo"))
                    Next
                    dtAttError = CommonDB.ExecuteSelectQuery("Select Num,DocNo,FileNo,CheckItem,ErrorDesc,FilePath From CheckResult where PlanNo='" & QueryHistoryDT.DT.Rows(i)("HistoryPlanNo").ToString.Replace("'", "''") & "'")

                    For x As Integer = 0 To dtAttError.Rows.Count - 1
                        ' A CheckResult row whose first column (Num) is null produces no table
                        ' row.
                        If Not IsDBNull(dtAttError.Rows(x).Item(0)) Then
                            Dim spanTRClone As Xml.XmlNode = spanTR.CloneNode(True)

                            dataR = dataT.NewRow
                            dataR("NUM") = nItem
                            dataR("DOC_NO") = dtAttError.Rows(x).Item("DocNo")
                            dataR("FILE_NO") = dtAttError.Rows(x).Item("FileNo")
                            dataR("CHECK_ITEM") = dtAttError.Rows(x).Item("CheckItem")
                            dataR("ERROR_DESC") = dtAttError.Rows(x).Item("ErrorDesc")
                            dataT.Rows.Add(dataR)

                            spanTRClone.SelectSingleNode(".//SPAN[@itemprop='序號']").InnerText = dataR("NUM")
                            spanTRClone.SelectSingleNode(".//SPAN[@itemprop='文號']").InnerText = dataR("DOC_NO")
                            ' An empty file number is shown as "-" in the HTML, while Att3 keeps
                            ' the empty string.
                            If dataR("FILE_NO") = "" Then
                                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='檔號']").InnerText = "-"
                            Else
                                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='檔號']").InnerText = dataR("FILE_NO")
                            End If
                            spanTRClone.SelectSingleNode(".//SPAN[@itemprop='檢核項目']").InnerText = dataR("CHECK_ITEM")
                            spanTRClone.SelectSingleNode(".//SPAN[@itemprop='錯誤訊息']").InnerText = dataR("ERROR_DESC")

                            ' AppendChild keeps database order here, unlike the InsertAfter used
                            ' for Attachment 1.
                            spanTable.AppendChild(spanTRClone)

                            ' Error file paths are deduplicated per plan. The loop below copies
                            ' them into arrAttErrorFilePath and then clears the per-plan list. For
                            ' example, errors on f1, f1 and f2 in plan A and on f1 in plan B add
                            ' f1, f2 and f1, giving an abnormal count of 3.
                            If Not arrAttError.Contains(dtAttError.Rows(x).Item("FilePath")) Then
                                arrAttError.Add(dtAttError.Rows(x).Item("FilePath"))
                            End If
                        End If
                        nItem = nItem + 1
                    Next
                    For x As Integer = 0 To arrAttError.Count - 1
                        arrAttErrorFilePath.Add(arrAttError(x))
                    Next
                    arrAttError.Clear()
                Next
            Else
                ' No-history path: results come from the parallel arrays arrDocs, arrFiles,
                ' arrItems, arrDescs and arrFileNos, all indexed by i, and are also written to
                ' CheckResult under the current plan number.
                Dim insertError As String = ""
                For i As Integer = 0 To arrDocs.Count - 1
                    Dim spanTRClone As Xml.XmlNode = spanTR.CloneNode(True)
                    Dim strSQL As String = "Insert Into CheckResult (PlanNo) Values('{0}')"

                    ' When no document number was captured, the file name taken from the matching
                    ' arrFiles path stands in for it.
                    If arrDocs(i) <> "" Then
                        strDocNo = arrDocs(i)
                    Else
                        Dim FileSystem As IO.FileInfo = New IO.FileInfo(arrFiles(i))
                        strDocNo = FileSystem.Name
                    End If

                    Dim LastRow As DataRow
                    ' Only the last row added to Att3 is compared. An entry identical in document,
                    ' check item and description to that row is skipped, but an identical entry
                    ' separated by a different one is kept. For example, A, A, B, A yields A, B,
                    ' A.
                    If dataT.Rows.Count > 0 Then
                        LastRow = dataT.Rows(dataT.Rows.Count - 1)
                        If LastRow("DOC_NO") = strDocNo And LastRow("CHECK_ITEM") = arrItems(i) And LastRow("ERROR_DESC") = arrDescs(i) Then
                            Continue For
                        End If
                    End If

                    dataR = dataT.NewRow
                    dataR("NUM") = nItem.ToString
                    dataR("DOC_NO") = strDocNo

                    ' The filter uses the raw arrDocs value, not strDocNo. It decides whether a
                    ' file number is shown and whether the row is stored.
                    EnvelopeDT.DefaultView.RowFilter = "DocNo='" & arrDocs(i) & "'"
                    If EnvelopeDT.DefaultView.Count > 0 Then
                        dataR("FILE_NO") = arrFileNos(i)
                    Else
                        dataR("FILE_NO") = ""
                    End If

                    dataR("CHECK_ITEM") = arrItems(i)
                    ' Single quotes are stripped from the description. That is why ERROR_DESC is
                    ' passed to the INSERT below without the quote-doubling applied to the other
                    ' values.
                    dataR("ERROR_DESC") = arrDescs(i).ToString.Replace("'", "")

                    spanTRClone.SelectSingleNode(".//SPAN[@itemprop='序號']").InnerText = dataR("NUM")
                    spanTRClone.SelectSingleNode(".//SPAN[@itemprop='文號']").InnerText = dataR("DOC_NO")
                    If dataR("FILE_NO") = "" Then
                        spanTRClone.SelectSingleNode(".//SPAN[@itemprop='檔號']").InnerText = "-"
                    Else
                        spanTRClone.SelectSingleNode(".//SPAN[@itemprop='檔號']").InnerText = dataR("FILE_NO")
                    End If
                    spanTRClone.SelectSingleNode(".//SPAN[@itemprop='檢核項目']").InnerText = dataR("CHECK_ITEM")
                    spanTRClone.SelectSingleNode(".//SPAN[@itemprop='錯誤訊息']").InnerText = dataR("ERROR_DESC")

                    ' The HTML row is appended before the envelope check. An entry whose document
                    ' matches no envelope row is still shown, but it is not added to Att3 or
                    ' CheckResult, and nItem does not advance for it.
                    spanTable.AppendChild(spanTRClone)

                    If EnvelopeDT.DefaultView.Count > 0 Then
                        Try
                            dataT.Rows.Add(dataR)

                            nItem = nItem + 1
                            strSQL = "Insert Into CheckResult (PlanNo,Num,DocNo,FileNo,CheckItem,ErrorDesc,FilePath)" & _
                                     "Values('{0}','{1}','{2}','{3}','{4}','{5}','{6}')"
                            ' Each insert runs in its own Try. A failing insert does not stop the
                            ' loop, and the row stays in Att3.
                            CommonDB.ExecuteModifyQuery(String.Format("Insert Into CheckResult (PlanNo,Num,DocNo,FileNo,CheckItem,ErrorDesc,FilePath)" & _
                                     "Values('{0}','{1}','{2}','{3}','{4}','{5}','{6}')", txPlanNo.Text.Replace("'", "''"), dataR("NUM"), dataR("DOC_NO").ToString.Replace("'", "''"), dataR("FILE_NO").ToString.Replace("'", "''"), dataR("CHECK_ITEM").ToString.Replace("'", "''"), dataR("ERROR_DESC"), Convert.ToString(arrFiles(i)).Replace("'", "''")))
                        Catch ex As Exception
                            ' Only the most recent failure message is kept, since each failure
                            ' overwrites insertError.
                            insertError = ex.Message
                        End Try
                    End If
                Next
                ' A failed insert is told once, after all rows are added.
                If insertError <> "" Then ShowErrMsg("寫入檢核結果時發生異常-" & insertError)
            End If
            ' The template row is removed on both paths.
            spanTable.RemoveChild(spanTR)
            ' Att3 must be in m_Ds before the check below, which appends the introduction to the
            ' error list only when Att3 has rows.
            m_Ds.Tables.Add(dataT)
            ' Clears the filter left by the loops above so later uses of EnvelopeDT.DefaultView
            ' start unfiltered.
            EnvelopeDT.DefaultView.RowFilter = ""
            Dim SM_VALIDITY_Paragraph As Xml.XmlNode
            '=' 說明文字
            SM_VALIDITY_Paragraph = myAttachNode.SelectSingleNode(".//SPAN[@itemprop='說明文字']")

            If QueryHistoryDT.DT.Rows.Count > 0 Then
                ' With history, the normal count is the document total minus the distinct error
                ' paths. For example, 10 documents and 3 error paths produce "共有10個，7個正常、3個異常".
                nPass = nDocTotal - arrAttErrorFilePath.Count
                nNotPass = arrAttErrorFilePath.Count

                SM_VALIDITY_Paragraph.InnerText = "此次鑑定報告中清查的封裝檔共有" & nDocTotal.ToString & _
                                                        "個，" & nPass.ToString & "個正常、" & nNotPass.ToString & "個異常。"
            Else
                ' Without history, the total is the envelope row count, and nPass and nNotPass are
                ' used as they already stand on the form; nothing here recomputes them.
                SM_VALIDITY_Paragraph.InnerText = "此次鑑定報告中清查的封裝檔共有" & EnvelopeDT.Rows.Count.ToString & _
                                                         "個，" & nPass.ToString & "個正常、" & nNotPass.ToString & "個異常。"
            End If
            If m_Ds.Tables("Att3").Rows.Count > 0 Then
                SM_VALIDITY_Paragraph.InnerText = SM_VALIDITY_Paragraph.InnerText & "異常資訊如下："
            End If


            '===============================================================================================(技術鑑定報告附件4:檔案抽樣清單)
            myAttachNode = myXMLT.SelectSingleNode("//SPAN[@ID='sampleResult']")
            '=('附件4'抓取XMLT檔中Table部份的XML節點-----spanTable
            spanTable = myAttachNode.SelectSingleNode(".//TABLE")
            '=('附件4'抓取XMLT檔中Table模組(TR)-----spanTR
            spanTR = spanTable.SelectSingleNode(".//TR[@ID='CONTEXTS']")

            ' With history, SamplingDT is rebuilt from SamplingData for every listed plan.
            ' Otherwise the sampling table already on the form is used.
            If QueryHistoryDT.DT.Rows.Count > 0 Then
                SamplingDT = CreateSamplingDT()
                SamplingDT.TableName = "Sample"
                For i As Integer = 0 To QueryHistoryDT.DT.Rows.Count - 1
                    Dim strHistoryPlanNo As Object = QueryHistoryDT.DT.Rows(i).Item("HistoryPlanNo")
                    dtAttError = CommonDB.ExecuteSelectQuery("Select * FROM SamplingData Where PlanNo='" & QueryHistoryDT.DT.Rows(i).Item("HistoryPlanNo").ToString.Replace("'", "''") & "'")
                    For z As Integer = 0 To dtAttError.Rows.Count - 1
                        SamplingDT.ImportRow(dtAttError.Rows(z))
                    Next
                Next
            End If
            PbReport.PerformStep()

            dataT = CreateTable("Att4")

            nCNT = 0
            Dim strVer As String = ""
            ' One Attachment 4 row per Att1 row copies its type, format, version and document
            ' count, then adds the sample count and error count for that group.
            For i As Integer = 0 To m_Ds.Tables("Att1").Rows.Count - 1
                Dim spanTRClone As Xml.XmlNode = spanTR.CloneNode(True)

                ' strVer keeps the last determinable version. An Att1 row with 無法判定版本 is sampled
                ' with the version of the preceding row, or with "" if none came before.
                If m_Ds.Tables("Att1").Rows(i).Item("ENVE_VER").ToString <> "無法判定版本" Then
                    strVer = m_Ds.Tables("Att1").Rows(i).Item("ENVE_VER").ToString
                End If
                dataR = dataT.NewRow
                dataR("SIGN_TYPE") = m_Ds.Tables("Att1").Rows(i).Item("SIGN_TYPE")
                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='檔案類別']").InnerText = m_Ds.Tables("Att1").Rows(i).Item("SIGN_TYPE")
                dataR("ENVE_FORMAT") = m_Ds.Tables("Att1").Rows(i).Item("ENVE_FORMAT").ToString
                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='封裝檔格式']").InnerText = dataR("ENVE_FORMAT")
                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='封裝檔版別']").InnerText = m_Ds.Tables("Att1").Rows(i).Item("ENVE_VER").ToString
                dataR("NUM") = m_Ds.Tables("Att1").Rows(i).Item("CNT")
                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='公文數量']").InnerText = dataR("NUM")
                ' The view is filtered by type alone: 電子檔案 maps to EnveElecFile and every other
                ' label to EnveElecPhoto. The sample count instead uses Table.Select, which
                ' ignores the view filter, and adds format and version conditions.
                SamplingDT.DefaultView.RowFilter = "EnveFileType='" & IIf(dataR("SIGN_TYPE") = "電子檔案", "EnveElecFile", "EnveElecPhoto") & "'"
                dataR("SAM_NUM") = SamplingDT.DefaultView.Table.Select("EnveFileType='" & IIf(dataR("SIGN_TYPE") = "電子檔案", "EnveElecFile", "EnveElecPhoto") & _
                        "' and EnveFormatType='" & IIf(dataR("ENVE_FORMAT") = "電子檔案格式", "EnveElecFile", "EnveElecPhoto") & "' and EnveVer='" & strVer & "'").Count()
                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='抽樣數']").InnerText = dataR("SAM_NUM")
                nCNT = 0
                Dim strErrorInfo As String
                ' The error count walks the type-filtered view and counts rows whose ErrorInfo is
                ' non-empty and whose version equals strVer. Format is not part of this count.
                For j As Integer = 0 To SamplingDT.DefaultView.Count - 1
                    Try
                        ' A null ErrorInfo cannot be assigned to a String. The Catch turns that
                        ' case into "" so the row counts as normal.
                        strErrorInfo = SamplingDT.DefaultView.Item(j).Item("ErrorInfo")
                    Catch ex As Exception
                        strErrorInfo = ""
                    End Try

                    If strErrorInfo <> "" And SamplingDT.DefaultView.Item(j).Item("EnveVer").ToString = strVer Then
                        nCNT = nCNT + 1
                    End If
                Next
                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='異常數']").InnerText = nCNT
                dataR("ERROR_NUM") = nCNT
                dataT.Rows.Add(dataR)

                ' As in Attachment 1, each clone lands right after the template, so rows appear in
                ' reverse order.
                spanTable.InsertAfter(spanTRClone, spanTR)
            Next

            spanTable.RemoveChild(spanTR)

            Dim nCNTs As Integer
            ' The SUM row's spans are filled from Att4 column 3 onward, with column i written to
            ' span i − 2. For example, column 3 values 5 and 3 give span 1 the text 8. Cells that
            ' do not parse as integers are silently left out of the sum.
            Dim spanIng As Xml.XmlNodeList = spanTable.SelectSingleNode(".//TR[@ID='SUM']").SelectNodes(".//SPAN")
            For i As Integer = 3 To dataT.Columns.Count - 1
                nCNTs = 0
                For j As Integer = 0 To dataT.Rows.Count - 1
                    Try
                        nCNTs = nCNTs + Integer.Parse(dataT.Rows(j).Item(i).ToString)
                    Catch ex As Exception

                    End Try
                Next
                spanIng(i - 2).InnerText = nCNTs
            Next

            SamplingDT.DefaultView.RowFilter = ""
            dataT = CreateTable("Att4Desc")

            Dim strFileYear As String = ""
            '*檔案年度為空則抽樣條件皆顯示為全部
            If txYearS1.Text = "" Or txYearE1.Text = "" Then
                myAttachNode.SelectSingleNode(".//SPAN[@itemprop='檔案年度']").InnerText = "檔案年度:全部"
            Else
                myAttachNode.SelectSingleNode(".//SPAN[@itemprop='檔案年度']").InnerText = "檔案年度:" & txYearS1.Text & "~" & txYearE1.Text
            End If

            ' If none of the three type buttons is checked, the 抽樣類型 span keeps its template text.
            If rbType11.Checked = True Then
                myAttachNode.SelectSingleNode(".//SPAN[@itemprop='抽樣類型']").InnerText = "抽樣類型:電子檔案"
            ElseIf rbType22.Checked = True Then
                myAttachNode.SelectSingleNode(".//SPAN[@itemprop='抽樣類型']").InnerText = "抽樣類型:電子影音檔案"
            ElseIf rbType33.Checked = True Then
                myAttachNode.SelectSingleNode(".//SPAN[@itemprop='抽樣類型']").InnerText = "抽樣類型:全部資料"
            End If

            ' The fixed-count option reports txNum1 as a row count. Otherwise txPercent1 is
            ' reported as a percentage.
            If rbRtype11.Checked = True Then
                myAttachNode.SelectSingleNode(".//SPAN[@itemprop='抽樣比例']").InnerText = "抽樣筆數:" & txNum1.Text & "筆"
            Else
                myAttachNode.SelectSingleNode(".//SPAN[@itemprop='抽樣比例']").InnerText = "抽樣比例:" & txPercent1.Text & "%"
            End If
            If rbAll1.Checked = True Then
                myAttachNode.SelectSingleNode(".//SPAN[@itemprop='抽樣方式']").InnerText = "抽樣方式:全部檔案依比例抽樣"
            Else
                myAttachNode.SelectSingleNode(".//SPAN[@itemprop='抽樣方式']").InnerText = "抽樣方式:依年度抽樣"
            End If

            dataT = CreateTable("Att4SamplingList")
            '已重新執行抽樣，所以要重新依抽樣結果產生異常票字字串
            Dim customRecord As String = ""
            ' Lists every sampled document as one paragraph, marked 異常 when ErrorInfo is non-empty
            ' and 正常 otherwise. A null ErrorInfo again falls into the Catch and counts as normal.
            For i As Integer = 0 To SamplingDT.Rows.Count - 1
                Dim strErrorInfo As String
                Try
                    strErrorInfo = SamplingDT.Rows(i).Item("ErrorInfo")
                Catch ex As Exception
                    strErrorInfo = ""
                End Try

                If strErrorInfo <> "" Then
                    customRecord += "<p>公文文號(檔名):" & System.Security.SecurityElement.Escape(SamplingDT.Rows(i).Item("DocNo").ToString) & "--->異常</p>" & Chr(13) & Chr(10)
                Else
                    customRecord += "<p>公文文號(檔名):" & System.Security.SecurityElement.Escape(SamplingDT.Rows(i).Item("DocNo").ToString) & "--->正常</p>" & Chr(13) & Chr(10)
                End If
            Next

            ' DocNo is escaped above, and the list is inserted as markup through InnerXml.
            myAttachNode.SelectSingleNode(".//SPAN[@itemprop='文號抽樣清單']").InnerXml = customRecord

            '===============================================================================================(技術鑑定報告附件5:檔案數量分布圖)
            Dim dtType As DataTable = CreateAtt5DT()  '===='附件5'建立新的資料表(暫存每個檔案的Type,GUID,CreateYear,KeepYear)
            Dim arrType As New ArrayList           '===='附件5'一個累分檔案類別的Array
            Dim arrVer As New ArrayList            '===='附件5'一個累分檔案年度的Array
            Dim arrCreateYear As New ArrayList     '===='附件5'一個累分檔案建立年度的Array
            Dim arrkeepYear As New ArrayList       '===='附件5'一個累分檔案保存年限的Array

            ' With history, FileInfo rows for every listed plan are appended to arrFileInfo.
            ' Entries already in the list are kept alongside them, so both feed the counts below.
            If QueryHistoryDT.DT.Count > 0 Then
                '=('附件5')若有執行過則依批號抽取資料庫中的資料
                For i As Integer = 0 To QueryHistoryDT.DT.Rows.Count - 1
                    dtAttError = CommonDB.ExecuteSelectQuery("Select FileName,Type,Version,CreateYear,KeepYear,DocYear From FileInfo where PlanNo='" & QueryHistoryDT.DT.Rows(i).Item("HistoryPlanNo").ToString.Replace("'", "''") & "'")
                    For x As Integer = 0 To dtAttError.Rows.Count - 1
                        Dim newFileInfo As New FileDetail
                        newFileInfo.Type = dtAttError.Rows(x)("Type") '取出檔案類別資料庫欄位的資料指到newFileInfo.Type中
                        ' A null version becomes "", which groups it with the other undeterminable
                        ' versions.
                        If IsDBNull(dtAttError.Rows(x)("Version")) Then '取出檔案版別資料庫欄位的資料指到newFileInfo.Version中，判斷沒版別則指""
                            newFileInfo.Version = ""
                        Else
                            newFileInfo.Version = dtAttError.Rows(x)("Version")
                        End If
                        newFileInfo.CreateYear = dtAttError.Rows(x)("CreateYear") '取出檔案建立年度的資料庫欄位的資料指到newFileInfo.CreateYear中
                        newFileInfo.KeepYear = dtAttError.Rows(x)("KeepYear") '取出檔案保存年限的資料庫欄位的資料指到newFileInfo.KeepYear中
                        newFileInfo.DocYear = dtAttError.Rows(x)("DocYear") '取出檔案年度的資料庫欄位的資料指到newFileInfo.DocYear中
                        arrFileInfo.Add(newFileInfo) '累加所有檔案目錄並計數資料到arrFileInfo中
                    Next
                Next
            End If

            ' Collects the distinct types, versions, creation years and retention years in
            ' first-seen order. arrType is reused by the year-by-type table near the end.
            For i As Integer = 0 To arrFileInfo.Count - 1
                If arrType.Contains(DirectCast(arrFileInfo(i), FileDetail).Type) = False Then
                    arrType.Add(DirectCast(arrFileInfo(i), FileDetail).Type)
                End If
                If arrVer.Contains(DirectCast(arrFileInfo(i), FileDetail).Version) = False Then
                    arrVer.Add(DirectCast(arrFileInfo(i), FileDetail).Version)
                End If
                If arrCreateYear.Contains(DirectCast(arrFileInfo(i), FileDetail).CreateYear) = False Then
                    arrCreateYear.Add(DirectCast(arrFileInfo(i), FileDetail).CreateYear)
                End If
                If arrkeepYear.Contains(DirectCast(arrFileInfo(i), FileDetail).KeepYear) = False Then
                    arrkeepYear.Add(DirectCast(arrFileInfo(i), FileDetail).KeepYear)
                End If
            Next


            ' Every type × version × retention × creation-year combination rescans the whole file
            ' list. The work therefore grows with the product of all four distinct counts times
            ' the number of files.
            For i As Integer = 0 To arrType.Count - 1
                For j As Integer = 0 To arrVer.Count - 1
                    For y As Integer = 0 To arrkeepYear.Count - 1
                        For z As Integer = 0 To arrCreateYear.Count - 1
                            Dim cntFileInfo As Integer = 0
                            For k As Integer = 0 To arrFileInfo.Count - 1 '判斷累加fileInfo資料量並指到cntFileInfo中
                                If DirectCast(arrFileInfo(k), FileDetail).Type = arrType(i) _
                                And DirectCast(arrFileInfo(k), FileDetail).Version = arrVer(j) _
                                And DirectCast(arrFileInfo(k), FileDetail).CreateYear = arrCreateYear(z) _
                                And DirectCast(arrFileInfo(k), FileDetail).KeepYear = arrkeepYear(y) Then
                                    cntFileInfo = cntFileInfo + 1
                                End If
                            Next

                            '=='附件5'先判斷創建年度為"其他者"(同年保存5年與10年)
                            If arrCreateYear(z) = "其他" Then
                                '==='附件5'開始累加dataTtype資料集裏
                                '==='附件5'檢查是否有資料集
                                dtType.DefaultView.RowFilter = "Type='" & arrType(i) & "' and Version='" & arrVer(j) & _
                                                    "' and  DestYear='" & arrCreateYear(z) & "'"
                                ' Find-or-add: the first non-zero count for a key adds a row, and
                                ' later ones add to its CNT. For 其他 the filter ignores KeepYear,
                                ' so all retention years merge into one row. For example, counts 2
                                ' and 3 under different retention years give CNT 5.
                                If dtType.DefaultView.Count = 0 And cntFileInfo > 0 Then
                                    dtType.DefaultView.RowFilter = ""
                                    dataR = dtType.NewRow
                                    '==='附件5'設定欄位資料值
                                    dataR("Type") = arrType(i)
                                    dataR("Version") = arrVer(j)
                                    dataR("DestYear") = "其他"
                                    dataR("KeepYear") = "其他"
                                    dataR("CNT") = cntFileInfo
                                    '==='附件5'新增資料並存入dataTtype
                                    dtType.Rows.Add(dataR)
                                ElseIf cntFileInfo > 0 Then
                                    '=='附件5'將資料集單行修改(累加每方塊-次數)
                                    dtType.DefaultView.Item(0).Item("CNT") = CIntSafe(dtType.DefaultView.Item(0).Item("CNT")) + cntFileInfo
                                End If
                            Else
                                '==='附件5'開始累加dataTtype資料集裏
                                '==='附件5'檢查是否有資料集
                                '====附件5'採用(CreateYear + KeepYear)方式記錄創建年份與該年保存年限，而(DestYear與CreateYear欄位一樣)
                                '====之所以要記錄創建年份與該年保存年限是因為xml需帶出資料時需要用到這些年份資料，所以才作這些動作
                                dtType.DefaultView.RowFilter = "Type='" & arrType(i) & "' and Version='" & arrVer(j) & "' and DestYear='" & (CIntSafe(arrCreateYear(z)) + CIntSafe(arrkeepYear(y))).ToString("000") & "' and  KeepYear='" & arrkeepYear(y) & "'"

                                ' DestYear is creation year plus retention, padded to three
                                ' digits. For example, 095 + 10 gives "105", and 090 + 5 gives
                                ' "095". Rows are keyed on DestYear and KeepYear, so different
                                ' creation years with the same sum and retention share one row.
                                If dtType.DefaultView.Count = 0 And cntFileInfo > 0 Then
                                    dtType.DefaultView.RowFilter = ""
                                    dataR = dtType.NewRow
                                    '==='附件5'設定欄位資料值
                                    '==='附件5'DestYear為create+keep能方便在模版XML中大數值累加由小到大
                                    '==='附件5'keep欄為儲存的年限，在模版XML中會拿此欄累加
                                    dataR("Type") = arrType(i)
                                    dataR("Version") = arrVer(j)
                                    dataR("DestYear") = (CIntSafe(arrCreateYear(z)) + CIntSafe(arrkeepYear(y))).ToString("000")
                                    dataR("KeepYear") = arrkeepYear(y)
                                    dataR("CNT") = cntFileInfo
                                    '==='附件5'新增資料並存入dataTtype
                                    dtType.Rows.Add(dataR)
                                ElseIf cntFileInfo > 0 Then
                                    '=='附件5'將資料集單行修改(累加每方塊-次數)
                                    dtType.DefaultView.Item(0).Item("CNT") = CIntSafe(dtType.DefaultView.Item(0).Item("CNT")) + cntFileInfo
                                End If
                            End If
                        Next
                    Next
                Next
            Next

            '=('附件5')依標頭名稱抽取dtType的Type,DestYear的資料已年度與檔案格式Type為大小排序設定到dataT資料集裏(讀出資料即已年度與檔案格式為大小排序顯示)
            dataT = FitToTable(dtType, "Att5")

            ' Att5 is laid out as a sequence of tables under the section. A new table, preceded by
            ' an empty p, starts whenever PAGE changes. For example, PAGE values 1, 1, 2 give a
            ' two-row table, a p, then a one-row table.
            Dim myNode As Xml.XmlNode = myXMLT.SelectSingleNode("//SPAN[@ID='fileFomat']")
            Dim mySec As Xml.XmlNode = myNode.SelectSingleNode(".//SECTION")
            Dim myP As Xml.XmlElement
            Dim myTable As Xml.XmlElement
            myP = myXMLT.CreateElement("p")
            myTable = myXMLT.CreateElement("TABLE")
            myTable.SetAttribute("WIDTH", "643")
            myTable.SetAttribute("CELLPADDING", "2")
            myTable.SetAttribute("CELLSPACING", "0")

            For i As Integer = 0 To dataT.Rows.Count   '以資料集筆數為回圈數
                ' Any exception while building a row is swallowed, and that row is left out of the
                ' table.
                Try
                    If i <> 0 Then
                        If dataT.Rows(i)("PAGE").ToString <> dataT.Rows(i - 1)("PAGE").ToString Then
                            mySec.AppendChild(myTable)
                            myP = myXMLT.CreateElement("p")
                            mySec.AppendChild(myP)
                            myTable = myXMLT.CreateElement("TABLE")
                            myTable.SetAttribute("WIDTH", "643")
                            myTable.SetAttribute("CELLPADDING", "2")
                            myTable.SetAttribute("CELLSPACING", "0")
                        End If

                    End If

                    Dim myTR As Xml.XmlElement = myXMLT.CreateElement("TR")
                    Dim myTD As Xml.XmlElement = myXMLT.CreateElement("TD")
                    myTD.SetAttribute("WIDTH", "184")
                    myTD.SetAttribute("STYLE", "border: 1px solid #000000")
                    ' Each row is a YEAR cell followed by DATA1 to DATA5 cells. Empty data values
                    ' are shown as "－".
                    myTD.InnerXml = String.Format("<P ALIGN='RIGHT' STYLE='font-weight: normal'><FONT FACE='標楷體, cursive'>{0}</FONT></P>", dataT.Rows(i)("YEAR").ToString)
                    myTR.AppendChild(myTD)
                    For j As Integer = 1 To 5
                        myTD = myXMLT.CreateElement("TD")
                        myTD.InnerText = dataT.Rows(i)("DATA" & j.ToString).ToString
                        myTD.SetAttribute("WIDTH", "86")
                        myTD.SetAttribute("STYLE", "border: 1px solid #000000")

                        Dim str As String = dataT.Rows(i)("DATA" & j.ToString).ToString
                        If str = "" Then
                            myTD.InnerXml = String.Format("<P ALIGN='CENTER' STYLE='font-weight: normal'><FONT FACE='標楷體, cursive'>{0}</FONT></P>", "－")
                        Else
                            myTD.InnerXml = String.Format("<P ALIGN='CENTER' STYLE='font-weight: normal'><FONT FACE='標楷體, cursive'>{0}</FONT></P>", dataT.Rows(i)("DATA" & j.ToString).ToString)
                        End If
                        myTR.AppendChild(myTD)
                    Next
                    myTable.AppendChild(myTR)
                Catch ex As Exception

                End Try
            Next
            ' The table being filled when the loop ends is appended here. Earlier tables were
            ' appended only at page changes.
            mySec.AppendChild(myTable)

            '=('附件6')依標頭名稱抽取EnvelopeDT的DocNo和CheckTime的資料集設定到dataT資料集裏(讀出資料即抽取來日期最小值顯示)
            dataT = FitToTable(EnvelopeDT, "Att6")

            ' Att6 uses the same page-split layout under the fileSafe span. The TR is appended
            ' outside the Try, so a row that fails mid-way still adds whatever cells were built.
            Dim myNode2 As Xml.XmlNode = myXMLT.SelectSingleNode("//SPAN[@ID='fileSafe']")
            myTable = myXMLT.CreateElement("TABLE")
            myTable.SetAttribute("WIDTH", "643")
            myTable.SetAttribute("CELLPADDING", "2")
            myTable.SetAttribute("CELLSPACING", "0")

            For i As Integer = 0 To dataT.Rows.Count - 1   '以資料集筆數為回圈數
                Dim myTR As Xml.XmlElement = myXMLT.CreateElement("TR")

                Try
                    If i <> 0 Then
                        If dataT.Rows(i)("PAGE").ToString <> dataT.Rows(i - 1)("PAGE").ToString Then
                            myNode2.AppendChild(myTable)
                            myP = myXMLT.CreateElement("p")
                            myNode2.AppendChild(myP)
                            myTable = myXMLT.CreateElement("TABLE")
                            myTable.SetAttribute("WIDTH", "643")
                            myTable.SetAttribute("CELLPADDING", "2")
                            myTable.SetAttribute("CELLSPACING", "0")
                        End If
                    End If
                    Dim myTD As Xml.XmlElement = myXMLT.CreateElement("TD")
                    myTD.SetAttribute("WIDTH", "184")
                    myTD.SetAttribute("STYLE", "border: 1px solid #000000")
                    myTD.InnerXml = String.Format("<P ALIGN='RIGHT' STYLE='font-weight: normal'><FONT FACE='標楷體, cursive'>{0}</FONT></P>", dataT.Rows(i)("YEAR").ToString)
                    myTR.AppendChild(myTD)
                    For j As Integer = 1 To 5
                        myTD = myXMLT.CreateElement("TD")
                        myTD.InnerText = dataT.Rows(i)("DATA" & j.ToString).ToString
                        myTD.SetAttribute("WIDTH", "86")
                        myTD.SetAttribute("STYLE", "border: 1px solid #000000")

                        Dim str As String = dataT.Rows(i)("DATA" & j.ToString).ToString
                        If str = "" Then
                            myTD.InnerXml = String.Format("<P ALIGN='CENTER' STYLE='font-weight: normal'><FONT FACE='標楷體, cursive'>{0}</FONT></P>", "－")
                        Else
                            myTD.InnerXml = String.Format("<P ALIGN='CENTER' STYLE='font-weight: normal'><FONT FACE='標楷體, cursive'>{0}</FONT></P>", dataT.Rows(i)("DATA" & j.ToString).ToString)
                        End If

                        myTR.AppendChild(myTD)
                    Next
                Catch ex As Exception

                End Try

                myTable.AppendChild(myTR)

            Next
            myP = myXMLT.CreateElement("p")
            myNode2.AppendChild(myP)
            ' The final table follows an empty p and is appended directly to the span, not to a
            ' SECTION.
            myNode2.AppendChild(myTable)

            Dim myNode3 As Xml.XmlNode = myXMLT.SelectSingleNode("//SPAN[@ID='recordsSchedules']")
            spanTable = myNode3.SelectSingleNode(".//TABLE")
            spanTR = spanTable.SelectSingleNode(".//TR[@ID='CONTEXTS']")
            ' Six running totals for the SUM row, in this order: permanent, 10 years, 7 years, 5
            ' years, other, and all rows.
            Dim nSum() As Integer = New Integer(5) {}

            For i As Integer = 0 To arrAttFileType.Count - 1
                ' Only EnveElecFile envelopes are counted in this retention table.
                If arrAttFileType(i).ToString = "EnveElecFile" Then
                    For k As Integer = 0 To arrAttFileFormat.Count - 1
                        ' One clone is made per format. Its spans are rewritten on every version
                        ' pass, and it is inserted when that pass finds rows.
                        Dim spanTRClone As Xml.XmlNode = spanTR.CloneNode(True)
                        '=('附件6)檔案類別-"電子檔案"不變

                        For j As Integer = 0 To arrAttFileVer.Count - 1
                            If arrAttFileType(i).ToString = "EnveElecFile" Then
                                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='檔案類別']").InnerText = "電子檔案"
                                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='封裝檔格式']").InnerText = "電子檔案格式"
                                Dim strtemp As String = ""
                                '=('附件6)封裝檔版別-若"電子檔案"則取出版別賦指到temp或指"無法判定版本"
                                If arrAttFileVer(j).ToString = "" Then
                                    strtemp = "無法判定版本"
                                Else
                                    strtemp = arrAttFileVer(j)
                                End If
                                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='封裝檔版別']").InnerText = strtemp

                                EnvelopeDT.DefaultView.RowFilter = "EnveFileType ='" & arrAttFileType(i) & "' and EnveFormatType='" & arrAttFileFormat(k) & "' and KeepYear = '99' and EnveVer ='" & arrAttFileVer(j).ToString & "'"
                                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='永久']").InnerText = EnvelopeDT.DefaultView.Count
                                nSum(0) += EnvelopeDT.DefaultView.Count

                                ' KeepYear is compared as text, so the bands rely on two-digit
                                ' zero-padded values. "07" falls in the 7-year band, while "7"
                                ' would sort between "10" and "99".
                                EnvelopeDT.DefaultView.RowFilter = "EnveFileType ='" & arrAttFileType(i) & "' and EnveFormatType='" & arrAttFileFormat(k) & "' and KeepYear >= '10' and KeepYear < '99' and EnveVer ='" & arrAttFileVer(j).ToString & "'"
                                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='10年']").InnerText = EnvelopeDT.DefaultView.Count
                                nSum(1) += EnvelopeDT.DefaultView.Count

                                EnvelopeDT.DefaultView.RowFilter = "EnveFileType ='" & arrAttFileType(i) & "' and EnveFormatType='" & arrAttFileFormat(k) & "' and KeepYear < '10' and KeepYear >= '07' and EnveVer ='" & arrAttFileVer(j).ToString & "'"
                                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='7年']").InnerText = EnvelopeDT.DefaultView.Count
                                nSum(2) += EnvelopeDT.DefaultView.Count

                                EnvelopeDT.DefaultView.RowFilter = "EnveFileType ='" & arrAttFileType(i) & "' and EnveFormatType='" & arrAttFileFormat(k) & "' and KeepYear <= '05' and EnveVer ='" & arrAttFileVer(j).ToString & "'"
                                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='5年']").InnerText = EnvelopeDT.DefaultView.Count
                                nSum(3) += EnvelopeDT.DefaultView.Count

                                EnvelopeDT.DefaultView.RowFilter = "EnveFileType ='" & arrAttFileType(i) & "' and EnveFormatType='" & arrAttFileFormat(k) & "' and KeepYear = '其他' and EnveVer ='" & arrAttFileVer(j).ToString & "'"
                                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='其他']").InnerText = EnvelopeDT.DefaultView.Count
                                nSum(4) += EnvelopeDT.DefaultView.Count

                                EnvelopeDT.DefaultView.RowFilter = "EnveFileType ='" & arrAttFileType(i) & "' and EnveFormatType='" & arrAttFileFormat(k) & "' and EnveVer ='" & arrAttFileVer(j).ToString & "'"
                                ' The 數量 column counts the combination regardless of retention, so
                                ' it may exceed the sum of the five bands.
                                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='數量']").InnerText = EnvelopeDT.DefaultView.Count
                                nSum(5) += EnvelopeDT.DefaultView.Count

                                If EnvelopeDT.DefaultView.Count > 0 Then
                                    spanTable.InsertAfter(spanTRClone, spanTR)
                                End If
                            End If
                        Next
                    Next
                End If
            Next

            spanTable.RemoveChild(spanTR)

            Dim spanSum As Xml.XmlNode = spanTable.SelectSingleNode("//TR[@ID='SUM']")
            ' These paths start with //, so each searches the whole document from its root and
            ' takes the first span with that itemprop.
            spanSum.SelectSingleNode("//SPAN[@itemprop='永久合計']").InnerText = nSum(0)
            spanSum.SelectSingleNode("//SPAN[@itemprop='十年合計']").InnerText = nSum(1)
            spanSum.SelectSingleNode("//SPAN[@itemprop='七年合計']").InnerText = nSum(2)
            spanSum.SelectSingleNode("//SPAN[@itemprop='五年合計']").InnerText = nSum(3)
            spanSum.SelectSingleNode("//SPAN[@itemprop='其他合計']").InnerText = nSum(4)
            spanSum.SelectSingleNode("//SPAN[@itemprop='數量合計']").InnerText = nSum(5)

            ' The processing record lists each HistoryDT row in order, appended after the template
            ' row, which is removed afterwards.
            Dim myProcessNode As Xml.XmlNode = myXMLT.SelectSingleNode("//SPAN[@ID='record']")
            spanTable = myProcessNode.SelectSingleNode(".//TABLE")
            spanTR = spanTable.SelectSingleNode(".//TR[@ID='CONTEXTS']")

            Dim strRange As String = ""
            For i As Integer = 0 To HistoryDT.DT.Rows.Count - 1
                Dim spanTRClone As Xml.XmlNode = spanTR.CloneNode(True)

                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='項目']").InnerText = HistoryDT.DT.Rows(i).Item("HistoryItem")
                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='執行日期']").InnerText = HistoryDT.DT.Rows(i).Item("HistoryDate")
                '=('處理人員記錄表')於報告範本表中依執行起日新增時間
                strRange = HistoryDT.DT.Rows(i).Item("HistoryRangeS").ToString.Substring(0, 3) & "/"
                strRange = strRange & HistoryDT.DT.Rows(i).Item("HistoryRangeS").ToString.Substring(3, 2) & "/"
                strRange = strRange & HistoryDT.DT.Rows(i).Item("HistoryRangeS").ToString.Substring(5, 2) & "~"
                strRange = strRange & HistoryDT.DT.Rows(i).Item("HistoryRangeE").ToString.Substring(0, 3) & "/"
                strRange = strRange & HistoryDT.DT.Rows(i).Item("HistoryRangeE").ToString.Substring(3, 2) & "/"
                strRange = strRange & HistoryDT.DT.Rows(i).Item("HistoryRangeE").ToString.Substring(5, 2)
                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='資料範圍']").InnerText = strRange
                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='線上簽核電子檔案']").InnerText = HistoryDT.DT.Rows(i).Item("HistoryOnLineAmount")
                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='紙本掃描影像檔案']").InnerText = HistoryDT.DT.Rows(i).Item("HistoryPaperAmount")
                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='執行批號']").InnerText = HistoryDT.DT.Rows(i).Item("HistoryPlanNo")
                spanTRClone.SelectSingleNode(".//SPAN[@itemprop='備註']").InnerText = ""

                spanTable.AppendChild(spanTRClone)
            Next
            spanTable.RemoveChild(spanTR)
            '=('處理人員記錄表')處理人員記錄表竄改完成動作

            '=('本批電子檔案DTD檔說明')於報告範本表中依自訂DTD路徑帶出DTD檔於表中
            Dim moDTDp As Xml.XmlNode = myXMLT.SelectSingleNode("//SPAN[@itemprop='自訂格式說明']")
            ' Custom DTDs are listed only when a custom path is set and differs from the default.
            ' For each .dtd in that folder, not its subfolders, the content is appended followed
            ' by three line breaks, then the file path followed by three more. Because += is used,
            ' any template text in the span stays in front.
            If AppSettings.CustomDTDPath <> AppSettings.DTDPath And AppSettings.CustomDTDPath <> "" Then
                For Each dtdfile As String In IO.Directory.GetFiles(AppSettings.CustomDTDPath, "*.dtd", IO.SearchOption.TopDirectoryOnly)
                    Dim sr As New IO.StreamReader(dtdfile)
                    moDTDp.InnerText += sr.ReadToEnd() + Chr(13) + Chr(10) + Chr(13) + Chr(10) + Chr(13) + Chr(10)
                    sr.Close()
                    sr.Dispose()
                    moDTDp.InnerText += dtdfile + Chr(13) + Chr(10) + Chr(13) + Chr(10) + Chr(13) + Chr(10)
                Next
            Else
                moDTDp.InnerText = "未使用自訂DTD。"
            End If


            ' The year-by-type table is built only when arrFileYear has entries. It counts
            ' arrFileInfoList, but the types come from arrType, which was built from arrFileInfo
            ' above.
            If arrFileYear.Count > 0 Then
                dtType = CreateAtt5DT()
                '取得檔案類別清冊的資料集
                For i As Integer = 0 To arrType.Count - 1
                    For j As Integer = 0 To arrFileYear.Count - 1
                        Dim cntFileInfo As Integer = 0
                        '若沒有執列記錄則取輸入資料計算
                        '判斷有無資料集有則累加個數,沒有資料集則新增
                        For k As Integer = 0 To arrFileInfoList.Count - 1
                            If DirectCast(arrFileInfoList(k), FileDetail).Type = arrType(i) _
                            And DirectCast(arrFileInfoList(k), FileDetail).DocYear = arrFileYear(j) Then
                                cntFileInfo = cntFileInfo + 1
                            End If
                        Next
                        ' Same find-or-add pattern as Attachment 5, keyed on type and document
                        ' year.
                        dtType.DefaultView.RowFilter = "Type='" & arrType(i) & "' and DocYear='" & arrFileYear(j) & "'"
                        If dtType.DefaultView.Count = 0 And cntFileInfo > 0 Then
                            dtType.DefaultView.RowFilter = ""
                            dataR = dtType.NewRow
                            dataR("Type") = arrType(i)
                            dataR("DocYear") = arrFileYear(j)
                            dataR("CNT") = cntFileInfo
                            dtType.Rows.Add(dataR)
                        ElseIf cntFileInfo > 0 Then
                            dtType.DefaultView.Item(0).Item("CNT") = CIntSafe(dtType.DefaultView.Item(0).Item("CNT")) + cntFileInfo
                        End If
                    Next
                Next

                Dim myNode33 As Xml.XmlNode = myXMLT.SelectSingleNode("//SPAN[@ID='fileClearStatistics']")
                Dim mySection As Xml.XmlNode = myNode33.SelectSingleNode(".//SECTION")
                ' One copy of the template SECTION is made per year, filled with one row per type
                ' and a SUM row holding their total. Its template rows are then removed, and it is
                ' appended with a P and a BR after it.
                For i As Integer = 0 To arrFileYear.Count - 1
                    Dim mySectionClone As Xml.XmlNode = mySection.CloneNode(True)
                    Dim spanTable3 As Xml.XmlNode = mySectionClone.SelectSingleNode(".//TABLE")
                    Dim spanP As Xml.XmlElement = myXMLT.CreateElement("P")
                    Dim spanBr As Xml.XmlElement = myXMLT.CreateElement("BR")
                    '設定年度
                    Dim spanIng2 As Xml.XmlNode = spanTable3.SelectSingleNode(".//SPAN[@itemprop='年度']")
                    nCNT = 0
                    spanIng2.InnerText = arrFileYear(i)
                    '取資料集內現有的資料
                    dtType.DefaultView.RowFilter = "DocYear='" & arrFileYear(i) & "'"
                    spanTR = spanTable3.SelectSingleNode("//TR[@ID='CONTEXTS']")
                    If dtType.DefaultView.Count > 0 Then
                        For j As Integer = 0 To dtType.DefaultView.Count - 1
                            Dim spanTRClone2 As Xml.XmlNode = spanTR.CloneNode(True)
                            ' Added rows are relabelled CONTENTS, so later lookups for CONTEXTS
                            ' find only the template row.
                            spanTRClone2.Attributes("ID").InnerText = "CONTENTS"
                            spanTRClone2.SelectSingleNode(".//SPAN[@itemprop='檔案格式']").InnerText = dtType.DefaultView(j).Item("Type").ToString
                            spanTRClone2.SelectSingleNode(".//SPAN[@itemprop='數量']").InnerText = dtType.DefaultView(j).Item("CNT").ToString
                            spanTable3.AppendChild(spanTRClone2)
                            nCNT = nCNT + CIntSafe(dtType.DefaultView(j).Item("CNT").ToString)
                        Next

                    End If

                    '設定總計
                    Dim myNode55 As Xml.XmlNode = spanTable3.SelectSingleNode("//TR[@ID='SUM']")
                    Dim mySub As Xml.XmlNode = myNode55.CloneNode(True)
                    mySub.SelectSingleNode(".//SPAN[@itemprop='總計']").InnerText = nCNT
                    spanTable3.AppendChild(mySub)

                    spanTable3.RemoveChild(spanTR)
                    spanTable3.RemoveChild(myNode55)
                    '--------------------------------------------
                    If spanIng2.InnerText IsNot "" Then
                        myNode33.AppendChild(mySectionClone)
                    End If
                    myNode33.AppendChild(spanP)
                    myNode33.AppendChild(spanBr)

                Next
                ' The template section is removed only after all year copies have been cloned from
                ' it.
                myNode33.RemoveChild(mySection)
            End If


            '-----------------------------------------------------------------
            Dim moUrl As Xml.XmlNode
            moUrl = myXMLT.SelectSingleNode("//SPAN[@itemprop='url']")
            ' The link span is optional. When present, both the href and the visible text become
            ' the detail-list path.
            If moUrl IsNot Nothing Then
                moUrl.SelectSingleNode(".//A").Attributes("href").InnerText = myDetailURL
                moUrl.SelectSingleNode(".//A").InnerText = myDetailURL
            End If
            ' The report is saved before the detail list is built, so it exists even if the second
            ' phase fails.
            myXMLT.Save(strHtmlPath & "\技術鑑定報告" & NowDateTim & ".html")

        Catch ex As Exception
            ' The message includes the stack trace. bResult set to False stops the function before
            ' the detail list is attempted.
            ShowErrMsg("取得鑑定報告資料時發生異常-" & ex.Message & ex.StackTrace)
            bResult = False
            '返回錯或誤
        End Try

        If bResult = False Then
            Return bResult
        End If

        Try


            ' fileFormat.xml acts as a lookup: an element named after a file's upper-case
            ' extension supplies the 建議可轉置 text, and a missing element gives 否. For example,
            ' ".pdf" is looked up as //PDF.
            Dim myFileFormat As New Xml.XmlDocument
            Dim myFileFormatPath As String = Application.StartupPath & "\fileFormat.xml"
            myFileFormat.Load(Application.StartupPath & "\fileFormat.xml")

            Dim myXMLTFileList As New Xml.XmlDocument
            ' The detail list uses its own template, and its first SECTION serves as the
            ' per-document pattern.
            myXMLTFileList.Load(Application.StartupPath & "\檔案類型清查詳細清單範本.html")
            Dim myP2 As Xml.XmlElement
            Dim myBr2 As Xml.XmlElement
            Dim strDocNo As String
            Dim strFilePath As String

            Dim myBody As Xml.XmlNode = myXMLTFileList.SelectSingleNode("//BODY")


            '=='由EnvelopeDT中的筆數計算要產生幾張Section 
            Dim getFileInfoList As New DataTable
            Dim nint As Integer
            ' One section per EnvelopeDT row is cloned from the first SECTION in the document.
            ' Clones are appended after it, so the template stays first and can be removed at the
            ' end.
            For i As Integer = 0 To EnvelopeDT.Rows.Count - 1
                myP2 = myXMLTFileList.CreateElement("P")
                myBr2 = myXMLTFileList.CreateElement("BR")
                '==='設定為文號名稱
                strDocNo = EnvelopeDT.Rows(i)("DocNo")
                strFilePath = EnvelopeDT.Rows(i)("FilePath")
                Dim mySectionList1 As Xml.XmlNode = myXMLTFileList.SelectSingleNode("//SECTION")
                Dim mySectionListClone As Xml.XmlNode = mySectionList1.CloneNode(True)
                Dim myTables As Xml.XmlNode = mySectionListClone.SelectSingleNode("//TABLE[@ID=1]")
                mySectionListClone.SelectSingleNode(".//SPAN[@itemprop='文號']").InnerText = strDocNo
                mySectionListClone.SelectSingleNode(".//SPAN[@itemprop='檔號']").InnerText = EnvelopeDT.Rows(i)("FileNo")
                mySectionListClone.SelectSingleNode("//SPAN[@itemprop='文號檔案路徑']").InnerText = strFilePath

                '當執行編號空白時顯示檔名
                If strDocNo = "" Then
                    Dim FileSystem As IO.FileInfo = New IO.FileInfo(strFilePath)
                    strDocNo = FileSystem.Name
                    mySectionListClone.SelectSingleNode(".//SPAN[@itemprop='文號']").InnerText = strDocNo
                End If

                '==='抓取FileInfoList中含此文號的所有檔案資訊
                getFileInfoList = CommonDB.ExecuteSelectQuery("Select * From FileInfoList where DocNo='" & strDocNo.Replace("'", "''") & "'" & "and PlanNo='" & txPlanNo.Text.Replace("'", "''") & "'")
                nint = 1
                For x As Integer = 0 To getFileInfoList.Rows.Count - 1
                    If Not IsDBNull(getFileInfoList.Rows(x)(0)) Then
                        ' The envelope's own file is skipped, so only its other files are listed,
                        ' numbered by nint from 1.
                        If strFilePath.Equals(getFileInfoList.Rows(x).Item("FilePath")) = False Then
                            '先指出標頭,再複制節點出來修改數據
                            Dim myAttachment_HEAD_node As Xml.XmlNode = myTables.SelectSingleNode("//TR[@ID='HEAD']")
                            Dim myAttachment_HEAD_nodeClone As Xml.XmlNode = myAttachment_HEAD_node.CloneNode(True)

                            ' Listed rows are renamed CONTENTS, so later lookups for HEAD keep
                            ' returning the template header.
                            myAttachment_HEAD_nodeClone.Attributes("ID").InnerText = "CONTENTS"
                            myAttachment_HEAD_nodeClone.SelectSingleNode(".//SPAN[@itemprop='序號']").InnerText = nint.ToString
                            myAttachment_HEAD_nodeClone.SelectSingleNode(".//SPAN[@itemprop='檔案名稱']").InnerText = getFileInfoList.Rows(x).Item("FileName")
                            Dim info As IO.FileInfo = New IO.FileInfo(getFileInfoList.Rows(x).Item("FilePath"))
                            myAttachment_HEAD_nodeClone.SelectSingleNode(".//SPAN[@itemprop='檔案格式']").InnerText = getFileInfoList.Rows(x).Item("Type")
                            myAttachment_HEAD_nodeClone.SelectSingleNode(".//SPAN[@itemprop='電子檔案路徑']").InnerText = getFileInfoList.Rows(x).Item("FilePath")

                            '--->新增更改建議可轉置的判斷方式，利用fileFormat白名單XML檔內的值讀出設定到報告.html中---開始
                            Dim myAdvice As Xml.XmlNode
                            Try
                                ' An extension-less file gives the XPath "//", which is invalid.
                                ' The Catch turns that into Nothing, so such files get 否.
                                myAdvice = myFileFormat.SelectSingleNode("//" & info.Extension.Replace(".", "").ToUpper)
                            Catch ex As Exception
                                myAdvice = Nothing
                            End Try

                            If myAdvice IsNot Nothing Then
                                myAttachment_HEAD_nodeClone.SelectSingleNode(".//SPAN[@itemprop='建議可轉置']").InnerText = myAdvice.InnerText
                            Else
                                myAttachment_HEAD_nodeClone.SelectSingleNode(".//SPAN[@itemprop='建議可轉置']").InnerText = "否"
                            End If
                            '--->新增更改建議可轉置的判斷方式，利用fileFormat白名單XML檔內的值讀出設定到報告.html中---結束

                            myTables.AppendChild(myAttachment_HEAD_nodeClone)
                            nint = nint + 1
                        End If
                    End If
                Next

                myBody.AppendChild(mySectionListClone)
                myBody.AppendChild(myP2)
                myBody.AppendChild(myBr2)
            Next

            ' Removes the template section once all document sections have been appended after it.
            myBody.RemoveChild(myXMLTFileList.SelectSingleNode("//SECTION[@ID=1]"))
            ' Saved to the path already written into the report's link.
            myXMLTFileList.Save(myDetailURL)
        Catch ex As Exception
            ShowErrMsg("建立檔案類型清查詳細清單時發生異常-" & ex.Message & ex.StackTrace)
            ' A failure here leaves the already-saved report in place but returns False.
            bResult = False
        End Try
        Return bResult
    End Function
End Class
