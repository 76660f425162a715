' Fills a Word report template with this form's settings and the tables in m_Ds, then saves it.
' SetDataTable turns the year list u_arrYear and the per-year count maps u_CalcInfo and
' u_CalcInfoF into paged grid rows for attachments Att5 (u_arrType2) and Att6 (u_arrType3).
' CreateDoc opens the template through COM and writes each bookmark, using the small formatting
' helpers below for dates, labels, disk-usage rates and warning months. CreateDoc reads the m_Ds
' tables Att1, Att3 through Att8, Att3Desc, Att4Desc and Att4SamplingList, so they must be filled
' before it is called.
Imports System.IO
Imports System.Xml
Imports Microsoft.Office.Interop
Imports DataAccess
Imports Newtonsoft.Json
Imports Com.Fennono.DigitalFilesToolKits.Entity

Partial Public Class frmDetailScreen
    Inherits System.Windows.Forms.Form

#Region "Fields"


#End Region

#Region "Methods"
    ''' <summary>
    ''' Appends rows to dt in blocks of five type columns; a grid page is a set of header rows, one
    ''' row per year, and a closing 合計 row. Each cell shows "count / countF", taken from u_CalcInfo
    ''' and u_CalcInfoF for that year and type. Only "Att5" and "Att6" produce rows; any other Type
    ''' leaves dt unchanged. dt must already have the columns YEAR, DATA1 to DATA5, PAGE and HEADER.
    ''' </summary>
    Private Sub SetDataTable(Type As String, dt As DataTable, SourceDt As DataTable)
        Dim dr As DataRow : Dim strCalc As String = ""
        Dim strCalcF As String = "" : Dim intType As Integer = 0 : Dim intArrSum = 0 : Dim intPage As Integer = 1
        ' Holds running totals for the five columns as pairs: index k*2 is the u_CalcInfo sum and
        ' k*2+1 is the u_CalcInfoF sum for column k. The value -1 marks a column that has no type
        ' in the current block.
        Dim intCalc(9) As Integer
        Select Case Type
            Case "Att5" '第五章
                ' Ceiling of count/5 gives the number of five-column blocks. For example, 7 types
                ' give Int(1.4)=1 plus 1 for the remainder of 2, so 2 blocks: types 0–4, then
                ' types 5 and 6 with three blank columns.
                intType = Int(u_arrType2.Count / 5) + IIf(u_arrType2.Count Mod 5 = 0, 0, 1)
                intArrSum = 0 : intPage = 1
                For i As Integer = 0 To intType - 1
                    For j As Integer = 0 To u_arrYear.Count - 1
                        ' A header is written at j=0 and then every 29 years, so 60 years give
                        ' headers before years 0, 29 and 58. Because intPage is reset only once
                        ' per case, page numbers keep rising across blocks.
                        If j Mod 29 = 0 Then
                            ' The page counter is incremented before it is first used, so the
                            ' first page is labelled "02".
                            intPage += 1
                            dr = dt.NewRow : dr("YEAR") = "檔案格式"
                            For k = 0 To 4
                                If intArrSum + k < u_arrType2.Count Then
                                    ' Each type entry is split on the full-width "｜". Part 0 goes
                                    ' in the 檔案格式 row and part 1 in the 檔案版本 row, so every entry
                                    ' needs at least two parts or the index throws.
                                    dr("DATA" & (k + 1)) = u_arrType2(intArrSum + k).ToString.Split("｜"c)(0).ToString()
                                Else
                                    dr("DATA" & (k + 1)) = ""
                                End If
                            Next
                            ' The HEADER flags mark the header rows: "Y" for the format row, "S"
                            ' for the version row and "N" for the blank 擬銷毀年度 row and for all data
                            ' rows.
                            dr("PAGE") = intPage.ToString.PadLeft(2, "0"c)
                            dr("HEADER") = "Y"
                            dt.Rows.Add(dr)
                            dr = dt.NewRow : dr("YEAR") = "檔案版本"
                            For k = 0 To 4
                                If intArrSum + k < u_arrType2.Count Then
                                    dr("DATA" & (k + 1)) = u_arrType2(intArrSum + k).ToString.Split("｜"c)(1).ToString()
                                Else
                                    dr("DATA" & (k + 1)) = ""
                                End If
                            Next
                            dr("PAGE") = intPage.ToString.PadLeft(2, "0"c)
                            dr("HEADER") = "S"
                            dt.Rows.Add(dr)
                            dr = dt.NewRow : dr("YEAR") = "擬銷毀年度(民國年)"
                            For k = 0 To 4
                                dr("DATA" & (k + 1)) = ""
                            Next
                            dr("PAGE") = intPage.ToString.PadLeft(2, "0"c)
                            dr("HEADER") = "N"
                            dt.Rows.Add(dr)
                            ' Totals are zeroed at every header, so the 合計 row after the year loop
                            ' sums only the years written since the last header.
                            For k As Integer = 0 To 9
                                intCalc(k) = 0
                            Next
                        End If
                        dr = dt.NewRow
                        dr("YEAR") = u_arrYear(j).ToString()
                        For k As Integer = 0 To 4
                            If intArrSum + k < u_arrType2.Count Then
                                strCalc = "" : strCalcF = ""
                                ' The year's entry is cast to a ListDictionary and looked up by
                                ' the full type string. A ListDictionary returns Nothing for a
                                ' missing key, and such a cell then reads "0".
                                If DirectCast(u_CalcInfo(u_arrYear(j)), Collections.Specialized.ListDictionary)(u_arrType2(intArrSum + k)) IsNot Nothing Then
                                    strCalc = DirectCast(u_CalcInfo(u_arrYear(j)), Collections.Specialized.ListDictionary)(u_arrType2(intArrSum + k)).ToString()
                                End If
                                ' Blank or missing values become "0", so a cell always shows two
                                ' numbers, for example "3 / 0".
                                If strCalc.Trim = "" Then strCalc = "0"
                                If DirectCast(u_CalcInfoF(u_arrYear(j)), Collections.Specialized.ListDictionary)(u_arrType2(intArrSum + k)) IsNot Nothing Then
                                    strCalcF = DirectCast(u_CalcInfoF(u_arrYear(j)), Collections.Specialized.ListDictionary)(u_arrType2(intArrSum + k)).ToString()
                                End If
                                If strCalcF.Trim = "" Then strCalcF = "0"
                                dr("DATA" & (k + 1)) = strCalc & " / " & strCalcF
                                ' Adds this year's pair into the column's running totals, which
                                ' the 合計 row prints.
                                intCalc(k * 2) += CIntSafe(strCalc)
                                intCalc(k * 2 + 1) += CIntSafe(strCalcF)
                            Else
                                ' A column past the last type is left blank, and its totals are
                                ' set to the -1 sentinel so that 合計 also stays blank.
                                dr("DATA" & (k + 1)) = "" : intCalc(k * 2) = -1 : intCalc(k * 2 + 1) = -1
                            End If
                        Next
                        dr("PAGE") = intPage.ToString.PadLeft(2, "0"c)
                        dr("HEADER") = "N"
                        dt.Rows.Add(dr)
                    Next
                    ' Written once per block after all years. If u_arrYear is empty, no header or
                    ' year rows are added and this total row is the only row for the block.
                    dr = dt.NewRow : dr("YEAR") = "合計"
                    For k As Integer = 0 To 4
                        If intCalc(k * 2) <> -1 Then
                            dr("DATA" & (k + 1)) = intCalc(k * 2).ToString & " / " & intCalc(k * 2 + 1).ToString
                        Else
                            dr("DATA" & (k + 1)) = ""
                        End If
                    Next
                    dr("PAGE") = intPage.ToString.PadLeft(2, "0"c)
                    dr("HEADER") = "N"
                    dt.Rows.Add(dr)

                    ' Moves to the next five types, so the next block's header and cells read
                    ' u_arrType2 from index intArrSum onward.
                    intArrSum += 5
                Next
            Case "Att6"
                ' Same block arithmetic as Att5, using u_arrType3.
                intType = Int(u_arrType3.Count / 5) + IIf(u_arrType3.Count Mod 5 = 0, 0, 1)
                intArrSum = 0 : intPage = 1
                For i As Integer = 0 To intType - 1
                    For j As Integer = 0 To u_arrYear.Count - 1
                        ' Att6 pages hold 28 years, one fewer than Att5, because its header has
                        ' four rows instead of three.
                        If j Mod 28 = 0 Then '第二十八筆，並且不是最後一頁第一列
                            intPage += 1
                            ' Att6 entries are split into three parts: strength, algorithm and key
                            ' length. Each entry therefore needs at least three "｜"-separated
                            ' parts.
                            dr = dt.NewRow : dr("YEAR") = "安全強度指標"
                            For k = 0 To 4
                                If intArrSum + k < u_arrType3.Count Then
                                    dr("DATA" & (k + 1)) = u_arrType3(intArrSum + k).ToString.Split("｜"c)(0).ToString()
                                Else
                                    dr("DATA" & (k + 1)) = ""
                                End If
                            Next
                            dr("PAGE") = intPage.ToString.PadLeft(2, "0"c)
                            dr("HEADER") = "Y"
                            dt.Rows.Add(dr)
                            dr = dt.NewRow : dr("YEAR") = "演算法"
                            For k = 0 To 4
                                If intArrSum + k < u_arrType3.Count Then
                                    dr("DATA" & (k + 1)) = u_arrType3(intArrSum + k).ToString.Split("｜"c)(1).ToString()
                                Else
                                    dr("DATA" & (k + 1)) = ""
                                End If
                            Next
                            dr("PAGE") = intPage.ToString.PadLeft(2, "0"c)
                            dr("HEADER") = "Y"
                            dt.Rows.Add(dr)
                            dr = dt.NewRow : dr("YEAR") = "金鑰長度"
                            For k = 0 To 4
                                If intArrSum + k < u_arrType3.Count Then
                                    dr("DATA" & (k + 1)) = u_arrType3(intArrSum + k).ToString.Split("｜"c)(2).ToString()
                                Else
                                    dr("DATA" & (k + 1)) = ""
                                End If
                            Next
                            dr("PAGE") = intPage.ToString.PadLeft(2, "0"c)
                            ' Only the key-length row carries "S"; the two rows above it carry
                            ' "Y".
                            dr("HEADER") = "S"
                            dt.Rows.Add(dr)
                            dr = dt.NewRow : dr("YEAR") = "擬銷毀年度(民國年)"
                            For k = 0 To 4
                                dr("DATA" & (k + 1)) = ""
                            Next
                            dr("PAGE") = intPage.ToString.PadLeft(2, "0"c)
                            dr("HEADER") = "N"
                            dt.Rows.Add(dr)
                            For k As Integer = 0 To 9
                                intCalc(k) = 0
                            Next
                        End If
                        dr = dt.NewRow
                        dr("YEAR") = u_arrYear(j).ToString()
                        For k As Integer = 0 To 4
                            If intArrSum + k < u_arrType3.Count Then
                                strCalc = "" : strCalcF = ""
                                If DirectCast(u_CalcInfo(u_arrYear(j)), Collections.Specialized.ListDictionary)(u_arrType3(intArrSum + k)) IsNot Nothing Then
                                    strCalc = DirectCast(u_CalcInfo(u_arrYear(j)), Collections.Specialized.ListDictionary)(u_arrType3(intArrSum + k)).ToString()
                                End If
                                If strCalc.Trim = "" Then strCalc = "0"
                                If DirectCast(u_CalcInfoF(u_arrYear(j)), Collections.Specialized.ListDictionary)(u_arrType3(intArrSum + k)) IsNot Nothing Then
                                    strCalcF = DirectCast(u_CalcInfoF(u_arrYear(j)), Collections.Specialized.ListDictionary)(u_arrType3(intArrSum + k)).ToString()
                                End If
                                If strCalcF.Trim = "" Then strCalcF = "0"
                                dr("DATA" & (k + 1)) = strCalc & " / " & strCalcF
                                intCalc(k * 2) += CIntSafe(strCalc)
                                intCalc(k * 2 + 1) += CIntSafe(strCalcF)
                            Else
                                dr("DATA" & (k + 1)) = "" : intCalc(k * 2) = -1 : intCalc(k * 2 + 1) = -1
                            End If
                        Next
                        dr("PAGE") = intPage.ToString.PadLeft(2, "0"c)
                        dr("HEADER") = "N"
                        dt.Rows.Add(dr)
                    Next
                    dr = dt.NewRow : dr("YEAR") = "合計"
                    For k As Integer = 0 To 4
                        If intCalc(k * 2) <> -1 Then
                            dr("DATA" & (k + 1)) = intCalc(k * 2).ToString & " / " & intCalc(k * 2 + 1).ToString
                        Else
                            dr("DATA" & (k + 1)) = ""
                        End If
                    Next
                    dr("PAGE") = intPage.ToString.PadLeft(2, "0"c)
                    dr("HEADER") = "N"
                    dt.Rows.Add(dr)

                    intArrSum += 5
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Returns True when the report is built and saved, and False after any exception, which is
    ''' shown through ShowErrMsg. argFileName is both the template opened by Documents.Add and the
    ''' path SaveAs writes, so the file at that path is replaced by the filled report.
    ''' </summary>
    Private Function CreateDoc(argFileName As String) As Boolean
        Dim functionReturnValue As Boolean = True

        Dim objDoc As New XmlDocument
        Dim oMissing As Object = System.Type.Missing
        Dim objEndOfDoc As Object = "\EndofDoc"
        Dim g_app As Word.Application = Nothing
        Dim g_doc As Word.Document = Nothing

        Dim aryTmp As ArrayList : Dim intSetPoint As Integer : Dim strSetComment As String

        ' The XML of suggestions is optional. If ddlSet.xml is absent, objDoc stays empty and is
        ' still passed to GetElementValueByAttribute.
        If File.Exists(Application.StartupPath & "\ddlSet.xml") Then
            objDoc.Load(Application.StartupPath & "\ddlSet.xml")
        End If

        Try
            ' Creates the COM server for this CLSID and casts it to Word.Application. It stays
            ' hidden while the bookmarks are filled.
            Dim objAppName As Type = Runtime.InteropServices.Marshal.GetTypeFromCLSID(New Guid("000209FF-0000-0000-C000-000000000046"))
            g_app = CType(Activator.CreateInstance(objAppName), Word.Application)
            g_app.Visible = False
            ' Opens a new document based on argFileName as its template; the last argument keeps
            ' it visible.
            g_doc = g_app.Documents.Add(argFileName, oMissing, oMissing, False)
            g_doc.Activate()
            '判斷格式
            If AppSettings.CustomDTDPath <> AppSettings.DTDPath And AppSettings.CustomDTDPath <> "" Then
                InsertBookMarkValue(g_doc, "執行結果", "封裝檔係使用自訂格式，該格式定義詳如附件8")
                InsertBookMarkValue(g_doc, "DTD", "一、使用自訂DTD，自訂封裝檔格式之路徑" & txtDTDPath.Text & vbNewLine & "二、自訂封裝檔格式內容：" & vbNewLine)
                Dim fiArray As String()
                ' Only the top level of the custom DTD folder is searched. For each .dtd file, its
                ' contents and then its full path are inserted at the 附錄 bookmark.
                fiArray = Directory.GetFiles(AppSettings.CustomDTDPath, "*.dtd", SearchOption.TopDirectoryOnly)
                For i As Integer = 0 To fiArray.Length - 1
                    Dim objReader As New StreamReader(fiArray(i))
                    InsertAfterBookMarkValue(g_doc, "附錄", objReader.ReadToEnd & vbNewLine & vbNewLine & vbNewLine)
                    objReader.Close() : objReader.Dispose()
                    InsertAfterBookMarkValue(g_doc, "附錄", fiArray(i) & vbNewLine & vbNewLine & vbNewLine)
                Next
            Else
                ' The result and DTD bookmarks are cleared when no custom DTD is configured, or
                ' when it matches the default path.
                InsertBookMarkValue(g_doc, "執行結果", "")
                InsertBookMarkValue(g_doc, "DTD", "")

                InsertBookMarkValue(g_doc, "附錄", "未使用自訂DTD。")

            End If


            ' The progress bar advances once after the DTD section and once more before saving.
            PbReport.PerformStep()
            '產生日期
            InsertBookMarkValue(g_doc, "文件產生日期", GetRcvDateString())
            '鑑定類別
            InsertBookMarkValue(g_doc, "鑑定類別", GetRadioString(1))
            '檔案種類
            InsertBookMarkValue(g_doc, "檔案種類", GetRadioString(2))
            '應用伺服器OS
            InsertBookMarkValue(g_doc, "應用伺服器OS", GetDdlSelected(ddlAppOs))
            '應用伺服器IIS
            InsertBookMarkValue(g_doc, "應用伺服器IIS", GetDdlSelected(ddlAppIis))
            '應用伺服器NET
            InsertBookMarkValue(g_doc, "應用伺服器NET", GetDdlSelected(ddlAppNet))
            '應用伺服器CPU
            InsertBookMarkValue(g_doc, "應用伺服器CPU", txAppCpu.Text)
            '應用伺服器RAM
            InsertBookMarkValue(g_doc, "應用伺服器RAM", txAppRam.Text)
            '應用伺服器HD
            InsertBookMarkValue(g_doc, "應用伺服器HD", txAppHd.Text)
            '應用伺服器HD_TOTAL
            InsertBookMarkValue(g_doc, "應用伺服器HD_TOTAL", txAppHdTotal.Text)
            '應用伺服器HD_AVG
            InsertBookMarkValue(g_doc, "應用伺服器HD_AVG", txAppHdAvg.Text)
            '應用伺服器HD_USED
            InsertBookMarkValue(g_doc, "應用伺服器HD_USED", CalcRate(txAppHdTotal.Text, txAppHdUsed.Text))
            '應用伺服器HD_WARN
            InsertBookMarkValue(g_doc, "應用伺服器HD_WARN", CalcWarningTime(txAppHdWarn.Text, txAppHdAvg.Text, txAppHdTotal.Text, txAppHdUsed.Text))
            '應用伺服器建議事項
            aryTmp = New ArrayList(3)
            ' Looks up the suggestion for each selected application-server option in ddlSet.xml,
            ' matched by element and selected value.
            aryTmp.Add(GetElementValueByAttribute("作業系統", GetDdlSelected(ddlAppOs), objDoc))
            aryTmp.Add(GetElementValueByAttribute("IIS版本", GetDdlSelected(ddlAppIis), objDoc))
            aryTmp.Add(GetElementValueByAttribute("NET版本", GetDdlSelected(ddlAppNet), objDoc))

            ' Only non-empty suggestions are numbered. For example, if the IIS lookup is blank,
            ' the OS text becomes "1、…" and the .NET text becomes "2、…", each on its own line.
            intSetPoint = 1 : strSetComment = ""
            For Each c As String In aryTmp
                If c.Trim <> "" Then
                    strSetComment &= intSetPoint.ToString() & "、" & c & vbNewLine
                    intSetPoint += 1
                End If
            Next
            InsertBookMarkValue(g_doc, "應用伺服器建議事項", strSetComment)
            '資料庫OS
            InsertBookMarkValue(g_doc, "資料庫OS", GetDdlSelected(ddlDbOs))
            '資料庫DATEBASE
            InsertBookMarkValue(g_doc, "資料庫DATEBASE", GetDdlSelected(ddlDbDataBase))
            '資料庫CPU
            InsertBookMarkValue(g_doc, "資料庫CPU", txDbCpu.Text)
            '資料庫RAM
            InsertBookMarkValue(g_doc, "資料庫RAM", txDbRam.Text)
            '資料庫HD
            InsertBookMarkValue(g_doc, "資料庫HD", txDbHd.Text)
            '資料庫HD_TOTAL
            InsertBookMarkValue(g_doc, "資料庫HD_TOTAL", txDbHdTotal.Text)
            '資料庫HD_AVG
            InsertBookMarkValue(g_doc, "資料庫HD_AVG", txDbHdAvg.Text)
            '資料庫HD_USED
            InsertBookMarkValue(g_doc, "資料庫HD_USED", CalcRate(txDbHdTotal.Text, txDbHdUsed.Text))
            '資料庫HD_WARN
            InsertBookMarkValue(g_doc, "資料庫HD_WARN", CalcWarningTime(txDbHdWarn.Text, txDbHdAvg.Text, txDbHdTotal.Text, txDbHdUsed.Text))
            '資料庫建議事項
            aryTmp = New ArrayList(2)
            aryTmp.Add(GetElementValueByAttribute("作業系統", GetDdlSelected(ddlDbOs), objDoc))
            aryTmp.Add(GetElementValueByAttribute("資料庫", GetDdlSelected(ddlDbDataBase), objDoc))
            intSetPoint = 1 : strSetComment = ""
            For Each s As String In aryTmp
                If s.Trim <> "" Then
                    strSetComment &= intSetPoint.ToString() & "、" & s & vbNewLine
                    intSetPoint += 1
                End If
            Next
            InsertBookMarkValue(g_doc, "資料庫建議事項", strSetComment)
            '封裝檔區段
            InsertBookMarkValue(g_doc, "磁帶", txTypeFormat.Text.Replace(vbNewLine, Chr(11)))
            InsertBookMarkValue(g_doc, "光碟", txCdromFormat.Text.Replace(vbNewLine, Chr(11)))
            InsertBookMarkValue(g_doc, "磁碟", txDiskFormat.Text.Replace(vbNewLine, Chr(11)))


            CreateAtt1Table(g_doc, m_Ds.Tables("Att1")) '附件1
            CreateAtt3Table(g_doc, m_Ds.Tables("Att3")) '附件3

            '附件4
            InsertBookMarkValue(g_doc, "附件四說明文字", m_Ds.Tables("Att3Desc").Rows(0)(0).ToString())
            CreateAtt4Table(g_doc, m_Ds.Tables("Att4")) '附件4
            '附件5
            InsertBookMarkValue(g_doc, "附件五說明文字", m_Ds.Tables("Att4Desc").Rows(0)(0).ToString())
            ' Rows(0) requires at least one row in each of these tables; an empty table throws,
            ' and the Catch then returns False.
            InsertBookMarkValue(g_doc, "附件五文號", m_Ds.Tables("Att4SamplingList").Rows(0)(0).ToString())
            ' The attachment tables are written in attachment order, each from the m_Ds table of
            ' the same name.
            CreateAtt5Table(g_doc, m_Ds.Tables("Att5")) '附件5
            CreateAtt6Table(g_doc, m_Ds.Tables("Att6")) '附件6
            CreateAtt7Table(g_doc, m_Ds.Tables("Att7")) '附件7
            CreateAtt8Table(g_doc, m_Ds.Tables("Att8")) '附件8

            PbReport.PerformStep()
            g_doc.SaveAs(argFileName)
            ' With command-line arguments, the document is closed and Word quits in Finally.
            ' Otherwise Word is shown with the saved report left open.
            If My.Application.CommandLineArgs.Count > 0 Then
                g_doc.Close()
            Else
                g_app.Visible = True
            End If
        Catch ex As Exception
            ' The message includes the stack trace. functionReturnValue=False also makes Finally
            ' quit Word without saving.
            ShowErrMsg("產生鑑定報告失敗!-" & ex.Message() & vbNewLine & "Trace:" & ex.StackTrace)
            functionReturnValue = False
        Finally
            ' Word is told to quit when it was never shown to the user, then the COM references are released.
            If g_doc IsNot Nothing Then
                Runtime.InteropServices.Marshal.ReleaseComObject(g_doc)
                g_doc = Nothing
            End If

            If g_app IsNot Nothing Then
                If My.Application.CommandLineArgs.Count > 0 OrElse Not functionReturnValue Then
                    Try
                        g_app.Quit(Word.WdSaveOptions.wdDoNotSaveChanges)
                    Catch
                    End Try
                End If
                Runtime.InteropServices.Marshal.ReleaseComObject(g_app)
                g_app = Nothing
            End If

            ' Forces a collection after the COM references are released, so that lingering runtime
            ' wrappers for Word are freed.
            GC.Collect()
        End Try

        Return functionReturnValue
    End Function

    ''' <summary>
    ''' Builds the date phrase for the 文件產生日期 bookmark from two 7-character Minguo dates in yyyMMdd
    ''' form. For example, "1120315" gives "112年03月15日".
    ''' </summary>
    Private Function GetRcvDateString() As String
        Dim strRcvDateS As String = "" : Dim strRcvDateS_Month As String = "" : Dim strRcvDateS_Day As String = ""
        Dim strRcvDateE As String = "" : Dim strRcvDateE_Month As String = "" : Dim strRcvDateE_Day As String = ""

        ' When the all-dates option is checked, the same phrase is returned with every number
        ' empty, so only the 年/月/日 labels remain.
        If rbtAllDate.Checked = True Then
            Return strRcvDateS & "年" & strRcvDateS_Month & "月" & strRcvDateS_Day & "日起至" & strRcvDateE & "年" & strRcvDateE_Month & "月" & strRcvDateE_Day & "日止已歸檔之"
        End If

        ' Any text shorter than 7 characters makes Substring throw, and the exception reaches
        ' CreateDoc's Catch.
        strRcvDateS = txCrtDateS.Text.Substring(0, 3)
        strRcvDateS_Month = txCrtDateS.Text.Substring(3, 2)
        strRcvDateS_Day = txCrtDateS.Text.Substring(5, 2)
        strRcvDateE = txCrtDateE.Text.Substring(0, 3)
        strRcvDateE_Month = txCrtDateE.Text.Substring(3, 2)
        strRcvDateE_Day = txCrtDateE.Text.Substring(5, 2)
        Return strRcvDateS & "年" & strRcvDateS_Month & "月" & strRcvDateS_Day & "日起至" & strRcvDateE & "年" & strRcvDateE_Month & "月" & strRcvDateE_Day & "日止已歸檔之"
    End Function

    '1 鑑定類別 (封裝檔 電子檔案封裝檔) 2檔案種類(資料形檔案 數位影音檔)
    Private Function GetRadioString(type As Integer) As String
        ' Returns a fixed label for each argument without reading any control: 1 gives 封裝檔, 2
        ' gives 電子檔案封裝檔, and any other value gives "".
        Select Case type
            Case 1
                Return "封裝檔"
            Case 2
                Return "電子檔案封裝檔"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Returns used as a percentage of total, formatted to one decimal with at least two integer
    ''' digits. For example, 125 of 500 gives "25.0" and 25 of 500 gives "05.0".
    ''' </summary>
    Private Function CalcRate(strTotal As String, strUsed As String) As String
        Try
            Dim total As Double = Double.Parse(strTotal)
            Dim used As Double = Double.Parse(strUsed)
            ' Only parse failures reach the Catch and return "0". A zero total does not throw,
            ' because Double division yields infinity or NaN instead.
            Return (used / total * 100.0).ToString("00.0")
        Catch
            Return "0"
        End Try
    End Function

    ''' <summary>
    ''' Predicts the Minguo year and month when usage will reach strWarn percent of total, growing
    ''' by strAvg per month. Any parse failure returns "".
    ''' </summary>
    Private Function CalcWarningTime(strWarn As String, strAvg As String, strTotal As String, strUsed As String) As String
        Try
            Dim avg As Double = Double.Parse(strAvg)
            Dim total As Double = Double.Parse(strTotal)
            Dim used As Double = Double.Parse(strUsed)
            ' Threshold in the same unit as total. For example, total 1000 and warn 80 give 800.
            Dim warningValue As Double = (total * Double.Parse(strWarn) / 100.0)
            Dim diff As Double = warningValue - used
            ' Usage already past the threshold reports the current month.
            If diff < 0 Then
                Return (Date.Now.Year - 1911).ToString("000") & "年" & Date.Now.Month.ToString("00") & "月"
            End If
            ' Whole months of headroom at the average growth. For example, (800−500)/50 gives 6
            ' months from now.
            Dim months As Integer = CIntSafe(diff / avg)
            Dim warningDate As Date = Date.Now.AddMonths(months)
            ' Subtracting 1911 converts the Gregorian year to a three-digit Minguo year, followed
            ' by the two-digit month.
            Return (warningDate.Year - 1911).ToString("000") & "年" & warningDate.Month.ToString("00") & "月"
        Catch
            Return ""
        End Try
    End Function
#End Region

#Region "Windows Form Designer generated code "

#End Region
End Class
