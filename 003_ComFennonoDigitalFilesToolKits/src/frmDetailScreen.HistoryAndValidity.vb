' Manages the history list and runs the validation pass over envelope files. For history, entries
' typed into the input boxes are checked by CheckBeforeAddHistory and appended to HistoryDT.DT.
' Deleting an entry renumbers the rest, and the save button writes the table to XML.
' VerifyDocValidation walks the envelope rows and records each failure as one entry in each of
' arrDocs, arrFileNos, arrFiles, arrItems and arrDescs, plus the nPass/nNotPass counters. It calls
' CalcEnveFile to read algorithms, key sizes and version from the XML into the row and the
' DataMate table. At the end it inserts the collected FileDetail entries into FileInfo and
' FileInfoList.
Imports Com.Fennono.DigitalFilesToolKits.Entity
Imports Com.Fennono.DigitalFilesToolKits.Tool
Imports System.Windows.Forms
Imports Com.Fennono.DigitalFilesToolKits.DataAcess
Imports Com.Fennono.DigitalFilesToolKits.Entity.EnumModule
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography.X509Certificates
Imports Com.Fennono.DigitalFilesToolKits.Module1
Imports System.Security.Cryptography
Imports System.Xml
Imports System.Runtime.InteropServices
Imports System.IO

Partial Public Class frmDetailScreen
    Inherits System.Windows.Forms.Form

#Region "進度控制項"
#End Region

