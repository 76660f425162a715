' Draws inspection samples of envelope files and shows run history on the detail form.
' checkEnvelopeDirectory and checkEnvelopeXML fill the shared EnvelopeDT, whose columns come from
' CreateEnvelopeDT, with one row per envelope path. simple() then filters that table by year and
' file type and draws a random or full sample, either over the whole view or per creation year. It
' writes each chosen row to SamplingDT and to the SamplingData table, then binds dgSample.
' checkDirectory1 walks a tree on its own and logs each envelope it opens. GetHistory and
' GetHistoryQuery number two history tables and bind them to dg1 and dg2 through the column styles
' of SetDgColume and SetDgColume2, while the long scans poll _break to stop early.
Imports Com.Fennono.DigitalFilesToolKits.Entity
Imports Com.Fennono.DigitalFilesToolKits.DataAcess
Imports System.IO
Imports System.IO.Compression
Imports System.Xml
Imports Com.Fennono.DigitalFilesToolKits.Viewer
Imports System.Drawing.Printing
Imports Com.Fennono.DigitalFilesToolKits.Print
Imports Newtonsoft.Json
Imports System.Drawing.Text
Imports Ini
Imports System.Drawing.Drawing2D

Partial Public Class frmDetailScreen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted literal in both the SQL text
    ''' and the DataView RowFilter expressions built below; for example O'Neil becomes O''Neil.
    ''' Convert.ToString turns DBNull and Nothing into an empty string.
    ''' </summary>
    Private Shared Function EscapeQuote(ByVal value As Object) As String
        Return Convert.ToString(value).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Expects EnvelopeDT to be filled first, and its result is the rebuilt SamplingDT, the rows
    ''' inserted into SamplingData and the rebinding of dgSample. With rbAll1 checked one sample is
    ''' drawn from the whole filtered view; otherwise a separate sample is drawn for each
    ''' CreateYear. The size is either the fixed txNum1 count (rbRtype11) or the txPercent1 percent
    ''' rounded up (rbRtype22).
    ''' </summary>
    Private Function simple() As Object
        Dim Amount As Integer = 0
        Dim textItem1 As String
        Dim textItem As String

        Dim s As ArrayList = New ArrayList
        ' The year clause is used only when both bounds are given; with either box empty every
        ' year passes.
        If txYearS1.Text = "" Or txYearE1.Text = "" Then
            textItem = ""
        Else
            ' CreateYear holds the first three characters of CreateDate and every EnvelopeDT
            ' column is a string, so the bounds are compared as text; a two-digit year such as 95
            ' is padded to 095 so that it sorts below 105.
            If txYearS1.Text.Length = 2 Then
                txYearS1.Text = "0" + txYearS1.Text
            End If

            If txYearE1.Text.Length = 2 Then
                txYearE1.Text = "0" + txYearE1.Text
            End If

            textItem = " CreateYear >='" + txYearS1.Text.Trim + "' and CreateYear <='" + txYearE1.Text.Trim + "'"
        End If

        ' rbType11 keeps electronic-file envelopes and rbType22 electronic-photo envelopes. The
        ' year clause is joined with "and" only when present, and with neither button checked the
        ' filter is the year clause alone or empty.
        If rbType11.Checked Then
            textItem1 = "EnveFileType='EnveElecFile' " & IIf(textItem.Length = 0, "", " and " & textItem)
        ElseIf rbType22.Checked Then
            textItem1 = "EnveFileType='EnveElecPhoto' " & IIf(textItem.Length = 0, "", " and " & textItem)
        Else
            textItem1 = IIf(textItem.Length = 0, "", textItem)
        End If

        ' Sorting by DocNo fixes the row order that the random indices depend on.
        Me.EnvelopeDT.DefaultView.RowFilter = textItem1
        Me.EnvelopeDT.DefaultView.Sort = "DocNo"

        If EnvelopeDT.DefaultView.Count = 0 Then
            textItem1 = IIf(textItem.Length = 0, "", textItem)
        End If

        If rbAll1.Checked = True Then
            '整樣數量
            If rbRtype11.Checked Then
                If txNum1.Text.Trim <> "" Then
                    Amount = Convert.ToInt32(txNum1.Text.Trim)
                End If

            ElseIf rbRtype22.Checked Then
                ' Percent mode rounds up, so any positive percent of a non-empty view gives at
                ' least one item: 33 rows at 10 percent is 3.3, ceiling 4, while 250 rows at 10
                ' percent is exactly 25.
                Dim amount1 As Double = Double.Parse(EnvelopeDT.DefaultView.Count.ToString)
                If txPercent1.Text.Trim <> "" Then
                    Amount = Integer.Parse(Math.Ceiling((amount1 * Double.Parse(txPercent1.Text.Trim)) / 100).ToString())
                End If

            End If
            '抽樣數量
            '-------------------------------------------------------------------------------------------------
            '產生電子檔案名稱清單(SampleList.txt)
            If Amount > 0 AndAlso Amount < EnvelopeDT.DefaultView.Count Then
                ' Reached only when 0 < Amount < view count. GetRandom gets the row count and the
                ' amount, and its results are used as indices into the view sorted by DocNo.
                Dim RandomList() As Integer = GetRandom(EnvelopeDT.DefaultView.Count, Amount)

                For i As Integer = 0 To Amount - 1
                    s.Add(EnvelopeDT.DefaultView.Item(RandomList(i))("FilePath"))
                Next
            Else
                ' An Amount of zero, from an empty or zero box, or one at or above the row count
                ' takes every row in DocNo order.
                For i As Integer = 0 To EnvelopeDT.DefaultView.Count - 1
                    s.Add(EnvelopeDT.DefaultView.Item(i)("FilePath"))
                Next
            End If
        Else
            Dim ALL As ArrayList = New ArrayList
            ' The year and type filter stays in force and only the sort changes, so rows of one
            ' year become adjacent and DocNo orders them within the year.
            Me.EnvelopeDT.DefaultView.Sort = "CreateYear, DocNo"

            Dim ck1 As String
            Dim ck2 As String
            Dim ck3 As String
            ck1 = ""
            If Me.EnvelopeDT.DefaultView.Count = 0 Then
                ck1 = ""
            Else
                ' ck1 starts at the first row's year so that the first row joins the first group
                ' instead of closing an empty one.
                ck1 = EnvelopeDT.DefaultView.Item(0)("CreateYear")
            End If

            ck2 = ""
            ck3 = ""
            ' Groups are runs of consecutive rows with the same CreateYear in the view sorted by
            ' CreateYear, then DocNo, so each year forms one group.
            For i As Integer = 0 To Me.EnvelopeDT.DefaultView.Count - 1
                ck2 = EnvelopeDT.DefaultView.Item(i)("CreateYear")
                If ck2 = ck1 Then
                    If ck3 = "" Then
                        ck3 = ck3 + EnvelopeDT.DefaultView.Item(i)("FilePath")
                    Else
                        ck3 = ck3 + ("|" + EnvelopeDT.DefaultView.Item(i)("FilePath"))
                    End If
                Else
                    ' A change of year closes the current group: its pipe-joined FilePath list
                    ' goes into ALL and a new list starts with this row. For example, years 104,
                    ' 104, 105 on paths a, b, c give the groups "a|b" and "c".
                    ALL.Add(ck3)
                    ck3 = ""
                    ck3 = ck3 + EnvelopeDT.DefaultView.Item(i)("FilePath")
                End If
                ck1 = ck2

            Next

            ' Adds the last open group. With an empty view no row ran, so ALL holds one empty
            ' string, which Split turns into a single empty path.
            ALL.Add(ck3)

            ' Each group is sampled on its own. Percent mode uses the group's size, so a year of 7
            ' files at 20 percent gives the ceiling of 1.4, which is 2. Fixed mode draws the same
            ' txNum1 count from every year and takes the whole group when it has that many files
            ' or fewer.
            For groupIdx As Integer = 0 To ALL.Count - 1
                '整樣數量
                If rbRtype11.Checked Then
                    If txNum1.Text.Trim <> "" Then
                        Amount = Convert.ToInt32(txNum1.Text.Trim)
                    End If
                ElseIf rbRtype22.Checked Then
                    'All 新增百分比
                    Dim amount1 As Double = Double.Parse(ALL(groupIdx).ToString.Split("|").Length.ToString)
                    If txPercent1.Text.Trim <> "" Then


                        Amount = Integer.Parse(Math.Ceiling((amount1 * Double.Parse(txPercent1.Text.Trim)) / 100).ToString())
                    End If
                End If
                '抽樣數量
                '-------------------------------------------------------------------------------------------------
                '產生電子檔案名稱清單(SampleList.txt)
                If Amount > 0 AndAlso Amount < ALL(groupIdx).ToString.Split("|").Length Then
                    ' Indices from GetRandom address positions within the split group, not within
                    ' the view.
                    Dim RandomList() As Integer = GetRandom(ALL(groupIdx).ToString.Split("|").Length, Amount)

                    For i As Integer = 0 To Amount - 1
                        s.Add(ALL(groupIdx).ToString.Split("|")(RandomList(i)).ToString)
                    Next

                Else
                    For i As Integer = 0 To ALL(groupIdx).ToString.Split("|").Length - 1
                        s.Add(ALL(groupIdx).ToString.Split("|")(i).ToString)
                    Next

                End If
                '整樣數量
            Next

        End If


        '-------------------------------------------------------------------------------------------------
        Dim sa1 As DataTable

        ' Every CheckResult row is loaded once before the loop, and its view is given a DocNo
        ' filter for each sampled row.
        Dim sql1 As String = "Select * FROM CheckResult"
        sa1 = CommonDB.ExecuteSelectQuery(sql1)

        '-------------------------------------------------------------------------------------------------
        '產生抽樣封裝檔清單
        SamplingDT = CreateSamplingDT()
        ' The table name is what the grid style below maps to through MappingName.
        SamplingDT.TableName = "Sample"

        For i As Integer = 0 To s.Count - 1

            ' Each sampled path is looked up again to recover its full envelope row. This replaces
            ' the year and type filter, so after the loop the view shows only the last sampled
            ' path. Only the first match is used, so a path listed twice in s gives two identical
            ' sample rows.
            Me.EnvelopeDT.DefaultView.RowFilter = "FilePath = '" & EscapeQuote(s(i)) & "'"


            If Me.EnvelopeDT.DefaultView.Count > 0 Then

                '在Sample.Table新增一筆資料
                Dim sampleDr As DataRow = SamplingDT.NewRow()

                Dim ck As String

                ' Reading a DBNull DocNo into a String throws, and the catch turns that into an
                ' empty string. An empty or null DocNo falls back to the file name of the path, so
                ' a path ending in x.xml gives x.xml.
                Try
                    ck = EnvelopeDT.DefaultView.Item(0)("DocNo")

                Catch ex As Exception
                    ck = ""
                End Try

                If ck <> "" Then
                    sampleDr("DocNo") = EnvelopeDT.DefaultView.Item(0)("DocNo")
                Else
                    Dim fs1 As New FileInfo(EnvelopeDT.DefaultView.Item(0)("FilePath"))
                    sampleDr("DocNo") = fs1.Name
                End If
                sampleDr("FileNo") = Entity.Util.GetFileNo(EnvelopeDT.DefaultView.Item(0).Item("FilePath"))
                sampleDr("FilePath") = EnvelopeDT.DefaultView.Item(0)("FilePath")
                sampleDr("Title") = Entity.Util.GetTitle(CType(EnvelopeDT.DefaultView.Item(0)("FilePath"), String))

                ' Apostrophes are removed from the title altogether rather than doubled.
                sampleDr("Title") = sampleDr("Title").ToString.Replace("'", "")

                sampleDr("EnveFileType") = EnvelopeDT.DefaultView.Item(0)("EnveFileType")
                sampleDr("EnveVer") = EnvelopeDT.DefaultView.Item(0)("EnveVer").ToString
                sa1.DefaultView.RowFilter = "DocNo = '" & EscapeQuote(sampleDr("DocNo")) & "'"
                Dim s1 As DataTable

                ' A row is marked 異常 when the Files table has any record for this plan number and
                ' file path whose ErrorMessage is neither of the two listed values; with no such
                ' record ErrorInfo stays empty.
                s1 = CommonDB.ExecuteSelectQuery("Select * FROM Files where PlanNo='" + EscapeQuote(txPlanNo.Text) + "' and FileName='" + EscapeQuote(EnvelopeDT.DefaultView.Item(0).Item("FilePath")) + "' and ErrorMessage not in ('無錯誤','外部檔案不符規定') order by FileID desc ")

                If s1.DefaultView.Count > 0 Then
                    sampleDr("ErrorInfo") = "異常"
                Else
                    sampleDr("ErrorInfo") = ""
                End If
                sampleDr("EnveFormatType") = EnvelopeDT.DefaultView.Item(0)("EnveFormatType")
                SamplingDT.Rows.Add(sampleDr)

                ' Each sample row is inserted as soon as it is built, and nothing is deleted
                ' first, so an exception partway through leaves the earlier rows in SamplingData.
                ' Every value passes through EscapeQuote.
                Dim fmt As String = "Insert Into SamplingData (PlanNo,DocNo,FileNo,FilePath,Title,EnveFileType,EnveVer,ErrorInfo,EnveFormatType) Values('{0}','{1}','{2}','{3}','{4}','{5}','{6}','{7}','{8}')"
                CommonDB.ExecuteModifyQuery(String.Format(fmt, EscapeQuote(txPlanNo.Text), EscapeQuote(sampleDr("DocNo")), EscapeQuote(sampleDr("FileNo")), EscapeQuote(sampleDr("FilePath")), EscapeQuote(sampleDr("Title")), EscapeQuote(sampleDr("EnveFileType")), EscapeQuote(sampleDr("EnveVer")), EscapeQuote(sampleDr("ErrorInfo")), EscapeQuote(sampleDr("EnveFormatType"))))
            End If
        Next

        ' The style's MappingName ties it to SamplingDT through the table name Sample set above.
        dgSample.DataSource = SamplingDT
        Dim ts3 As New DataGridTableStyle
        ts3.MappingName = SamplingDT.TableName

        SetDgSampleColume(dgSample, SamplingDT, ts3)
        dgSample.TableStyles.Clear()
        dgSample.TableStyles.Add(ts3)
    End Function

    ''' <summary>
    ''' Every column is a nullable String, so CreateYear, DestYear and KeepYear are compared and
    ''' sorted as text in filters and views. The scanners fill DocNo, FileNo, FilePath, CreateDate,
    ''' KeepYear, CreateYear, DestYear, EnveFileType and EnveFormatType; the other columns are not
    ''' set in this file.
    ''' </summary>
    Private Function CreateEnvelopeDT() As DataTable
        Dim dt As New DataTable
        Dim dc As DataColumn

        For Each cname As String In New String() {"DocNo", "FileNo", "FilePath", "CreateDate", "CreateYear", "KeepYear",
                                                  "DestYear", "EnveFileType", "EnveVer", "EnvelomentLen", "OrgSignLen",
                                                  "PerSignLen", "TdesLen", "EnvelomentAlg", "OrgSignAlog",
                                                  "PerSignAlog", "TdesAlog", "HashAlog", "EnveFormatType", "DocNoInfo"}
            dc = New DataColumn(cname, Type.GetType("System.String"))
            dc.AllowDBNull = True
            dt.Columns.Add(dc)
        Next

        Return dt
    End Function
    ''' <summary>
    ''' The column names match the SamplingData insert in simple, which adds PlanNo from the form.
    ''' </summary>
    Private Function CreateSamplingDT() As DataTable
        Dim dt As New DataTable
        Dim dc As DataColumn

        For Each cname As String In New String() {"DocNo", "FileNo", "FilePath", "Title", "ErrorInfo", "EnveFileType", "EnveVer", "EnveFormatType"}
            dc = New DataColumn(cname, Type.GetType("System.String"))
            dc.AllowDBNull = True
            dt.Columns.Add(dc)
        Next

        Return dt
    End Function
    ''' <summary>
    ''' CHECK is a String column like the rest.
    ''' </summary>
    Private Function CreateXMLPathListDT() As DataTable
        Dim dt As New DataTable
        Dim dc As DataColumn

        For Each cname As String In New String() {"CHECK", "DocNo", "FileNo", "DocName", "FilePath"}
            dc = New DataColumn(cname, Type.GetType("System.String"))
            dc.AllowDBNull = True
            dt.Columns.Add(dc)
        Next

        Return dt
    End Function
    ''' <summary>
    ''' Recursively walks a directory tree and opens each envelope it finds with XMLFile, passing
    ''' the OCSP and signature check choices from the radio buttons, then logs it. Returns True when
    ''' any envelope was found in this directory or below.
    ''' </summary>
    Private Function checkDirectory1(ByVal path As String) As Boolean

        Dim xml As Boolean = False
        Dim pathinfo As New System.IO.DirectoryInfo(path)
        Dim filesx As FileInfo() = pathinfo.GetFiles("*.xml")
        Dim filesy As FileInfo() = pathinfo.GetFiles("*.si")

        ' The upper bound is the total minus one, so the array holds exactly both lists, .xml
        ' files first and then .si. With no files the bound is -1 and the array is empty.
        Dim files As FileInfo() = New FileInfo(filesx.Length + filesy.Length - 1) {}
        Array.ConstrainedCopy(filesx, 0, files, 0, filesx.Length)
        Array.ConstrainedCopy(filesy, 0, files, filesx.Length, filesy.Length)


        For i As Integer = 0 To files.Length - 1
            Application.DoEvents()
            If Entity.Util.是否為封裝檔(files(i).FullName) <> Entity.封裝檔類型.不是封裝檔 Then
                Dim xmlFile As Entity.XMLFile
                xmlFile = New Entity.XMLFile(files(i).FullName, rbtOCSP_True.Checked, rbtCheckSignature_True.Checked, "")

                writeLog("", xmlFile)
                xml = True
            End If
            If _break Then
                Exit For
            End If
        Next

        Dim directories As System.IO.DirectoryInfo() = pathinfo.GetDirectories()

        For i As Integer = 0 To directories.Length - 1
            ' Once xml is True the remaining subdirectories are still walked for their logging,
            ' but their result no longer changes the return value.
            If xml = False Then
                xml = checkDirectory1(directories(i).FullName)
            Else
                checkDirectory1(directories(i).FullName)
            End If

            ' Setting _break stops this level, and each caller checks _break after its recursive
            ' call returns, so the whole walk unwinds.
            If _break Then
                Exit For
            End If
        Next
        Return xml
    End Function
    ''' <summary>
    ''' Reads a list file whose 電子檔案封裝檔路徑 elements each hold an envelope path, and adds one
    ''' EnvelopeDT row per path in document order. Unlike checkEnvelopeDirectory, it also adds paths
    ''' that are not attachment-three envelopes, as placeholder rows.
    ''' </summary>
    Private Sub checkEnvelopeXML(ByVal path As String)
        labelMessage1.Text = "處理目錄" + path
        panelMessage.Update()

        ' Any exception, such as a missing or malformed list file, ends processing silently, and
        ' rows already added stay in EnvelopeDT.
        Try
            Dim xmlDoc As New XmlDocument
            ' With no resolver, external DTDs and entities referenced by the list file are not
            ' fetched.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(path)

            Dim nodeList As XmlNodeList = xmlDoc.SelectNodes("//" & "電子檔案封裝檔路徑")
            For i As Integer = 0 To nodeList.Count - 1
                Application.DoEvents()
                labelMessage1.Text = String.Format("處理檔案{0}", nodeList(i).InnerText)
                labelMessage2.Text = ""
                panelMessage.Update()
                ' A path that is too long sets isFilePathOver and abandons the rest of the list;
                ' rows added before it remain.
                If Util.是否檔案路徑太長(nodeList(i).InnerText) <> ERRORTYPE.NONE Then
                    isFilePathOver = True
                    Exit For
                Else
                    If Util.是否為附件三封裝檔(nodeList(i).InnerText) Then
                        Dim dr As DataRow = EnvelopeDT.NewRow()
                        dr("DocNo") = Util.GetDocNo(nodeList(i).InnerText)
                        dr("FileNo") = Util.GetFileNo(nodeList(i).InnerText)
                        dr("FilePath") = nodeList(i).InnerText
                        dr("CreateDate") = Util.GetCreateDate(nodeList(i).InnerText)
                        dr("EnveFileType") = Util.GetEnveFileType(nodeList(i).InnerText)
                        dr("KeepYear") = Util.GetKeepYear(nodeList(i).InnerText)
                        ' CreateYear is the first three characters of CreateDate, and DestYear is
                        ' that year plus KeepYear padded to three digits. A date starting 105 with
                        ' KeepYear 10 gives 115, and one starting 003 with KeepYear 5 gives 008.
                        ' If either value is 其他, both years become 其他.
                        If dr("KeepYear") <> "其他" AndAlso dr("CreateDate") <> "其他" Then
                            dr("CreateYear") = CType(dr("CreateDate"), String).Substring(0, 3)
                            dr("DestYear") = (Module1.CIntSafe(CType(dr("CreateDate"), String).Substring(0, 3)) + Module1.CIntSafe(dr("KeepYear"))).ToString("000")
                        Else
                            dr("CreateYear") = "其他"
                            dr("DestYear") = "其他"

                        End If
                        dr("EnveFormatType") = Util.GetEnveFormatType(nodeList(i).InnerText)

                        EnvelopeDT.Rows.Add(dr)
                    Else
                        ' Placeholder rows keep only the path. Their CreateYear of 其他 puts them in
                        ' a group of their own when simple samples per year.
                        Dim dr As DataRow = EnvelopeDT.NewRow()
                        dr("DocNo") = ""
                        dr("FileNo") = ""
                        dr("FilePath") = nodeList(i).InnerText
                        dr("CreateDate") = ""
                        dr("EnveFileType") = ""
                        dr("KeepYear") = ""
                        dr("CreateYear") = "其他"
                        dr("DestYear") = "其他"
                        dr("EnveFormatType") = ""
                        EnvelopeDT.Rows.Add(dr)
                    End If

                    ' _break is checked only after a path has been processed and its row added.
                    If _break Then
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Depth-first scan that adds a row for each attachment-three envelope .xml file.
    ''' Subdirectories are scanned before the directory's own files, so their rows come first.
    ''' Returns True when an envelope was added here or below.
    ''' </summary>
    Private Function checkEnvelopeDirectory(ByVal path As String) As Boolean
        labelMessage1.Text = "處理目錄" + path
        panelMessage.Update()

        Dim envelope As Boolean = False
        Dim pathinfo As New System.IO.DirectoryInfo(path)
        Dim directories As System.IO.DirectoryInfo() = pathinfo.GetDirectories()
        For i As Integer = 0 To directories.Length - 1
            ' The recursive call comes before Or, so it always runs and a True already found is
            ' kept.
            envelope = checkEnvelopeDirectory(directories(i).FullName) Or envelope
            If _break Then
                Exit For
            End If
        Next
        ' The extension is compared exactly, because a *.xml search pattern also matches longer
        ' extensions that begin with xml. ToLower makes .XML count too.
        Dim files As FileInfo() = pathinfo.GetFiles().Where(Function(f) f.Extension.ToLower = ".xml").ToArray()
        '改為嚴謹比對XML檔名
        For i As Integer = 0 To files.Length - 1
            Application.DoEvents()
            labelMessage1.Text = String.Format("處理檔案{0}", files(i).FullName)
            labelMessage2.Text = ""
            panelMessage.Update()
            ' A path that is too long stops only this directory's files; the caller goes on with
            ' its other subdirectories, and isFilePathOver stays set.
            If Util.是否檔案路徑太長(files(i).FullName) <> ERRORTYPE.NONE Then
                isFilePathOver = True
                Exit For
            Else
                ' Files that are not attachment-three envelopes are skipped without a row.
                If Util.是否為附件三封裝檔(files(i).FullName) Then
                    Dim dr As DataRow = EnvelopeDT.NewRow()
                    dr("DocNo") = Util.GetDocNo(files(i).FullName)
                    dr("FileNo") = Util.GetFileNo(files(i).FullName)
                    dr("FilePath") = files(i).FullName
                    dr("CreateDate") = Util.GetCreateDate(files(i).FullName)
                    dr("EnveFileType") = Util.GetEnveFileType(files(i).FullName)
                    dr("KeepYear") = Util.GetKeepYear(files(i).FullName)
                    If dr("KeepYear") <> "其他" AndAlso dr("CreateDate") <> "其他" Then
                        dr("CreateYear") = CType(dr("CreateDate"), String).Substring(0, 3)
                        dr("DestYear") = (Module1.CIntSafe(CType(dr("CreateDate"), String).Substring(0, 3)) + Module1.CIntSafe(dr("KeepYear"))).ToString("000")
                    Else
                        dr("CreateYear") = "其他"
                        dr("DestYear") = "其他"

                    End If
                    dr("EnveFormatType") = Util.GetEnveFormatType(files(i).FullName)
                    EnvelopeDT.Rows.Add(dr)
                    envelope = True
                End If
                If _break Then
                    Exit For
                End If
            End If
        Next
        Return envelope
    End Function
    ''' <summary>
    ''' Numbers the HistoryDT.DT rows from 1 in their current order, binds them to dg1, then inserts
    ''' every row into HistoryInfo. Each call inserts all rows present, including any inserted by an
    ''' earlier call.
    ''' </summary>
    Private Sub GetHistory()
        If HistoryDT.DT.Rows.Count > 0 Then
            Dim totalRow = HistoryDT.DT.Rows.Count
            For i As Integer = 0 To totalRow - 1
                Dim dr As DataRow = HistoryDT.DT.Rows(i)
                dr("NUM") = (i + 1).ToString
            Next
        End If

        Me.dg1.DataSource = HistoryDT.DT
        Dim ts1 As New DataGridTableStyle

        ts1.MappingName = HistoryDT.DT.TableName
        SetDgColume(Me.dg1, HistoryDT.DT, ts1)

        dg1.TableStyles.Clear()
        dg1.TableStyles.Add(ts1)


        For i As Integer = 0 To HistoryDT.DT.Rows.Count - 1

            Dim fmt As String
            fmt = "Insert Into HistoryInfo(HistoryItem,HistoryPlanNo,HistoryRangeS,HistoryRangeE,HistoryDate,HistoryOnLineAmount,HistoryPaperAmount) Values('{0}','{1}','{2}','{3}','{4}','{5}','{6}')"
            CommonDB.ExecuteModifyQuery(String.Format(fmt, EscapeQuote(HistoryDT.DT.Rows(i)("HistoryItem")), EscapeQuote(HistoryDT.DT.Rows(i)("HistoryPlanNo")), EscapeQuote(HistoryDT.DT.Rows(i)("HistoryRangeS")), EscapeQuote(HistoryDT.DT.Rows(i)("HistoryRangeE")), EscapeQuote(HistoryDT.DT.Rows(i)("HistoryDate")), EscapeQuote(HistoryDT.DT.Rows(i)("HistoryOnLineAmount")), EscapeQuote(HistoryDT.DT.Rows(i)("HistoryPaperAmount"))))

        Next
    End Sub

    ''' <summary>
    ''' Does the same numbering and binding for QueryHistoryDT.DT on dg2, with no database write.
    ''' </summary>
    Private Sub GetHistoryQuery()
        If QueryHistoryDT.DT.Rows.Count > 0 Then
            Dim totalRow = QueryHistoryDT.DT.Rows.Count
            For i As Integer = 0 To totalRow - 1
                Dim dr As DataRow = QueryHistoryDT.DT.Rows(i)
                dr("NUM") = (i + 1).ToString
            Next
        End If

        Me.dg2.DataSource = QueryHistoryDT.DT
        Dim ts2 As New DataGridTableStyle

        ts2.MappingName = QueryHistoryDT.DT.TableName
        SetDgColume2(Me.dg2, QueryHistoryDT.DT, ts2)

        dg2.TableStyles.Clear()
        dg2.TableStyles.Add(ts2)

    End Sub
    ''' <summary>
    ''' Defines dg1's columns, whose order of addition is the display order. Only the number and
    ''' item columns are read-only. Each width comes from AutoFitDataGrid with the grid, the table,
    ''' 5 and a column name.
    ''' </summary>
    Private Sub SetDgColume(dg As DataGrid, dt As DataTable, ts As DataGridTableStyle)
        Dim _width As Integer = dg.Width

        Dim colstyle0 As New DataGridTextBoxColumn
        colstyle0.HeaderText = "序"
        colstyle0.MappingName = "NUM"
        colstyle0.ReadOnly = True
        colstyle0.Width = AutoFitDataGrid(dg, dt, 5, colstyle0.MappingName)
        _width -= colstyle0.Width

        ts.GridColumnStyles.Add(colstyle0)

        Dim colstyle1 As New DataGridTextBoxColumn
        colstyle1.HeaderText = "項目"
        colstyle1.MappingName = "HistoryItem"
        colstyle1.ReadOnly = True
        colstyle1.Width = AutoFitDataGrid(dg, dt, 5, colstyle1.HeaderText)
        _width -= colstyle1.Width

        ts.GridColumnStyles.Add(colstyle1)

        Dim colstyle2 As New DataGridTextBoxColumn
        colstyle2.HeaderText = "執行日期"
        colstyle2.MappingName = "HistoryDate"
        colstyle2.ReadOnly = False
        colstyle2.Width = AutoFitDataGrid(dg, dt, 5, colstyle2.MappingName)
        _width -= colstyle2.Width

        ts.GridColumnStyles.Add(colstyle2)

        Dim colstyle3 As New DataGridTextBoxColumn
        colstyle3.HeaderText = "資料範圍開始"
        colstyle3.MappingName = "HistoryRangeS"
        colstyle3.ReadOnly = False
        colstyle3.Width = AutoFitDataGrid(dg, dt, 5, colstyle3.MappingName)
        _width -= colstyle3.Width

        ts.GridColumnStyles.Add(colstyle3)

        Dim colstyle4 As New DataGridTextBoxColumn
        colstyle4.HeaderText = "資料範圍結束"
        colstyle4.MappingName = "HistoryRangeE"
        colstyle4.ReadOnly = False
        colstyle4.Width = AutoFitDataGrid(dg, dt, 5, colstyle4.MappingName)
        _width -= colstyle4.Width

        ts.GridColumnStyles.Add(colstyle4)

        Dim colstyle5 As New DataGridTextBoxColumn
        colstyle5.HeaderText = "線上簽核電子檔案數量"
        colstyle5.MappingName = "HistoryOnLineAmount"
        colstyle5.ReadOnly = False
        colstyle5.Width = AutoFitDataGrid(dg, dt, 5, colstyle5.MappingName)
        _width -= colstyle5.Width

        ts.GridColumnStyles.Add(colstyle5)

        Dim colstyle6 As New DataGridTextBoxColumn
        colstyle6.HeaderText = "紙本掃瞄電子檔案數量"
        colstyle6.MappingName = "HistoryPaperAmount"
        colstyle6.ReadOnly = False
        colstyle6.Width = AutoFitDataGrid(dg, dt, 5, colstyle6.MappingName)
        _width -= colstyle6.Width

        ts.GridColumnStyles.Add(colstyle6)


        Dim colstyle7 As New DataGridTextBoxColumn
        colstyle7.HeaderText = "執行批號"
        colstyle7.MappingName = "HistoryPlanNo"
        colstyle7.ReadOnly = False
        colstyle7.Width = AutoFitDataGrid(dg, dt, 5, colstyle7.MappingName)
        _width -= colstyle7.Width

        ts.GridColumnStyles.Add(colstyle7)
    End Sub
    ''' <summary>
    ''' Defines dg2's columns: number, date, plan number and a selection checkbox.
    ''' </summary>
    Private Sub SetDgColume2(dg As DataGrid, dt As DataTable, ts As DataGridTableStyle)
        Dim _width As Integer = dg.Width

        Dim colstyle0 As New DataGridTextBoxColumn
        colstyle0.HeaderText = "序"
        colstyle0.MappingName = "NUM"
        colstyle0.ReadOnly = True
        colstyle0.Width = AutoFitDataGrid(dg, dt, 5, colstyle0.MappingName)
        _width -= colstyle0.Width

        ts.GridColumnStyles.Add(colstyle0)

        Dim colstyle2 As New DataGridTextBoxColumn
        colstyle2.HeaderText = "執行日期"
        colstyle2.MappingName = "HistoryDate"
        colstyle2.ReadOnly = False
        colstyle2.Width = AutoFitDataGrid(dg, dt, 5, colstyle2.MappingName)
        _width -= colstyle2.Width

        ts.GridColumnStyles.Add(colstyle2)

        Dim colstyle7 As New DataGridTextBoxColumn
        colstyle7.HeaderText = "執行批號"
        colstyle7.MappingName = "HistoryPlanNo"
        colstyle7.ReadOnly = False
        colstyle7.Width = AutoFitDataGrid(dg, dt, 5, colstyle7.MappingName)
        _width -= colstyle7.Width

        ts.GridColumnStyles.Add(colstyle7)

        ' The checkbox maps to CHECK, with True and False as its checked and unchecked values, and
        ' shows null as unchecked.
        Dim colstyle8 As New DataGridBoolColumn

        colstyle8.HeaderText = "選取"
        colstyle8.MappingName = "CHECK"
        colstyle8.AllowNull = False
        colstyle8.TrueValue = True
        colstyle8.FalseValue = False
        colstyle8.NullValue = False
        colstyle8.ReadOnly = False

        colstyle8.Width = AutoFitDataGrid(dg, dt, 5, colstyle8.MappingName)
        _width -= colstyle8.Width

        ts.GridColumnStyles.Add(colstyle8)
    End Sub
End Class
