' Checks the envelope form's inputs before packaging and provides helpers for required-field
' checks on metadata, a user mapping table, DTD copying and smart-card certificate lookup.
' CheckBeforeEnvelop copies the trimmed text boxes into form fields and gathers every problem into
' one newline-separated message. Only if that message is still empty does it ask the smart card
' for its certificate through CheckCardCer. For the separate case/document metadata layout, it
' loads each XML file and passes it to checkRequestRowValues, which lists blank required fields
' named in checkXml.xml. The helpers write to the same log field that CheckBeforeEnvelop assigns.
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.IO
Imports System.Xml
Imports Com.Fennono.DigitalFilesToolKits.Entity


Partial Public Class frmDetailScreen
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region


#Region "Check Function"
    ''' <summary>
    ''' Returns True only when no message was gathered. Otherwise it shows all messages in one box
    ''' and returns False. The output and log folders are created as a side effect, even when other
    ''' checks fail.
    ''' </summary>
    Private Function CheckBeforeEnvelop() As Boolean
        Dim strCheckErrMsgResult As String = ""

        ' One validator is reused for every metadata file, and its Success and GetErrorMsg are
        ' read straight after each Validate call.
        Dim baseXmlValidator As New XmlValidator

        ' Trimmed copies go into the form's fields, so spaces typed around a path never reach the
        ' existence checks below.
        strDigitFilePath = txtDigitFilePath.Text.Trim
        strEnvelopOutputPath = txtEnvelopOutputPath.Text.Trim
        strVolumeSize = txtVolumeSize.Text.Trim
        strLogPath = txtLogPath.Text.Trim

        strMetaDataAllinOnePath = txtMetaDataAllinOnePath.Text.Trim

        strMetaDataCasePath = txtMetaDataCasePath.Text.Trim
        strMetaDataDocPath = txtMetaDataDocPath.Text.Trim


        strUserDefinedPath = txtUserDefinedPath.Text.Trim

        strOrgNo = txtOrgNo.Text.Trim
        strOrgName = txtOrgName.Text.Trim

        strDefaultStartDate = txtDefaultStartDate.Text.Trim


        strCerPath = txtCert.Text.Trim


        '機關名稱和機關代碼不可為空白
        If strOrgNo = "" Then strCheckErrMsgResult &= "「檔案移出機關代碼」不可為空白" & Chr(10)

        If strOrgName = "" Then strCheckErrMsgResult &= "「檔案移出機關名稱」不可為空白" & Chr(10)

        '檢核待封裝電子檔案路徑和封裝檔輸出路徑存在

        If strDigitFilePath = "" Then
            strCheckErrMsgResult &= "「待封裝電子檔案路徑」不可為空白" & Chr(10)
        ElseIf Not IO.Directory.Exists(strDigitFilePath) Then
            strCheckErrMsgResult &= "指定「待封裝電子檔案路徑」不存在" & Chr(10)
        End If

        If strEnvelopOutputPath = "" Then
            strCheckErrMsgResult &= "「電子檔案封裝檔產出路徑」不可為空白" & Chr(10)
        ElseIf Not IO.Directory.Exists(strEnvelopOutputPath) Then
            ' A missing output folder is created rather than reported. A path that cannot be
            ' created makes CreateDirectory throw out of this function.
            IO.Directory.CreateDirectory(strEnvelopOutputPath)
        End If

        ' Compares the trimmed texts exactly, and only when a source path was given, so two empty
        ' boxes are not reported as equal.
        If strDigitFilePath = strEnvelopOutputPath And strDigitFilePath <> "" Then strCheckErrMsgResult &= "「待封裝電子檔案路徑」不可和「電子檔案封裝檔產出路徑」相同" & Chr(10)


        ' An empty size falls back to 600 and is written back into the box. The integer assigned
        ' on the next line is converted to the string "600".
        If strVolumeSize = "" Then
            txtVolumeSize.Text = "600"
            strVolumeSize = 600
        ElseIf Not PublicFunctions.CheckNumber(strVolumeSize) Then
            strCheckErrMsgResult &= "「儲存媒體容量大小」必須輸入正整數" & Chr(10)
        End If

        If strLogPath = "" Then
            strCheckErrMsgResult &= "「紀錄檔路徑」不可為空白" & Chr(10)
        ElseIf Not IO.Directory.Exists(strLogPath) Then
            IO.Directory.CreateDirectory(strLogPath)
        End If


        ' The certificate path is required only when rbDesYes is checked, and only its presence is
        ' checked here, not whether the file exists.
        If rbDesYes.Checked Then
            If strCerPath = "" Then strCheckErrMsgResult &= "「機關憑證公鑰(CER檔)路徑」不可為空白" & Chr(10)
        End If

        ' The log writer is created before the metadata checks, because they log their start and
        ' errors.
        log = New Entity.WriteLogFile(strLogPath)

        ' DTDType decides whether one combined metadata file or a separate case file and document
        ' file must be present and checked.
        Select Case DTDType
            Case Entity.EnumModule.MetaDataDTDFormat.Att4, Entity.EnumModule.MetaDataDTDFormat.Att7_in_1, Entity.EnumModule.MetaDataDTDFormat.Att3
                If strMetaDataAllinOnePath = "" Then
                    strCheckErrMsgResult &= "「詮釋資料路徑」不可為空白" & Chr(10)
                ElseIf Not IO.File.Exists(strMetaDataAllinOnePath) Then
                    strCheckErrMsgResult &= "指定「詮釋資料路徑」不存在" & Chr(10)
                Else
                    'DTD_0.2 之 XML 檢核
                    If MetaDataFileType = EnumModule.MetaDataFileFormat.XML Then
                        ' Only XML metadata is validated here. Other formats pass once the file
                        ' exists.
                        log.WriteLog(New String("=", 100))
                        log.AddLog("檢核詮釋資料格式開始")
                        baseXmlValidator.Validate(strMetaDataAllinOnePath, ValidationType.None)
                        If Not baseXmlValidator.Success Then
                            strCheckErrMsgResult &= "詮釋資料格式錯誤：" & baseXmlValidator.GetErrorMsg()
                            log.AddLog("詮釋資料格式錯誤：" & baseXmlValidator.GetErrorMsg())
                        End If
                    End If
                End If

            ' The case file and the document file are checked independently, so errors for both
            ' can appear in one message.
            Case Entity.EnumModule.MetaDataDTDFormat.Att7_Separate
                If strMetaDataCasePath = "" Then
                    strCheckErrMsgResult &= "「詮釋資料路徑(案卷)」不可為空白" & Chr(10)
                ElseIf Not IO.File.Exists(strMetaDataCasePath) Then
                    strCheckErrMsgResult &= "指定「詮釋資料路徑(案卷)」不存在" & Chr(10)
                Else
                    'DTD_0.3 之 XML 檢核
                    If MetaDataFileType = EnumModule.MetaDataFileFormat.XML Then
                        log.WriteLog(New String("=", 100))
                        log.AddLog("檢核詮釋資料格式開始")
                        baseXmlValidator.Validate(strMetaDataCasePath, ValidationType.None)
                        If Not baseXmlValidator.Success Then
                            strCheckErrMsgResult &= "詮釋資料(案卷)格式錯誤：" & baseXmlValidator.GetErrorMsg()
                            log.AddLog("詮釋資料格式錯誤：" & baseXmlValidator.GetErrorMsg())
                        End If

                        ' Each file gets a fresh document. With XmlResolver set to Nothing, Load
                        ' fetches no external resources such as a referenced DTD.
                        Dim xd As XmlDocument = New XmlDocument
                        xd.XmlResolver = Nothing
                        Try
                            ' The file is loaded only when validation passed. Otherwise the
                            ' document stays empty, the field check finds no 案卷 elements, and it
                            ' adds nothing.
                            If baseXmlValidator.Success Then xd.Load(strMetaDataCasePath)
                        Catch ex As XmlException
                            strCheckErrMsgResult &= "詮釋資料(案卷)格式錯誤：" & ex.Message & Chr(10)
                            log.AddLog("詮釋資料格式錯誤：" & ex.Message)
                        End Try

                        ' Each returned label, such as "案卷(105=0101=3) <field>", gets the suffix
                        ' 欄位未輸入 and its own line in the message.
                        Dim checkcaseEmptyTableData As stringCollection = Me.checkRequestRowValues(xd, "案卷")
                        If checkcaseEmptyTableData.Count > 0 Then
                            Dim i As Integer
                            For i = 0 To checkcaseEmptyTableData.Count - 1
                                strCheckErrMsgResult &= (checkcaseEmptyTableData(i)) & "欄位未輸入" & Chr(10)
                            Next
                        End If
                    End If
                End If

                If strMetaDataDocPath = "" Then
                    strCheckErrMsgResult &= "「詮釋資料路徑(案件)」不可為空白" & Chr(10)
                ElseIf Not IO.File.Exists(strMetaDataDocPath) Then
                    strCheckErrMsgResult &= "指定「詮釋資料路徑(案件)」不存在" & Chr(10)
                Else
                    'DTD_0.3 之 XML 檢核
                    If MetaDataFileType = EnumModule.MetaDataFileFormat.XML Then
                        log.WriteLog(New String("=", 100))
                        log.AddLog("檢核詮釋資料格式開始")
                        baseXmlValidator.Validate(strMetaDataDocPath, ValidationType.None)
                        If Not baseXmlValidator.Success Then
                            strCheckErrMsgResult &= "詮釋資料(案件)格式錯誤：" & baseXmlValidator.GetErrorMsg()
                            log.AddLog("詮釋資料格式錯誤：" & baseXmlValidator.GetErrorMsg())
                        End If

                        ' Same load-then-check sequence as the case file, but walking standalone
                        ' 案件 elements.
                        Dim xd As XmlDocument = New XmlDocument
                        xd.XmlResolver = Nothing
                        Try
                            If baseXmlValidator.Success Then xd.Load(strMetaDataDocPath)
                        Catch ex As XmlException
                            strCheckErrMsgResult &= "詮釋資料(案件)格式錯誤：" & ex.Message & Chr(10)
                            log.AddLog("詮釋資料格式錯誤：" & ex.Message)
                        End Try

                        Dim checkdocEmptyTableData As stringCollection = Me.checkRequestRowValues(xd, "案件")
                        If checkdocEmptyTableData.Count > 0 Then
                            Dim i As Integer
                            For i = 0 To checkdocEmptyTableData.Count - 1
                                strCheckErrMsgResult &= (checkdocEmptyTableData(i)) & "欄位未輸入" & Chr(10)
                            Next
                        End If
                    End If
                End If
        End Select

        ' Logged for every layout, even when no start line was written before it.
        log.AddLog("檢核詮釋資料格式結束")

        ' The folder mapping rule comes from the radio buttons. Only the user-defined rule needs a
        ' mapping file.
        If rbtDocNo.Checked Then
            MappingRule = EnumModule.DigitFileFolderMappingRule.FollowDocNo
        ElseIf rbtFileNo.Checked Then
            MappingRule = EnumModule.DigitFileFolderMappingRule.FollowFileNo
        Else
            MappingRule = EnumModule.DigitFileFolderMappingRule.FollowUserDefined

            If strUserDefinedPath = "" Then
                strCheckErrMsgResult &= "「依使用者自建之對照表檔案」不可為空白" & Chr(10)
            Else
                log.WriteLog(New String("=", 100))
                log.AddLog("讀取使用者自建之對照表檔案開始")
                ' A mapping file that does not exist yields an empty dictionary, with no message
                ' added here.
                UserDefined_MappingResult = MappingRuleParsing(strUserDefinedPath)
                log.AddLog("讀取使用者自建之對照表檔案結束")
            End If
        End If

        ' The smart card is queried only after every other check passed, so the PIN prompt is not
        ' shown for a form that will be rejected anyway.
        If strCheckErrMsgResult = "" Then
            If Not Entity.AppSettings.useSoftwareCert Then      'TR-00561, 不使用軟體憑證時, 才需要偵測智慧卡
                ' Asks for the certificate of the card's signature key and requires the GCA issuer
                ' type.
                Dim cardres As String = CheckCardCer(KeyNumber.Signature, CertUtil.憑證類型.GCA)
                If cardres <> "" Then
                    strCheckErrMsgResult &= "指定「智慧卡」無法讀取憑證，" & cardres & Chr(10)
                End If
            End If
        End If

        If strCheckErrMsgResult <> "" Then
            ' The trailing newline of the last message is trimmed before display.
            MessageBox.Show(strCheckErrMsgResult.TrimEnd(Chr(10)))
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns labels of required fields left blank in xd. When type is "案卷" it checks 案卷 elements
    ''' and their nested documents; otherwise it checks standalone 案件 elements. Required tag names
    ''' come from checkXml.xml next to the executable, and without that file the result is empty.
    ''' </summary>
    Private Function checkRequestRowValues(ByVal xd As XmlDocument, ByVal type As String) As stringCollection
        Dim result As New stringCollection
        Dim tableHeaderXmlPath As String = Application.StartupPath & "\checkXml.xml"
        Dim checkArrayList As List(Of String) = New List(Of String)
        If File.Exists(tableHeaderXmlPath) Then
            Dim xmlDoc As XmlDocument = New XmlDocument
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(tableHeaderXmlPath)
            ' The root's first child lists case-level tag names and its second lists
            ' document-level ones, each as the InnerText of a child element.
            Dim tableHeader As XmlNodeList = xmlDoc.DocumentElement.ChildNodes
            Dim caseHeaderList As List(Of String) = New List(Of String)
            Dim docHeaderList As List(Of String) = New List(Of String)
            For i = 0 To tableHeader(0).ChildNodes.Count - 1
                caseHeaderList.Add(tableHeader(0).ChildNodes(i).InnerText)
            Next
            For i = 0 To tableHeader(1).ChildNodes.Count - 1
                docHeaderList.Add(tableHeader(1).ChildNodes(i).InnerText)
            Next
            Dim year As String
            Dim classNo As String
            Dim caseNo As String
            Dim volumeNo As String
            Dim directoryNo As String
            Dim hierarchyCode As String
            If type = "案卷" Then
                Dim nodeList As XmlNodeList = xd.SelectNodes("//案卷")
                ' A case lacking year, class or case number throws here and is skipped; the walk
                ' goes on with the next case.
                For j = 0 To nodeList.Count - 1
                    Try
                        year = nodeList(j).SelectSingleNode(".//年度號").InnerText
                        classNo = nodeList(j).SelectSingleNode(".//分類號").InnerText
                        caseNo = nodeList(j).SelectSingleNode(".//案次號").InnerText
                        ' For example, year 105, class 0101 and case 3 give "105=0101=3", which
                        ' prefixes every message for that case.
                        hierarchyCode = year & "=" & classNo & "=" & caseNo
                        For i = 0 To caseHeaderList.Count - 1
                            ' ".//" searches all descendants. A case-level name missing on the
                            ' case itself can therefore match inside one of its nested documents.
                            Dim node As XmlNode = nodeList(j).SelectSingleNode(".//" & caseHeaderList(i))
                            Try
                                ' 密等 is judged by its first attribute's value, not its text.
                                If node.Name = "密等" Then
                                    If node.Attributes.Count = 0 Then
                                        result.Add("案卷(" & hierarchyCode & ") " & node.Name & "的「代碼」屬性")
                                    ElseIf String.IsNullOrEmpty(node.Attributes.ItemOf(0).Value) = True Or node.Attributes.ItemOf(0).Value = " " Then
                                        result.Add("案卷(" & hierarchyCode & ") " & node.Name & "的「代碼」值")
                                    End If
                                Else
                                    ' Only an element with no children at all takes this branch
                                    ' and is reported by its own name. An element holding text has
                                    ' a text child and goes to the loop instead.
                                    If node.ChildNodes.Count = 0 Then
                                        Dim nodeStr As String = node.InnerText
                                        If String.IsNullOrEmpty(nodeStr) = True Or nodeStr = " " Then
                                            result.Add("案卷(" & hierarchyCode & ") " & node.Name)
                                        End If
                                    Else
                                        ' Each child is checked separately. An empty child element
                                        ' is reported as parent(child).
                                        For p = 0 To node.ChildNodes.Count - 1
                                            Dim nodeStr As String = node.ChildNodes(p).InnerText
                                            If String.IsNullOrEmpty(nodeStr) = True Or nodeStr = " " Then
                                                result.Add("案卷(" & hierarchyCode & ") " & node.Name & "(" & node.ChildNodes(p).Name & ")")
                                            End If
                                        Next
                                    End If
                                End If
                            Catch ex As Exception         'XML中沒有此案卷層
                            End Try
                        Next

                        Dim caseNodeList As XmlNodeList
                        ' Documents nested under the case may be tagged either 案件資訊 or 案件.
                        caseNodeList = nodeList(j).SelectNodes(".//案件資訊 | .//案件")
                        For p = 0 To caseNodeList.Count - 1
                            ' A document without a volume or directory number throws to the outer
                            ' catch. That stops the walk of this case's remaining documents, not
                            ' just the current one.
                            volumeNo = caseNodeList(p).SelectSingleNode(".//卷次號").InnerText
                            directoryNo = caseNodeList(p).SelectSingleNode(".//目次號").InnerText
                            ' For example, "105=0101=3" plus volume 1 and directory 2 becomes
                            ' "105=0101=3=1=2".
                            hierarchyCode = year & "=" & classNo & "=" & caseNo & "=" & volumeNo & "=" & directoryNo
                            For i = 0 To docHeaderList.Count - 1
                                Dim node As XmlNode = caseNodeList(p).SelectSingleNode(".//" & docHeaderList(i))
                                Try
                                    ' InnerText is read first, so an absent field throws at once
                                    ' and is skipped.
                                    Dim nodeStr As String = node.InnerText
                                    If node.Name = "密等" Then
                                        If node.Attributes.Count = 0 Then
                                            result.Add("案件(" & hierarchyCode & ") " & node.Name & "的「代碼」屬性")
                                        ElseIf String.IsNullOrEmpty(node.Attributes.ItemOf(0).Value) = True Or node.Attributes.ItemOf(0).Value = " " Then
                                            result.Add("案件(" & hierarchyCode & ") " & node.Name & "的「代碼」值")
                                        End If
                                    ElseIf node.Name = "檔案類別" Then
                                        If node.Attributes.Count = 0 Then
                                            result.Add("案件(" & hierarchyCode & ") " & node.Name & "的「代碼」屬性")
                                        ElseIf String.IsNullOrEmpty(node.Attributes.ItemOf(0).Value) = True Or node.Attributes.ItemOf(0).Value = " " Then
                                            result.Add("案件(" & hierarchyCode & ") " & node.Name & "的「代碼」值")
                                        End If
                                    Else
                                        If String.IsNullOrEmpty(nodeStr) = True Or nodeStr = " " Then
                                            result.Add("案件(" & hierarchyCode & ") " & node.Name)
                                        ElseIf nodeStr.IndexOfAny("/".ToCharArray) >= 0 Then
                                            result.Add("案件(" & hierarchyCode & ") " & node.Name)
                                        End If
                                    End If
                                Catch ex As Exception
                                End Try

                            Next
                        Next
                    Catch ex As Exception
                    End Try
                Next
            Else
                ' Standalone documents get the same attribute and blank checks, but no "/" check.
                Dim nodeList As XmlNodeList = xd.SelectNodes("//案件")
                ' A document lacking year, class, case or volume number is skipped; the walk goes on
                ' with the next document.
                For j = 0 To nodeList.Count - 1
                    Try
                        year = nodeList(j).SelectSingleNode(".//年度號").InnerText
                        classNo = nodeList(j).SelectSingleNode(".//分類號").InnerText
                        caseNo = nodeList(j).SelectSingleNode(".//案次號").InnerText
                        volumeNo = nodeList(j).SelectSingleNode(".//卷次號").InnerText
                        directoryNo = nodeList(j).SelectSingleNode(".//目次號").InnerText
                        hierarchyCode = year & "=" & classNo & "=" & caseNo & "=" & volumeNo & "=" & directoryNo
                        For i = 0 To docHeaderList.Count - 1
                            Dim node As XmlNode = nodeList(j).SelectSingleNode(".//" & docHeaderList(i))
                            Try
                                Dim nodeStr As String = node.InnerText
                                If node.Name = "密等" Then
                                    If node.Attributes.Count = 0 Then
                                        result.Add("案件(" & hierarchyCode & ") " & node.Name & "的「代碼」屬性")
                                    ElseIf String.IsNullOrEmpty(node.Attributes.ItemOf(0).Value) = True Or node.Attributes.ItemOf(0).Value = " " Then
                                        result.Add("案件(" & hierarchyCode & ") " & node.Name & "的「代碼」值")
                                    End If
                                ElseIf node.Name = "檔案類別" Then
                                    If node.Attributes.Count = 0 Then
                                        result.Add("案件(" & hierarchyCode & ") " & node.Name & "的「代碼」屬性")
                                    ElseIf String.IsNullOrEmpty(node.Attributes.ItemOf(0).Value) = True Or node.Attributes.ItemOf(0).Value = " " Then
                                        result.Add("案件(" & hierarchyCode & ") " & node.Name & "的「代碼」值")
                                    End If
                                Else
                                    If String.IsNullOrEmpty(nodeStr) = True Or nodeStr = " " Then
                                        result.Add("案件(" & hierarchyCode & ") " & node.Name)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try

                        Next
                    Catch ex As Exception
                    End Try
                Next
            End If
        End If
        Return result
    End Function