#Region "歷程變數"
#End Region
#Region "錯誤追蹤變數"
#End Region
#Region "驗証記錄變數"
#End Region
#Region "文件資料"
#End Region
#Region "Auto Fit Column Width"
    ''' <summary>
    ''' Returns a pixel width for one column: the larger of the widest cell text and the header
    ''' text, each measured in its own font plus nColumnPadding; e.g. cell text 40 px, header 55 px,
    ''' padding 10 gives 65.
    ''' </summary>
    Private Function AutoFitDataGrid(ByVal oDataGrid As DataGrid, ByVal oData As DataTable, ByVal nColumnPadding As Integer, ByVal argColName As String) As Integer
        Dim g As Graphics = Nothing
        Dim ColWidthDataGrid As Integer
        Dim ColWidthColHdr As Integer
        Dim maxString As String = ""
        Dim currString As String

        'Create a graphics reference for the current control
        g = CreateGraphics()
        'Go through each row and find the value with the most characters
        For Each r As DataRow In oData.Rows
            ' A row that throws when read by argColName (for example, the column is absent) is
            ' skipped and adds nothing to the maximum.
            Try
                currString = r(argColName).ToString.Trim
                ' The widest cell is picked by character count, not by measured width, so a
                ' shorter string of wider glyphs can lose to a longer narrow one.
                If maxString.Length < currString.Length Then
                    maxString = currString
                End If
            Catch
                currString = ""
            End Try
        Next
        'Calculate the width for the DataGrid                
        ColWidthDataGrid = g.MeasureString(maxString, oDataGrid.Font).ToSize.Width + nColumnPadding
        'Calculate the width for the Column Header
        ColWidthColHdr = g.MeasureString(argColName, oDataGrid.HeaderFont).ToSize.Width + nColumnPadding
        g.Dispose()

        'If Column Header String Width is longer than the
        'column cell string width, readjust accordingly
        If ColWidthColHdr > ColWidthDataGrid Then
            Return ColWidthColHdr
        Else
            Return ColWidthDataGrid
        End If

    End Function
#End Region
    '儲存歷程
    Private Sub btnHistorySave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHistorySave.Click
        ' Writes the current history rows beside the executable, replacing any earlier
        ' HistoryDT.xml; no schema is written with this overload.
        HistoryDT.DT.WriteXml(Application.StartupPath & "\HistoryDT.xml")

    End Sub
#Region "只能輸入數字"
    Private Sub txtHistoryOnLineAmount_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtHistoryPaperAmount.KeyPress, txtHistoryOnLineAmount.KeyPress
        '數字"48"~"57"
        If ((Asc(e.KeyChar) > 57 Or Asc(e.KeyChar) < 48) And Asc(e.KeyChar) <> 46 And e.KeyChar <> vbBack) Then
            e.Handled = True
        End If
    End Sub
#End Region
#Region "新增歷程"
    Private Sub btnHistoryAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHistoryAdd.Click
        ' Any failed check aborts the add, so a row is appended only when every required box is
        ' filled.
        If Not CheckBeforeAddHistory() Then
            Exit Sub
        End If

        Dim dr As DataRow = HistoryDT.DT.NewRow
        ' NUM is the next sequence number after the current row count; it stays gap-free only
        ' because the delete handler renumbers after each removal.
        dr("NUM") = HistoryDT.DT.Rows.Count + 1
        dr("HistoryItem") = cmbHistoryItem.Text
        dr("HistoryPlanNo") = txtHistoryPlanNo.Text.Trim
        dr("HistoryDate") = txtHistoryDate.Text.Trim
        dr("HistoryRangeS") = txtHistoryRangeS.Text.Trim
        dr("HistoryRangeE") = txtHistoryRangeE.Text.Trim
        dr("HistoryOnLineAmount") = CIntSafe(txtHistoryOnLineAmount.Text.Trim)
        dr("HistoryPaperAmount") = CIntSafe(txtHistoryPaperAmount.Text.Trim)

        HistoryDT.DT.Rows.Add(dr)
    End Sub

    ''' <summary>
    ''' Every check runs even after one fails, so several message boxes can appear in a row; e.g. an
    ''' empty item and an empty date give two boxes and a False result.
    ''' </summary>
    Private Function CheckBeforeAddHistory() As Boolean
        CheckBeforeAddHistory = True

        If cmbHistoryItem.Text = "" Then
            MsgBox("項目必須選取", MsgBoxStyle.Information)
            CheckBeforeAddHistory = False
        End If
        If txtHistoryDate.Text.Trim = "" Then
            MsgBox("執行日期必須填寫", MsgBoxStyle.Information)
            CheckBeforeAddHistory = False
        End If
        ' Either end of the range being blank is enough to fail.
        If txtHistoryRangeS.Text.Trim = "" Or txtHistoryRangeE.Text.Trim = "" Then
            MsgBox("資料範圍必須填寫", MsgBoxStyle.Information)
            CheckBeforeAddHistory = False
        End If
        If txtHistoryOnLineAmount.Text.Trim = "" Then
            MsgBox("線上簽核電子檔案數量必須填寫", MsgBoxStyle.Information)
            CheckBeforeAddHistory = False
        End If
        If txtHistoryPaperAmount.Text.Trim = "" Then
            MsgBox("紙本掃瞄電子檔案數量必須填寫", MsgBoxStyle.Information)
            CheckBeforeAddHistory = False
        End If

    End Function
#End Region
#Region "刪除歷程"
    Private Sub btnHistoryDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHistoryDelete.Click
        ' The grid is expected to be bound directly to a DataTable; with no table bound there is
        ' nothing to delete.
        Dim dt As DataTable = dg1.DataSource
        If dt Is Nothing Then Exit Sub
        ' Guards against no selection (-1) or a current index past the visible rows.
        If dg1.CurrentRowIndex < 0 OrElse dg1.CurrentRowIndex >= dt.DefaultView.Count Then Exit Sub
        ' The row is resolved through DefaultView, so a sorted or filtered grid removes the row
        ' the user sees rather than the row at the same index in Rows.
        dt.Rows.Remove(dt.DefaultView(dg1.CurrentRowIndex).Row)

        '重新編號
        For i = 0 To dt.Rows.Count - 1
            dt.Rows(i)("NUM") = (i + 1).ToString
        Next

        ' Reassigning the data source makes the grid redraw with the new numbering.
        dg1.DataSource = dt
    End Sub
#End Region
#Region "檢查驗証(執行執核)"
    ''' <summary>
    ''' Turns Nothing or DBNull into an empty string and doubles single quotes so the text can sit
    ''' inside a quoted SQL literal; e.g. O'Neil becomes O''Neil.
    ''' </summary>
    Private Function SqlText(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return value.ToString.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns False only when the outer handler catches an error; an error on one envelope row is
    ''' shown in a message box and the loop moves on to the next row.
    ''' </summary>
    Public Function VerifyDocValidation(ByVal argEnvelopeDT As DataTable, ByVal verify As VerifyEnveLib) As Boolean
        VerifyDocValidation = True
        Try
            panelMessage.Visible = True
            AddHandler labelMessage1.LostFocus, AddressOf labelMessage_LostFocus
            buttonBreak.Visible = False

            ' The failure lists and counters are emptied so each run reports only its own results.
            arrDocs.Clear()
            arrFileNos.Clear()
            arrFiles.Clear()
            arrItems.Clear()
            arrDescs.Clear()
            nPass = 0
            nNotPass = 0

            Dim oDocVal As DocValidity
            For i As Integer = 0 To argEnvelopeDT.Rows.Count - 1
                Try
                    ' The error trace is cleared per file so it reflects only the file being
                    ' processed.
                    ErrTrace.Clear()
                    Dim dr As DataRow = argEnvelopeDT.Rows(i)
                    ' A DBNull in DocNo, FilePath or FileNo cannot be assigned to a String; it
                    ' raises an error caught by the per-row handler, and the row is skipped.
                    Dim docNo As String = dr("DocNo")
                    Dim strFilePath As String = dr("FilePath")
                    Dim strFileNo As String = dr("FileNo")
                    '由檔號取得年度
                    Dim arrStr As String() = strFileNo.Split("-")
                    If arrStr.Count > 0 Then
                        If Not arrStr(0) Is Nothing Then
                            If Not arrFileYear.Contains(arrStr(0)) Then
                                arrFileYear.Add(arrStr(0))
                            End If
                        End If
                    End If

                    '顯示目前處理檔案資訊
                    labelMessage1.Text = String.Format("處理檔案{0}", strFilePath)
                    labelMessage2.Text = ""
                    ' Forces the panel to repaint so the current file name shows while the loop is
                    ' still busy.
                    panelMessage.Update()

                    ' The break flag is read after the label is updated but before any work on the
                    ' file, so the file just shown is left unprocessed.
                    If _break Then
                        Exit For
                    End If

                    Dim fi As New System.IO.FileInfo(strFilePath)
                    ' A missing file gets one failure entry, with its path as the item, and counts
                    ' once as not passed; it is skipped before the metrics and file lists are
                    ' computed.
                    If Not System.IO.File.Exists(strFilePath) Then
                        arrDocs.Add(docNo)
                        arrFileNos.Add(strFileNo)
                        arrFiles.Add(strFilePath)
                        arrItems.Add(strFilePath)
                        arrDescs.Add("檔案不存在")
                        nNotPass += 1
                        Continue For
                    End If

                    ' The extension is lowered before comparing, so ".XML" is accepted as well as
                    ' ".xml".
                    If Not fi.Extension.ToLower.Equals(".xml") Then
                        arrDocs.Add(docNo)
                        arrFileNos.Add(strFileNo)
                        arrFiles.Add(strFilePath)
                        arrItems.Add(strFilePath)
                        arrDescs.Add("格式錯誤")
                        nNotPass += 1
                        Continue For
                    End If

                    ' Every failed item returned for the file gets its own entry, but the file
                    ' counts once; e.g. three failed items add three entries and one to nNotPass.
                    Dim RET = verify.VerifyEnve(strFilePath, EnumModule.EnumEnveStatus.PreparingUpLoad)
                    If RET.bPassVerify Then
                        nPass += 1

                    Else
                        For C = 0 To RET.arrNotPassList.Length - 1
                            arrDocs.Add(docNo)
                            arrFileNos.Add(strFileNo)
                            arrFiles.Add(strFilePath)
                            arrItems.Add(RET.arrNotPassList(C))
                            arrDescs.Add(RET.arrNotPassListMsg(C))

                        Next
                        nNotPass += 1
                    End If

                    ' Metrics are computed for passing and failing files alike, as long as the
                    ' file exists and ends in .xml.
                    Dim strKeepYear As String = dr("KeepYear")
                    Dim strDestYear As String = dr("DestYear")
                    Dim strCreateYear As String = dr("CreateYear")
                    oDocVal = CalcEnveFile(docNo, strFilePath, strKeepYear, strCreateYear, "", strDestYear)
                    ' An unset or empty version is shown as the fallback label.
                    dr("EnveVer") = IIf(oDocVal.EnveVer Is Nothing Or oDocVal.EnveVer = "", "無法判定版本", oDocVal.EnveVer)
                    dr("EnvelomentLen") = oDocVal.EnvelomentLen
                    dr("OrgSignLen") = oDocVal.OrgSignLen
                    dr("PerSignLen") = oDocVal.PerSignLen
                    dr("TdesLen") = oDocVal.TdesLen
                    dr("EnvelomentAlg") = oDocVal.EnvelomentAlg
                    dr("OrgSignAlog") = oDocVal.OrgSignAlog
                    dr("PerSignAlog") = oDocVal.PerSignAlog
                    dr("TdesAlog") = oDocVal.TdesAlog
                    dr("HashAlog") = oDocVal.HashAlog

                    '檢査並儲存檔案列表
                    arrFileInfo.AddRange(CheckFileVersion(strFilePath, "", strDestYear, strKeepYear, strCreateYear, docNo))
                    ' DataMate is updated only when QueryHistoryDT holds no rows; a database error
                    ' here is swallowed so the rest of the file's processing continues.
                    If QueryHistoryDT.DT.Rows.Count = 0 Then
                        Try
                            Dim strUpdateSQL As Object
                            strUpdateSQL = "Update DataMate Set EnveVer='" + SqlText(dr("EnveVer")) + "' Where FilePath='" + SqlText(strFilePath) + "'"
                            CommonDB.ExecuteModifyQuery(strUpdateSQL)
                            ' EnvelomentLen is written without quotes as a number; the other
                            ' columns are written as quoted text.
                            strUpdateSQL = "Update DataMate Set EnvelomentLen=" + SqlText(oDocVal.EnvelomentLen) + ", OrgSignLen='" + SqlText(oDocVal.OrgSignLen) + "', PerSignLen='" + SqlText(oDocVal.PerSignLen) + "', TdesLen='" + SqlText(oDocVal.TdesLen) + "', EnvelomentAlg='" + SqlText(oDocVal.EnvelomentAlg) + "', OrgSignAlog='" + SqlText(oDocVal.OrgSignAlog) + "', PerSignAlog='" + SqlText(oDocVal.PerSignAlog) + "', TdesAlog='" + SqlText(oDocVal.TdesAlog) + "', HashAlog='" + SqlText(oDocVal.HashAlog) + "' Where FilePath='" + SqlText(strFilePath) + "'"
                            CommonDB.ExecuteModifyQuery(strUpdateSQL)
                        Catch ex As Exception

                        End Try
                    End If
                    ' A blank document number is replaced by the file name only for CheckFileList;
                    ' CheckFileVersion above was already called with the blank value.
                    If docNo = "" Then
                        Dim inFileName As New System.IO.FileInfo(strFilePath)
                        docNo = inFileName.Name
                    End If
                    arrFileInfoList.AddRange(CheckFileList(strFilePath, "", strDestYear, strKeepYear, strCreateYear, docNo))

                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            Next

            '寫入 FileInfo 與 FileInfoList
            Dim InfoCount As Integer = arrFileInfo.Count - 1
            For scount As Integer = 0 To InfoCount
                Dim FileName As String = (DirectCast(arrFileInfo(scount), FileDetail).FileName.Replace("'", "''"))
                Dim type As String = SqlText(DirectCast(arrFileInfo(scount), FileDetail).Type)
                Dim version As String = SqlText(DirectCast(arrFileInfo(scount), FileDetail).Version)
                Dim Createyear As String = SqlText(DirectCast(arrFileInfo(scount), FileDetail).CreateYear)
                Dim Keepyear As String = SqlText(DirectCast(arrFileInfo(scount), FileDetail).KeepYear)
                Dim DocNo As String = SqlText(DirectCast(arrFileInfo(scount), FileDetail).DocNo)
                Dim Path As String = (DirectCast(arrFileInfo(scount), FileDetail).FilePath.Replace("'", "''"))
                Dim DocYear As String = SqlText(DirectCast(arrFileInfo(scount), FileDetail).DocYear)
                Dim CommonSql As String = "Insert Into FileInfo (PlanNo,FileName,Type,Version,CreateYear,KeepYear,DocNo,FilePath,DocYear) Values('{0}','{1}','{2}','{3}','{4}','{5}','{6}','{7}','{8}')"
                CommonDB.ExecuteModifyQuery(String.Format(CommonSql, SqlText(txPlanNo.Text), FileName, type, version, Createyear, Keepyear, DocNo, Path, DocYear))
            Next

            ' Same pattern for FileInfoList, with only name, type, document number and path.
            Dim InfolistCount As Integer = arrFileInfoList.Count - 1
            For lisstcount As Integer = 0 To InfolistCount
                Dim FileName As String = (DirectCast(arrFileInfoList(lisstcount), FileDetail).FileName.Replace("'", "''"))
                Dim type As String = SqlText(DirectCast(arrFileInfoList(lisstcount), FileDetail).Type)
                Dim DocNo As String = SqlText(DirectCast(arrFileInfoList(lisstcount), FileDetail).DocNo)
                Dim Path As String = (DirectCast(arrFileInfoList(lisstcount), FileDetail).FilePath.Replace("'", "''"))
                Dim CommonSql As String = "Insert Into FileInfoList (PlanNo,FileName,Type,DocNo,FilePath) Values('{0}','{1}','{2}','{3}','{4}')"
                CommonDB.ExecuteModifyQuery(String.Format(CommonSql, SqlText(txPlanNo.Text), FileName, type, DocNo, Path))
            Next

            ' The break flag is cleared so the next run is not stopped at its first file.
            _break = False
        Catch ex As Exception
            MsgBox(ex.Message)
            VerifyDocValidation = False
        End Try
    End Function
    ''' <summary>
    ''' Loads the envelope XML and reads the envelope, organisation-signature, person-signature and
    ''' digest algorithms, the certificate key lengths and the format version from the DOCTYPE. A
    ''' missing file, or a path containing "C.XML" in any case, yields an empty DocValidity without
    ''' even the document fields. The caller passes the destruction year as argPdesDate.
    ''' </summary>
    Private Function CalcEnveFile(ByVal argDocNo As String, ByVal argFilePath As String, ByVal argKeepYear As String, ByVal argCreateYear As String, ByVal argSignType As String, ByVal argPdesDate As String) As DocValidity
        If Not System.IO.File.Exists(argFilePath) Then Return New DocValidity
        If argFilePath.ToUpper.IndexOf("C.XML") <> -1 Then Return New DocValidity

        Dim FILE As New XmlDocument
        ' With no resolver, Load does not fetch the external DTD or entities named in the DOCTYPE.
        FILE.XmlResolver = Nothing
        FILE.Load(argFilePath)
        Dim objList As XmlNodeList = Nothing
        Dim NODE As XmlNode = Nothing
        Dim tAtt As XmlAttribute = Nothing
        Dim EnvelopAlg As String = ""
        Dim OrgSignAlg As String = ""
        Dim PerSignAlg As String = ""
        Dim TdesSign As String = ""
        Dim HashAlg As String = ""
        Dim EnvelopLen As Long = 0
        Dim OrgSignLen As Long = 0
        Dim SDesSignLen As Long = 0
        Dim PerSignLen As Long = 0
        'Envelop Message

        objList = FILE.GetElementsByTagName("EncryptionMethod")
        ' Only the first EncryptionMethod in document order is used. The algorithm is the part of
        ' the Algorithm attribute after "#", upper-cased; e.g. "...#rsa-sha1" gives "RSA-SHA1". A
        ' value without "#" leaves the algorithm empty.
        If objList IsNot Nothing AndAlso objList.Count > 0 Then
            NODE = objList(0)
            tAtt = NODE.Attributes("Algorithm")
            If (Not tAtt Is Nothing) Then
                If tAtt.Value.IndexOf("#") <> -1 Then
                    EnvelopAlg = tAtt.Value.Substring(tAtt.Value.IndexOf("#") + 1).ToUpper
                End If
            End If
        End If

        objList = FILE.GetElementsByTagName("SignatureMethod")
        If objList IsNot Nothing AndAlso objList.Count > 0 Then
            For row = 0 To objList.Count - 1
                NODE = objList(row)
                ' Each SignatureMethod is classified by the path GetPath returns for it.
                ' Organisation-signature locations set OrgSignAlg and online-signing locations set
                ' PerSignAlg; when several nodes match, the last one in document order wins.
                Select Case GetPath(NODE.LocalName, NODE)
                    Case "#document/電子封裝檔/封裝檔電子簽章/Signature/SignedInfo/SignatureMethod"  '第103版
                        tAtt = NODE.Attributes("Algorithm")
                        If (Not tAtt Is Nothing) Then
                            If tAtt.Value.IndexOf("#") <> -1 Then
                                OrgSignAlg = tAtt.Value.Substring(tAtt.Value.IndexOf("#") + 1).ToUpper
                            End If
                        End If
                    Case "#document/電子封裝檔/封裝檔內容/電子檔案/檔案管理單位點收簽章/Signature/SignedInfo/SignatureMethod" '第104版時已無線上簽核
                        tAtt = NODE.Attributes("Algorithm")
                        If (Not tAtt Is Nothing) Then
                            If tAtt.Value.IndexOf("#") <> -1 Then
                                OrgSignAlg = tAtt.Value.Substring(tAtt.Value.IndexOf("#") + 1).ToUpper
                            End If
                        End If
                    Case "#document/電子封裝檔/封裝檔內容/線上簽核/檔案室點收簽章/Signature/SignedInfo/SignatureMethod"
                        tAtt = NODE.Attributes("Algorithm")
                        If (Not tAtt Is Nothing) Then
                            If tAtt.Value.IndexOf("#") <> -1 Then
                                OrgSignAlg = tAtt.Value.Substring(tAtt.Value.IndexOf("#") + 1).ToUpper
                            End If
                        End If
                    Case "#document/電子封裝檔/封裝檔內容/電子檔案/線上簽核資訊/簽核點定義/Signature/SignedInfo/SignatureMethod"    '第104版時已無線上簽核
                        tAtt = NODE.Attributes("Algorithm")
                        If (Not tAtt Is Nothing) Then
                            If tAtt.Value.IndexOf("#") <> -1 Then
                                PerSignAlg = tAtt.Value.Substring(tAtt.Value.IndexOf("#") + 1).ToUpper
                            End If
                        End If
                    Case "#document/電子封裝檔/封裝檔內容/線上簽核/線上簽核資訊/簽核點定義/Signature/SignedInfo/SignatureMethod"
                        tAtt = NODE.Attributes("Algorithm")
                        If (Not tAtt Is Nothing) Then
                            If tAtt.Value.IndexOf("#") <> -1 Then
                                PerSignAlg = tAtt.Value.Substring(tAtt.Value.IndexOf("#") + 1).ToUpper
                            End If
                        End If
                End Select
            Next
        End If

        ' Only the first DigestMethod in the document is read, whichever signature it belongs to.
        objList = FILE.GetElementsByTagName("DigestMethod")
        If objList IsNot Nothing AndAlso objList.Count > 0 Then
            NODE = objList(0)
            tAtt = NODE.Attributes("Algorithm")
            If (Not tAtt Is Nothing) Then
                If tAtt.Value.IndexOf("#") <> -1 Then
                    HashAlg = tAtt.Value.Substring(tAtt.Value.IndexOf("#") + 1).ToUpper
                End If
            End If
        End If

        ' Key lengths come from the base64 certificates at the matching locations; a later match
        ' overwrites an earlier one, and an unreadable certificate gives 0.
        objList = FILE.GetElementsByTagName("X509Certificate")
        If objList IsNot Nothing AndAlso objList.Count > 0 Then
            For row = 0 To objList.Count - 1
                NODE = objList(row)
                Select Case GetPath(NODE.LocalName, NODE)
                    Case "#document/電子封裝檔/金鑰信封/EncryptedKey/KeyInfo/X509Data/X509Certificate"
                        EnvelopLen = GetPublicKeyLength(NODE.InnerText)
                    Case "#document/電子封裝檔/封裝檔內容/金鑰信封/EncryptedKey/KeyInfo/X509Data/X509Certificate"   '第104版時已無線上簽核
                        EnvelopLen = GetPublicKeyLength(NODE.InnerText)
                    Case "#document/電子封裝檔/封裝檔電子簽章/Signature/KeyInfo/X509Data/X509Certificate"
                        OrgSignLen = GetPublicKeyLength(NODE.InnerText)
                    Case "#document/電子封裝檔/封裝檔內容/電子檔案/檔案管理單位點收簽章/Signature/KeyInfo/X509Data/X509Certificate"
                        OrgSignLen = GetPublicKeyLength(NODE.InnerText)
                    Case "#document/電子封裝檔/封裝檔內容/線上簽核/檔案室點收簽章/Signature/KeyInfo/X509Data/X509Certificate"
                        OrgSignLen = GetPublicKeyLength(NODE.InnerText)
                    Case "#document/電子封裝檔/封裝檔內容/電子檔案/線上簽核資訊/簽核點定義/Signature/KeyInfo/X509Data/X509Certificate"   '第104版時已無線上簽核
                        PerSignLen = GetPublicKeyLength(NODE.InnerText)
                    Case "#document/電子封裝檔/封裝檔內容/線上簽核/線上簽核資訊/簽核點定義/Signature/KeyInfo/X509Data/X509Certificate"
                        PerSignLen = GetPublicKeyLength(NODE.InnerText)
                End Select
            Next
        End If

        ' T-DES with length 192 is reported only when both an envelope algorithm and an envelope
        ' certificate key length were found; otherwise TdesAlog stays empty and TdesLen becomes
        ' "0".
        If EnvelopAlg <> "" Then
            If EnvelopLen <> 0 Then
                TdesSign = "T-DES"
                SDesSignLen = 192
            End If
        End If

        ' An algorithm with no matching key length is cleared, so algorithm and length are
        ' reported together; e.g. PerSignAlg "RSA-SHA256" with no certificate ends up "".
        If PerSignLen = 0 Then
            If PerSignAlg <> "" Then
                PerSignAlg = ""
            End If
        End If

        If OrgSignLen = 0 Then
            If OrgSignAlg <> "" Then
                OrgSignAlg = ""
            End If
        End If

        Dim tDocValidity As New DocValidity
        tDocValidity.DocNo = argDocNo
        tDocValidity.KeepYear = argKeepYear
        tDocValidity.CreateYear = argCreateYear
        tDocValidity.SignType = argSignType
        tDocValidity.PdesDate = argPdesDate

        ' The XMLFile is built and logged only when the document has a DOCTYPE. The system ID is
        ' lowered and matched against the known DTD names, and useCustomDTD adds the custom-format
        ' suffix.
        If Not FILE.DocumentType Is Nothing Then
            Dim xf As New XMLFile(argFilePath, False, True, txPlanNo.Text)
            Call writeLog(txPlanNo.Text, xf)
            Select Case FILE.DocumentType.SystemId.ToLower
                Case "附件三.dtd"
                    tDocValidity.EnveVer = "數位內容封裝檔(95)"
                    If xf.useCustomDTD Then
                        tDocValidity.EnveVer &= "(自訂格式)"
                    End If
                Case "99_erencaps_utf8.dtd"
                    tDocValidity.EnveVer = "電子檔案封裝檔(99)"
                    If xf.useCustomDTD Then
                        tDocValidity.EnveVer &= "(自訂格式)"
                    End If
                Case "103_erencaps_utf8.dtd"
                    tDocValidity.EnveVer = "電子檔案封裝檔(103)"
                    If xf.useCustomDTD Then
                        tDocValidity.EnveVer &= "(自訂格式)"
                    End If
                Case "104_erencaps_utf8.dtd"
                    tDocValidity.EnveVer = "電子檔案封裝檔(104)"
                    If xf.useCustomDTD Then
                        tDocValidity.EnveVer &= "(自訂格式)"
                    End If
                Case Else
                    ' For an unknown system ID, a custom DTD is reported with that ID in the text;
                    ' otherwise the version is reported as undetermined.
                    If xf.useCustomDTD Then
                        tDocValidity.EnveVer = "自訂格式(" & FILE.DocumentType.SystemId & ")"
                    Else
                        tDocValidity.EnveVer = "無法判定"
                    End If
            End Select
        Else
            tDocValidity.EnveVer = "無法判定"
        End If
        tDocValidity.EnvelomentAlg = EnvelopAlg
        tDocValidity.EnvelomentLen = EnvelopLen.ToString
        tDocValidity.OrgSignAlog = OrgSignAlg
        tDocValidity.OrgSignLen = OrgSignLen.ToString
        tDocValidity.PerSignAlog = PerSignAlg
        tDocValidity.PerSignLen = PerSignLen.ToString
        tDocValidity.TdesAlog = TdesSign
        tDocValidity.TdesLen = SDesSignLen.ToString
        tDocValidity.HashAlog = HashAlg
        Return tDocValidity

    End Function
    ''' <summary>
    ''' Decodes the base64 certificate and returns its public key size in bits; e.g. a 2048-bit RSA
    ''' key gives 2048. Bad base64, an unparseable certificate or an unsupported key type all return
    ''' 0, which CalcEnveFile treats as no key found.
    ''' </summary>
    Private Function GetPublicKeyLength(ByVal certText As String) As Integer
        Dim sKeyLen As Integer = 0
        Try
            Dim cer As New X509Certificate2(Convert.FromBase64String(certText))
            Return cer.PublicKey.Key.KeySize
        Catch
        End Try
        Return sKeyLen
    End Function
#End Region

End Class
