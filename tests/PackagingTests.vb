Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports Com.Fennono.DigitalFilesToolKits
Imports Com.Fennono.DigitalFilesToolKits.Entity

''' <summary>
''' 智慧卡：執行卡片替身工具(stubs/card)。它沿用已有的卡片金鑰與憑證(沒有才建立)，
''' 並把測試CA的 CAWHITELIST.XML 等寫到 Folder
''' </summary>
Public Class CardFixture
    ''' <summary>
    ''' Each CardFixture gets its own empty temporary folder. xUnit makes one fixture for the whole
    ''' PackagingTests class, so every test in it shares the files the card stub writes here.
    ''' </summary>
    Public ReadOnly Folder As String = NewTempDir()

    Public Sub New()
        ' The card stub runs under mono with its own path and Folder as quoted arguments.
        ' UseShellExecute is False so the process starts directly. The constructor waits for the
        ' exit, so CAWHITELIST.XML is in Folder before any test copies it.
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(Application.StartupPath, "HiCOSCard.exe") & """ """ & Folder & """")
        psi.UseShellExecute = False
        Using p As Process = Process.Start(psi)
            p.WaitForExit()
        End Using
    End Sub
End Class

''' <summary>
''' 封裝作業：詮釋資料與影像檔，封裝成電子檔案封裝檔、媒體封裝檔與移轉封裝檔
''' </summary>
Public Class PackagingTests
    Implements IClassFixture(Of CardFixture)

    Private ReadOnly card As CardFixture

    Public Sub New(card As CardFixture)
        Me.card = card
    End Sub

    ''' <summary>案卷 1 兩件、案卷 2 三件：案次號、目次號、收文號</summary>
    Private Shared ReadOnly Docs As String(,) = {{"1", "1", "1040000011"}, {"1", "2", "1040000012"}, {"2", "1", "1040000021"}, {"2", "2", "1040000022"}, {"2", "3", "1040000023"}}

    ''' <summary>每件一個影像檔資料夾，各 2 個 TIFF 檔(P2.TIF 先寫、副檔名大寫，P1.tif)，資料夾名稱依對應規則</summary>
    Private Shared Sub WriteImages(imgDir As String, folderName As Func(Of Integer, String))
        ' There is one folder per row of Docs. folderName maps the row index to the name that the
        ' test's mapping rule expects.
        For i As Integer = 0 To Docs.GetLength(0) - 1
            Dim dir As String = Path.Combine(imgDir, folderName(i))
            Directory.CreateDirectory(dir)
            ' P2 is written before P1 and with an upper-case extension, so neither creation order
            ' nor extension case puts the pages in order.
            ' CommandLinePackagesAndTheCheckFindsNoError checks that P1.TIF comes first in each
            ' package.
            For p As Integer = 2 To 1 Step -1
                Using bmp As New Bitmap(16, 16)
                    bmp.Save(Path.Combine(dir, "P" & p & If(p = 2, ".TIF", ".tif")), ImageFormat.Tiff)
                End Using
            Next
        Next
    End Sub

    ''' <summary>XML 詮釋資料：案卷與案件分離(case.xml、doc.xml)或整合(case.xml)；without 為缺「案由」的案件</summary>
    Private Shared Sub WriteXmlMetadata(dir As String, Optional without As Integer = -1, Optional oneFile As Boolean = False)
        Dim cases As New StringBuilder("<ROWSET>")
        For c As Integer = 1 To 2
            cases.Append("<案卷><年度號>104</年度號><分類號>0101</分類號><案次號>" & c & "</案次號><案名>測試案" & c & "</案名><保存年限>10</保存年限><密等 代碼=""1""/></案卷>")
        Next
        ' With oneFile, the documents are appended to the same builder after the two cases, giving
        ' one ROWSET in case.xml. Otherwise case.xml is closed and written now, and the documents
        ' start a new ROWSET for doc.xml.
        Dim rows As StringBuilder = If(oneFile, cases, New StringBuilder("<ROWSET>"))
        If Not oneFile Then File.WriteAllText(Path.Combine(dir, "case.xml"), cases.Append("</ROWSET>").ToString)
        ' The default without of -1 matches no index, so every document has 案由; without = 1 drops
        ' it from the second row only. 文件產生日期 is 104010 followed by the index, from 1040100 to
        ' 1040104.
        For i As Integer = 0 To Docs.GetLength(0) - 1
            rows.Append("<案件><年度號>104</年度號><分類號>0101</分類號><案次號>" & Docs(i, 0) & "</案次號><卷次號>1</卷次號><目次號>" & Docs(i, 1) &
                        "</目次號>" & If(i = without, "", "<案由>案由" & i & "</案由>") & "<文件產生日期>104010" & i & "</文件產生日期><收文字號><文字>府授字第" & Docs(i, 2) &
                        "號</文字></收文字號><密等 代碼=""1""/><數量>2</數量></案件>")
        Next
        File.WriteAllText(Path.Combine(dir, If(oneFile, "case.xml", "doc.xml")), rows.Append("</ROWSET>").ToString)
    End Sub

    ''' <summary>命令列模式 3 的設定檔：「鍵>值」，每行一項；選項(more)在讀取它們的路徑之前</summary>
    Private Shared Function Settings(dir As String, volumeMB As String, ParamArray more As String()) As String
        Dim path As String = IO.Path.Combine(dir, "settings.txt")
        ' Lines come in the order fixed keys, then more, then the four paths, so Settings(dir,
        ' "600") writes seven lines. The local variable path hides IO.Path, which is why IO.Path
        ' is spelled out.
        File.WriteAllLines(path, New String() {"檔案移出機關代碼>A12345678", "檔案移出機關名稱>測試機關", "儲存媒體容量大小(MB)>" & volumeMB}.Concat(more).Concat({
            "詮釋資料路徑(案卷)>" & IO.Path.Combine(dir, "case.xml"),
            "詮釋資料路徑(案件)>" & IO.Path.Combine(dir, "doc.xml"),
            "待封裝電子檔案路徑>" & IO.Path.Combine(dir, "img"),
            "電子檔案封裝檔產出路徑>" & IO.Path.Combine(dir, "out")}))
        Return path
    End Function

    Private Shared Function Packages(dir As String) As String()
        ' Only electronic file packages end in O.XML. MEDIA_ENVE.XML, TRANSFER_ENVE.XML and
        ' MetaData.XML end otherwise and are not matched.
        Return Directory.GetFiles(Path.Combine(dir, "out"), "*O.XML", SearchOption.AllDirectories)
    End Function

    ''' <summary>開啟主視窗的封裝畫面(案卷與案件分離)，填入機關與 dir 下的各路徑</summary>
    Private Shared Sub FillPackagingScreen(form As frmDetailScreen, dir As String)
        form.Show()
        Click(Find(Of Label)(form, "lblMenu3"))
        Click(Find(Of Label)(form, "lblSubMenu3_1"))
        Find(Of TextBox)(form, "txtOrgNo").Text = "A12345678"
        Find(Of TextBox)(form, "txtOrgName").Text = "測試機關"
        Find(Of TextBox)(form, "txtMetaDataCasePath").Text = Path.Combine(dir, "case.xml")
        Find(Of TextBox)(form, "txtMetaDataDocPath").Text = Path.Combine(dir, "doc.xml")
        Find(Of TextBox)(form, "txtDigitFilePath").Text = Path.Combine(dir, "img")
        Find(Of TextBox)(form, "txtEnvelopOutputPath").Text = Path.Combine(dir, "out")
        Find(Of TextBox)(form, "txtLogPath").Text = dir
    End Sub

    <Fact>
    Public Sub CommandLinePackagesAndTheCheckFindsNoError()
        Dim dir As String = NewTempDir()
        WriteXmlMetadata(dir)
        WriteImages(Path.Combine(dir, "img"), Function(i) Docs(i, 2))

        RunProgram("3", Settings(dir, "600"), dir, "0000")

        Dim out As String = Path.Combine(dir, "out")
        Assert.Equal(5, Packages(dir).Length)
        Assert.Single(Directory.GetFiles(out, "MEDIA_ENVE.XML", SearchOption.AllDirectories))
        Assert.Single(Directory.GetFiles(out, "MetaData.XML", SearchOption.AllDirectories))
        Assert.Single(Directory.GetFiles(out, "TRANSFER_ENVE.XML", SearchOption.AllDirectories))
        ' Only dir itself is searched for *.log, and exactly one log must be there.
        Assert.DoesNotContain("發生錯誤", File.ReadAllText(Directory.GetFiles(dir, "*.log").Single()))
        For Each p As String In Packages(dir)
            Dim text As String = File.ReadAllText(p)
            ' InRange(x, 0, y) needs P1.TIF to be present (index 0 or more) and to appear no later
            ' than P2.TIF.
            Assert.InRange(text.IndexOf("P1.TIF"), 0, text.IndexOf("P2.TIF"))
        Next

        ' 檢測：如使用者以「更新白名單」裝入卡片替身寫出的、含測試CA的 CAWHITELIST.XML
        Dim datas As String = Path.Combine(Application.StartupPath, "Datas")
        ' The whitelist written by the card stub replaces the program's own. CA_Hash.txt is
        ' rewritten to match it: the SHA-1 of the new file as upper-case hex, two characters per
        ' byte, 40 characters in all.
        File.Copy(Path.Combine(card.Folder, "CAWHITELIST.XML"), Path.Combine(datas, "CAWhiteList.xml"), True)
        Using sha1 As New Security.Cryptography.SHA1Managed()
            File.WriteAllText(Path.Combine(datas, "CA_Hash.txt"), String.Concat(sha1.ComputeHash(File.ReadAllBytes(Path.Combine(datas, "CAWhiteList.xml"))).Select(Function(b) b.ToString("X2"))))
        End Using
        ' Restoring both files from the lib folder in Finally keeps a failed check from leaving
        ' the test whitelist in place for later tests.
        Try
            Using form As New frmDetailScreen()
                form.Show()
                For Each p As String In Packages(dir)
                    ' Each package must verify as 無錯誤. The message carries the path and the
                    ' result, so a failure shows which package failed and how.
                    Dim xf As New XMLFile(p, False, True)
                    Assert.True(xf.xMLFile驗證結果 = EnumModule.XMLFile驗證結果.無錯誤, p & ": " & xf.xMLFile驗證結果.ToString)
                Next
            End Using
        Finally
            For Each name As String In {"CAWhiteList.xml", "CA_Hash.txt"}
                File.Copy(Path.Combine(Application.StartupPath, "lib", name), Path.Combine(datas, name), True)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub FileNumberRuleFindsFoldersNamedByTheFiveNumbers()
        Dim dir As String = NewTempDir()
        ' 案卷與案件整合的單一 CSV 檔(設定檔中「詮釋資料路徑(案卷)」的 case.xml)
        File.WriteAllLines(Path.Combine(dir, "case.xml"), New String() {"年度號(*),分類號(*),案次號(*),卷次號,目次號(*),案名,案由(*),文件產生日期,收文字號,密等,數量,附件紀錄"}.Concat(
            Enumerable.Range(0, Docs.GetLength(0)).Select(Function(i) "104,0101," & Docs(i, 0) & ",1," & Docs(i, 1) & ",測試案,案由" & i & ",1040105,府授字第" & Docs(i, 2) & "號,1,2,0")))
        ' Folder names join 年度號 104, 分類號 0101, 案次號, 卷次號 1 and 目次號. For example, row 0 gives
        ' 1040101111, the first expected package name.
        WriteImages(Path.Combine(dir, "img"), Function(i) "1040101" & Docs(i, 0) & "1" & Docs(i, 1))

        ' The options select CSV metadata, mapping rule 2 and the integrated metadata format.
        RunProgram("3", Settings(dir, "600", "詮釋資料檔案型式(1：XML；2：CSV)>2",
            "檔案詮釋資料與影像檔對應規則(1：收文號或發文號；2：依檔案；3：使用者自建)>2",
            "詮釋資料格式(1：檔案目錄彙送格式（附件七或附錄2）(案卷與案件分離)；2：檔案目錄彙送格式（附件七或附錄2）(案卷與案件整合)；3：檔案目錄傳輸格式表（附表三）)>2"), dir, "0000")

        Assert.Equal({"1040101111O.XML", "1040101112O.XML", "1040101211O.XML", "1040101212O.XML", "1040101213O.XML"}, Packages(dir).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub UserMappingFilePackagesOnlyTheDocumentsItMaps()
        Dim dir As String = NewTempDir()
        WriteXmlMetadata(dir, oneFile:=True)
        ' Folder names scan0 to scan4 carry no document number, so only the mapping file can link
        ' them to documents.
        WriteImages(Path.Combine(dir, "img"), Function(i) "scan" & i)
        ' 對照表(收文號,影像檔路徑)：第一行為標題；最後一件未列入
        Dim map As String = Path.Combine(dir, "map.txt")
        ' Range(0, 4) lists indexes 0 to 3 after the header, leaving out Docs row 4 (1040000023)
        ' and its folder scan4.
        File.WriteAllLines(map, New String() {"收文號,影像檔路徑"}.Concat(Enumerable.Range(0, 4).Select(Function(i) Docs(i, 2) & "," & Path.Combine(dir, "img", "scan" & i))))

        RunProgram("3", Settings(dir, "600", "檔案詮釋資料與影像檔對應規則(1：收文號或發文號；2：依檔案；3：使用者自建)>3",
            "使用者自建之對照表檔案(收文號，影像檔路徑)>" & map,
            "詮釋資料格式(1：檔案目錄彙送格式（附件七或附錄2）(案卷與案件分離)；2：檔案目錄彙送格式（附件七或附錄2）(案卷與案件整合)；3：檔案目錄傳輸格式表（附表三）)>2"), dir, "0000")

        Assert.Equal({"1040000011O.XML", "1040000012O.XML", "1040000021O.XML", "1040000022O.XML"}, Packages(dir).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub SmallVolumeSizeSplitsThePackageIntoTwoVolumes()
        Dim dir As String = NewTempDir()
        WriteXmlMetadata(dir)
        WriteImages(Path.Combine(dir, "img"), Function(i) Docs(i, 2))
        ' 前兩件各有一個約 0.6 MB 的影像檔，容量 1 MB 放不下兩件
        Dim noise(600000 - 1) As Byte
        Call New Random(1).NextBytes(noise)
        For i As Integer = 0 To 1
            Using bmp As New Bitmap(400, 375, PixelFormat.Format32bppArgb)
                Dim bits As BitmapData = bmp.LockBits(New Rectangle(0, 0, 400, 375), ImageLockMode.WriteOnly, bmp.PixelFormat)
                ' A 32-bit format has a stride of 400 × 4 = 1600 bytes with no padding, so one
                ' contiguous copy from Scan0 covers every row.
                Marshal.Copy(noise, 0, bits.Scan0, noise.Length)
                bmp.UnlockBits(bits)
                ' This overwrites the P1.tif that WriteImages put in the folders of the first two
                ' documents.
                bmp.Save(Path.Combine(dir, "img", Docs(i, 2), "P1.tif"), ImageFormat.Tiff)
            End Using
        Next

        ' A 1 MB volume cannot hold both large documents, so packaging must start a second volume.
        RunProgram("3", Settings(dir, "1"), dir, "0000")

        Dim medias As String() = Directory.GetFiles(Path.Combine(dir, "out"), "MEDIA_ENVE.XML", SearchOption.AllDirectories)
        Assert.Equal(2, medias.Length)
        Assert.Equal(5, Packages(dir).Length)
        ' 每卷的媒體封裝檔只列該卷內的電子檔案封裝檔
        For Each media As String In medias
            Dim doc As New Xml.XmlDocument With {.XmlResolver = Nothing}
            doc.Load(media)
            ' Only URIs containing O.XML are package references, which leaves out MetaData.XML and
            ' #SignTime. Backslashes become forward slashes so the relative path resolves on Unix.
            For Each uri As Xml.XmlAttribute In doc.SelectNodes("//Reference/@URI[contains(., 'O.XML')]")
                Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(media), uri.Value.Replace("\", "/"))), uri.Value)
            Next
        Next
        Dim transfer As New Xml.XmlDocument With {.XmlResolver = Nothing}
        transfer.Load(Directory.GetFiles(Path.Combine(dir, "out"), "TRANSFER_ENVE.XML", SearchOption.AllDirectories).Single())
        ' The transfer package's 電子媒體編號 list must equal the names of the two folders holding
        ' MEDIA_ENVE.XML, in any order.
        Assert.Equal(medias.Select(Function(m) Path.GetFileName(Path.GetDirectoryName(m))).OrderBy(Function(n) n),
                     transfer.SelectNodes("//電子媒體編號").Cast(Of Xml.XmlNode).Select(Function(n) n.InnerText).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub CasesAreMadeFromTheDocumentsWhenTheCaseTableIsEmpty()
        Dim dir As String = NewTempDir()
        WriteXmlMetadata(dir)
        ' 案卷表沒有資料列，案卷由案件(含案名)產生；案卷 2 的案件在卷次 2
        File.WriteAllText(Path.Combine(dir, "case.xml"), "<ROWSET></ROWSET>")
        Dim doc As String = Path.Combine(dir, "doc.xml")
        ' Adds 案名 to every document and moves the three documents of 案次號 2 from 卷次號 1 to 卷次號 2.
        ' The match relies on 卷次號 following 案次號 directly, as WriteXmlMetadata writes it.
        File.WriteAllText(doc, File.ReadAllText(doc).Replace("</目次號>", "</目次號><案名>測試案</案名>").Replace("<案次號>2</案次號><卷次號>1<", "<案次號>2</案次號><卷次號>2<"))
        WriteImages(Path.Combine(dir, "img"), Function(i) Docs(i, 2))

        RunProgram("3", Settings(dir, "600"), dir, "0000")

        Assert.Equal(5, Packages(dir).Length)
        Dim meta As New Xml.XmlDocument With {.XmlResolver = Nothing}
        meta.Load(Directory.GetFiles(Path.Combine(dir, "out"), "MetaData.XML", SearchOption.AllDirectories).Single())
        ' 每個案卷的數量只算自己的卷
        Assert.Equal({"1", "1"}, meta.SelectNodes("//案卷/數量").Cast(Of Xml.XmlNode).Select(Function(n) n.InnerText))
    End Sub

    <Fact>
    Public Sub MalformedCaseMetadataIsReportedBeforePackaging()
        Dim dir As String = NewTempDir()
        WriteXmlMetadata(dir)
        ' 案卷詮釋資料不是合式的 XML：封裝前的檢核以訊息告知，不中斷
        File.WriteAllText(Path.Combine(dir, "case.xml"), "<ROWSET><案卷>")
        ' The image folder exists but is empty, since the message is expected before any image is
        ' needed.
        Directory.CreateDirectory(Path.Combine(dir, "img"))
        Using form As New frmDetailScreen()
            FillPackagingScreen(form, dir)

            Dim messages As List(Of String) = Answering(Sub() Click(Find(Of Button)(form, "btnStartEnvelop")))

            ' 告知一次；合式的案件詮釋資料不被說成有錯
            Dim message As String = messages.Single()
            ' Splitting on the phrase gives one more piece than there are occurrences: one
            ' occurrence gives two pieces, so the count is 1.
            Assert.Equal(1, message.Split({"詮釋資料(案卷)格式錯誤"}, StringSplitOptions.None).Length - 1)
            Assert.DoesNotContain("詮釋資料(案件)格式錯誤", message)

            ' 案卷與案件整合的詮釋資料不是合式的 XML，也在封裝前告知
            Find(Of RadioButton)(form, "rbtAtt7_in_1").Checked = True
            Find(Of TextBox)(form, "txtMetaDataAllinOnePath").Text = Path.Combine(dir, "case.xml")
            messages = Answering(Sub() Click(Find(Of Button)(form, "btnStartEnvelop")))
            Assert.Contains("詮釋資料格式錯誤", messages.Single())
        End Using
    End Sub

    <Fact>
    Public Sub MissingRequiredFieldIsAskedForTheAnswerIsPackagedAndTheLogOpens()
        Dim dir As String = NewTempDir()
        ' without = 1 removes 案由 from Docs row 1, whose package 1040000012O.XML is checked at the
        ' end.
        WriteXmlMetadata(dir, 1)
        WriteImages(Path.Combine(dir, "img"), Function(i) Docs(i, 2))
        Dim fixFormSeen As Boolean = False

        ' 使用者：輸入 PIN 碼、在粉紅色的必要欄位輸入「案由」後按確定、回覆訊息方塊
        Dim user As New Timer With {.Interval = 50}
        AddHandler user.Tick,
            Sub()
                ' ToList copies OpenForms first, because clicking OK closes forms and would change
                ' the collection during the loop.
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If TypeOf f Is frmPinCode Then
                        Find(Of TextBox)(f, "textBoxPinCode").Text = "0000"
                        Click(Find(Of Button)(f, "buttonOK"))
                    ElseIf TypeOf f Is frmFixMustColValues AndAlso Find(Of DataGridView)(f, "dataGridViewDoc").Rows.Count > 0 Then
                        fixFormSeen = True
                        Dim grid As DataGridView = Find(Of DataGridView)(f, "dataGridViewDoc")
                        For Each row As DataGridViewRow In grid.Rows
                            If Convert.ToString(row.Cells("案由").Value) = "" Then row.Cells("案由").Value = "補正的案由"
                        Next
                        Click(Find(Of Button)(f, "buttonOK"))
                    ElseIf f.GetType().Name = "MessageBoxForm" Then
                        f.DialogResult = DialogResult.OK
                    End If
                Next
            End Sub
        Using form As New frmDetailScreen()
            FillPackagingScreen(form, dir)
            ' 測試程式帶參數執行時，程式把它們當成自己的命令列，PIN 碼便取自命令列模式 3 設定的 password
            GetType(frmDetailScreen).GetField("password", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(form, "0000")
            Find(Of RadioButton)(form, "rbSha1").Checked = True
            user.Start()
            Try
                ' Click returns only when packaging and all its dialogs are done. Finally disposes
                ' the timer even if packaging throws, so it stops answering forms.
                Click(Find(Of Button)(form, "btnStartEnvelop"))
            Finally
                user.Dispose()
            End Try

            ' 檢視紀錄檔交付開啟的是這次封裝寫在紀錄檔路徑下的紀錄檔
            Dim logFile As String = Opened(Sub() Click(Find(Of Label)(form, "lblSubMenu3_5")))
            ' txtLogPath was set to dir, so the opened log must sit directly in dir and must not
            ' be empty.
            Assert.Equal(dir, Path.GetDirectoryName(logFile))
            Assert.NotEmpty(File.ReadAllText(logFile))
        End Using

        Assert.True(fixFormSeen)
        ' Single with a predicate fails unless exactly one package has the fixed document's name.
        Dim fixedDoc As String = Packages(dir).Single(Function(p) Path.GetFileName(p) = Docs(1, 2) & "O.XML")
        Dim pkg As New Xml.XmlDocument With {.XmlResolver = Nothing}
        pkg.Load(fixedDoc)
        Assert.Equal("補正的案由", pkg.SelectSingleNode("//詮釋資料/案件/案由").InnerText)
        ' 選擇 SHA1 的封裝檔，簽章以 SHA1 計算，驗章通過
        Assert.Equal(0, New XMLFile(fixedDoc, False, True).xMLFile驗證結果 And EnumModule.XMLFile驗證結果.簽章錯誤)
        ' 媒體封裝檔的加簽時間也以宣告的 SHA1 計算雜湊值
        Dim media As New Xml.XmlDocument With {.XmlResolver = Nothing}
        media.Load(Directory.GetFiles(Path.Combine(dir, "out"), "MEDIA_ENVE.XML", SearchOption.AllDirectories).Single())
        Dim signTimeRef As Xml.XmlNode = media.SelectSingleNode("//Reference[@URI='#SignTime']")
        Dim u As New Util
        ' The digest is recomputed by canonicalising the 加簽時間 element and hashing it with the
        ' algorithm URI named in the reference's DigestMethod. The result is compared with that
        ' reference's DigestValue.
        Assert.Equal(u.GetStrHash(u.GetCanonicalXML(media.SelectSingleNode("//加簽時間").OuterXml), signTimeRef.SelectSingleNode("DigestMethod/@Algorithm").Value),
                     signTimeRef.SelectSingleNode("DigestValue").InnerText)
    End Sub
End Class
