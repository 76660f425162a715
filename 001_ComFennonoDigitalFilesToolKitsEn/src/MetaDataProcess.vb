' Loads archival metadata for case files (案卷) and documents (案件) from XML or CSV into a DataSet
' whose tables come from a schema file. It then reconciles the two levels, copies the result into
' the 附件四 tables and matches each document to a folder of TIFF images. CreateDtdDS must succeed
' first, and Log must be set, before any reader runs. Each reader fills the 暫時 tables and then
' calls CastAtt7Dt, CheckAtt7CaseDocRelation and MergeTmpDT in that order, which leaves the final
' 附件七 tables plus error tables. TransferDataFromAtt7ToAtt4 then fills the 附件四 tables and, through
' CheckDigitFileFolder, the 附件四檢核完成 check table. RemoveInconsistentDigitFileRecord and
' GenrateAtt4XMLFile read that check table, and the counters they share are reported by
' GetResultInfo.
Imports PublicFunctions
Imports System.Data
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Xml
Imports System.Xml.Linq
Imports DataAccess
Imports System.Text

Public Class MetaDataProcess
    ''' <summary>
    ''' Holds the message of the last load or parse failure, returned by GetErrorMsg; it starts
    ''' empty and is only overwritten, never cleared, so it can describe an earlier call.
    ''' </summary>
    Private m_ErrorMsg As String
    ''' <summary>
    ''' Source and destination organisation codes and names are written into the 附件四 rows by
    ''' TransferDataFromAtt7ToAtt4, and the source name also fills 檔案產生機關 on case rows in
    ''' CheckAtt7CaseDocRelation.
    ''' </summary>
    Private m_SourceOrgno As String
    Private m_SourceOrgName As String
    Private m_DestinationOrgno As String
    Private m_DestinationOrgName As String
    ''' <summary>
    ''' MergeTmpDT writes this value into 分類號啟用日期 of every case and document row when the DTD format
    ''' is Att3 or Att4, replacing whatever the file supplied.
    ''' </summary>
    Private m_DefaultStartDate As String
    ''' <summary>
    ''' Built by CreateDtdDS and shared by every later step; each reader and transfer method reads
    ''' and writes named tables inside it, so those table names must exist in the schema.
    ''' </summary>
    Private m_DataSet As DataSet
    ''' <summary>
    ''' Copied into 檔案類別 of every 附件四_案件 row.
    ''' </summary>
    Private m_FileType As String
    ''' <summary>
    ''' Chooses which reader overloads do any work: the XML readers need XML, the CSV readers need
    ''' CSV, and otherwise they skip parsing.
    ''' </summary>
    Private MetaDataFileType As EnumModule.MetaDataFileFormat
    ''' <summary>
    ''' Decides how a document number is derived for finding its image folder: from 收文字號/發文字號, from
    ''' the five filing numbers, or through the user-supplied mapping.
    ''' </summary>
    Private MappingRule As EnumModule.DigitFileFolderMappingRule
    ''' <summary>
    ''' Selects the element layout the XML readers expect and which post-processing steps
    ''' (CastAtt7Dt, CastAtt4Dt, default start dates) take effect.
    ''' </summary>
    Private DTDType As EnumModule.MetaDataDTDFormat
    ''' <summary>
    ''' Shared parsing helper; after ReadXmlNode or ReadCSVStrArray returns False, its ErrorInfo
    ''' holds the reason that is logged.
    ''' </summary>
    Private XMLProcessor As New XMLFileProcess
    Private strDigitFilePath As String
    ''' <summary>
    ''' Maps a document number to an image folder path; it is consulted only under
    ''' FollowUserDefined, so in that mode it must be assigned before TransferDataFromAtt7ToAtt4 or
    ''' GenrateAtt4XMLFile runs.
    ''' </summary>
    Private m_MappingResult As Collections.Specialized.HybridDictionary
    Private m_log As WriteLogFile

    ''' <summary>
    ''' Leaf folder name to full path, filled by checkDigitileDirectory; it is created only when the
    ''' mapping rule is not FollowUserDefined, which is also the only case that reads it.
    ''' </summary>
    Private DigitFilePath As Collections.Specialized.HybridDictionary
    ''' <summary>
    ''' Counters reported by GetResultInfo: totals come from MergeTmpDT, system-made cases from
    ''' CheckAtt7CaseDocRelation, error counts from MergeTmpDT (zeroed by MergeErrorDT) and
    ''' consistency counts from the image-folder steps.
    ''' </summary>
    Private AllCaseAmount As Integer = 0
    Private AllDocAmount As Integer = 0
    Private SystemGenCaseAmount As Integer = 0
    Private CorrectCaseAmount As Integer = 0
    Private CorrectDocAmount As Integer = 0
    Private InCorrectCaseAmount As Integer = 0
    Private InCorrectDocAmount As Integer = 0
    Private InconsistentCaseAmount As Integer = 0
    Private InconsistentDocAmount As Integer = 0

    ''' <summary>
    ''' Every reader and check method writes through this logger without testing it, so it must be
    ''' assigned before any of them runs.
    ''' </summary>
    Public Property Log As WriteLogFile
        Get
            Return m_log
        End Get
        Set(ByVal value As WriteLogFile)
            m_log = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only; the class reads the mapping through m_MappingResult but never returns it.
    ''' </summary>
    Public WriteOnly Property MappingResult As Collections.Specialized.HybridDictionary
        Set(ByVal value As Collections.Specialized.HybridDictionary)
            m_MappingResult = value
        End Set
    End Property

    Public Sub New(ByVal argSourceOrgno As String, ByVal argSourceOrgName As String,
                   ByVal argDefaultStartDate As String, ByVal argMetaDataFileType As EnumModule.MetaDataFileFormat,
                    ByVal argDTDType As EnumModule.MetaDataDTDFormat, ByVal argMappingRule As EnumModule.DigitFileFolderMappingRule,
                    ByVal argDigitFilePath As String, ByVal argFileType As String, ByVal argDestinationOrgno As String, ByVal argDestinationOrgName As String)
        ' Stores the settings, and when folders are matched by name it immediately walks the whole
        ' image tree under argDigitFilePath. Any exception from that walk, such as a missing
        ' directory, is not caught here and reaches the caller.
        m_ErrorMsg = ""
        m_FileType = argFileType
        m_SourceOrgno = argSourceOrgno
        m_SourceOrgName = argSourceOrgName
        m_DestinationOrgno = argDestinationOrgno
        m_DestinationOrgName = argDestinationOrgName
        m_DefaultStartDate = argDefaultStartDate
        MetaDataFileType = argMetaDataFileType
        MappingRule = argMappingRule
        DTDType = argDTDType
        strDigitFilePath = argDigitFilePath
        ' Under FollowUserDefined folders come from m_MappingResult instead, so the directory scan
        ' is skipped and DigitFilePath stays Nothing.
        If MappingRule <> EnumModule.DigitFileFolderMappingRule.FollowUserDefined Then
            DigitFilePath = New Collections.Specialized.HybridDictionary
            checkDigitileDirectory(argDigitFilePath)
        End If
    End Sub

    Public Function GetResultInfo() As String
        ' Builds a four-line summary from the counters; CorrectCaseAmount and CorrectDocAmount are
        ' maintained elsewhere but are not part of this text.
        Dim ResultInfo As String = ""

        ResultInfo = "全部讀取的詮釋資料共，案卷：" & AllCaseAmount.ToString & "筆，案件：" & AllDocAmount & "筆" & vbCrLf
        ResultInfo &= "系統自動產生的案卷資料共：" & SystemGenCaseAmount.ToString & "筆" & vbCrLf
        ResultInfo &= "資料不足的詮釋資料共，案卷：" & InCorrectCaseAmount.ToString & "筆，案件：" & InCorrectDocAmount & "筆" & vbCrLf
        ResultInfo &= "數位影像檔不一致的詮釋資料共，案卷：" & InconsistentCaseAmount.ToString & "筆，案件：" & InconsistentDocAmount & "筆"

        Return ResultInfo
    End Function

    Public Function GetMetaDataDS() As DataSet
        ' Both branches give the current m_DataSet, which is Nothing until CreateDtdDS has
        ' produced one.
        If Not IsNothing(m_DataSet) Then
            Return m_DataSet
        Else
            Return Nothing
        End If
    End Function

    Public Function CreateDtdDS(ByVal argDtdSchemaPath As String) As Boolean
        Dim DtdDoc As XDocument
        Dim CaseDS As DataSet
        Dim DocDS As DataSet

        ' Returns False when the schema file is absent, when the helper yields no DataSet or when
        ' loading throws; only the exception case records a message in m_ErrorMsg.
        Try
            If File.Exists(argDtdSchemaPath) Then
                DtdDoc = XDocument.Load(argDtdSchemaPath)

                ' A successful load replaces any earlier DataSet, discarding rows read before.
                m_DataSet = XMLProcessor.CreateDataSetFromXML(DtdDoc)
                If IsNothing(m_DataSet) Then
                    Return False
                End If

            Else
                Return False
            End If
        Catch exp As Exception
            m_ErrorMsg = exp.Message
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' DTD為附件三、四、七case兩檔整合格式時，從同一檔案(argCaseFile、argDocFile)裡面
    '''  以讀取的XElements解析，分別寫入暫存的DataTable(附件七_案卷_暫時、附件七_案件_暫時)
    ''' </summary>
    Public Function ReadXmlMetaDataToDS1(ByVal argDocFile As String, ByVal strDefaultStartDate As String) As Boolean
        ' Reads one XML file that holds both case and document data. If the file is absent or the
        ' format is not XML, the method ends without a Return statement and so yields False, and
        ' no post-processing runs.
        Dim DocDoc As XDocument
        Dim DocDR As DataRow
        Dim tmpCaseNo As String = ""
        ' A schema that produced no tables cannot receive rows, so the method stops before
        ' touching the file.
        If m_DataSet.Tables.Count = 0 Then
            Return False
        End If

        '解析檔案行號
        If File.Exists(argDocFile) And MetaDataFileType = EnumModule.MetaDataFileFormat.XML Then
            ' An unreadable file ends the call with False and the message in m_ErrorMsg; the
            ' temporary tables keep whatever earlier calls put there.
            Try
                DocDoc = XDocument.Load(argDocFile)
            Catch exp As Exception
                m_ErrorMsg = exp.Message
                Return False
            End Try
            ' Att4 and Att7_in_1 read separate 案卷 and 案件 elements. Att3 reads every ROW element
            ' once as a case and once as a document. Any other format reads nothing, but the
            ' post-processing below still runs.
            Select Case DTDType
                Case EnumModule.MetaDataDTDFormat.Att4, EnumModule.MetaDataDTDFormat.Att7_in_1
                    '案件資料
                    For Each eleCase As XElement In DocDoc.Descendants.Where(Function(e1) e1.Name = "案卷")
                        ' Each element has its own Try so that one malformed element is logged and
                        ' skipped while the rest of the file is still read.
                        Try
                            '案件資料
                            DocDR = m_DataSet.Tables("附件七_案卷_暫時").NewRow
                            ' A row that ReadXmlNode rejects is never added to the table, so a
                            ' rejected case element simply leaves no case row behind.
                            If Not XMLProcessor.ReadXmlNode(eleCase, DocDR) Then
                                Log.AddLog("讀取詮釋資料(案卷)發生錯誤：" & XMLProcessor.ErrorInfo)
                                Continue For
                            Else
                                m_DataSet.Tables("附件七_案卷_暫時").Rows.Add(DocDR)
                            End If
                        Catch exp As Exception
                            Log.AddLog("讀取詮釋資料(案卷)發生錯誤：" & exp.Message)
                        End Try
                    Next

                    ' Case rows are read in a full pass before any document, because a document
                    ' with no date looks up its case's start date in the case table.
                    For Each eleCase As XElement In DocDoc.Descendants.Where(Function(e1) e1.Name = "案件")
                        Try
                            '案件資料
                            DocDR = m_DataSet.Tables("附件七_案件_暫時").NewRow
                            If Not XMLProcessor.ReadXmlNode(eleCase, DocDR) Then
                                Log.AddLog("讀取詮釋資料(案件)發生錯誤：" & XMLProcessor.ErrorInfo)
                                Continue For
                            Else
                                ' Inside this branch only Att4 can satisfy the test, so Att7_in_1
                                ' documents keep empty dates and start dates as read.
                                If DTDType = EnumModule.MetaDataDTDFormat.Att4 Or DTDType = EnumModule.MetaDataDTDFormat.Att3 Then
                                    If IsDBNull(DocDR("文件產生日期")) Then
                                        ' Uses the first case row with the same 年度號, 分類號 and 案次號.
                                        ' When no such row exists, indexing the empty result
                                        ' throws, and the Catch logs it and drops this document
                                        ' before it is added.
                                        DocDR("文件產生日期") = m_DataSet.Tables("附件七_案卷_暫時").Select("年度號='" & DocDR("年度號").ToString & "' and 分類號='" & DocDR("分類號").ToString & "' and 案次號='" & DocDR("案次號").ToString & "'")(0)("案卷檔案起始日期")
                                    End If
                                    If IsDBNull(DocDR("分類號啟用日期")) Then
                                        ' The start date passed in applies only to documents that
                                        ' left it empty.
                                        DocDR("分類號啟用日期") = strDefaultStartDate
                                    End If
                                End If
                                ' The document row is added before the main-file and attachment
                                ' rows, so a later exception in this block still leaves the
                                ' document in the table.
                                m_DataSet.Tables("附件七_案件_暫時").Rows.Add(DocDR)
                                ' Joins the five filing numbers into one key, e.g. 105 & 0101 & 3
                                ' & 1 & 2 gives "1050101312". TransferDataFromAtt7ToAtt4 rebuilds
                                ' the same key to find these counts again.
                                tmpCaseNo = DocDR("年度號") & DocDR("分類號") & DocDR("案次號") & DocDR("卷次號") & DocDR("目次號")
                                '寫入案件的主檔和附件數量
                                Dim docMain As DataRow
                                ' Records how many main-body image files the document declares; a
                                ' null or empty 數量 becomes 0, so such a document expects no main
                                ' files.
                                docMain = m_DataSet.Tables("案件本文檔案").NewRow
                                docMain("DocNo") = tmpCaseNo
                                If IsDBNull(DocDR("數量")) Then
                                    docMain("MainFileNumber") = 0
                                Else
                                    If DocDR("數量").ToString = "" Then
                                        docMain("MainFileNumber") = 0
                                    Else
                                        docMain("MainFileNumber") = DocDR("數量")
                                    End If
                                End If
                                m_DataSet.Tables("案件本文檔案").Rows.Add(docMain)
                                '處理子資料
                                '處理附件資料
                                Dim eleAtt As IEnumerable(Of XElement) = eleCase.Descendants.Where(Function(f1) f1.Name = "附件紀錄")
                                ' Each 附件紀錄 under the document becomes one attachment row keyed by
                                ' the same document number; a document without any produces none.
                                If eleAtt.Count > 0 Then
                                    For intC As Integer = 0 To eleAtt.Count - 1
                                        Dim DocAttDR As DataRow
                                        DocAttDR = m_DataSet.Tables("案件附件檔案").NewRow
                                        DocAttDR("DocNo") = tmpCaseNo
                                        ' Only the first 附件名稱 and 附件數量 descendants of each record
                                        ' are used. When an element is absent the column is left
                                        ' unset, and an empty 附件數量 counts as 0.
                                        Dim eleName As IEnumerable(Of XElement) = eleAtt.ToList()(intC).Descendants.Where(Function(g1) g1.Name = "附件名稱")
                                        If eleName.Count > 0 Then
                                            If eleName.ToList()(0).Value <> "" Then
                                                DocAttDR("AttFileName") = eleName.ToList()(0).Value.ToString
                                            Else
                                                DocAttDR("AttFileName") = ""
                                            End If
                                        End If
                                        Dim eleNumber As IEnumerable(Of XElement) = eleAtt.ToList()(intC).Descendants.Where(Function(g1) g1.Name = "附件數量")
                                        If eleNumber.Count > 0 Then
                                            If eleNumber.ToList()(0).Value <> "" Then
                                                DocAttDR("AttFileNumber") = eleNumber.ToList()(0).Value.ToString
                                            Else
                                                DocAttDR("AttFileNumber") = 0
                                            End If
                                        End If
                                        ' These attachment counts are added to MainFileNumber
                                        ' later to get the number of TIFF files expected in the
                                        ' document's folder.
                                        m_DataSet.Tables("案件附件檔案").Rows.Add(DocAttDR)
                                    Next
                                End If
                            End If
                        Catch exp As Exception
                            Log.AddLog("讀取詮釋資料(案件)發生錯誤：" & exp.Message)
                        End Try
                    Next

                Case EnumModule.MetaDataDTDFormat.Att3

                    ' In Att3 one ROW carries both levels, so this pass gives one case row per
                    ' ROW; CastAtt7Dt later keeps only the first row per case key.
                    For Each eleCase As XElement In DocDoc.Descendants.Where(Function(e1) e1.Name = "ROW")
                        Try
                            '案件資料
                            DocDR = m_DataSet.Tables("附件七_案卷_暫時").NewRow
                            'Att3 DTD 為附件七(Case、Doc整合)
                            If Not XMLProcessor.ReadXmlNode(eleCase, DocDR) Then
                                Log.AddLog("讀取詮釋資料(案卷)發生錯誤：" & XMLProcessor.ErrorInfo)
                                Continue For
                            Else
                                m_DataSet.Tables("附件七_案卷_暫時").Rows.Add(DocDR)
                            End If
                        Catch exp As Exception
                            Log.AddLog("讀取詮釋資料(案卷)發生錯誤：" & exp.Message)

                        End Try
                    Next

                    ' The same ROW elements are read again, this time into the document table.
                    For Each eleCase As XElement In DocDoc.Descendants.Where(Function(e1) e1.Name = "ROW")
                        Try
                            '案件資料
                            DocDR = m_DataSet.Tables("附件七_案件_暫時").NewRow
                            'Att3 DTD 為附件七(Case、Doc整合)
                            If Not XMLProcessor.ReadXmlNode(eleCase, DocDR) Then
                                Log.AddLog("讀取詮釋資料(案件)發生錯誤：" & XMLProcessor.ErrorInfo)
                                Continue For
                            Else
                                ' An empty start date becomes an empty string here; for Att3,
                                ' MergeTmpDT later overwrites it with m_DefaultStartDate in any
                                ' case.
                                If IsDBNull(DocDR("分類號啟用日期")) Then
                                    DocDR("分類號啟用日期") = ""
                                End If
                                m_DataSet.Tables("附件七_案件_暫時").Rows.Add(DocDR)
                                tmpCaseNo = DocDR("年度號") & DocDR("分類號") & DocDR("案次號") & DocDR("卷次號") & DocDR("目次號")
                                '寫入案件的主檔和附件數量
                                Dim docMain As DataRow
                                docMain = m_DataSet.Tables("案件本文檔案").NewRow
                                docMain("DocNo") = tmpCaseNo
                                If IsDBNull(DocDR("數量")) Then
                                    docMain("MainFileNumber") = 0
                                Else
                                    If DocDR("數量").ToString = "" Then
                                        docMain("MainFileNumber") = 0
                                    Else
                                        docMain("MainFileNumber") = DocDR("數量")
                                    End If
                                End If
                                m_DataSet.Tables("案件本文檔案").Rows.Add(docMain)
                                '處理子資料

                                '處理附件資料
                                Dim eleAtt As IEnumerable(Of XElement) = eleCase.Descendants.Where(Function(f1) f1.Name = "附件紀錄")
                                If eleAtt.Count > 0 Then
                                    ' Only 附件紀錄 elements with child elements are expanded; when
                                    ' the first one holds plain text, no attachment rows are
                                    ' written for this document.
                                    If eleAtt.ToList()(0).HasElements Then
                                        '單一附件資料中的數量
                                        For intC As Integer = 0 To eleAtt.Count - 1
                                            Dim DocAttDR As DataRow
                                            DocAttDR = m_DataSet.Tables("案件附件檔案").NewRow
                                            DocAttDR("DocNo") = tmpCaseNo
                                            Dim eleName As IEnumerable(Of XElement) = eleAtt.ToList()(intC).Descendants.Where(Function(g1) g1.Name = "附件名稱")
                                            If eleName.Count > 0 Then
                                                If eleName.ToList()(0).Value <> "" Then
                                                    DocAttDR("AttFileName") = eleName.ToList()(0).Value.ToString
                                                Else
                                                    DocAttDR("AttFileName") = ""
                                                End If
                                            End If
                                            Dim eleNumber As IEnumerable(Of XElement) = eleAtt.ToList()(intC).Descendants.Where(Function(g1) g1.Name = "附件數量")
                                            If eleNumber.Count > 0 Then
                                                If eleNumber.ToList()(0).Value <> "" Then
                                                    DocAttDR("AttFileNumber") = eleNumber.ToList()(0).Value.ToString
                                                Else
                                                    DocAttDR("AttFileNumber") = 0
                                                End If
                                            End If
                                            m_DataSet.Tables("案件附件檔案").Rows.Add(DocAttDR)
                                        Next
                                    End If
                                End If
                            End If
                        Catch exp As Exception
                            Log.AddLog("讀取詮釋資料(案件)發生錯誤：" & exp.Message)
                        End Try
                    Next

                ' Formats not listed add no rows, but the method still runs the post-processing
                ' and returns True.
                Case Else

            End Select

            ' The order matters. CastAtt7Dt removes duplicate Att3 cases and sets their date
            ' range, CheckAtt7CaseDocRelation makes sure each document key has a case row, and
            ' MergeTmpDT moves the rows into the final tables and removes the temporary ones. A
            ' later read therefore needs the temporary tables to exist again.
            CastAtt7Dt()
            CheckAtt7CaseDocRelation()

            MergeTmpDT()

            Return True
        End If

    End Function

    ''' <summary>
    ''' DTD為附件七Case、Doc各一檔時，案件資料參考案件資料的年度號、分類號、案次好比對後存入
    ''' </summary>
    Public Function ReadXmlMetaDataToDS(ByVal argCaseFile As String, ByVal argDocFile As String) As Boolean
        ' Reads case and document data from two XML files and only acts on Att7_Separate; either
        ' file may be absent, in which case that level is simply not read.
        Dim CaseDoc As XDocument
        Dim DocDoc As XDocument
        Dim CaseDR As DataRow
        Dim DocDR As DataRow

        Dim tmpCaseNo As String = ""

        ' The same guard as the one-file reader: with no tables there is nowhere to put rows.
        If m_DataSet.Tables.Count = 0 Then
            Return False
        End If

        '解析案卷檔案
        If File.Exists(argCaseFile) And MetaDataFileType = EnumModule.MetaDataFileFormat.XML Then
            ' A load failure of either file returns False at once and skips the post-processing;
            ' rows already read from the case file stay in the temporary table.
            Try
                CaseDoc = XDocument.Load(argCaseFile)
            Catch exp As Exception
                m_ErrorMsg = exp.Message
                Return False
            End Try
            Select Case DTDType
                Case EnumModule.MetaDataDTDFormat.Att7_Separate
                    ' Each 案卷 element anywhere in the case file becomes one temporary case row; a
                    ' row ReadXmlNode rejects is logged and left out.
                    For Each eleCase As XElement In CaseDoc.Descendants.Where(Function(e1) e1.Name = "案卷")
                        Try
                            '案件資料
                            CaseDR = m_DataSet.Tables("附件七_案卷_暫時").NewRow
                            If Not XMLProcessor.ReadXmlNode(eleCase, CaseDR) Then
                                Log.AddLog("讀取詮釋資料(案卷)發生錯誤：" & XMLProcessor.ErrorInfo)
                                Continue For
                            Else
                                m_DataSet.Tables("附件七_案卷_暫時").Rows.Add(CaseDR)
                            End If
                        Catch exp As Exception
                            Log.AddLog("讀取詮釋資料(案卷)發生錯誤：" & exp.Message)
                        End Try
                    Next


                ' For other formats the case file is loaded but ignored.
                Case Else
            End Select
        End If

        '解析檔案行號
        If File.Exists(argDocFile) And MetaDataFileType = EnumModule.MetaDataFileFormat.XML Then
            ' The document file is handled independently of the case file, so document rows can
            ' arrive with no case rows; CheckAtt7CaseDocRelation then builds their cases.
            Try
                DocDoc = XDocument.Load(argDocFile)
            Catch exp As Exception
                m_ErrorMsg = exp.Message
                Return False
            End Try
            Select Case DTDType
                Case EnumModule.MetaDataDTDFormat.Att7_Separate
                    ' Unlike the one-file reader, no dates are filled in here; empty dates stay
                    ' empty into the later steps.
                    For Each eleCase As XElement In DocDoc.Descendants.Where(Function(e1) e1.Name = "案件")
                        Try
                            '案件資料
                            DocDR = m_DataSet.Tables("附件七_案件_暫時").NewRow
                            If Not XMLProcessor.ReadXmlNode(eleCase, DocDR) Then
                                Log.AddLog("讀取詮釋資料(案件)發生錯誤：" & XMLProcessor.ErrorInfo)
                                Continue For
                            Else
                                m_DataSet.Tables("附件七_案件_暫時").Rows.Add(DocDR)
                                ' The same five-part key used for the count tables, e.g.
                                ' "1050101312".
                                tmpCaseNo = DocDR("年度號") & DocDR("分類號") & DocDR("案次號") & DocDR("卷次號") & DocDR("目次號")
                                '寫入案件的主檔和附件數量
                                Dim docMain As DataRow
                                docMain = m_DataSet.Tables("案件本文檔案").NewRow
                                docMain("DocNo") = tmpCaseNo
                                If IsDBNull(DocDR("數量")) Then
                                    docMain("MainFileNumber") = 0
                                Else
                                    If DocDR("數量").ToString = "" Then
                                        docMain("MainFileNumber") = 0
                                    Else
                                        docMain("MainFileNumber") = DocDR("數量")
                                    End If
                                End If
                                m_DataSet.Tables("案件本文檔案").Rows.Add(docMain)
                                '處理子資料

                                '處理附件資料
                                Dim eleAtt As IEnumerable(Of XElement) = eleCase.Descendants.Where(Function(f1) f1.Name = "附件紀錄")
                                ' One attachment row per 附件紀錄; zero records means the loop body
                                ' never runs and the expected file count is just the main count.
                                For intC As Integer = 0 To eleAtt.ToList.Count - 1
                                    Dim DocAttDR As DataRow
                                    DocAttDR = m_DataSet.Tables("案件附件檔案").NewRow
                                    DocAttDR("DocNo") = tmpCaseNo
                                    Dim eleName As IEnumerable(Of XElement) = eleAtt.ToList()(intC).Descendants.Where(Function(g1) g1.Name = "附件名稱")
                                    If eleName.Count > 0 Then
                                        If eleName.ToList()(0).Value <> "" Then
                                            DocAttDR("AttFileName") = eleName.ToList()(0).Value.ToString
                                        Else
                                            DocAttDR("AttFileName") = ""
                                        End If
                                    End If
                                    Dim eleNumber As IEnumerable(Of XElement) = eleAtt.ToList()(intC).Descendants.Where(Function(g1) g1.Name = "附件數量")
                                    If eleNumber.Count > 0 Then
                                        If eleNumber.ToList()(0).Value <> "" Then
                                            DocAttDR("AttFileNumber") = eleNumber.ToList()(0).Value.ToString
                                        Else
                                            DocAttDR("AttFileNumber") = 0
                                        End If
                                    End If
                                    m_DataSet.Tables("案件附件檔案").Rows.Add(DocAttDR)
                                Next
                            End If

                        Catch exp As Exception
                            Log.AddLog("讀取詮釋資料(案件)發生錯誤：" & exp.Message)
                        End Try
                    Next
                Case Else

            End Select
        End If

        ' The post-processing runs even when neither file existed, and the method then returns
        ' True.
        CastAtt7Dt()
        CheckAtt7CaseDocRelation()

        MergeTmpDT()
        Return True
    End Function

    ''' <summary>
    ''' DTD為附件三、四、七case兩檔整合格式時，從單一檔案argDocFile解析資料存入DataSet(
    '''  附件七_案卷_暫時、附件七_案件_暫時)
    ''' </summary>
    Public Function ReadCsvMetaDataToDS(ByVal argDocFile As String) As Boolean
        ' Reads one CSV file in which each line describes both a case and a document: the first
        ' line gives column names, and every matching data line becomes one case row and one
        ' document row.
        Dim DocDR As DataRow
        Dim strLine As String
        Dim strArray() As String
        Dim strArrayCol() As String
        Dim AttFileNumber As Integer
        Dim Att7TmpDR As DataRow
        Dim tmpCaseNo As String = ""
        Dim intAttFileNumber As Integer = 0
        ' Without tables in the DataSet nothing can be stored, so the file is not opened.
        If m_DataSet.Tables.Count = 0 Then
            Return False
        End If

        '解析檔案行號
        If File.Exists(argDocFile) And MetaDataFileType = EnumModule.MetaDataFileFormat.CSV Then
            ' Encoding.Default is the system ANSI code page, so the file must be saved in that
            ' code page for the Chinese text to read correctly.
            Using DocCSV As New StreamReader(argDocFile, System.Text.Encoding.Default)
                strLine = DocCSV.ReadLine
                ' The header loses "(*)" markers and double quotes before splitting. Its field
                ' count is the width every data line must match, e.g. "年度號(*),分類號(*),案名" gives 3
                ' fields named 年度號, 分類號 and 案名.
                strArray = strLine.Replace("(*)", "").Replace("""", "").Split(",")
                AttFileNumber = strArray.Length

                ' Peek returns -1 at end of stream, so the loop reads every remaining line, blank
                ' ones included; a blank line splits into one field and fails the width check.
                Do While DocCSV.Peek() >= 0
                    strLine = DocCSV.ReadLine()
                    ' Fields are split on every comma, so a value containing a comma changes
                    ' the count and the line is skipped by the check below. Data lines here
                    ' lose single and double quotes.
                    strArrayCol = strLine.Replace("'", "").Replace("""", "").Split(",")

                    ' The log names the first field of the rejected line so it can be found in the
                    ' file.
                    If AttFileNumber <> strArrayCol.Length Then
                        Log.AddLog("資料長度和欄位長度不一致 [" & strArrayCol(0) & "]")
                        Continue Do
                    Else
                        ' If the case half of a line fails, Continue Do skips the document half
                        ' too, so a line is never stored as a document without its case row.
                        Try
                            '案件資料
                            Att7TmpDR = m_DataSet.Tables("附件七_案卷_暫時").NewRow
                            '解析附件三、四、七Case、Doc檔(僅有附件七有可能出現此類間格式)
                            If Not XMLProcessor.ReadCSVStrArray(strArray, strArrayCol, Att7TmpDR) Then
                                Log.AddLog("讀取詮釋資料(案卷)發生錯誤：" & XMLProcessor.ErrorInfo)
                                Continue Do
                            Else
                                m_DataSet.Tables("附件七_案卷_暫時").Rows.Add(Att7TmpDR)
                            End If
                        Catch exp As Exception
                            Log.AddLog("讀取詮釋資料(案卷)發生錯誤：" & exp.Message)
                            Continue Do
                        End Try

                        ' ReadCSVStrArray maps header names to row columns, so the same line can
                        ' fill the document table's own set of columns.
                        Try
                            '案件資料
                            Att7TmpDR = m_DataSet.Tables("附件七_案件_暫時").NewRow
                            '解析附件三、四、七Case、Doc檔(僅有附件七有可能出現此類間格式)
                            If Not XMLProcessor.ReadCSVStrArray(strArray, strArrayCol, Att7TmpDR) Then
                                Log.AddLog("讀取詮釋資料(案件)發生錯誤：" & XMLProcessor.ErrorInfo)
                                Continue Do
                            Else
                                m_DataSet.Tables("附件七_案件_暫時").Rows.Add(Att7TmpDR)
                                ' Key for the count tables, made the same way as in the XML
                                ' readers.
                                tmpCaseNo = Att7TmpDR("年度號") & Att7TmpDR("分類號") & Att7TmpDR("案次號") & Att7TmpDR("卷次號") & Att7TmpDR("目次號")
                                '寫入案件的主檔和附件數量
                                Dim docMain As DataRow
                                docMain = m_DataSet.Tables("案件本文檔案").NewRow
                                docMain("DocNo") = tmpCaseNo
                                If IsDBNull(Att7TmpDR("數量")) Then
                                    docMain("MainFileNumber") = 0
                                Else
                                    If Att7TmpDR("數量").ToString = "" Then
                                        docMain("MainFileNumber") = 0
                                    Else
                                        docMain("MainFileNumber") = Att7TmpDR("數量")
                                    End If
                                End If
                                m_DataSet.Tables("案件本文檔案").Rows.Add(docMain)

                                ' A CSV line carries a single attachment count, so exactly one
                                ' attachment row named "附件" is written per document.
                                Dim docAttFile As DataRow
                                docAttFile = m_DataSet.Tables("案件附件檔案").NewRow
                                docAttFile("DocNo") = tmpCaseNo
                                docAttFile("AttFileName") = "附件"
                                If IsDBNull(Att7TmpDR("附件紀錄")) Then
                                    docAttFile("AttFileNumber") = 0
                                Else
                                    ' Takes the first run of digits in the text, e.g. "附件3件" gives
                                    ' 3; text without digits gives 0.
                                    docAttFile("AttFileNumber") = tryGetInteger(Att7TmpDR("附件紀錄").ToString)
                                End If
                                m_DataSet.Tables("案件附件檔案").Rows.Add(docAttFile)

                            End If
                        Catch exp As Exception
                            Log.AddLog("讀取詮釋資料(案件)發生錯誤：" & exp.Message)
                        End Try
                    End If
                Loop
            End Using

            ' The same post-processing as in the XML readers, run after the whole file has been
            ' read.
            CastAtt7Dt()
            CheckAtt7CaseDocRelation()

            MergeTmpDT()
            Return True
        End If

    End Function

    ''' <summary>
    ''' DTD為附件七Case、Doc各一檔時，案件資料參考案件資料的年度號、分類號、案次好比對後存入
    ''' </summary>
    Public Function ReadCsvMetaDataToDS(ByVal argCaseFile As String, ByVal argDocFile As String) As Boolean
        ' Reads a case CSV and a document CSV separately, each with its own header, then runs the
        ' shared post-processing. A file that is absent is skipped, and the method still returns
        ' True.
        Dim strLine As String
        Dim strArray() As String
        Dim strArrayCol() As String
        Dim AttFileNumber As Integer
        Dim Att7TmpDR As DataRow
        Dim tmpCaseNo As String = ""

        If m_DataSet.Tables.Count = 0 Then
            Return False
        End If

        '解析案卷檔案
        If File.Exists(argCaseFile) And MetaDataFileType = EnumModule.MetaDataFileFormat.CSV Then
            ' The case file is read completely before the document file, so every case row already
            ' exists when the documents are added.
            Using CaseCSV As New StreamReader(argCaseFile, System.Text.Encoding.Default)
                strLine = CaseCSV.ReadLine
                strArray = strLine.Replace("(*)", "").Replace("""", "").Split(",")
                AttFileNumber = strArray.Length

                Do While CaseCSV.Peek() >= 0
                    strLine = CaseCSV.ReadLine()
                    ' Data lines here lose only double quotes; single quotes are kept, unlike in
                    ' the one-file CSV reader.
                    strArrayCol = strLine.Replace("""", "").Split(",")

                    ' Lines whose field count differs from the header are logged and skipped, so a
                    ' comma inside a value drops the whole line.
                    If AttFileNumber <> strArrayCol.Length Then
                        Log.AddLog("資料長度和欄位長度不一致 [" & strArrayCol(0) & "]")
                        Continue Do
                    Else
                        Try
                            '案件資料
                            Att7TmpDR = m_DataSet.Tables("附件七_案卷_暫時").NewRow
                            '解析附件三、四、七Case、Doc檔(僅有附件七有可能出現此類間格式)
                            If Not XMLProcessor.ReadCSVStrArray(strArray, strArrayCol, Att7TmpDR) Then
                                Log.AddLog("讀取詮釋資料(案卷)發生錯誤：" & XMLProcessor.ErrorInfo)
                                Continue Do
                            Else
                                m_DataSet.Tables("附件七_案卷_暫時").Rows.Add(Att7TmpDR)
                            End If
                        Catch exp As Exception
                            Log.AddLog("讀取詮釋資料(案卷)發生錯誤：" & exp.Message)
                            Continue Do
                        End Try
                    End If
                Loop
            End Using
        End If

        '解析檔案行號
        If File.Exists(argDocFile) And MetaDataFileType = EnumModule.MetaDataFileFormat.CSV Then
            ' The document file's header is read on its own, so its columns may differ from the
            ' case file's.
            Using DocCSV As New StreamReader(argDocFile, System.Text.Encoding.Default)
                strLine = DocCSV.ReadLine
                strArray = strLine.Replace("(*)", "").Replace("""", "").Split(",")
                AttFileNumber = strArray.Length

                Do While DocCSV.Peek() >= 0
                    strLine = DocCSV.ReadLine()
                    ' The same quote handling and width rule as the case file.
                    strArrayCol = strLine.Replace("""", "").Split(",")

                    If AttFileNumber <> strArrayCol.Length Then
                        Log.AddLog("資料長度和欄位長度不一致 [" & strArrayCol(0) & "]")
                        Continue Do
                    Else
                        Try
                            '案件資料
                            Att7TmpDR = m_DataSet.Tables("附件七_案件_暫時").NewRow
                            '解析附件三、四、七Case、Doc檔(僅有附件七有可能出現此類間格式)
                            If Not XMLProcessor.ReadCSVStrArray(strArray, strArrayCol, Att7TmpDR) Then
                                Log.AddLog("讀取詮釋資料(案件)發生錯誤：" & XMLProcessor.ErrorInfo)
                                Continue Do
                            Else
                                m_DataSet.Tables("附件七_案件_暫時").Rows.Add(Att7TmpDR)
                                ' Key for the count tables, made the same way as in the other
                                ' readers.
                                tmpCaseNo = Att7TmpDR("年度號") & Att7TmpDR("分類號") & Att7TmpDR("案次號") & Att7TmpDR("卷次號") & Att7TmpDR("目次號")
                                '寫入案件的主檔和附件數量
                                Dim docMain As DataRow
                                docMain = m_DataSet.Tables("案件本文檔案").NewRow
                                docMain("DocNo") = tmpCaseNo
                                If IsDBNull(Att7TmpDR("數量")) Then
                                    docMain("MainFileNumber") = 0
                                Else
                                    If Att7TmpDR("數量").ToString = "" Then
                                        docMain("MainFileNumber") = 0
                                    Else
                                        docMain("MainFileNumber") = Att7TmpDR("數量")
                                    End If
                                End If
                                m_DataSet.Tables("案件本文檔案").Rows.Add(docMain)

                                Dim docAttFile As DataRow
                                docAttFile = m_DataSet.Tables("案件附件檔案").NewRow
                                docAttFile("DocNo") = tmpCaseNo
                                docAttFile("AttFileName") = "附件"
                                ' Null or empty 附件紀錄 gives 0 expected attachment files; otherwise
                                ' the first digit run in the text is used.
                                If IsDBNull(Att7TmpDR("附件紀錄")) Then
                                    docAttFile("AttFileNumber") = 0
                                Else
                                    If Att7TmpDR("附件紀錄").ToString = "" Then
                                        docAttFile("AttFileNumber") = 0
                                    Else
                                        docAttFile("AttFileNumber") = tryGetInteger(Att7TmpDR("附件紀錄").ToString)
                                    End If

                                End If
                                m_DataSet.Tables("案件附件檔案").Rows.Add(docAttFile)
                            End If

                        Catch exp As Exception
                            Log.AddLog("讀取詮釋資料(案卷)發生錯誤：" & exp.Message)
                            Continue Do
                        End Try
                    End If

                Loop
            End Using
        End If

        ' Post-processing runs even when both files were absent, which leaves the final tables
        ' empty and the totals at zero.
        CastAtt7Dt()
        CheckAtt7CaseDocRelation()

        MergeTmpDT()

        Return True
    End Function

    Public Function tryGetInteger(inStr As Object) As Integer
        ' Returns the first run of decimal digits in the text as an integer, e.g. "第12頁3" gives
        ' 12. With no digits the failed Match has an empty Value, Integer.Parse throws, and the
        ' result is 0. Null input or a digit run too large for Integer also end in the empty Catch
        ' and give 0.
        Dim tmpReturnValue As Integer
        tmpReturnValue = 0
        '取得字串內所有連續的數字字元
        Dim rex As Regex = New Regex("\d+")
        Try
            Dim m As Match = rex.Match(inStr)
            If Not m Is Nothing Then
                tmpReturnValue = Integer.Parse(m.Value)
            End If
        Catch ex As Exception

        End Try

        Return tmpReturnValue
    End Function


    '確認所有的案件資料都有案卷資料，沒有責任加入案卷資料，案卷資料的特性欄位可直接複製案件資料的即可
    Private Sub CheckAtt7CaseDocRelation()
        ' Makes sure every document key (年度號, 分類號, 案次號) has a case row. It builds a case from the
        ' documents when none exists, and otherwise fills blank case fields from them. 數量 is set
        ' in both paths to the number of distinct 卷次號 values.
        Dim AttCaseDT As DataTable
        Dim AttDocDT As DataTable
        Dim AttDocDV As DataView
        ' ArrayList.Contains compares with DocInfo's Equals, so whether repeated keys are really
        ' merged depends on how DocInfo defines equality.
        Dim AttCasePK As New ArrayList
        Dim AttCaseP As DocInfo
        Dim AttCaseDR As DataRow
        Dim tmpArrList As New System.Collections.ArrayList

        AttCaseDT = m_DataSet.Tables("附件七_案卷_暫時")
        AttDocDT = m_DataSet.Tables("附件七_案件_暫時")
        AttDocDV = New DataView(m_DataSet.Tables("附件七_案件_暫時"))
        Try
            '取出案件的案卷主鍵
            For intA As Integer = 0 To AttDocDT.Rows.Count - 1
                AttCaseP = New DocInfo
                AttCaseP.年度號 = AttDocDT.Rows(intA).Item("年度號")
                AttCaseP.分類號 = AttDocDT.Rows(intA).Item("分類號")
                AttCaseP.案次號 = AttDocDT.Rows(intA).Item("案次號")
                '確保不會重複新填的
                If Not AttCasePK.Contains(AttCaseP) Then
                    AttCasePK.Add(AttCaseP)
                End If
            Next
            ' Sorting by key and then by document date makes index 0 of each filtered view the
            ' earliest document and the last index the latest; both are used for the case date
            ' range.
            AttDocDV.Sort = "年度號 , 分類號 , 案次號 , 文件產生日期"
            For intA As Integer = 0 To AttCasePK.Count - 1
                AttCaseP = AttCasePK(intA)
                tmpArrList.Clear()

                ' The filter is built by concatenating the key values into quoted literals, so a
                ' value that contains a quote changes the expression.
                AttCaseDT.DefaultView.RowFilter = "年度號='" & AttCaseP.年度號 & "' and 分類號='" & AttCaseP.分類號 & "'  and 案次號='" & AttCaseP.案次號 & "'"

                ' No case row exists for this key, so a new one is built from the earliest
                ' document of the group.
                If AttCaseDT.DefaultView.Count = 0 Then
                    AttDocDV.RowFilter = "年度號='" & AttCaseP.年度號 & "' and 分類號='" & AttCaseP.分類號 & "'  and 案次號='" & AttCaseP.案次號 & "'"
                    ' Collects distinct 卷次號 values, e.g. documents in volumes 1, 1 and 2 give 數量 =
                    ' 2.
                    For intD As Integer = 0 To AttDocDV.Count - 1
                        If Not tmpArrList.Contains(AttDocDV(intD).Item("卷次號")) Then
                            tmpArrList.Add(AttDocDV(intD).Item("卷次號"))
                        End If
                    Next

                    AttCaseDR = AttCaseDT.NewRow

                    ' Descriptive fields come from the earliest document, the producing agency
                    ' from the source organisation name set in the constructor, and 應用限制 is fixed
                    ' at "Y".
                    AttCaseDR("檔案目錄傳送名稱") = AttDocDV(0).Item("檔案目錄傳送名稱")
                    AttCaseDR("功能") = AttDocDV(0).Item("功能")
                    AttCaseDR("案名") = AttDocDV(0).Item("案名")
                    AttCaseDR("檔案產生機關") = m_SourceOrgName
                    AttCaseDR("密等") = AttDocDV(0).Item("密等")
                    AttCaseDR("保存年限") = AttDocDV(0).Item("保存年限")
                    AttCaseDR("應用限制") = "Y"
                    AttCaseDR("年度號") = AttDocDV(0).Item("年度號")
                    AttCaseDR("分類號") = AttDocDV(0).Item("分類號")
                    AttCaseDR("案次號") = AttDocDV(0).Item("案次號")
                    AttCaseDR("案卷檔案起始日期") = AttDocDV(0).Item("文件產生日期")
                    ' The date range runs from the first to the last document in the sorted view,
                    ' e.g. documents dated 1050115, 1050220 and 1050301 give 1050115 to 1050301.
                    AttCaseDR("案卷檔案迄止日期") = AttDocDV(AttDocDV.Count - 1).Item("文件產生日期")
                    AttCaseDR("數量") = tmpArrList.Count
                    AttCaseDR("計量單位") = "卷"
                    AttCaseDR("案情摘要") = AttDocDV(0).Item("案名")
                    ' No case row has this key, so there is no subject to take over.
                    AttCaseDR("主題") = "無"
                    AttCaseDR("分類號啟用日期") = AttDocDV(0).Item("分類號啟用日期")
                    AttCaseDT.Rows.Add(AttCaseDR)
                    ' Counted so GetResultInfo can report how many cases the system created.
                    SystemGenCaseAmount += 1
                Else
                    '增加卷數和複製檔案
                    AttDocDV.RowFilter = "年度號='" & AttCaseP.年度號 & "' and 分類號='" & AttCaseP.分類號 & "'  and 案次號='" & AttCaseP.案次號 & "'"
                    For intD As Integer = 0 To AttDocDV.Count - 1
                        If Not tmpArrList.Contains(AttDocDV(intD).Item("卷次號")) Then
                            tmpArrList.Add(AttDocDV(intD).Item("卷次號"))
                        End If
                    Next

                    ' From here on a case field is filled only when it is DBNull or blank after
                    ' trimming; values that came from the file are kept.
                    If IsDBNull(AttCaseDT.DefaultView(0).Item("檔案目錄傳送名稱")) Then
                        AttCaseDT.DefaultView(0).Item("檔案目錄傳送名稱") = AttDocDV(0).Item("檔案目錄傳送名稱")
                    Else
                        If Trim(AttCaseDT.DefaultView(0).Item("檔案目錄傳送名稱")) = "" Then
                            AttCaseDT.DefaultView(0).Item("檔案目錄傳送名稱") = AttDocDV(0).Item("檔案目錄傳送名稱")
                        End If
                    End If

                    If IsDBNull(AttCaseDT.DefaultView(0).Item("功能")) Then
                        AttCaseDT.DefaultView(0).Item("功能") = AttDocDV(0).Item("功能")
                    Else
                        If Trim(AttCaseDT.DefaultView(0).Item("功能")) = "" Then
                            AttCaseDT.DefaultView(0).Item("功能") = AttDocDV(0).Item("功能")
                        End If
                    End If

                    If IsDBNull(AttCaseDT.DefaultView(0).Item("案名")) Then
                        AttCaseDT.DefaultView(0).Item("案名") = AttDocDV(0).Item("案名")
                    Else
                        If Trim(AttCaseDT.DefaultView(0).Item("案名")) = "" Then
                            AttCaseDT.DefaultView(0).Item("案名") = AttDocDV(0).Item("案名")
                        End If
                    End If
                    If IsDBNull(AttCaseDT.DefaultView(0).Item("密等")) Then
                        AttCaseDT.DefaultView(0).Item("密等") = AttDocDV(0).Item("密等")
                    Else
                        If Trim(AttCaseDT.DefaultView(0).Item("密等")) = "" Then
                            AttCaseDT.DefaultView(0).Item("密等") = AttDocDV(0).Item("密等")
                        End If
                    End If
                    If IsDBNull(AttCaseDT.DefaultView(0).Item("保存年限")) Then
                        AttCaseDT.DefaultView(0).Item("保存年限") = AttDocDV(0).Item("保存年限")
                    Else
                        If Trim(AttCaseDT.DefaultView(0).Item("保存年限")) = "" Then
                            AttCaseDT.DefaultView(0).Item("保存年限") = AttDocDV(0).Item("保存年限")
                        End If
                    End If
                    If IsDBNull(AttCaseDT.DefaultView(0).Item("檔案產生機關")) Then
                        ' Agency, restriction and subject defaults are the same constants used for
                        ' system-made cases.
                        AttCaseDT.DefaultView(0).Item("檔案產生機關") = m_SourceOrgName
                    Else
                        If Trim(AttCaseDT.DefaultView(0).Item("檔案產生機關")) = "" Then
                            AttCaseDT.DefaultView(0).Item("檔案產生機關") = m_SourceOrgName
                        End If
                    End If
                    If IsDBNull(AttCaseDT.DefaultView(0).Item("應用限制")) Then
                        AttCaseDT.DefaultView(0).Item("應用限制") = "Y"
                    Else
                        If Trim(AttCaseDT.DefaultView(0).Item("應用限制")) = "" Then
                            AttCaseDT.DefaultView(0).Item("應用限制") = "Y"
                        End If
                    End If

                    If IsDBNull(AttCaseDT.DefaultView(0).Item("案情摘要")) Then
                        AttCaseDT.DefaultView(0).Item("案情摘要") = AttDocDV(0).Item("案名")
                    Else
                        If Trim(AttCaseDT.DefaultView(0).Item("案情摘要")) = "" Then
                            AttCaseDT.DefaultView(0).Item("案情摘要") = AttDocDV(0).Item("案名")
                        End If
                    End If

                    ' A blank start or end date gets the earliest or latest document date of this
                    ' key, the same values a system-made case receives.
                    If IsDBNull(AttCaseDT.DefaultView(0).Item("案卷檔案起始日期")) Then
                        AttCaseDT.DefaultView(0).Item("案卷檔案起始日期") = AttDocDV(0).Item("文件產生日期")
                    Else
                        If Trim(AttCaseDT.DefaultView(0).Item("案卷檔案起始日期")) = "" Then
                            AttCaseDT.DefaultView(0).Item("案卷檔案起始日期") = AttDocDV(0).Item("文件產生日期")
                        End If
                    End If
                    If IsDBNull(AttCaseDT.DefaultView(0).Item("案卷檔案迄止日期")) Then
                        AttCaseDT.DefaultView(0).Item("案卷檔案迄止日期") = AttDocDV(AttDocDV.Count - 1).Item("文件產生日期")
                    Else
                        If Trim(AttCaseDT.DefaultView(0).Item("案卷檔案迄止日期")) = "" Then
                            AttCaseDT.DefaultView(0).Item("案卷檔案迄止日期") = AttDocDV(AttDocDV.Count - 1).Item("文件產生日期")
                        End If
                    End If
                    If IsDBNull(AttCaseDT.DefaultView(0).Item("主題")) Then
                        AttCaseDT.DefaultView(0).Item("主題") = "無"
                    Else
                        If Trim(AttCaseDT.DefaultView(0).Item("主題")) = "" Then
                            AttCaseDT.DefaultView(0).Item("主題") = "無"
                        End If
                    End If
                    ' 數量 is overwritten even when the file supplied it, so it always equals the
                    ' distinct volume count of the documents read.
                    AttCaseDT.DefaultView(0).Item("數量") = tmpArrList.Count

                    ' A blank unit defaults to "卷", matching the meaning of 數量 as a volume count.
                    If IsDBNull(AttCaseDT.DefaultView(0).Item("計量單位")) Then
                        AttCaseDT.DefaultView(0).Item("計量單位") = "卷"
                    Else
                        If Trim(AttCaseDT.DefaultView(0).Item("計量單位")) = "" Then
                            AttCaseDT.DefaultView(0).Item("計量單位") = "卷"
                        End If
                    End If
                    If IsDBNull(AttCaseDT.DefaultView(0).Item("分類號啟用日期")) Then
                        AttCaseDT.DefaultView(0).Item("分類號啟用日期") = AttDocDV(0).Item("分類號啟用日期")
                    Else
                        If Trim(AttCaseDT.DefaultView(0).Item("分類號啟用日期")) = "" Then
                            AttCaseDT.DefaultView(0).Item("分類號啟用日期") = AttDocDV(0).Item("分類號啟用日期")
                        End If
                    End If

                End If
            Next

        Catch exp As Exception
            ' Any exception ends the whole pass; keys not yet handled stay without case rows and
            ' the message goes to m_ErrorMsg.
            m_ErrorMsg = exp.Message
        End Try
    End Sub

    Private Sub checkDigitileDirectory(ByVal path As String)
        ' Walks the tree depth first and records only leaf directories (those with no
        ' subdirectories) under their folder name. For example root\A\001 and root\B\001 both give
        ' the key "001", and only the first one GetDirectories returns is kept. A root with no
        ' subfolders is recorded under its own name.
        Dim dirInfo As New DirectoryInfo(path)
        Dim dirChildArr() As DirectoryInfo = dirInfo.GetDirectories

        If dirChildArr.Length > 0 Then

            Dim i As Integer

            For i = 0 To dirChildArr.Length - 1
                checkDigitileDirectory(dirChildArr(i).FullName)
            Next

        Else

            ' Duplicate leaf names are ignored rather than overwriting the earlier path.
            If Not DigitFilePath.Contains(dirInfo.Name) Then
                DigitFilePath.Add(dirInfo.Name, dirInfo.FullName)
            End If

        End If
    End Sub

    Private Function CheckDigitFileFolder(ByVal argDr As DataRow, ByVal argPaperFileCount As Integer) As Boolean
        ' Works out a document's number by MappingRule, looks up its image folder, counts the .tif
        ' files and appends a row to 附件四檢核完成. It returns False only when an exception occurs, and
        ' its caller in this class does not look at the result.
        Dim strDocNo As String = ""
        Dim strDigitFileFolderPath As String = ""
        Dim DigitFileCount As Integer = 0

        Try
            Select Case MappingRule
                ' 收文字號 takes precedence over 發文字號; each passes through
                ' PublicFunctions.DeleteChinese, and when both are null the number stays empty.
                Case EnumModule.DigitFileFolderMappingRule.FollowDocNo
                    If Not IsDBNull(argDr("收文字號")) Then
                        strDocNo = PublicFunctions.DeleteChinese(argDr("收文字號"))

                    ElseIf Not IsDBNull(argDr("發文字號")) Then
                        strDocNo = PublicFunctions.DeleteChinese(argDr("發文字號"))
                    End If
                Case EnumModule.DigitFileFolderMappingRule.FollowFileNo
                    ' Under FollowFileNo the folder name is the five-part key, the same form used
                    ' for the count tables.
                    strDocNo = argDr("年度號") & argDr("分類號") & argDr("案次號") & argDr("卷次號") & argDr("目次號")
                Case EnumModule.DigitFileFolderMappingRule.FollowUserDefined
                    If Not IsDBNull(argDr("收文字號")) Then
                        strDocNo = PublicFunctions.DeleteChinese(argDr("收文字號"))
                    ElseIf Not IsDBNull(argDr("發文字號")) Then
                        strDocNo = PublicFunctions.DeleteChinese(argDr("發文字號"))
                    End If
                    ' A number absent from the user mapping is blanked, which makes the folder
                    ' path stay empty below.
                    If Not m_MappingResult.Contains(strDocNo) Then
                        strDocNo = ""
                    End If

                Case Else
            End Select

            ' The "999" placeholder written by TransferDataFromAtt7ToAtt4 becomes the document
            ' number plus "O.XML", e.g. "1050101312O.XML". This happens before the folder lookup,
            ' so the name is set even when no folder is found.
            If argDr("電子檔案名稱").ToString = "999" Then
                argDr("電子檔案名稱") = strDocNo & "O" & ".XML"
            End If
            If MappingRule <> EnumModule.DigitFileFolderMappingRule.FollowUserDefined Then
                ' The HybridDictionary indexer returns Nothing for an unknown key, and in that
                ' case both the path and the number are cleared, so the check row records no
                ' folder.
                strDigitFileFolderPath = DigitFilePath(strDocNo)
                If IsNothing(strDigitFileFolderPath) Then
                    strDigitFileFolderPath = ""
                    strDocNo = ""
                End If
            Else
                If strDocNo <> "" Then
                    ' A mapped folder that does not exist on disk is treated the same as an
                    ' unmapped number.
                    strDigitFileFolderPath = m_MappingResult(strDocNo)
                    If Not Directory.Exists(strDigitFileFolderPath) Then
                        strDigitFileFolderPath = ""
                        strDocNo = ""
                    End If
                End If
            End If


            If strDigitFileFolderPath <> "" Then
                ' Counts files matching "*.tif" directly in the folder, not in subfolders; by .NET
                ' search-pattern rules a three-letter extension pattern also matches ".tiff".
                Dim allFiles() As String = Directory.GetFiles(strDigitFileFolderPath, "*.tif")
                If allFiles.Length > 0 Then
                    DigitFileCount = allFiles.Length
                Else
                    DigitFileCount = 0
                End If
            End If

            '儲存公文號資料夾資訊
            Dim DetailDR As DataRow
            ' A check row is written for every document, even one without a folder. The empty
            ' DigitFileFlderPath is what RemoveInconsistentDigitFileRecord and GenrateAtt4XMLFile
            ' filter on later.
            DetailDR = m_DataSet.Tables("附件四檢核完成").NewRow()
            DetailDR("年度號") = argDr("年度號")
            DetailDR("分類號") = argDr("分類號")
            DetailDR("案次號") = argDr("案次號")
            DetailDR("卷次號") = argDr("卷次號")
            DetailDR("目次號") = argDr("目次號")
            DetailDR("DocNo") = strDocNo
            DetailDR("DigitFileFlderPath") = strDigitFileFolderPath
            DetailDR("RealDigitFileNumber") = DigitFileCount
            DetailDR("PaperDigitFileNumber") = argPaperFileCount
            m_DataSet.Tables("附件四檢核完成").Rows.Add(DetailDR)

            ' A count mismatch is only logged here; it is acted on later, when
            ' RemoveInconsistentDigitFileRecord filters for it.
            If DigitFileCount <> argPaperFileCount Then
                Log.AddLog("公文號(" & strDocNo & ")影像檔資料夾的檔案數量不正確")
            Else

            End If

            Return True

        Catch exp As Exception
            ' The check row may be missing when this path is taken, so such a document has no
            ' match in the later steps.
            Log.AddLog("檢查影像檔資料夾的檔案數量發生錯誤")
            Return False
        End Try

    End Function

    Public Function GetErrorMsg() As String
        Return m_ErrorMsg
    End Function

    Private Sub CastAtt4Dt()
        ' For Att4 the case dates are left as read. For other formats each 附件四 case takes its
        ' start date from its earliest matching document, and Att3 cases also get their end date
        ' from the latest one.
        If DTDType = EnumModule.MetaDataDTDFormat.Att4 Then
            Exit Sub
        End If

        Dim att4CaseDt As DataTable
        Dim att4DocDV As DataView
        Dim strCaseFN As String
        Dim strDocFN As String
        att4CaseDt = m_DataSet.Tables("附件四_案卷")
        att4DocDV = New DataView(m_DataSet.Tables("附件四_案件"))
        ' The second pair of assignments replaces the first, so the sort uses 文件產生日期 and the value
        ' written is 案卷檔案起始日期.
        strCaseFN = "電子檔案產生日期"
        strDocFN = "案卷產生日期"
        strCaseFN = "文件產生日期"
        strDocFN = "案卷檔案起始日期"

        ' Sorting ascending by date makes index 0 the earliest document of each filtered case.
        att4DocDV.Sort = "年度號 , 分類號 , 案次號 , " & strCaseFN
        For intD As Integer = 0 To att4CaseDt.Rows.Count - 1
            '增加卷數和複製檔案
            att4DocDV.RowFilter = "年度號='" & att4CaseDt.Rows(intD).Item("年度號") & "' and 分類號='" & att4CaseDt.Rows(intD).Item("分類號") & "'  and 案次號='" & att4CaseDt.Rows(intD).Item("案次號") & "'"

            ' A case with no matching documents keeps its dates unchanged.
            If att4DocDV.Count > 0 Then
                att4CaseDt.Rows(intD).Item(strDocFN) = att4DocDV(0).Item(strCaseFN)
                If DTDType = EnumModule.MetaDataDTDFormat.Att3 Then
                    att4CaseDt.Rows(intD).Item("案卷檔案起始日期") = att4DocDV(0).Item(strCaseFN)
                    att4CaseDt.Rows(intD).Item("案卷檔案迄止日期") = att4DocDV(att4DocDV.Count - 1).Item(strCaseFN)
                End If
            End If

        Next
    End Sub

    Private Sub CastAtt7Dt()
        ' Acts only on Att3, where each ROW also produced a case row. It first cuts each case key
        ' down to one case row, then sets the case date range from its documents.
        If DTDType <> EnumModule.MetaDataDTDFormat.Att3 Then
            Exit Sub
        End If

        Dim Att3CaseDtTmp As DataTable
        Dim Att3DocDV As DataView
        Const strDocFN As String = "文件產生日期"

        Att3CaseDtTmp = m_DataSet.Tables("附件七_案卷_暫時")

        Att3DocDV = New DataView(m_DataSet.Tables("附件七_案件_暫時"))
        '重複的案卷資料刪除
        For i As Integer = 0 To Att3DocDV.Count - 1
            ' Filters the temporary case rows by the key of each document in turn, so keys that
            ' occur only in case rows are never reduced.
            Att3CaseDtTmp.DefaultView.RowFilter = "年度號='" & Att3DocDV(i).Item("年度號") & "' and 分類號='" & Att3DocDV(i).Item("分類號") & "'  and 案次號='" & Att3DocDV(i).Item("案次號") & "'"
            ' Deletes from the last view index down to 1, keeping the first row; going backwards
            ' keeps the remaining indexes valid while the view shrinks.
            If Att3CaseDtTmp.DefaultView.Count > 1 Then
                For j As Integer = Att3CaseDtTmp.DefaultView.Count - 1 To 1 Step -1
                    Att3CaseDtTmp.DefaultView(j).Delete()
                Next
            End If
        Next
        ' Commits the deletions so the index loop below sees only the kept rows.
        Att3CaseDtTmp.AcceptChanges()

        ' With documents sorted by date within a key, the first and last filtered rows give the
        ' earliest and latest dates.
        Att3DocDV.Sort = "年度號 , 分類號 , 案次號 , " & strDocFN
        For intD As Integer = 0 To Att3CaseDtTmp.Rows.Count - 1
            '增加卷數和複製檔案
            Att3DocDV.RowFilter = "年度號='" & Att3CaseDtTmp.Rows(intD).Item("年度號") & "' and 分類號='" & Att3CaseDtTmp.Rows(intD).Item("分類號") & "'  and 案次號='" & Att3CaseDtTmp.Rows(intD).Item("案次號") & "'"
            ' Case rows with no matching document keep whatever dates they were read with.
            If Att3DocDV.Count > 0 Then
                Att3CaseDtTmp.Rows(intD).Item("案卷檔案起始日期") = Att3DocDV(0).Item(strDocFN)
                Att3CaseDtTmp.Rows(intD).Item("案卷檔案迄止日期") = Att3DocDV(Att3DocDV.Count - 1).Item(strDocFN)
            End If
        Next
    End Sub

    Private Sub MergeTmpDT()
        ' Copies the temporary rows into the final 附件七 tables. Rows that break a not-null rule go
        ' to the 錯誤 tables, together with the rest of their case, and the temporary tables are
        ' removed at the end. Any other exception stops the step and is shown in a message box.
        Dim srcCaseDT As DataTable
        Dim srcDocDT As DataTable
        Dim srcCaseDR As DataRow
        Dim srcDocDR As DataRow
        Dim destCaseDR As DataRow
        srcCaseDT = m_DataSet.Tables("附件七_案卷_暫時")
        srcDocDT = m_DataSet.Tables("附件七_案件_暫時")

        Try
            ' Totals are taken before any row is moved, so they include rows that later land in
            ' the error tables.
            AllCaseAmount = srcCaseDT.Rows.Count
            AllDocAmount = srcDocDT.Rows.Count

            If srcCaseDT.Rows.Count > 0 Then
                For intA As Integer = 0 To srcCaseDT.Rows.Count - 1
                    Try
                        srcCaseDR = srcCaseDT.Rows(intA)
                        ' Att3 and Att4 sources always take the configured default start date,
                        ' whatever the file held.
                        If DTDType = EnumModule.MetaDataDTDFormat.Att3 Or DTDType = EnumModule.MetaDataDTDFormat.Att4 Then
                            srcCaseDR("分類號啟用日期") = m_DefaultStartDate
                        End If

                        destCaseDR = m_DataSet.Tables("附件七_案卷").NewRow
                        ' Columns are copied by position, so the temporary and final tables must
                        ' list their columns in the same order.
                        For intC As Integer = 0 To srcCaseDR.Table.Columns.Count - 1
                            ' Blank text in a column that disallows nulls is written as Nothing
                            ' instead of an empty string. A row rejected for a missing required
                            ' value raises NoNullAllowedException, which the handler below
                            ' catches.
                            If Not m_DataSet.Tables("附件七_案卷").Columns(intC).AllowDBNull Then
                                If srcCaseDR(intC).ToString.Equals(String.Empty) Then
                                    destCaseDR(intC) = Nothing
                                Else
                                    destCaseDR(intC) = srcCaseDR(intC)
                                End If
                            Else
                                destCaseDR(intC) = srcCaseDR(intC)
                            End If
                        Next

                        m_DataSet.Tables("附件七_案卷").Rows.Add(destCaseDR)

                    Catch notnullexp As Data.NoNullAllowedException

                        ' The whole source row is copied by position into the case error table, so
                        ' the documents of this key can be routed there too.
                        Dim casedr As DataRow
                        casedr = m_DataSet.Tables("附件七_案卷_錯誤").NewRow
                        For intB As Integer = 0 To casedr.Table.Columns.Count - 1
                            casedr(intB) = srcCaseDR(intB)
                        Next
                        m_DataSet.Tables("附件七_案卷_錯誤").Rows.Add(casedr)

                    End Try

                Next
            End If

            If srcDocDT.Rows.Count > 0 Then
                For intC As Integer = 0 To srcDocDT.Rows.Count - 1
                    Try
                        srcDocDR = srcDocDT.Rows(intC)
                        If DTDType = EnumModule.MetaDataDTDFormat.Att3 Or DTDType = EnumModule.MetaDataDTDFormat.Att4 Then
                            srcDocDR("分類號啟用日期") = m_DefaultStartDate
                        End If

                        '增加卷數和複製檔案
                        m_DataSet.Tables("附件七_案卷_錯誤").DefaultView.RowFilter = "年度號='" & srcDocDT.Rows(intC).Item("年度號") & "' and 分類號='" & srcDocDT.Rows(intC).Item("分類號") & "'  and 案次號='" & srcDocDT.Rows(intC).Item("案次號") & "'"
                        ' If the document's case is already in the error table, the document goes
                        ' to the document error table instead of the final one.
                        If m_DataSet.Tables("附件七_案卷_錯誤").DefaultView.Count > 0 Then
                            ' The filter is cleared so later readers of the error table's default
                            ' view see all its rows.
                            m_DataSet.Tables("附件七_案卷_錯誤").DefaultView.RowFilter = ""
                            Dim docdr As DataRow
                            docdr = m_DataSet.Tables("附件七_案件_錯誤").NewRow
                            For intB As Integer = 0 To docdr.Table.Columns.Count - 1
                                docdr(intB) = srcDocDR(intB)
                            Next
                            m_DataSet.Tables("附件七_案件_錯誤").Rows.Add(docdr)
                        Else
                            destCaseDR = m_DataSet.Tables("附件七_案件").NewRow
                            ' This loop runs over the destination table's column count, again
                            ' matching columns by position.
                            For intG As Integer = 0 To destCaseDR.Table.Columns.Count - 1
                                If Not m_DataSet.Tables("附件七_案件").Columns(intG).AllowDBNull Then
                                    If srcDocDR(intG).ToString.Equals(String.Empty) Then
                                        destCaseDR(intG) = Nothing
                                    Else
                                        destCaseDR(intG) = srcDocDR(intG)
                                    End If
                                Else
                                    destCaseDR(intG) = srcDocDR(intG)
                                End If
                            Next
                            m_DataSet.Tables("附件七_案件").Rows.Add(destCaseDR)
                        End If
                    Catch notnullexp As Data.NoNullAllowedException
                        ' A document that breaks a not-null rule takes its whole case with it: the
                        ' first matching case row is copied from the final table to the error
                        ' table and then deleted there.
                        m_DataSet.Tables("附件七_案卷").DefaultView.RowFilter = "年度號='" & srcDocDR("年度號") & "' and 分類號='" & srcDocDR("分類號") & "'  and 案次號='" & srcDocDR("案次號") & "'"

                        If m_DataSet.Tables("附件七_案卷").DefaultView.Count > 0 Then
                            Dim tmpdestDocDR As DataRow
                            tmpdestDocDR = m_DataSet.Tables("附件七_案卷_錯誤").NewRow
                            For intB As Integer = 0 To tmpdestDocDR.Table.Columns.Count - 1
                                tmpdestDocDR(intB) = m_DataSet.Tables("附件七_案卷").DefaultView(0)(intB)
                            Next
                            m_DataSet.Tables("附件七_案卷_錯誤").Rows.Add(tmpdestDocDR)
                            m_DataSet.Tables("附件七_案卷").DefaultView(0).Delete()
                            m_DataSet.Tables("附件七_案卷").DefaultView.RowFilter = ""
                        End If

                        ' Sibling documents of the same key that were already stored are copied to
                        ' the error table first and then deleted from the final table, working
                        ' backwards because the filtered view shrinks with each delete.
                        m_DataSet.Tables("附件七_案件").DefaultView.RowFilter = "年度號='" & srcDocDR("年度號") & "' and 分類號='" & srcDocDR("分類號") & "'  and 案次號='" & srcDocDR("案次號") & "'"
                        For intD As Integer = 0 To m_DataSet.Tables("附件七_案件").DefaultView.Count - 1
                            Dim tmpdestDocDR As DataRow
                            tmpdestDocDR = m_DataSet.Tables("附件七_案件_錯誤").NewRow
                            For intE As Integer = 0 To tmpdestDocDR.Table.Columns.Count - 1
                                tmpdestDocDR(intE) = m_DataSet.Tables("附件七_案件").DefaultView(intD)(intE)
                            Next
                            m_DataSet.Tables("附件七_案件_錯誤").Rows.Add(tmpdestDocDR)
                        Next

                        For intD As Integer = m_DataSet.Tables("附件七_案件").DefaultView.Count - 1 To 0 Step -1
                            m_DataSet.Tables("附件七_案件").DefaultView(intD).Delete()
                        Next

                        ' The failing document itself is then added to the document error table.
                        Dim tmpdestCaseDR As DataRow
                        tmpdestCaseDR = m_DataSet.Tables("附件七_案件_錯誤").NewRow
                        For intF As Integer = 0 To tmpdestCaseDR.Table.Columns.Count - 1
                            tmpdestCaseDR(intF) = srcDocDR(intF)
                        Next
                        m_DataSet.Tables("附件七_案件_錯誤").Rows.Add(tmpdestCaseDR)
                    End Try
                Next
            End If

            ' Counted before the pruning below, so cases removed there are still included in
            ' InCorrectCaseAmount.
            InCorrectCaseAmount = m_DataSet.Tables("附件七_案卷_錯誤").Rows.Count
            InCorrectDocAmount = m_DataSet.Tables("附件七_案件_錯誤").Rows.Count

            ' Goes backwards because rows are deleted. A case in the error table with no error
            ' documents is dropped and logged, so only cases that have documents to review remain.
            For intA As Integer = m_DataSet.Tables("附件七_案卷_錯誤").Rows.Count - 1 To 0 Step -1
                m_DataSet.Tables("附件七_案件_錯誤").DefaultView.RowFilter = "年度號='" & m_DataSet.Tables("附件七_案卷_錯誤").Rows(intA).Item("年度號") & "' and 分類號='" & m_DataSet.Tables("附件七_案卷_錯誤").Rows(intA).Item("分類號") & "'  and 案次號='" & m_DataSet.Tables("附件七_案卷_錯誤").Rows(intA).Item("案次號") & "'"
                If m_DataSet.Tables("附件七_案件_錯誤").DefaultView.Count = 0 Then
                    Log.AddLog("附件七_案卷資料並未有符合的案件資料存在，因此系統自動移除案卷資料(" &
                    "年度號='" & m_DataSet.Tables("附件七_案卷_錯誤").Rows(intA).Item("年度號") & "' , 分類號='" & m_DataSet.Tables("附件七_案卷_錯誤").Rows(intA).Item("分類號") & "'  , 案次號='" & m_DataSet.Tables("附件七_案卷_錯誤").Rows(intA).Item("案次號") & "'" & ")。")
                    m_DataSet.Tables("附件七_案卷_錯誤").Rows(intA).Delete()
                End If
            Next

            ' The temporary tables are removed, so any further reader call needs a DataSet rebuilt
            ' by CreateDtdDS.
            m_DataSet.Tables.Remove(srcCaseDT)
            m_DataSet.Tables.Remove(srcDocDT)

        Catch exp As Exception
            MsgBox(exp.Message, MsgBoxStyle.Critical, "提示訊息")
        End Try

    End Sub

    ''' <summary>
    ''' Copies the final 附件七 rows into the 附件四 tables by column name and adds the organisation
    ''' codes. For each document that has a 附件四 case it computes the expected image count and calls
    ''' CheckDigitFileFolder to fill the check table. It then removes three columns from 附件七_案件 and
    ''' runs CastAtt4Dt. arg卷次號 fills documents that have no 卷次號.
    ''' </summary>
    Public Sub TransferDataFromAtt7ToAtt4(ByVal arg卷次號 As String)
        Dim srcCaseDT As DataTable
        Dim srcDocDT As DataTable
        Dim srcCaseDR As DataRow
        Dim srcDocDR As DataRow
        Dim CaseKeyArr As New ArrayList
        ' The initial value is replaced by "文件產生日期" before it is first used.
        Dim strCaseFN As String = "電子檔案產生日期"
        Dim destCaseDR As DataRow
        Dim DocNo As String = ""
        Dim AttCount As Integer = 0
        ' These columns are removed from 附件七_案件 after the transfer; Columns.Remove throws when a
        ' name is absent, and the outer handler then shows a message box and CastAtt4Dt does not
        ' run.
        Dim RemoveCol() As String = {"電子檔案名稱", "電子檔案產生日期", "電子檔案確認日期"}

        srcCaseDT = m_DataSet.Tables("附件七_案卷")
        srcDocDT = m_DataSet.Tables("附件七_案件")

        Try
            If srcCaseDT.Rows.Count > 0 Then
                For intA As Integer = 0 To srcCaseDT.Rows.Count - 1
                    Try
                        srcCaseDR = srcCaseDT.Rows(intA)
                        destCaseDR = m_DataSet.Tables("附件四_案卷").NewRow
                        ' Each source column is matched to a destination column by name; 附件四
                        ' columns with no counterpart keep their defaults, and extra source
                        ' columns are ignored.
                        For intD As Integer = 0 To srcCaseDR.Table.Columns.Count - 1
                            For intE As Integer = 0 To destCaseDR.Table.Columns.Count - 1
                                If srcCaseDR.Table.Columns(intD).ColumnName = destCaseDR.Table.Columns(intE).ColumnName Then
                                    destCaseDR(intE) = srcCaseDR(intD)
                                    Exit For
                                End If
                            Next
                        Next
                        ' Organisation fields are always overwritten; the transferring agency code
                        ' is the source organisation's code.
                        destCaseDR("機關代碼") = m_SourceOrgno
                        destCaseDR("檔案產生及管有機關") = m_SourceOrgName
                        destCaseDR("接管機關代碼") = m_DestinationOrgno
                        destCaseDR("移交機關代碼") = m_SourceOrgno
                        m_DataSet.Tables("附件四_案卷").Rows.Add(destCaseDR)
                    Catch notnullexp As Data.NoNullAllowedException
                        ' A case rejected for a null value is only logged, and its documents are
                        ' then skipped because no 附件四 case is found for them.
                        Log.AddLog("移轉詮釋資料(案卷)發生錯誤：" & notnullexp.Message)
                    End Try
                Next
            End If

            If srcDocDT.Rows.Count > 0 Then
                For intA As Integer = 0 To srcDocDT.Rows.Count - 1
                    Try
                        srcDocDR = srcDocDT.Rows(intA)
                        '增加卷數和複製檔案
                        m_DataSet.Tables("附件四_案卷").DefaultView.RowFilter = "年度號='" & srcDocDT.Rows(intA).Item("年度號") & "' and 分類號='" & srcDocDT.Rows(intA).Item("分類號") & "'  and 案次號='" & srcDocDT.Rows(intA).Item("案次號") & "'"
                        ' Documents without a 附件四 case are skipped without a log entry.
                        If m_DataSet.Tables("附件四_案卷").DefaultView.Count > 0 Then
                            destCaseDR = m_DataSet.Tables("附件四_案件").NewRow

                            For intD As Integer = 0 To srcDocDR.Table.Columns.Count - 1
                                For intE As Integer = 0 To destCaseDR.Table.Columns.Count - 1
                                    If srcDocDR.Table.Columns(intD).ColumnName = destCaseDR.Table.Columns(intE).ColumnName Then
                                        destCaseDR(intE) = srcDocDR(intD)
                                        Exit For
                                    End If
                                Next
                            Next
                            '加入一個arg卷次號的情況是Att7->Att4，所以需要附上arg卷次號。
                            If IsDBNull(destCaseDR("卷次號")) Then
                                destCaseDR("卷次號") = arg卷次號
                            End If
                            ' The organisation codes use the same values as the case rows, so case
                            ' and document always agree.
                            destCaseDR("機關代碼") = m_SourceOrgno
                            destCaseDR("接管機關代碼") = m_DestinationOrgno
                            destCaseDR("移交機關代碼") = m_SourceOrgno
                            ' "999" marks a document with no electronic file name;
                            ' CheckDigitFileFolder replaces it with the derived name.
                            If IsDBNull(destCaseDR("電子檔案名稱")) Then
                                destCaseDR("電子檔案名稱") = "999"
                            Else
                                If destCaseDR("電子檔案名稱").ToString = "" Then
                                    destCaseDR("電子檔案名稱") = "999"
                                End If
                            End If
                            ' A blank document date is taken again from the 附件七 source row.
                            strCaseFN = "文件產生日期"
                            destCaseDR("檔案類別") = m_FileType
                            If IsDBNull(destCaseDR(strCaseFN)) Then
                                destCaseDR(strCaseFN) = srcDocDR("文件產生日期")
                            Else
                                If destCaseDR(strCaseFN).ToString = "" Then
                                    destCaseDR(strCaseFN) = srcDocDR("文件產生日期")
                                End If

                            End If
                            ' A blank confirmation date defaults to the document date.
                            If IsDBNull(destCaseDR("電子檔案確認日期")) Then
                                destCaseDR("電子檔案確認日期") = srcDocDR("文件產生日期")
                            Else
                                If destCaseDR("電子檔案確認日期").ToString = "" Then
                                    destCaseDR("電子檔案確認日期") = srcDocDR("文件產生日期")
                                End If

                            End If
                            m_DataSet.Tables("附件四_案件").Rows.Add(destCaseDR)
                            ' The expected TIFF count is MainFileNumber plus every AttFileNumber
                            ' for this key. For example, a main count of 5 and attachments of 2
                            ' and 3 expect 10 files in the folder.
                            DocNo = destCaseDR("年度號") & destCaseDR("分類號") & destCaseDR("案次號") & destCaseDR("卷次號") & destCaseDR("目次號")
                            m_DataSet.Tables("案件本文檔案").DefaultView.RowFilter = "DocNo='" & DocNo & "'"
                            If m_DataSet.Tables("案件本文檔案").DefaultView.Count > 0 Then
                                AttCount = m_DataSet.Tables("案件本文檔案").DefaultView(0).Item("MainFileNumber")
                            End If
                            m_DataSet.Tables("案件附件檔案").DefaultView.RowFilter = "DocNo='" & DocNo & "'"
                            For intU As Integer = 0 To m_DataSet.Tables("案件附件檔案").DefaultView.Count - 1
                                AttCount += m_DataSet.Tables("案件附件檔案").DefaultView(intU).Item("AttFileNumber")
                            Next
                            ' The check row written here is what RemoveInconsistentDigitFileRecord
                            ' and GenrateAtt4XMLFile later filter on.
                            CheckDigitFileFolder(destCaseDR, AttCount)
                        End If
                    Catch notnullexp As Data.NoNullAllowedException
                        Log.AddLog("移轉詮釋資料(案件)發生錯誤：" & notnullexp.Message)
                    End Try
                Next
                ' The filter is cleared so later readers of the case table's default view see all
                ' rows.
                m_DataSet.Tables("附件四_案卷").DefaultView.RowFilter = ""
            End If
            For Each strElement As String In RemoveCol
                srcDocDT.Columns.Remove(strElement)
            Next

            ' Runs after every 附件四 document exists, so each case can take its dates from its
            ' documents.
            CastAtt4Dt()
        Catch exp As Exception
            MsgBox(exp.Message, MsgBoxStyle.Critical, "提示訊息")
        End Try

    End Sub

    '把案卷和案件的資料表錯誤資料併回正確資料表
    Public Sub MergeErrorDT(ByRef argDS As DataSet)
        ' Copies every error row back into the final 附件七 tables by column position, then empties
        ' both error tables and zeroes the incorrect counters. The error tables must list their
        ' columns in the same order as the final ones.
        Try
            If argDS.Tables("附件七_案卷_錯誤").Rows.Count > 0 Then
                Dim destCaseDR As DataRow
                For intA As Integer = 0 To argDS.Tables("附件七_案卷_錯誤").Rows.Count - 1
                    destCaseDR = argDS.Tables("附件七_案卷_錯誤").Rows(intA)
                    Dim srcCaseDR As DataRow
                    srcCaseDR = argDS.Tables("附件七_案卷").NewRow
                    ' This loop runs over the error table's columns, so the final case table needs
                    ' at least that many in the same positions.
                    For intD As Integer = 0 To destCaseDR.Table.Columns.Count - 1
                        srcCaseDR(intD) = destCaseDR(intD)
                    Next
                    argDS.Tables("附件七_案卷").Rows.Add(srcCaseDR)
                Next
            End If

            If argDS.Tables("附件七_案件_錯誤").Rows.Count > 0 Then
                Dim destDocDR As DataRow
                For intA As Integer = 0 To argDS.Tables("附件七_案件_錯誤").Rows.Count - 1
                    destDocDR = argDS.Tables("附件七_案件_錯誤").Rows(intA)
                    Dim srcDocDR As DataRow
                    srcDocDR = argDS.Tables("附件七_案件").NewRow
                    ' Here the loop runs over the final document table's columns.
                    For intD As Integer = 0 To srcDocDR.Table.Columns.Count - 1
                        srcDocDR(intD) = destDocDR(intD)
                    Next
                    argDS.Tables("附件七_案件").Rows.Add(srcDocDR)
                Next
            End If

            ' The error rows were copied, not moved, so they are cleared only after both copies
            ' are done.
            argDS.Tables("附件七_案卷_錯誤").Rows.Clear()
            argDS.Tables("附件七_案件_錯誤").Rows.Clear()

            InCorrectCaseAmount = 0
            InCorrectDocAmount = 0

        Catch exp As Exception
            MsgBox(exp.Message, MsgBoxStyle.Critical, "提示訊息")
        End Try
    End Sub

    '刪除案件影像檔數量不符的案件資料
    Public Sub RemoveInconsistentDigitFileRecord(ByVal argDS As DataSet)
        ' Collects the case keys whose check rows show a count mismatch or no folder. It copies
        ' those cases and their documents into clones of the 附件七 tables and deletes the matching
        ' 附件四檢核完成 rows, then offers to save the copies as CSV. The 附件七 rows themselves stay in
        ' their tables.
        Dim tmpDr As DataRow
        Dim att4CompleteTable As DataTable = argDS.Tables("附件四檢核完成")
        Dim CaseDR As DataRowView
        Dim DocDR As DataRowView
        Dim CaseDC As DataColumnCollection
        Dim DocDC As DataColumnCollection
        Dim newCase As DataRow
        Dim newDoc As DataRow
        Dim newCaseTable As DataTable
        Dim newDocTable As DataTable
        Dim CSVPath As String
        Dim tmpFlag As Boolean = True
        ' One dialog is reused for both exports; each save can be cancelled on its own.
        Dim CSV As SaveFileDialog = New SaveFileDialog
        Dim ErrorCaseList As New ArrayList

        CaseDC = argDS.Tables("附件七_案卷").Columns
        DocDC = argDS.Tables("附件七_案件").Columns
        ' Clone copies the column layout without rows, so the exported rows keep the original
        ' column order.
        newCaseTable = argDS.Tables("附件七_案卷").Clone
        newDocTable = argDS.Tables("附件七_案件").Clone

        Try
            ' Selects check rows whose real and declared TIFF counts differ or whose folder path
            ' is empty.
            att4CompleteTable.DefaultView.RowFilter = "RealDigitFileNumber <> PaperDigitFileNumber  or DigitFileFlderPath=''"

            For intA As Integer = 0 To att4CompleteTable.DefaultView.Count - 1
                DocDR = att4CompleteTable.DefaultView(intA)
                Dim DocKey As New DocInfo
                DocKey.年度號 = DocDR("年度號")
                DocKey.分類號 = DocDR("分類號")
                DocKey.案次號 = DocDR("案次號")
                ' Keys are gathered first so that a case with many bad documents is exported only
                ' once, provided DocInfo's Equals treats equal keys as equal.
                If Not ErrorCaseList.Contains(DocKey) Then
                    ErrorCaseList.Add(DocKey)
                End If

            Next

            For intC As Integer = 0 To ErrorCaseList.Count - 1
                Dim EDK As DocInfo = ErrorCaseList(intC)
                argDS.Tables("附件七_案卷").DefaultView.RowFilter = "年度號='" & EDK.年度號 & "' and 分類號='" & EDK.分類號 & "'  and 案次號='" & EDK.案次號 & "'"
                ' Only the first case row of a key is exported.
                If argDS.Tables("附件七_案卷").DefaultView.Count > 0 Then
                    CaseDR = argDS.Tables("附件七_案卷").DefaultView(0)
                    newCase = newCaseTable.NewRow
                    For intB As Integer = 0 To CaseDR.DataView.Table.Columns.Count - 1
                        newCase(intB) = CaseDR(intB)
                    Next
                    newCaseTable.Rows.Add(newCase)
                End If

                argDS.Tables("附件七_案件").DefaultView.RowFilter = "年度號='" & EDK.年度號 & "' and 分類號='" & EDK.分類號 & "'  and 案次號='" & EDK.案次號 & "'"
                For intR As Integer = 0 To argDS.Tables("附件七_案件").DefaultView.Count - 1
                    DocDR = argDS.Tables("附件七_案件").DefaultView(intR)
                    newDoc = newDocTable.NewRow
                    For intD As Integer = 0 To DocDR.DataView.Table.Columns.Count - 1
                        newDoc(intD) = DocDR(intD)
                    Next
                    newDocTable.Rows.Add(newDoc)
                Next

                att4CompleteTable.DefaultView.RowFilter = "年度號='" & EDK.年度號 & "' and 分類號='" & EDK.分類號 & "'  and 案次號='" & EDK.案次號 & "'"

                ' Every check row of the key is deleted, good ones included, so GenrateAtt4XMLFile
                ' finds no folder for any document of that case and counts each one as
                ' inconsistent.
                For intB As Integer = att4CompleteTable.DefaultView.Count - 1 To 0 Step -1
                    Log.AddLog("移除影像檔數量不一致的案件資料，公文號(" & att4CompleteTable.DefaultView(intB)("DocNo") & ")")
                    att4CompleteTable.DefaultView(intB).Delete()
                Next
                ' Commits the deletions so the removed rows no longer appear in later filters.
                att4CompleteTable.AcceptChanges()

            Next

            If Not IsNothing(newCaseTable) Then
                ' GenrateAtt4XMLFile later assigns this counter outright, replacing this sum when
                ' it runs afterwards.
                InconsistentCaseAmount += newCaseTable.Rows.Count
                If newCaseTable.Rows.Count > 0 Then
                    '開啟視窗存csv檔案
                    CSV.Title = "附件七(案卷)影像檔數量不相符的資料存檔"
                    CSV.Filter = "CSV files (*.CSV)|*.CSV"
                    ' Cancelling the dialog saves nothing and shows no message.
                    If CSV.ShowDialog = Windows.Forms.DialogResult.OK Then
                        CSVPath = CSV.FileName
                        ' The column collection of the original table is passed so the CSV columns
                        ' follow its layout.
                        tmpFlag = PublicFunctions.SaveFileToCSV(CSVPath, newCaseTable, CaseDC)
                        If Not tmpFlag Then
                            MsgBox("附件七(案卷)影像檔數量不相符的資料存檔失敗", MsgBoxStyle.Critical, "提示訊息")
                        Else

                        End If
                    End If
                End If
            End If

            If Not IsNothing(newDocTable) Then
                If newDocTable.Rows.Count > 0 Then
                    CSV.Title = "附件七(案件)影像檔數量不相符的資料存檔"
                    CSV.Filter = "CSV files (*.CSV)|*.CSV"
                    If CSV.ShowDialog = Windows.Forms.DialogResult.OK Then
                        CSVPath = CSV.FileName
                        tmpFlag = PublicFunctions.SaveFileToCSV(CSVPath, newDocTable, DocDC)
                        If Not tmpFlag Then
                            MsgBox("附件七(案件)影像檔數量不相符的資料存檔失敗", MsgBoxStyle.Critical, "提示訊息")
                        Else

                        End If
                    End If
                End If
            End If

        Catch exp As Exception
            ' An exception stops the step, so keys after the failing one are neither exported nor
            ' removed from the check table.
            Log.AddLog("移除影像檔數量不一致的案件資料發生錯誤：" & exp.Message)

        End Try

    End Sub

    ''' <summary>
    ''' For each 附件四 document, derives the document number in the same way as CheckDigitFileFolder
    ''' and looks for a check row with that number and a folder. It then writes
    ''' "&lt;folder&gt;\&lt;number&gt;Desc.xml" from the document and its case, e.g.
    ''' C:\img\1050101312\1050101312Desc.xml, and records that path in Att4Path. Documents without a
    ''' folder are counted as inconsistent, and cases are counted by distinct key.
    ''' </summary>
    Public Sub GenrateAtt4XMLFile(ByVal argDS As DataSet)
        Dim att4CompleteTable As DataTable = argDS.Tables("附件四檢核完成")
        Dim CaseDR As DataRowView
        Dim DocDR As DataRow
        Dim CaseDC As DataColumnCollection = argDS.Tables("附件四_案卷").Columns
        Dim DocDC As DataColumnCollection = argDS.Tables("附件四_案件").Columns
        Dim strDocNo As String = ""
        Dim strDigitFileFolderPath As String = ""
        Dim strXMLfilePath As String = ""
        Dim tmpKey As DocInfo
        Dim CorrectCaseKeyArr As New ArrayList
        Dim ErrorCaseKeyArr As New ArrayList

        Try
            For intA As Integer = 0 To argDS.Tables("附件四_案件").Rows.Count - 1
                DocDR = argDS.Tables("附件四_案件").Rows(intA)
                strDocNo = ""
                ' This must stay in step with CheckDigitFileFolder, because the check rows were
                ' keyed with numbers derived the same way.
                Select Case MappingRule
                    Case EnumModule.DigitFileFolderMappingRule.FollowDocNo
                        If Not IsDBNull(DocDR("收文字號")) Then
                            strDocNo = PublicFunctions.DeleteChinese(DocDR("收文字號"))

                        ElseIf Not IsDBNull(DocDR("發文字號")) Then
                            strDocNo = PublicFunctions.DeleteChinese(DocDR("發文字號"))
                        End If
                    Case EnumModule.DigitFileFolderMappingRule.FollowFileNo
                        strDocNo = DocDR("年度號") & DocDR("分類號") & DocDR("案次號") & DocDR("卷次號") & DocDR("目次號")
                    Case EnumModule.DigitFileFolderMappingRule.FollowUserDefined
                        If Not IsDBNull(DocDR("收文字號")) Then
                            strDocNo = PublicFunctions.DeleteChinese(DocDR("收文字號"))
                        ElseIf Not IsDBNull(DocDR("發文字號")) Then
                            strDocNo = PublicFunctions.DeleteChinese(DocDR("發文字號"))
                        End If
                        If Not m_MappingResult.Contains(strDocNo) Then
                            strDocNo = ""
                        End If
                    Case Else
                End Select

                ' A blank number never pairs with a non-empty path in the check rows, so documents
                ' without a usable number fall to the Else branch.
                att4CompleteTable.DefaultView.RowFilter = "DocNo='" & strDocNo & "' and DigitFileFlderPath <>'' "

                If att4CompleteTable.DefaultView.Count > 0 Then

                    argDS.Tables("附件四_案卷").DefaultView.RowFilter = "年度號='" & DocDR("年度號") & "' and 分類號='" & DocDR("分類號") & "'  and 案次號='" & DocDR("案次號") & "'"
                    ' A document whose case row is absent gets no XML file and is counted as
                    ' neither correct nor inconsistent.
                    If argDS.Tables("附件四_案卷").DefaultView.Count > 0 Then
                        tmpKey = New DocInfo
                        tmpKey.年度號 = DocDR("年度號")
                        tmpKey.分類號 = DocDR("分類號")
                        tmpKey.案次號 = DocDR("案次號")
                        If Not CorrectCaseKeyArr.Contains(tmpKey) Then
                            CorrectCaseKeyArr.Add(tmpKey)
                        End If

                        CaseDR = argDS.Tables("附件四_案卷").DefaultView(0)
                        ' When several check rows share a number, the first one's folder is used.
                        strDigitFileFolderPath = att4CompleteTable.DefaultView(0)("DigitFileFlderPath")
                        strXMLfilePath = strDigitFileFolderPath & "\" & strDocNo & "Desc.xml"
                        ' CorrectDocAmount and Att4Path change only when the XML is written, but
                        ' the log line below is written in either case.
                        If XMLProcessor.GenrateAtt4XML_99(CaseDR, DocDR, CaseDC, DocDC, argDS.Tables("案件附件檔案"), strXMLfilePath) Then
                            att4CompleteTable.DefaultView(0)("Att4Path") = strXMLfilePath
                            CorrectDocAmount += 1
                        End If
                        Log.AddLog("產生公文號(" & strDocNo & ")的附件四詮釋資料XML檔案(" & strXMLfilePath & ")")
                    Else
                        Log.AddLog("公文號(" & strDocNo & ")的附件四_案卷資料不存在，故無法產生附件四詮釋資料XML檔案")
                    End If
                Else
                    ' Cases with any document lacking a folder are gathered as distinct keys for
                    ' the inconsistent-case count.
                    tmpKey = New DocInfo
                    tmpKey.年度號 = DocDR("年度號")
                    tmpKey.分類號 = DocDR("分類號")
                    tmpKey.案次號 = DocDR("案次號")
                    If Not ErrorCaseKeyArr.Contains(tmpKey) Then
                        ErrorCaseKeyArr.Add(tmpKey)
                    End If
                    InconsistentDocAmount += 1
                    Log.AddLog("公文號(" & strDocNo & ")的影像檔資料夾不存在，故不產生附件四詮釋資料XML檔案")
                End If
            Next

            ' These assignments replace the earlier values, including what
            ' RemoveInconsistentDigitFileRecord added to InconsistentCaseAmount.
            InconsistentCaseAmount = ErrorCaseKeyArr.Count
            CorrectCaseAmount = CorrectCaseKeyArr.Count
        Catch exp As Exception
            ' An exception stops generation for the remaining documents, and the case counters
            ' above are not updated.
            Log.AddLog("產生公文號(" & strDocNo & ")的附件四詮釋資料XML檔案發生錯誤：" & exp.Message)

        End Try

    End Sub
End Class
