Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports Com.Fennono.DigitalFilesToolKits
Imports Com.Fennono.DigitalFilesToolKits.Module1

''' <summary>
''' 技術鑑定：待鑑定清冊、鑑定報告、抽樣、鑑定環境與下拉選單、歷程與查詢
''' </summary>
Public Class AppraisalTests

    ''' <summary>
    ''' 四個電子封裝檔(年度 110、111、112、112)，第四個引用的檔案不存在；
    ''' 另有一個不是電子封裝檔的 XML(媒體封裝檔)。寫成移轉樹狀資料夾。
    ''' </summary>
    Private Shared Function MakePackages() As String
        ' The tree nests root, then 11501, then 1150001, then ORG, then one case folder such as
        ' "110=0101=1", then the document folder. MEDIA_ENVE.XML sits at volume level, so every
        ' run also meets one XML that is not an 電子封裝檔 and must leave it out of the count.
        Dim root As String = NewTempDir()
        Dim vol As String = Path.Combine(root, "11501", "1150001")
        WritePackage(Path.Combine(vol, "ORG", "110=0101=1"), "DOC101", "110", "1100315", "10", "a.pdf", False)
        WritePackage(Path.Combine(vol, "ORG", "111=0101=1"), "DOC102", "111", "1110620", "10", "b.pdf", False)
        WritePackage(Path.Combine(vol, "ORG", "112=0202=3"), "DOC103", "112", "1120101", "30", "c.pdf", False)
        ' DOC104 is written with lost set, so its XML names d.pdf but no d.pdf is on disk. J11 and
        ' J14 expect "Reference URI : d.pdf  檔案不存在" for it, and J11 expects d.pdf to be absent
        ' from the detail list.
        WritePackage(Path.Combine(vol, "ORG", "112=0303=7"), "DOC104", "112", "1121120", "05", "d.pdf", True)
        File.WriteAllText(Path.Combine(vol, "MEDIA_ENVE.XML"), "<?xml version=""1.0"" encoding=""utf-8""?><媒體封裝檔 />")
        Return root
    End Function

    ''' <summary>
    ''' Writes one document folder holding the content file and its XML. 分類號, 案次號, 卷次號 and 目次號 are
    ''' fixed in the XML whatever the case folder name says, so only year, date, keep-years and file
    ''' name vary between packages.
    ''' </summary>
    Private Shared Sub WritePackage(dir As String, docNo As String, year As String, createDate As String, keepYear As String, fileName As String, lost As Boolean)
        Dim folder As String = Path.Combine(dir, docNo)
        Directory.CreateDirectory(folder)
        ' Each content ends with its own docNo, so every package has a different digest and size;
        ' "%PDF-1.4 DOC101" is 15 bytes, and that is the 檔案大小 written for it.
        Dim data As Byte() = Encoding.ASCII.GetBytes("%PDF-1.4 " & docNo)
        ' With lost set, the bytes are still hashed and measured, so DigestValue and 檔案大小 describe
        ' a file that does not exist.
        If Not lost Then File.WriteAllBytes(Path.Combine(folder, fileName), data)
        ' Base64 of the SHA-1 hash, matching the sha1 DigestMethod URI placed in the Reference.
        Dim digest As String = Convert.ToBase64String(SHA1.Create().ComputeHash(data))
        Dim sha1Uri As String = "http://www.w3.org/2000/09/xmldsig#sha1"
        ' The signature block is a shell: SignatureValue and X509Certificate are empty. The
        ' Reference URI is the bare file name, which resolves beside the XML in the same document
        ' folder.
        Dim xml As String = "<?xml version=""1.0"" encoding=""utf-8""?>" & vbLf &
            "<!DOCTYPE 電子封裝檔 SYSTEM ""104_erencaps_utf8.dtd"">" & vbLf &
            "<電子封裝檔><封裝檔電子簽章><Signature Id=""EnveSign""><SignedInfo>" &
            "<CanonicalizationMethod Algorithm=""http://www.w3.org/TR/2001/REC-xml-c14n-20010315"" />" &
            "<SignatureMethod Algorithm=""http://www.w3.org/2000/09/xmldsig#rsa-sha1"" />" &
            "<Reference URI=""" & fileName & """><DigestMethod Algorithm=""" & sha1Uri & """ /><DigestValue>" & digest & "</DigestValue></Reference>" &
            "</SignedInfo><SignatureValue /><KeyInfo><X509Data><X509Certificate /></X509Data></KeyInfo></Signature>" &
            "<加簽時間 Id=""SignTime"">11501010900</加簽時間></封裝檔電子簽章>" &
            "<封裝檔內容 Id=""Wrap""><封裝檔資訊>電子影音檔案</封裝檔資訊><詮釋資料><案件>" &
            "<年度號>" & year & "</年度號><分類號>0101</分類號><案次號>1</案次號><卷次號>1</卷次號><目次號>1</目次號>" &
            "<案名>案" & docNo & "</案名><案由>由" & docNo & "</案由><保存年限>" & keepYear & "</保存年限>" &
            "<文件產生日期>" & createDate & "</文件產生日期><發文字號><文字>" & docNo & "</文字></發文字號></案件></詮釋資料>" &
            "<電子影音檔案 文號=""" & docNo & """><歸檔掃描影像 群組數=""1"" 總頁數=""1""><頁面群組 頁數=""1"" 檔案數=""1"" 群組名稱=""本文"" 群組型別=""本文"">" &
            "<電子影音檔案資訊><檔案名稱>" & fileName & "</檔案名稱><檔案大小>" & data.Length & "</檔案大小><檔案格式>pdf</檔案格式></電子影音檔案資訊>" &
            "</頁面群組></歸檔掃描影像></電子影音檔案></封裝檔內容></電子封裝檔>"
        ' Named docNo plus "O.XML", for example DOC101O.XML; J10 expects exactly these four names
        ' in the list.
        File.WriteAllText(Path.Combine(folder, docNo & "O.XML"), xml)
    End Sub

    ''' <summary>Input and output folders, 執行技術鑑定 (menu 2 open); returns the plan number.</summary>
    Private Shared Function Appraise(form As frmDetailScreen, inDir As String, outDir As String) As String
        ' The caller must already have opened menu 2, since the text boxes and button belong to
        ' that screen.
        Find(Of TextBox)(form, "txInPath").Text = inDir
        Find(Of TextBox)(form, "txOutPath").Text = outDir
        ' Every prompt raised during the run is answered Yes, and the messages shown are
        ' collected.
        Dim msgs As List(Of String) = Answering(Sub() Click(Find(Of Button)(form, "btnCreatePlanNo")), DialogResult.Yes)
        ' Assert.All also passes when no message was shown; any other message fails the run.
        Assert.All(msgs, Sub(m) Assert.Equal("產生鑑定報告完成!", m))
        ' The plan number is read from the form after the run, so later history queries can look
        ' it up.
        Return Find(Of TextBox)(form, "txPlanNo").Text
    End Function

    Private Shared Function ReportText(outDir As String, prefix As String) As String
        ' When several reports with the prefix exist in the folder, the one with the greatest file
        ' name is read; when none exist, the read fails.
        Return File.ReadAllText(Directory.GetFiles(outDir, prefix & "*.html").Max())
    End Function

    <Fact>
    Public Sub J10_CommandLine2A_WritesListOfThePackagesUnderAFolder()
        Dim pk As String = MakePackages()
        Dim listDir As String = NewTempDir()

        ' Command-line mode 2A takes the package root and writes only the path list into listDir.
        RunProgram("2A", pk, listDir)

        ' Single requires exactly one list file in the folder.
        Dim list As String = Directory.GetFiles(listDir, "待鑑定電子檔案封裝檔路徑清冊*.xml").Single()
        ' Only file names are compared, so the temporary root path does not matter.
        Dim paths As List(Of String) = XDocument.Load(list).Root.Elements("電子檔案封裝檔路徑").Select(Function(x) Path.GetFileName(x.Value)).ToList()
        ' Sorted before comparing because the list order is not part of the check; MEDIA_ENVE.XML
        ' must not appear.
        Assert.Equal({"DOC101O.XML", "DOC102O.XML", "DOC103O.XML", "DOC104O.XML"}, paths.OrderBy(Function(p) p))
    End Sub

    <Fact>
    Public Sub J11_CommandLine2_WritesBothReportsWithCountsErrorsAndSamples()
        Dim pk As String = MakePackages()
        Dim outDir As String = NewTempDir()

        RunProgram("2", pk, outDir)

        Dim report As String = ReportText(outDir, "技術鑑定報告")
        ' Four counted: DOC104 counts although its file is missing, and the media XML does not
        ' count.
        Assert.Contains("此次鑑定報告中清查的封裝檔共有4個", report)
        Assert.Contains("Reference URI : d.pdf  檔案不存在", report)
        For Each doc As String In {"DOC101", "DOC102", "DOC103", "DOC104"}
            ' "---&gt;" is how "--->" appears once escaped in the HTML report.
            Assert.Contains("公文文號(檔名):" & doc & "---&gt;", report)
        Next
        Dim detail As String = ReportText(outDir, "檔案類型清查詳細清單")
        For Each f As String In {"a.pdf", "b.pdf", "c.pdf"}
            Assert.Contains("<SPAN itemprop=""檔案名稱"">" & f & "</SPAN>", detail)
        Next
        ' Only files that exist are listed in the detail report.
        Assert.DoesNotContain("d.pdf", detail)
        ' 檔案保存年限表沒有多出的空列
        Assert.DoesNotContain("<TR />", report)

        ' 2B：封裝檔所在的資料夾是唯讀的(如光碟上的)，仍當資料夾鑑定
        File.SetAttributes(pk, FileAttributes.Directory Or FileAttributes.ReadOnly)
        ' Mode 2B on the same root, now marked read-only, must still find all four packages.
        Dim outDir2 As String = NewTempDir()
        RunProgram("2B", pk, outDir2)
        Assert.Contains("此次鑑定報告中清查的封裝檔共有4個", ReportText(outDir2, "技術鑑定報告"))
    End Sub

    <Fact>
    Public Sub J12_ManualSampling_DrawsTheChosenNumberReportsItAndOpensASample()
        Dim pk As String = MakePackages()
        Dim outDir As String = NewTempDir()
        Using form As New frmDetailScreen()
            form.Show()
            Application.DoEvents()
            ' Menu 2 is opened before appraising; the sampling menu is expected to be enabled once
            ' Appraise returns.
            Click(Find(Of Label)(form, "lblMenu2"))
            Appraise(form, pk, outDir)
            Dim menu As Label = Find(Of Label)(form, "lblSubMenu2_3")
            Assert.True(menu.Enabled)

            Answering(Sub() Click(menu), DialogResult.Yes)
            ' Draws 2 of the 4 packages by count.
            Find(Of TextBox)(form, "txNum1").Text = "2"
            Dim msgs As List(Of String) = Answering(Sub() Click(Find(Of Button)(form, "btnSampling")), DialogResult.Yes)

            Assert.Contains("抽樣作業完成後，可進行「產生鑑定報告」作業", msgs)
            ' The sample grid's DataSource is the table of drawn rows; its first row is used again
            ' below.
            Dim sample As DataTable = CType(Find(Of DataGrid)(form, "dgSample").DataSource, DataTable)
            Assert.Equal(2, sample.Rows.Count)
            ' Regenerating the report after sampling must record the new 抽樣數 of 2.
            Answering(Sub() Click(Find(Of Label)(form, "lblSubMenu2_4")), DialogResult.Yes)
            Assert.Contains("<SPAN itemprop=""抽樣數"">2</SPAN>", ReportText(outDir, "技術鑑定報告"))

            ' Viewing a sample switches to the single-check panel and fills txtCheckXMLPath with
            ' the FilePath of the first sampled row.
            Answering(Sub() Click(Find(Of Button)(form, "btnViewDigitContent")), DialogResult.Yes)
            Assert.True(Find(Of Panel)(form, "pnlSubMenu1_1Content").Visible)
            Assert.Equal(CStr(sample.Rows(0)("FilePath")), Find(Of TextBox)(form, "txtCheckXMLPath").Text)
        End Using
    End Sub

    ''' <summary>
    ''' Count, count above the total, percentage (rounded up) and one per year (110, 111, 112).
    ''' </summary>
    <Fact>
    Public Sub Sampling_CountPercentageAndPerYear()
        Dim pk As String = MakePackages()
        Using form As New frmDetailScreen()
            form.Show()
            Application.DoEvents()
            Click(Find(Of Label)(form, "lblMenu2"))
            Appraise(form, pk, NewTempDir())
            Answering(Sub() Click(Find(Of Label)(form, "lblSubMenu2_3")), DialogResult.Yes)
            ' byYear picks rbGroup1 over rbAll1; byPercent picks rbRtype22 with txPercent1 instead
            ' of rbRtype11 with txNum1. Each call draws again and returns the row count of
            ' dgSample.
            Dim drawn = Function(byYear As Boolean, byPercent As Boolean, value As String) As Integer
                            Find(Of RadioButton)(form, If(byYear, "rbGroup1", "rbAll1")).Checked = True
                            Find(Of RadioButton)(form, If(byPercent, "rbRtype22", "rbRtype11")).Checked = True
                            Find(Of TextBox)(form, If(byPercent, "txPercent1", "txNum1")).Text = value
                            Answering(Sub() Click(Find(Of Button)(form, "btnSampling")), DialogResult.Yes)
                            Return CType(Find(Of DataGrid)(form, "dgSample").DataSource, DataTable).Rows.Count
                        End Function

            ' Count 3 of 4 packages gives 3 rows.
            Assert.Equal(3, drawn(False, False, "3"))
            ' Count 9 exceeds the 4 packages, so all 4 are drawn.
            Assert.Equal(4, drawn(False, False, "9"))
            ' 30 percent of 4 is 1.2, rounded up to 2.
            Assert.Equal(2, drawn(False, True, "30"))
            ' One per year: years 110, 111 and 112 give 3, since the two 112 packages yield only
            ' one row.
            Assert.Equal(3, drawn(True, False, "1"))
        End Using
    End Sub

    ''' <summary>
    ''' 依年度分組每年抽 1 件：路徑含逗號，文號順序中年度交錯(110、111、110)；
    ''' 鑑定時的自動抽樣與「抽樣」按鈕都抽 2 件。
    ''' </summary>
    <Fact>
    Public Sub Sampling_PerYear_PathWithACommaAndInterleavedYears()
        ' The comma in the folder name lands in every package path.
        Dim org As String = Path.Combine(NewTempDir(), "a,b")
        WritePackage(Path.Combine(org, "110=0101=1"), "DOC201", "110", "1100101", "10", "a.pdf", False)
        WritePackage(Path.Combine(org, "111=0101=1"), "DOC202", "111", "1110101", "10", "b.pdf", False)
        ' DOC203 is year 110 again, so in document-number order the years run 110, 111, 110; the
        ' two years must still give 2 rows.
        WritePackage(Path.Combine(org, "110=0101=2"), "DOC203", "110", "1100201", "10", "c.pdf", False)
        Dim outDir As String = NewTempDir()
        Using form As New frmDetailScreen()
            form.Show()
            Application.DoEvents()
            Click(Find(Of Label)(form, "lblMenu2"))
            ' Set before Appraise, so the sampling done during the appraisal already draws per
            ' year.
            Find(Of RadioButton)(form, "rbGroup1").Checked = True
            Find(Of TextBox)(form, "txNum1").Text = "1"
            Appraise(form, org, outDir)
            Assert.Contains("<SPAN itemprop=""抽樣數"">2</SPAN>", ReportText(outDir, "技術鑑定報告"))

            ' The sampling button is then checked with the same settings and must also give 2.
            Answering(Sub() Click(Find(Of Label)(form, "lblSubMenu2_3")), DialogResult.Yes)
            Find(Of RadioButton)(form, "rbGroup1").Checked = True
            Find(Of TextBox)(form, "txNum1").Text = "1"
            Answering(Sub() Click(Find(Of Button)(form, "btnSampling")), DialogResult.Yes)
            Assert.Equal(2, CType(Find(Of DataGrid)(form, "dgSample").DataSource, DataTable).Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub J13_EnvironmentEnteredForAnAppraisal_IsShownAgainAndReported()
        Dim ini As String = Path.Combine(Application.StartupPath, "Environment.ini")
        ' Deleting the file first means the values shown later can only come from this run.
        File.Delete(ini)
        Dim outDir As String = NewTempDir()
        Try
            Using form As New frmDetailScreen()
                form.Show()
                Application.DoEvents()
                Click(Find(Of Label)(form, "lblMenu2"))
                Dim os As ComboBox = Find(Of ComboBox)(form, "ddlAppOs")
                ' The OS is chosen by finding its text in the drop-down's items.
                os.SelectedIndex = os.Items.IndexOf("Debian 12")
                Find(Of TextBox)(form, "txAppCpu").Text = "8 cores"
                Find(Of TextBox)(form, "txDiskFormat").Text = "NAS"
                Appraise(form, MakePackages(), outDir)
            End Using
            ' Checked after the form is disposed, from the report written during the run.
            Assert.Contains("<SPAN itemprop=""作業系統"">Debian 12</SPAN>", ReportText(outDir, "技術鑑定報告"))

            ' A new form must show the values the first run stored.
            Using form As New frmDetailScreen()
                form.Show()
                Application.DoEvents()
                Click(Find(Of Label)(form, "lblMenu2"))
                Assert.Equal("Debian 12", Find(Of ComboBox)(form, "ddlAppOs").Text)
                Assert.Equal("8 cores", Find(Of TextBox)(form, "txAppCpu").Text)
                Assert.Equal("NAS", Find(Of TextBox)(form, "txDiskFormat").Text)
            End Using
        Finally
            ' Removed again so other tests do not start with these values.
            File.Delete(ini)
        End Try
    End Sub

    <Fact>
    Public Sub J13_EntryAddedInSetForm_AppearsInTheDropDowns()
        Dim ddl As String = Path.Combine(Application.StartupPath, "ddlSet.xml")
        ' The original bytes are kept and written back in Finally, because the test adds an entry
        ' to the file.
        Dim keep As Byte() = File.ReadAllBytes(ddl)
        Try
            Using form As New frmDetailScreen()
                form.Show()
                Application.DoEvents()
                Click(Find(Of Label)(form, "lblMenu2"))
                Dim asked As Boolean = False
                ' The timer ticks on the UI thread, so while the click at 728 is running, its
                ' handler fills and saves whichever forms are open.
                Using t As New Timer With {.Interval = 100}
                    ' As a user: pick 新增..., fill the AddList form, save it, then save SetForm.
                    AddHandler t.Tick, Sub()
                                           ' OpenForms is copied to a list first, because the
                                           ' saves inside the loop can close forms and change the
                                           ' collection.
                                           For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                               If Not f.Visible Then Continue For
                                               If TypeOf f Is AddList Then
                                                   Find(Of ComboBox)(f, "ddlCategory").SelectedItem = "IIS版本"
                                                   Find(Of TextBox)(f, "txName").Text = "nginx 1.24"
                                                   Find(Of TextBox)(f, "txContent").Text = "nginx web server"
                                                   Click(Find(Of Button)(f, "btSave"))
                                               ElseIf TypeOf f Is SetForm Then
                                                   Dim list As ComboBox = Find(Of ComboBox)(f, "ddlSystemList")
                                                   ' The first tick selects the last item, which the
                                                   ' comment above calls 新增.... BeginInvoke runs that
                                                   ' selection after the tick returns, so any form it
                                                   ' opens does not block inside the handler.
                                                   If Not asked Then
                                                       asked = True
                                                       f.BeginInvoke(Sub() list.SelectedIndex = list.Items.Count - 1)
                                                   ElseIf list.Text = "IIS版本-nginx 1.24" Then
                                                       Click(Find(Of Button)(f, "btSave"))
                                                   End If
                                               End If
                                           Next
                                       End Sub
                    t.Start()
                    Click(Find(Of Label)(form, "lblSubMenu2_5"))
                End Using
                ' The new name must reach the IIS drop-down of the main screen.
                Assert.Contains("nginx 1.24", Find(Of ComboBox)(form, "ddlAppIis").Items.Cast(Of String)())
            End Using
            Assert.Contains("<IIS版本 Name=""nginx 1.24"">nginx web server</IIS版本>", File.ReadAllText(ddl))
        Finally
            File.WriteAllBytes(ddl, keep)
        End Try
    End Sub

    ''' <summary>沒有 ddlSet.xml 時開啟設定畫面，按「確認」仍關閉畫面。</summary>
    <Fact>
    Public Sub SetFormWithoutItsFile_ClosesOnSave()
        Dim ddl As String = Path.Combine(Application.StartupPath, "ddlSet.xml")
        Dim keep As Byte() = File.ReadAllBytes(ddl)
        ' The file is removed to test the path where SetForm has nothing to read; Finally writes
        ' it back.
        File.Delete(ddl)
        Try
            Using f As New SetForm()
                ' Any message shown while the form opens is answered OK.
                Answering(Sub() f.Show(), DialogResult.OK)
                Click(Find(Of Button)(f, "btSave"))
                Assert.False(f.Visible)
            End Using
        Finally
            File.WriteAllBytes(ddl, keep)
        End Try
    End Sub

    <Fact>
    Public Sub J14_HistoryRowsAndQueryByPlanNumber_RecreateTheReport()
        ' The history file is deleted in Finally, so later runs start with no history rows.
        Dim historyFile As String = Path.Combine(Application.StartupPath, "HistoryDT.xml")
        Dim pk As String = MakePackages()
        Dim again As String = NewTempDir()
        Try
            Using form As New frmDetailScreen()
                form.Show()
                Application.DoEvents()
                Click(Find(Of Label)(form, "lblMenu2"))
                ' On the 歷程紀錄 tab: two history rows; in the grid sorted by plan number (descending)
                ' H-1 is deleted again, the rest saved.
                Find(Of TabControl)(form, "tabControl1").SelectedTab = Find(Of TabPage)(form, "tabPage2")
                ' Both rows share these fields; only the plan number differs.
                Find(Of ComboBox)(form, "cmbHistoryItem").Text = "清查"
                Find(Of TextBox)(form, "txtHistoryDate").Text = "1150101"
                Find(Of TextBox)(form, "txtHistoryRangeS").Text = "1100101"
                Find(Of TextBox)(form, "txtHistoryRangeE").Text = "1121231"
                Find(Of TextBox)(form, "txtHistoryOnLineAmount").Text = "0"
                Find(Of TextBox)(form, "txtHistoryPaperAmount").Text = "4"
                For Each planNo As String In {"H-1", "H-2"}
                    Find(Of TextBox)(form, "txtHistoryPlanNo").Text = planNo
                    Click(Find(Of Button)(form, "btnHistoryAdd"))
                Next
                ' With a descending sort, H-2 is view row 0 and H-1 view row 1, so the delete must
                ' act on the row shown, not on the table's insertion order.
                CType(Find(Of DataGrid)(form, "dg1").DataSource, DataTable).DefaultView.Sort = "HistoryPlanNo DESC"
                Find(Of DataGrid)(form, "dg1").CurrentRowIndex = 1
                Click(Find(Of Button)(form, "btnHistoryDelete"))
                Click(Find(Of Button)(form, "btnHistorySave"))
                ' After saving, the file must hold H-2 only.
                Assert.Equal({"H-2"}, XDocument.Load(historyFile).Root.Elements("DT").Select(Function(x) x.Element("HistoryPlanNo").Value))

                Dim plan As String = Appraise(form, pk, NewTempDir())

                Click(Find(Of Label)(form, "lblSubMenu2_6"))
                Find(Of RadioButton)(form, "rbQueryPlanNo").Checked = True
                Find(Of TextBox)(form, "txtQueryPlanNo").Text = plan
                Click(Find(Of Button)(form, "btnHistoryQuery"))
                ' The query by the new plan number must return its one history row.
                Assert.Equal(1, CType(Find(Of DataGrid)(form, "dg2").DataSource, DataTable).Rows.Count)
                Find(Of TextBox)(form, "txQueryOutPath").Text = again
                Dim msgs As List(Of String) = Answering(Sub() Click(Find(Of Button)(form, "bnQueryReport")), DialogResult.Yes)
                ' The first message reports the 4 packages read back for the plan.
                Assert.Contains("已讀取電子檔案封裝檔數量：4", msgs(0))
                Assert.Contains("產生鑑定報告完成!", msgs)
            End Using
            Dim report As String = ReportText(again, "技術鑑定報告")
            Assert.Contains("此次鑑定報告中清查的封裝檔共有4個", report)
            Assert.Contains("Reference URI : d.pdf  檔案不存在", report)
            Assert.Contains("公文文號(檔名):DOC104---&gt;", report)
            ' The report takes the saved history row H-2 as 執行批號, and the deleted H-1 must not
            ' appear anywhere.
            Assert.Contains("<SPAN itemprop=""執行批號"">H-2</SPAN>", report)
            Assert.DoesNotContain("H-1", report)
            ' 檢核結果表的範本空列已移除
            Assert.DoesNotMatch("<SPAN itemprop=""檢核項目"">\s*</SPAN>", report)
        Finally
            File.Delete(historyFile)
        End Try
    End Sub

    <Fact>
    Public Sub PlanNumber_CountsUpWithinAYear_AndRestartsInANewYear()
        Dim ini As String = Path.Combine(Application.StartupPath, "PlanNO.ini")
        Dim keep As Byte() = If(File.Exists(ini), File.ReadAllBytes(ini), Nothing)
        ' The ROC year is the Gregorian year minus 1911, written with three digits; for 2025 that
        ' is 114.
        Dim year As String = (Today.Year - 1911).ToString("000")
        Try
            ' The stored year is last year with ClearNo 41, so the next number restarts at 00001
            ' instead of 00042.
            File.WriteAllText(ini, "[Startup]" & vbCrLf & "ClearYear=" & (Today.Year - 1912).ToString("000") & vbCrLf & "ClearNo=41" & vbCrLf)
            Assert.Equal(year & "00001", GetPlanNo())
            Assert.Equal(year & "00002", GetPlanNo())
            ' With no file at all, numbering also starts at 00001.
            File.Delete(ini)
            Assert.Equal(year & "00001", GetPlanNo())
        Finally
            ' Restores whatever file was there, or removes the one the test created.
            If keep Is Nothing Then File.Delete(ini) Else File.WriteAllBytes(ini, keep)
        End Try
    End Sub

    ''' <summary>
    ''' 文件產生日期 limits what is appraised; the history query by run date finds the plan of
    ''' today and not of an earlier day.
    ''' </summary>
    <Fact>
    Public Sub DateFilters_DocumentDateLimitsTheAppraisal_RunDateFindsThePlan()
        Dim outDir As String = NewTempDir()
        Using form As New frmDetailScreen()
            form.Show()
            Application.DoEvents()
            Click(Find(Of Label)(form, "lblMenu2"))
            Find(Of RadioButton)(form, "rbtLimitDate").Checked = True
            ' The range 1110101–1121231 keeps DOC102 (1110620), DOC103 (1120101) and DOC104
            ' (1121120) and drops DOC101 (1100315), giving 3.
            Find(Of TextBox)(form, "txCrtDateS").Text = "1110101"
            Find(Of TextBox)(form, "txCrtDateE").Text = "1121231"
            Dim plan As String = Appraise(form, MakePackages(), outDir)
            Assert.Contains("此次鑑定報告中清查的封裝檔共有3個", ReportText(outDir, "技術鑑定報告"))

            Click(Find(Of Label)(form, "lblSubMenu2_6"))
            Find(Of RadioButton)(form, "rbQueryDate").Checked = True
            ' The first query covers the two days before today, so it should not contain today's
            ' plan.
            Find(Of DateTimePicker)(form, "dtQueryDate").Value = Today.AddDays(-2)
            Find(Of DateTimePicker)(form, "dtQueryDateE").Value = Today.AddDays(-1)
            Click(Find(Of Button)(form, "btnHistoryQuery"))
            ' The second query ends today and does find the plan.
            Find(Of DateTimePicker)(form, "dtQueryDateE").Value = Today
            Click(Find(Of Button)(form, "btnHistoryQuery"))
            ' The query table keeps the rows of both queries.
            Dim found As DataTable = CType(Find(Of DataGrid)(form, "dg2").DataSource, DataTable)
            ' Across the rows of both queries, the plan must appear exactly once.
            Assert.Equal(1, found.Select("HistoryPlanNo = '" & plan & "'").Length)
        End Using
    End Sub

    <Fact>
    Public Sub Appraisal_WithoutFoldersOrQueryRows_GivesTheCodesMessages()
        Using form As New frmDetailScreen()
            form.Show()
            Application.DoEvents()
            Click(Find(Of Label)(form, "lblMenu2"))
            Dim run = Function(inDir As String, outDir As String) As List(Of String)
                          Find(Of TextBox)(form, "txInPath").Text = inDir
                          Find(Of TextBox)(form, "txOutPath").Text = outDir
                          Return Answering(Sub() Click(Find(Of Button)(form, "btnCreatePlanNo")), DialogResult.Yes)
                      End Function
            ' With an empty input path, only that one message is shown.
            Assert.Equal({"待鑑定的電子檔案封裝檔路徑不可為空白"}, run("", NewTempDir()))
            Assert.Equal({"產出路徑不可為空白"}, run(MakePackages(), ""))
            ' Neither failed run assigns a plan number.
            Assert.Equal("", Find(Of TextBox)(form, "txPlanNo").Text)

            Click(Find(Of Label)(form, "lblSubMenu2_6"))
            Dim report = Function() Answering(Sub() Click(Find(Of Button)(form, "bnQueryReport")), DialogResult.Yes)
            ' The output path is checked before any query rows.
            Assert.Equal({"請輸入技術鑑定報告產生路徑"}, report())
            Find(Of TextBox)(form, "txQueryOutPath").Text = NewTempDir()
            ' With an output path but no queried rows, the report is refused with 無查詢資料.
            Assert.Equal({"無查詢資料"}, report())
        End Using
    End Sub
End Class
