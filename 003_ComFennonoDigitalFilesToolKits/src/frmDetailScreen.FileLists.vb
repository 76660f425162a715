' Gathers the files a package XML refers to and runs the sampling step of the verification screen.
' CheckFileList and CheckFileVersion each load a package XML and resolve the file names it lists
' against the package's folder. For each file found, GetFileVersion builds a FileDetail, and a
' parallel name list drops repeated names. btnSampling_Click filters EnvelopeDT, picks packages by
' count or percentage over all years or per year, and fills SamplingDT, which SetDgSampleColume
' lays out in dgSample. btnViewDigitContent_Click then reads SamplingDT, so sampling must run
' before a sample can be opened.
Imports System.IO
Imports System.Xml
Imports System.Data
Imports Com.Fennono.DigitalFilesToolKits.Entity
Imports System.Security.Cryptography
Imports Com.Fennono.DigitalFilesToolKits.Entity.EnumModule
Imports Com.Fennono.DigitalFilesToolKits.Entity.VerifyInfo
Partial Public Class frmDetailScreen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns an ArrayList of FileDetail for listed files that exist beside the package XML. The
    ''' text of 封裝檔資訊 picks which nodes are read. The exact text 電子檔案 selects the attachments of
    ''' each 簽核點定義. Any other text, or no such element, selects the entries under 歸檔掃描影像 and
    ''' 其它電子影音檔. Each detail gets argDocNo and the document year.
    ''' </summary>
    Private Function CheckFileList(ByVal argFilePath As String, ByVal argFileId As String, ByVal argDestYear As String, _
                                ByVal argKeepYear As String, ByVal argCreateYear As String, ByVal argDocNo As String) As ArrayList
        ' sendFiles holds the names already taken and runs parallel to sendFilesDetail. A name
        ' goes into both lists or neither, so Contains keeps names unique, compared
        ' case-sensitively.
        Dim sendFiles As New ArrayList
        Dim sendFilesDetail As New ArrayList

        Dim var_doc As New XmlDocument
        ' With no resolver, Load fetches no external DTD or entities. Load sits outside any Try,
        ' so an unparsable file throws out of the method.
        var_doc.XmlResolver = Nothing
        var_doc.Load(argFilePath)
        Dim DocYear As String = ""
        Try
            ' Only the first 年度號 anywhere in the document counts; with none, DocYear stays empty.
            Dim nodes_Year As XmlNodeList = var_doc.GetElementsByTagName("年度號")
            If nodes_Year.Count > 0 Then
                DocYear = nodes_Year.Item(0).InnerText
            Else
                DocYear = ""
            End If

        Catch ex As Exception
            DocYear = ""
        End Try
        Dim nodes_FileType As XmlNodeList = var_doc.GetElementsByTagName("封裝檔資訊")
        Dim EnveFileType As String = ""
        If nodes_FileType.Count > 0 Then
            EnveFileType = nodes_FileType(0).InnerText
        End If
        ' The comparison is exact, so whitespace around the element text sends the package to the
        ' audio and video branch.
        If EnveFileType = "電子檔案" Then
            ' Each 簽核點定義 is handled on its own. An exception outside the inner Try blocks skips
            ' the rest of that node's attachments but not the nodes after it.
            Dim AllFileNode As XmlNodeList = var_doc.SelectNodes("//簽核點定義")
            For i = 0 To AllFileNode.Count - 1
                Try
                    Dim AttachNodes As XmlNodeList = AllFileNode(i).SelectNodes(".//附件")
                    If AttachNodes.Count > 0 Then
                        For k = 0 To AttachNodes.Count - 1
                            Dim checkFileName As String = ""
                            ' Three attachment forms are tried in turn: 電子檔格式附件, then 文稿頁面檔格式附件,
                            ' then any descendant 頁面. Each reads its 原始檔序號 and looks up, only
                            ' inside the same 簽核點定義, the 電子檔案資訊 with that 原始檔序號, taking its 檔案名稱
                            ' text. A missing child, attribute or match throws, the exception is
                            ' swallowed, and IsError moves on to the next form.
                            Dim IsError As Boolean = True
                            Try
                                checkFileName = AllFileNode(i).SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" & AttachNodes(k).SelectSingleNode("電子檔格式附件").Attributes("原始檔序號").Value & """]").SelectSingleNode("檔案名稱").InnerText
                                IsError = False
                            Catch ex As Exception

                            End Try
                            If IsError Then
                                Try
                                    checkFileName = AllFileNode(i).SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" & AttachNodes(k).SelectSingleNode("文稿頁面檔格式附件").Attributes("原始檔序號").Value & """]").SelectSingleNode("檔案名稱").InnerText
                                    IsError = False
                                Catch ex As Exception

                                End Try

                            End If
                            ' The last form needs no flag: if it also fails, checkFileName stays
                            ' empty and the attachment is skipped below.
                            If IsError Then
                                Try
                                    checkFileName = AllFileNode(i).SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" & AttachNodes(k).SelectSingleNode(".//頁面").Attributes("原始檔序號").Value & """]").SelectSingleNode("檔案名稱").InnerText
                                Catch ex As Exception

                                End Try
                            End If
                            If checkFileName <> "" Then
                                ' Referenced files are resolved against the folder of the package
                                ' XML. argFilePath must contain a directory separator, or Substring(0, -1)
                                ' throws.
                                Dim theLastIndex_ As Integer = argFilePath.LastIndexOf(Path.DirectorySeparatorChar)
                                Dim theSignPath As String = argFilePath.Substring(0, theLastIndex_)

                                ' The check leaves exactly one backslash between folder and name;
                                ' e.g. C:\pkg\A.xml with 檔案名稱 a.pdf gives C:\pkg\a.pdf.
                                If Not theSignPath.EndsWith("\") Then theSignPath = theSignPath & "\"
                                Dim verifyItem As String = theSignPath & checkFileName
                                ' A name whose file is absent is dropped without notice.
                                If File.Exists(verifyItem) Then
                                    Dim ThisDetail As FileDetail = GetFileVersion(verifyItem)
                                    ThisDetail.FileName = checkFileName
                                    ThisDetail.DocNo = argDocNo
                                    ThisDetail.DocYear = DocYear
                                    ' FilePath keeps the name as written in the XML, not the
                                    ' resolved full path.
                                    ThisDetail.FilePath = checkFileName
                                    ' A file joins the result only when GetFileVersion gave it a
                                    ' nonblank Type, that is when its name has an extension, and
                                    ' no earlier entry has the same name.
                                    If ThisDetail.Type.Trim <> "" And Not sendFiles.Contains(ThisDetail.FileName) Then
                                        sendFilesDetail.Add(ThisDetail)
                                        sendFiles.Add(ThisDetail.FileName)
                                    End If
                                Else

                                End If

                            End If

                        Next
                    End If
                Catch ex As Exception

                End Try

            Next
        Else
            ' Here the folder is computed outside any Try, so a path without a separator throws
            ' out of the method.
            Dim theLastIndex_ As Integer = argFilePath.LastIndexOf(Path.DirectorySeparatorChar)
            Dim theSignPath As String = argFilePath.Substring(0, theLastIndex_)


            If Not theSignPath.EndsWith("\") Then theSignPath = theSignPath & "\"
            ' Each 檔案名稱 under a page group's 電子影音檔案資訊 is resolved against the package folder in
            ' the same way as attachments.
            Dim AllVideo As XmlNodeList = var_doc.SelectNodes("//歸檔掃描影像/頁面群組")
            For j = 0 To AllVideo.Count - 1
                Dim VideoNodes As XmlNodeList = AllVideo(j).SelectNodes("電子影音檔案資訊/檔案名稱")
                For k = 0 To VideoNodes.Count - 1
                    Dim verifyItemVideo As String = theSignPath & VideoNodes(k).InnerText
                    If File.Exists(verifyItemVideo) Then
                        Dim ThisDetail As FileDetail = GetFileVersion(verifyItemVideo)
                        ThisDetail.FileName = VideoNodes(k).InnerText
                        ThisDetail.DocNo = argDocNo
                        ThisDetail.FilePath = VideoNodes(k).InnerText
                        ThisDetail.DocYear = DocYear
                        If ThisDetail.Type.Trim <> "" And Not sendFiles.Contains(ThisDetail.FileName) Then
                            sendFilesDetail.Add(ThisDetail)
                            sendFiles.Add(ThisDetail.FileName)
                        End If
                    Else

                    End If
                Next
            Next

            ' The same steps repeat for the other audio and video groups; a name already taken
            ' from the scanned-image groups is not added again.
            AllVideo = var_doc.SelectNodes("//其它電子影音檔/影音檔群組")
            For j = 0 To AllVideo.Count - 1
                Dim VideoNodes As XmlNodeList = AllVideo(j).SelectNodes("電子影音檔案資訊/檔案名稱")
                For k = 0 To VideoNodes.Count - 1
                    Dim verifyItemVideo As String = theSignPath & VideoNodes(k).InnerText
                    If File.Exists(verifyItemVideo) Then
                        Dim ThisDetail As FileDetail = GetFileVersion(verifyItemVideo)
                        ThisDetail.FileName = VideoNodes(k).InnerText
                        ThisDetail.DocNo = argDocNo
                        ThisDetail.FilePath = VideoNodes(k).InnerText
                        ThisDetail.DocYear = DocYear
                        If ThisDetail.Type.Trim <> "" And Not sendFiles.Contains(ThisDetail.FileName) Then
                            sendFilesDetail.Add(ThisDetail)
                            sendFiles.Add(ThisDetail.FileName)
                        End If
                    Else

                    End If
                Next
            Next
        End If

        Return sendFilesDetail
    End Function
    ''' <summary>
    ''' Returns FileDetails for the files the package's Reference elements point to, followed by the
    ''' package itself. Unlike CheckFileList, every detail also gets the destroy, keep and create
    ''' years passed in. URIs starting with # point inside the document and are skipped.
    ''' </summary>
    Private Function CheckFileVersion(ByVal argFilePath As String, ByVal argFileId As String, ByVal argDestYear As String, _
                                ByVal argKeepYear As String, ByVal argCreateYear As String, ByVal argDocNo As String) As ArrayList

        Dim sendFiles As New ArrayList
        Dim sendFilesDetail As New ArrayList

        Dim var_doc As New XmlDocument
        var_doc.XmlResolver = Nothing
        var_doc.Load(argFilePath)
        Dim DocYear As String = ""

        Try
            Dim nodes_Year As XmlNodeList = var_doc.GetElementsByTagName("年度號")
            If nodes_Year.Count > 0 Then
                DocYear = nodes_Year.Item(0).InnerText
            Else
                DocYear = ""
            End If

        Catch ex As Exception
            DocYear = ""
        End Try


        ' GetElementsByTagName matches the qualified name, so only unprefixed elements named
        ' Reference are found. Each one needs a URI attribute; otherwise Attributes returns
        ' Nothing and the call throws out of the method.
        Dim nodes_Referce As XmlNodeList = var_doc.GetElementsByTagName("Reference")
        For i = 0 To nodes_Referce.Count - 1
            Dim theUri As String = nodes_Referce(i).Attributes("URI").Value.ToString
            If Not theUri.StartsWith("#") Then
                Dim theLastIndex_ As Integer = argFilePath.LastIndexOf(Path.DirectorySeparatorChar)
                Dim theSignPath As String = argFilePath.Substring(0, theLastIndex_)

                If Not theSignPath.EndsWith("\") Then theSignPath = theSignPath & "\"
                ' The URI is appended to the folder exactly as written, with no unescaping or
                ' slash conversion.
                Dim verifyItem As String = theSignPath & theUri
                If File.Exists(verifyItem) Then
                    Dim ThisDetail As FileDetail = GetFileVersion(verifyItem)
                    ThisDetail.FileName = theUri
                    ThisDetail.DestYear = argDestYear
                    ThisDetail.KeepYear = argKeepYear
                    ThisDetail.CreateYear = argCreateYear
                    ThisDetail.DocNo = argDocNo
                    ThisDetail.DocYear = DocYear
                    ThisDetail.FilePath = theUri
                    If ThisDetail.Type.Trim <> "" And Not sendFiles.Contains(ThisDetail.FileName) Then
                        sendFilesDetail.Add(ThisDetail)
                        sendFiles.Add(ThisDetail.FileName)
                    End If
                Else

                End If

            End If

        Next

        'C.xml
        If argFilePath.ToUpper.EndsWith("C.XML") Then
            ' For a package whose path ends in C.XML, in any letter case, every file directly in
            ' its folder is added, without subfolders. Here FilePath is the package path, not the
            ' file's own name. A file already taken from a Reference keeps its earlier entry.
            Dim folder As New DirectoryInfo(argFilePath.Substring(0, argFilePath.LastIndexOf(Path.DirectorySeparatorChar)))
            Dim filesArry2 As FileInfo() = folder.GetFiles()
            For Each fileX As FileInfo In filesArry2
                Dim ThisDetail As FileDetail = GetFileVersion(fileX.FullName)
                ThisDetail.FileName = fileX.Name
                ThisDetail.DestYear = argDestYear
                ThisDetail.KeepYear = argKeepYear
                ThisDetail.CreateYear = argCreateYear
                ThisDetail.DocNo = argDocNo
                ThisDetail.FilePath = argFilePath
                ThisDetail.DocYear = DocYear
                If ThisDetail.Type.Trim <> "" And Not sendFiles.Contains(ThisDetail.FileName) Then
                    sendFilesDetail.Add(ThisDetail)
                    sendFiles.Add(ThisDetail.FileName)
                End If
            Next

        End If

        ' The package file comes last. In the C.XML case the folder listing already holds its
        ' name, so this entry is dropped and the listing's entry stays.
        Dim tmpDetail As FileDetail = GetFileVersion(argFilePath)
        tmpDetail.FileName = System.IO.Path.GetFileName(argFilePath)
        tmpDetail.DestYear = argDestYear
        tmpDetail.KeepYear = argKeepYear
        tmpDetail.CreateYear = argCreateYear
        tmpDetail.DocNo = argDocNo
        tmpDetail.FilePath = argFilePath
        tmpDetail.DocYear = DocYear
        If tmpDetail.Type.Trim <> "" And Not sendFiles.Contains(tmpDetail.FileName) Then
            sendFilesDetail.Add(tmpDetail)
            sendFiles.Add(tmpDetail.FileName)
        End If

        Return sendFilesDetail
    End Function

    ''' <summary>
    ''' Builds a FileDetail whose Type is the extension in upper case without its dot, e.g.
    ''' report.pdf gives PDF, and whose Version is empty. FileInfo only parses the path, so a
    ''' missing file still gets a Type. A name with no extension leaves both fields at FileDetail's
    ''' defaults.
    ''' </summary>
    Private Function GetFileVersion(ByVal argFilePath As String) As FileDetail
        Dim _detail As New FileDetail
        Dim vI As New FileInfo(argFilePath)
        If vI.Extension.Trim <> "" Then
            Dim ext As String = vI.Extension.Substring(1).ToUpper

            _detail.Type = ext
            _detail.Version = ""

        End If

        Return _detail
    End Function


    ''' <summary>
    ''' Builds a slash-separated path to node by putting each ancestor's LocalName in front of
    ''' argPath, one level per recursive call. For
    ''' &lt;root&gt;&lt;a&gt;&lt;b/&gt;&lt;/a&gt;&lt;/root&gt;, GetPath("b", b) returns
    ''' #document/root/a/b, because the XmlDocument is the last parent and its LocalName is
    ''' #document. An attribute has no ParentNode, so argPath comes back unchanged.
    ''' </summary>
    Private Function GetPath(ByVal argPath As String, ByVal node As XmlNode) As String
        If node.ParentNode IsNot Nothing Then
            Return GetPath(node.ParentNode.LocalName & "/" & argPath, node.ParentNode)
        Else

            Return argPath
        End If

    End Function

    ''' <summary>
    ''' Draws a sample of packages from EnvelopeDT into SamplingDT. rbRtype11 asks for a fixed count
    ''' and rbRtype22 for a percentage. rbAll1 samples across all filtered rows; otherwise each
    ''' CreateYear is sampled on its own.
    ''' </summary>
    Private Sub btnSampling_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim quota As Integer = 0
        ' Only empty text is refused. Text of spaces passes, leaves quota at 0, and then every row
        ' is taken. Non-numeric text makes Convert.ToInt32 or Double.Parse throw further down.
        If rbRtype11.Checked And txNum1.Text = "" Then
            ShowWarnMsg("抽樣比例，筆數不可為空白!")
            Return
        End If

        If rbRtype22.Checked And txPercent1.Text = "" Then
            ShowWarnMsg("抽樣比例，百分比不可為空白!")
            Return
        End If

        Dim f1 As String
        Dim s As Integer
        Dim dr As DataRow
        Dim ss As New ArrayList
        Dim YearFilters As String
        If txYearS1.Text = "" Or txYearE1.Text = "" Then
            YearFilters = ""
        Else
            ' The bounds are quoted, so against a text CreateYear they compare by characters.
            ' Padding makes 98 into 098, which sorts before 100, where 98 would not. The padded
            ' value is also written back into the box.
            If txYearS1.Text.Length = 2 Then txYearS1.Text = "0" & txYearS1.Text
            If txYearE1.Text.Length = 2 Then txYearE1.Text = "0" & txYearE1.Text
            YearFilters = " CreateYear >='" & txYearS1.Text.Trim & "' and CreateYear <='" & txYearE1.Text.Trim & "'"
        End If

        If rbType11.Checked Then
            ' Package type and year range are joined with and. With neither type button checked
            ' only the year range applies, and an empty filter keeps every row.
            f1 = "EnveFileType='EnveElecFile' " & IIf(YearFilters.Length = 0, "", " and " & YearFilters)
        ElseIf rbType22.Checked Then
            f1 = "EnveFileType='EnveElecPhoto' " & IIf(YearFilters.Length = 0, "", " and " & YearFilters)
        Else
            f1 = IIf(YearFilters.Length = 0, "", YearFilters)
        End If


        ' Sorting by DocNo fixes the row order, which the random indexes rely on.
        EnvelopeDT.DefaultView.RowFilter = f1
        EnvelopeDT.DefaultView.Sort = "DocNo"
        ' With no match the filter is cleared and nothing else changes, so an earlier SamplingDT
        ' stays in the grid.
        If EnvelopeDT.DefaultView.Count = 0 Then
            ShowWarnMsg("無符合抽樣條件的封裝檔!")
            EnvelopeDT.DefaultView.RowFilter = ""
            Exit Sub
        End If
        If rbAll1.Checked Then
            '全部
            If rbRtype11.Checked Then
                '筆數

                If txNum1.Text.Trim <> "" Then
                    quota = Convert.ToInt32(txNum1.Text.Trim)

                End If
            ElseIf rbRtype22.Checked Then
                '百分比
                Dim Cnts As Double = Double.Parse(EnvelopeDT.DefaultView.Count.ToString)
                If txPercent1.Text.Trim <> "" Then
                    Dim Rates As Double = Double.Parse(txPercent1.Text.Trim)
                    ' Percentages round up, e.g. 45 rows at 10% give Ceiling(4.5) = 5, so any
                    ' positive rate takes at least one row.
                    quota = Integer.Parse(Math.Ceiling(Cnts * Rates / 100).ToString)
                End If
            End If

            ' A quota of zero, or at least the row count, takes every row in DocNo order with no
            ' random draw.
            If quota <= 0 OrElse quota >= EnvelopeDT.DefaultView.Count Then
                For s = 0 To EnvelopeDT.DefaultView.Count - 1
                    ss.Add(EnvelopeDT.DefaultView.Item(s)("FilePath"))
                Next
            Else
                ' GetRandom gets the row count and the quota; its first quota entries are used as
                ' indexes into the sorted view.
                Dim RndNum() As Integer = GetRandom(EnvelopeDT.DefaultView.Count, quota)

                For s = 0 To quota - 1
                    ss.Add(EnvelopeDT.DefaultView.Item(RndNum(s))("FilePath"))
                Next
            End If
        Else
            '分年度
            Dim YearArr As New ArrayList

            Dim LastYear As String = ""
            ' Years are grouped as runs of consecutive rows with equal CreateYear in the view
            ' sorted by CreateYear, then DocNo, so each year forms one group.
            EnvelopeDT.DefaultView.Sort = "CreateYear, DocNo"
            LastYear = EnvelopeDT.DefaultView.Item(0)("CreateYear")
            Dim CurrYear As String = ""
            Dim UserStr As String = ""
            ' With rows of years 098, 098 and 099 this loop yields "p1|p2" and leaves "p3" in
            ' UserStr for the final Add after the loop.
            For s = 0 To EnvelopeDT.DefaultView.Count - 1
                CurrYear = EnvelopeDT.DefaultView.Item(s)("CreateYear")
                If CurrYear = LastYear Then
                    If UserStr = "" Then
                        ' Paths in a group are joined with "|", which a Windows path cannot
                        ' contain, and split again later.
                        UserStr += EnvelopeDT.DefaultView.Item(s)("FilePath")
                    Else
                        UserStr += "|" + EnvelopeDT.DefaultView.Item(s)("FilePath")
                    End If
                Else
                    YearArr.Add(UserStr)
                    UserStr = ""
                    UserStr += EnvelopeDT.DefaultView.Item(s)("FilePath")
                End If
                LastYear = CurrYear
            Next

            YearArr.Add(UserStr)
            For k = 0 To YearArr.Count - 1
                ' Count mode applies the same quota to each year, so 3 per year over 4 years gives
                ' up to 12 paths. Percent mode rounds up per group, e.g. 7 paths at 20% give 2.
                If rbRtype11.Checked Then
                    '筆數

                    If txNum1.Text.Trim <> "" Then
                        quota = Convert.ToInt32(txNum1.Text.Trim)

                    End If
                ElseIf rbRtype22.Checked Then
                    '百分比
                    Dim Cnts As Double = Double.Parse(YearArr(k).ToString.Split("|"c).Length.ToString)
                    If txPercent1.Text.Trim <> "" Then
                        Dim Rates As Double = Double.Parse(txPercent1.Text.Trim)
                        quota = Integer.Parse(Math.Ceiling(Cnts * Rates / 100).ToString)
                    End If
                End If

                ' As with all years, a quota of zero or at least the group size takes the whole
                ' group.
                If quota <= 0 OrElse quota >= YearArr(k).ToString.Split("|"c).Length Then
                    For s = 0 To YearArr(k).ToString.Split("|"c).Length - 1
                        ss.Add(YearArr(k).ToString.Split("|"c)(s).ToString)
                    Next
                Else
                    Dim RndNum() As Integer = GetRandom(YearArr(k).ToString.Split("|"c).Length, quota)

                    For s = 0 To quota - 1
                        ss.Add(YearArr(k).ToString.Split("|"c)(RndNum(s)).ToString)
                    Next
                End If

            Next
        End If

        '處理dg確認抽出樣本清單
        SamplingDT = CreateSamplingDT()
        SamplingDT.TableName = "Sample"

        ' Each chosen path is looked up again to copy its row. When several rows share a path,
        ' only the first in the current sort order is used.
        For s = 0 To ss.Count - 1
            ' The path is put inside single quotes in a filter expression, so any single quote in
            ' it is doubled.
            EnvelopeDT.DefaultView.RowFilter = "FilePath = '" & EscapeQuote(ss(s)) & "'"
            If EnvelopeDT.DefaultView.Count > 0 Then
                dr = SamplingDT.NewRow
                ' A blank DocNo is replaced by the file name taken from the path.
                If EnvelopeDT.DefaultView.Item(0)("DocNo") <> "" Then
                    dr("DocNo") = EnvelopeDT.DefaultView.Item(0)("DocNo")
                Else
                    Dim theFileinfo As New IO.FileInfo(EnvelopeDT.DefaultView.Item(0)("FilePath"))
                    dr("DocNo") = theFileinfo.Name
                End If
                dr("FileNo") = Util.GetFileNo(EnvelopeDT.DefaultView.Item(0)("FilePath"))
                dr("FilePath") = EnvelopeDT.DefaultView.Item(0)("FilePath")
                dr("Title") = Util.GetTitle(EnvelopeDT.DefaultView.Item(0)("FilePath"))
                dr("Title") = dr("Title").ToString.Replace("'", "")
                dr("EnveFileType") = EnvelopeDT.DefaultView.Item(0)("EnveFileType")
                dr("EnveVer") = EnvelopeDT.DefaultView.Item(0)("EnveVer").ToString
                dr("ErrorInfo") = ""
                dr("EnveFormatType") = EnvelopeDT.DefaultView.Item(0)("EnveFormatType")
                SamplingDT.Rows.Add(dr)
            End If

        Next
        ' After the loop, EnvelopeDT's default view stays filtered to the last sampled path and
        ' sorted, and later users of that view inherit this.
        dgSample.DataSource = SamplingDT
        Dim TS As New DataGridTableStyle()   '設定格線來源
        ' The style applies only while MappingName equals the bound table's name, which is why the
        ' table is named Sample above.
        TS.MappingName = SamplingDT.TableName     '設定  DataSource.TableName
        SetDgSampleColume(dgSample, SamplingDT, TS)  '設定各欄欄寬
        dgSample.TableStyles.Clear()
        dgSample.TableStyles.Add(TS)

        lblSubMenu2_4.Enabled = True
        btnViewDigitContent.Enabled = True
        ShowInfoMsg("抽樣作業完成後，可進行「產生鑑定報告」作業")
        RunningState = VerifyState.Step3

    End Sub

    ''' <summary>
    ''' Adds the four shown columns to ts in display order: document number or file name, file
    ''' number, subject and error info, at widths 100, 150, 230 and 230. SamplingDT columns without
    ''' a style, such as FilePath, are not displayed.
    ''' </summary>
    Private Sub SetDgSampleColume(ByVal dg As DataGrid, ByVal dt As DataTable, ByVal ts As DataGridTableStyle)

        '開始設定各欄欄寬
        Dim MyTextColumn As DataGridTextBoxColumn   '宣告 欄為 DataGridTextBoxColumn

        MyTextColumn = New DataGridTextBoxColumn  '第n欄欄名
        MyTextColumn.HeaderText = "公文文號(檔名)"   '標題為 n
        MyTextColumn.MappingName = "DocNo"   'tabel的第 n 個欄位名稱為 y
        MyTextColumn.Width = 100 ' 寬度為 n
        ts.GridColumnStyles.Add(MyTextColumn)

        Dim MyTextColumn2 As DataGridTextBoxColumn   '宣告 欄為 DataGridTextBoxColumn

        MyTextColumn2 = New DataGridTextBoxColumn  '第n欄欄名
        MyTextColumn2.HeaderText = "檔號"   '標題為 n
        MyTextColumn2.MappingName = "FileNo"   'tabel的第 n 個欄位名稱為 y
        MyTextColumn2.Width = 150 ' 寬度為 n
        ts.GridColumnStyles.Add(MyTextColumn2)

        Dim MyTextColumn3 As DataGridTextBoxColumn   '宣告 欄為 DataGridTextBoxColumn

        MyTextColumn3 = New DataGridTextBoxColumn  '第n欄欄名
        MyTextColumn3.HeaderText = "主旨"   '標題為 n
        MyTextColumn3.MappingName = "Title"   'tabel的第 n 個欄位名稱為 y
        MyTextColumn3.Width = 230 ' 寬度為 n
        ts.GridColumnStyles.Add(MyTextColumn3)

        Dim MyTextColumn4 As DataGridTextBoxColumn   '宣告 欄為 DataGridTextBoxColumn

        MyTextColumn4 = New DataGridTextBoxColumn  '第n欄欄名
        MyTextColumn4.HeaderText = "異常資訊"   '標題為 n
        MyTextColumn4.MappingName = "ErrorInfo"   'tabel的第 n 個欄位名稱為 y
        MyTextColumn4.Width = 230 ' 寬度為 n
        ts.GridColumnStyles.Add(MyTextColumn4)

    End Sub

    ''' <summary>
    ''' Switches to the first sub-menu panel and opens the sample row under the grid cursor in
    ''' checkFile, with its path shown in txtCheckXMLPath.
    ''' </summary>
    Private Sub btnViewDigitContent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewDigitContent.Click

        pnlSubMenu1_1Content.Visible = True
        pnlSubMenu1_2Content.Visible = False
        pnlSubMenu1_3Content.Visible = False
        pnlSubMenu2_1Content.Visible = False

        pnlSubMenu2_3Content.Visible = False

        pnlSubMenu3_1Content.Visible = False
        pnlSubMenu3_2Content.Visible = False
        pnlSubMenu3_3Content.Visible = False
        pnlSubMenu3_4Content.Visible = False
        PictureBox1.Image = My.Resources.banner_01
        Menu1_Init()
        ' The grid's current row index is an index into SamplingDT's default view, which a header
        ' click sorts. With an empty sample it is -1 and this line throws.
        txtCheckXMLPath.Text = SamplingDT.DefaultView(dgSample.CurrentRowIndex)("FilePath")
        checkFile(txtCheckXMLPath.Text)
    End Sub

    ''' <summary>
    ''' For example, C:\out\\ is passed as C:\out, and whatever GetHtmlDate returns is the result.
    ''' </summary>
    Private Function btCreateReportProc(ByVal outPath As String) As Boolean

        Dim boolGetHtml_ = True
        ' Trailing backslashes are trimmed from the output path. The result of
        ' GetHtmlDate replaces the initial True.
        boolGetHtml_ = GetHtmlDate(outPath.TrimEnd("\"c))
        Return boolGetHtml_

    End Function


    ''' <summary>
    ''' Creates an empty table of six nullable string columns in the order of the array. Five are
    ''' named after FileDetail fields filled above, and CNT is one more text column.
    ''' </summary>
    Private Function CreateAtt5DT() As DataTable
        Dim tmpDT1 As New DataTable

        Dim col As DataColumn
        '設檔案清單欄位
        Dim Atts() As String = _
         {"Type", "Version", "DestYear", "KeepYear", "CNT", "DocYear"}
        For Each s As String In Atts
            col = New DataColumn(s, System.Type.GetType("System.String"))
            col.AllowDBNull = True
            tmpDT1.Columns.Add(col)
        Next

        Return tmpDT1
    End Function

End Class