#End Region

#Region "User's Function"

    ''' <summary>
    ''' 讀取使用者自建之對照表檔案
    ''' </summary>
    ''' <param name="argFilePath">檔案路徑</param>
    ''' <returns>HybridDictionary (收文號, 電子檔案資料夾名稱)</returns>
    Private Function MappingRuleParsing(ByVal argFilePath As String) As Specialized.HybridDictionary
        ' The first line is a header whose column count every data line must match. Column 0
        ' becomes the key and column 1 the folder name. For example, header "收文號,資料夾" sets two
        ' columns: "A001,F01" is added, while "A002" is logged and skipped. A repeated key keeps
        ' its first folder.
        Dim ret_HybridDictionary As New Specialized.HybridDictionary

        If IO.File.Exists(argFilePath) Then
            ' Decodes with the system default code page, unless the file starts with a byte-order
            ' mark.
            Using objStreamReader As StreamReader = New StreamReader(argFilePath, System.Text.Encoding.Default)
                Dim content As String = objStreamReader.ReadLine()
                ' If() covers an empty file, where ReadLine returns Nothing. The header then
                ' counts as one column.
                Dim columns() As String = If(content, "").Split(",")
                Dim CountOfColumns As Integer = columns.Length
                While objStreamReader.Peek() >= 0
                    Try
                        content = objStreamReader.ReadLine()
                        columns = content.Split(",")
                        If Not CountOfColumns = columns.Length Then
                            ' The key is logged only when the line has more than one column.
                            log.AddLog("資料不足，" & "收文號：" & IIf(columns.Length > 1, columns(0), ""))
                            Continue While
                        End If
                        ' With a one-column header, columns(1) throws. The exception is caught
                        ' below and logged once per line.
                        If Not ret_HybridDictionary.Contains(columns(0)) Then
                            ret_HybridDictionary.Add(columns(0), columns(1))
                        End If
                    Catch ex As Exception
                        log.AddLog("讀取對應資料錯誤。")
                    End Try
                End While
            End Using
        End If

        Return ret_HybridDictionary
    End Function

    Private Sub btnUserDefinedPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUserDefinedPath.Click
        ' Restricts the picker to .TXT files, and the chosen path only fills the text box.
        oFileBrowser.Filter = "Text files (*.TXT)|*.TXT"
        If oFileBrowser.ShowDialog = DialogResult.OK Then
            txtUserDefinedPath.Text = oFileBrowser.FileName
        End If
    End Sub

    ''' <summary>
    ''' Copies four DTD files from the DTDS folder next to the executable into each digital-file
    ''' folder listed in the 附件四檢核完成 table. Rows with an empty DigitFileFlderPath are dropped
    ''' through the table's default view, which keeps that filter after this method returns.
    ''' </summary>
    Private Sub CopyDTDFile(ByVal argDS As DataSet)
        Dim DataTable As DataTable = argDS.Tables("附件四檢核完成")

        Dim strDigitFileFolderPath As String = ""

        Try


            DataTable.DefaultView.RowFilter = "DigitFileFlderPath <> ''"
            For cnt As Integer = 0 To DataTable.DefaultView.Count - 1
                strDigitFileFolderPath = DataTable.DefaultView.Item(cnt).Item("DigitFileFlderPath")
                ' A failure in one folder is logged, and the loop moves on to the next folder.
                Try

                    ' A source file missing from DTDS is simply not copied.
                    If System.IO.File.Exists(Application.StartupPath & "\DTDS\" & My.Settings.Att4DTDFile) Then
                        ' The destination is deleted first because File.Copy without overwrite
                        ' throws when the target exists. File.Delete does nothing for an absent
                        ' file.
                        System.IO.File.Delete(strDigitFileFolderPath & "\" & My.Settings.Att4DTDFile)
                        System.IO.File.Copy(Application.StartupPath & "\DTDS\" & My.Settings.Att4DTDFile, strDigitFileFolderPath & "\" & My.Settings.Att4DTDFile)
                    End If

                    If System.IO.File.Exists(Application.StartupPath & "\DTDS\" & My.Settings.FileBasicTagFile) Then
                        System.IO.File.Delete(strDigitFileFolderPath & "\" & My.Settings.FileBasicTagFile)
                        System.IO.File.Copy(Application.StartupPath & "\DTDS\" & My.Settings.FileBasicTagFile, strDigitFileFolderPath & "\" & My.Settings.FileBasicTagFile)
                    End If

                    If System.IO.File.Exists(Application.StartupPath & "\DTDS\" & My.Settings.FileInternalTagFile) Then
                        System.IO.File.Delete(strDigitFileFolderPath & "\" & My.Settings.FileInternalTagFile)
                        System.IO.File.Copy(Application.StartupPath & "\DTDS\" & My.Settings.FileInternalTagFile, strDigitFileFolderPath & "\" & My.Settings.FileInternalTagFile)
                    End If

                    If System.IO.File.Exists(Application.StartupPath & "\DTDS\" & My.Settings.FileTransferTagFile) Then
                        System.IO.File.Delete(strDigitFileFolderPath & "\" & My.Settings.FileTransferTagFile)
                        System.IO.File.Copy(Application.StartupPath & "\DTDS\" & My.Settings.FileTransferTagFile, strDigitFileFolderPath & "\" & My.Settings.FileTransferTagFile)
                    End If
                Catch ex As Exception
                    log.AddLog("複製電子檔案詮釋資料DTD檔案發生錯誤。")
                End Try
            Next
        Catch ex As Exception
            log.AddLog("複製電子檔案詮釋資料DTD檔案發生錯誤。")
        End Try
    End Sub

#End Region

#Region "CA Function"

    ''' <summary>
    ''' Finds the store certificate that matches the smart card's private key. On success it saves
    ''' the certificate as base64 in u_strCardCert and returns "". Otherwise it returns a message
    ''' for the caller to show. The match is made by signing fixed bytes with the card key and
    ''' verifying that signature against each certificate's public key.
    ''' </summary>
    Private Function CheckCardCer(ByVal keyNumber As KeyNumber, ByVal certType As CertUtil.憑證類型) As String
        Try
            Dim hashAlg1 As String = "SHA256"
            Dim securePin As New Security.SecureString

            Dim PinCodeFrm As frmPinCode = New frmPinCode

            ' When started with command-line arguments, the PIN comes from password instead of the
            ' dialog.
            If My.Application.CommandLineArgs.Count > 0 Then
                u_strPinCode = password
            Else
                PinCodeFrm.ShowDialog()
                u_strPinCode = PinCodeFrm.PinCode
            End If

            ' The PIN is copied into a SecureString for CspParameters.KeyPassword.
            Dim clist = u_strPinCode.ToCharArray

            For i = 0 To clist.Length - 1
                securePin.AppendChar(clist(i))
            Next

            'initialize object for setting smart card
            Dim cspcardParamIni As New Security.Cryptography.CspParameters(1, "HiCOS PKI Smart Card Cryptographic Service Provider")

            ' Provider type 1 is RSA full. The provider opens the card's default key container for
            ' the given key number, with the PIN supplied through KeyPassword.
            cspcardParamIni.Flags = System.Security.Cryptography.CspProviderFlags.UseDefaultKeyContainer
            cspcardParamIni.KeyPassword = securePin
            cspcardParamIni.KeyNumber = keyNumber

            ' Opens the current user's personal store, read-only.
            Dim mark = New X509Store(StoreName.My)
            mark.Open(OpenFlags.ReadOnly)
            Dim certificateCollection = mark.Certificates
            Dim returnCollection = New X509Certificate2Collection()

            ' The copy reverses the store's order and the first match wins. If several
            ' certificates share the card key, the one listed last in the store is returned.
            For i = certificateCollection.Count - 1 To 0 Step -1
                returnCollection.Add(certificateCollection(i))
            Next

            Dim returnCert As X509Certificate2 = Nothing

            Dim certificateEnum As X509Certificate2Enumerator = returnCollection.GetEnumerator
            Dim rsaCryptoIni As System.Security.Cryptography.RSACryptoServiceProvider = Nothing
            Try
                rsaCryptoIni = New System.Security.Cryptography.RSACryptoServiceProvider(cspcardParamIni)

                'For each certificate confirm the privatekey present in card
                Dim Dinp As Byte() = System.Text.Encoding.Default.GetBytes("123")
                ' The signature is made once, before the loop. A wrong PIN or missing card throws
                ' here and returns that exception's message.
                Dim Dsig As Byte() = rsaCryptoIni.SignData(Dinp, hashAlg1)
                While certificateEnum.MoveNext()
                    card = certificateEnum.Current

                    'if the certificate privatekey present in card
                    Dim cardKey As Security.Cryptography.RSACryptoServiceProvider = Nothing
                    Try
                        ' TryCast leaves Nothing for a non-RSA key, and a failure reading the key
                        ' also skips that certificate.
                        cardKey = TryCast(card.PublicKey.Key, Security.Cryptography.RSACryptoServiceProvider)
                    Catch ex As Exception
                    End Try
                    If cardKey IsNot Nothing AndAlso cardKey.VerifyData(Dinp, hashAlg1, Dsig) Then
                        returnCert = card
                        Exit While
                    End If
                End While
            Finally
                ' Runs even when signing throws, so the store is closed and the provider cleared
                ' on every path.
                mark.Close()
                If rsaCryptoIni IsNot Nothing Then rsaCryptoIni.Clear()
            End Try

            If returnCert Is Nothing Then       '如果無法讀取憑證
                Return "該憑證尚未註冊，請辦理註冊程序，可參閱安裝及操作手冊！"
            End If

            ' The issuer is checked only when a specific type is requested and the
            ' evnelopCheckCertType setting is on. Spaces are removed so the name match ignores
            ' spacing in the issuer name.
            If certType <> CertUtil.憑證類型.ANY And AppSettings.evnelopCheckCertType Then
                Dim certificateIssuer As String = returnCert.Issuer.Replace(" ", "")
                If certType = CertUtil.憑證類型.GCA Then
                    ' For GCA, either of the two issuer names is accepted.
                    If Not certificateIssuer.Contains("政府憑證管理中心") Then
                        If Not certificateIssuer.Contains("(測試用)政府測試憑證管理中心") Then
                            Return "請使用GCA憑證"
                        End If
                    End If
                End If
                If certType = CertUtil.憑證類型.MOICA Then
                    If Not certificateIssuer.Contains("內政部憑證管理中心") Then
                        Return "請使用MOICA憑證"
                    End If
                End If
                If certType = CertUtil.憑證類型.MOEACA Then
                    If Not certificateIssuer.Contains("工商憑證管理中心") Then
                        Return "請使用MOEACA憑證"
                    End If
                End If
                If certType = CertUtil.憑證類型.XCA Then
                    If Not certificateIssuer.Contains("組織及團體憑證管理中心") Then
                        Return "請使用XCA憑證"
                    End If
                End If
            End If

            ' The certificate is stored only after every check has passed, so a rejected
            ' certificate leaves u_strCardCert unchanged.
            Dim tempString As String = Convert.ToBase64String(returnCert.RawData)
            u_strCardCert = tempString

            Return ""
        Catch ex As Exception
            ' This case is recognised by the start of the exception message, so it depends on the
            ' language of that text.
            If ex.Message.StartsWith("指定的演算法") Then       '顯示錯誤為"指定的演算法無效"
                Return "指定的演算法無效，1：若作業為Window XP，請確認是否有安裝.NET Framework 3.5 SP1。2：請確認HiCOS卡片管理工具是否為最新版本。"
            End If
            Return ex.Message
        End Try
    End Function

#End Region

    ''' <summary>
    ''' The radio buttons decide between a file picker offering .XML and .SI and a folder picker. If
    ''' neither is checked, nothing happens.
    ''' </summary>
    Private Sub btnOpenXMLFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpenCheckXMLFile.Click

        If rbtOpenFile.Checked Then

            oFileBrowser.Filter = "電子封裝檔(*.XML)|*.XML|線上簽核檔(*.SI)|*.SI"
            If oFileBrowser.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                txtCheckXMLPath.Text = oFileBrowser.FileName
            End If

        ElseIf rbtOpenDirectory.Checked Then

            If oFolderBrowser.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                txtCheckXMLPath.Text = oFolderBrowser.SelectedPath
            End If

        End If

    End Sub

End Class
