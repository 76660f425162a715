Imports System.Configuration
Imports System.Data.Common
Imports System.IO
Imports System.Runtime.ExceptionServices
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports Com.Fennono.DigitalFilesToolKits
Imports Com.Fennono.DigitalFilesToolKits.DataAcess
Imports Com.Fennono.DigitalFilesToolKits.Entity
Imports Microsoft.Reporting.WinForms


''' <summary>
''' 檢測統計報表、檢測紀錄、檢測紀錄查詢、移轉(交)封裝檔檢測
''' </summary>
''' <remarks>
''' The packages are made here as EnvelopProcess writes them, unsigned (SignatureValue empty) and
''' checked with signature checking off. Each carries the signer certificate below; its CA goes into
''' the user's intermediate store and the custom whitelist while a test runs, so the certificate
''' checks pass.
''' </remarks>
Public Class ReportAndLogTests
    Implements IDisposable

    ' A test CA and a signer certificate it issued (valid 2020 to 2099), made for these tests.
    Private Const CaCert As String = "MIIB8TCCAVqgAwIBAgIBATANBgkqhkiG9w0BAQsFADAaMRgwFgYDVQQDDA9UZXN0IEFyY2hpdmUgQ0EwIBcNMjAwMTAxMDAwMDAwWhgPMjA5OTEyMzEwMDAwMDBaMBoxGDAWBgNVBAMMD1Rlc3QgQXJjaGl2ZSBDQTCBnzANBgkqhkiG9w0BAQEFAAOBjQAwgYkCgYEA15COW/v+8KzWFsmziZVOjpXzkAY3PcSn2JhXg+r/+9EZomOVxGn3S3eYIsaRNJrKnor/hHl7Z5Mk/cTZNF9zRPNh5ozNNOAuMqR6WjANv3cqt65e8RdLJV7qUgVNiW3FPh/43yYiLWAKc34CxcIjhjt1pOTddos1qSSJFky2HfMCAwEAAaNFMEMwEgYDVR0TAQH/BAgwBgEB/wIBADAOBgNVHQ8BAf8EBAMCAQYwHQYDVR0OBBYEFAXPvxbEU025dlIrlERNFb98qOWrMA0GCSqGSIb3DQEBCwUAA4GBAF4UOKUcbW2t9qZVEaBAc/mKSzvYRzB6hqw7jdYCGXbN2MeZHRJNZUfawYPdQjv4NCi3jm8AUWOGM+BWKwQ1gbVxzEYL+6aEyNhtTGl6WRPOg4f7McCIbEuXw8A08pfAA8Its2ziYrh/7LjdtD0JGhZ7IHt6S3c3aMhtOKvlSOM2"
    ''' <summary>
    ''' Sig puts this certificate into the KeyInfo of every package, media and transfer file written
    ''' here.
    ''' </summary>
    Private Const SignerCert As String = "MIIB0jCCATugAwIBAgIBAjANBgkqhkiG9w0BAQsFADAaMRgwFgYDVQQDDA9UZXN0IEFyY2hpdmUgQ0EwIBcNMjAwMTAxMDAwMDAwWhgPMjA5OTEyMzEwMDAwMDBaMB0xGzAZBgNVBAMMElRlc3QgQWdlbmN5IFNpZ25lcjCBnzANBgkqhkiG9w0BAQEFAAOBjQAwgYkCgYEAuHpN5vaottseT0ME9XZYkCQyjt1b7SW60ZiOb7GY22rfZPBRoJVyP3dOGYBN7fT+rzOgIlhkIE7glHmQRM1pdxlv3A8glC81R/4nWNrJdPX2d8lbTtVJMtZtZpD0rpKtZGuPMNTQh5okkC/UShftdo8KqalZ8CTMjjpwc/q5UWkCAwEAAaMjMCEwHwYDVR0jBBgwFoAUBc+/FsRTTbl2UiuURE0Vv3yo5aswDQYJKoZIhvcNAQELBQADgYEAJ9mGDhgcvhtqmFq3dcd7DZ6k7GiBTf7mAhkXk6eFUPEPPo5FP/r1EkCILoFFWKhxILJa7ybY1ORQZtlC287nLgCbawSFk9ZHamkEo9therQtCPvR6Gfh0ckjw1lEoyE/qo9Sr9hlGZrR7z/Az89zFv6vqjZM+SPvGCmUngG9Oio="
    ''' <summary>
    ''' This is the digest algorithm URI for every Reference written by Ref, matching the SHA-1 that
    ''' Hash computes.
    ''' </summary>
    Private Const D As String = "http://www.w3.org/2000/09/xmldsig#sha1"

    ''' <summary>
    ''' xUnit creates a new instance for each test, so the constructor and Dispose wrap every test
    ''' and these fields belong to one test.
    ''' </summary>
    Private ReadOnly _ca As New X509Certificate2(Convert.FromBase64String(CaCert))
    Private ReadOnly _whiteList As String = Path.Combine(Application.StartupPath, "Datas", "Custom_CAWhiteList.xml")
    ''' <summary>
    ''' These are the whitelist's bytes before the constructor rewrites it; Dispose writes them
    ''' back.
    ''' </summary>
    Private ReadOnly _whiteListBytes As Byte()
    Private ReadOnly _dirs As New List(Of String)
    ''' <summary>
    ''' The value is read before the constructor changes it, so Dispose restores the value the
    ''' configuration had.
    ''' </summary>
    Private ReadOnly _signatureCheck As String = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings("rbtCheckSignature").Value

    Public Sub New()
        Using store As New X509Store(StoreName.CertificateAuthority, StoreLocation.CurrentUser)
            store.Open(OpenFlags.ReadWrite)
            store.Add(_ca)
        End Using
        _whiteListBytes = File.ReadAllBytes(_whiteList)
        ' The whitelist is reduced to this one CA, keyed by its thumbprint in lower case;
        ' Thumbprint itself returns upper-case hex.
        File.WriteAllText(_whiteList, "<CAWhiteList><CA><thumbprint>" & _ca.Thumbprint.ToLower() & "</thumbprint></CA></CAWhiteList>")
        ' Signature checking is turned off in the saved configuration because every package here
        ' has an empty SignatureValue.
        SaveSignatureCheck("False")
    End Sub

    ''' <summary>
    ''' Undoes the constructor's changes. It deletes the temporary folders, restores the setting and
    ''' the whitelist bytes, and removes the CA from the store.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each dir As String In _dirs
            Directory.Delete(dir, True)
        Next
        SaveSignatureCheck(_signatureCheck)
        File.WriteAllBytes(_whiteList, _whiteListBytes)
        Using store As New X509Store(StoreName.CertificateAuthority, StoreLocation.CurrentUser)
            store.Open(OpenFlags.ReadWrite)
            store.Remove(_ca)
        End Using
    End Sub

    <Fact>
    Public Sub SessionReportListsTheCheckedFilesByResultWithStatistics()
        ' Lower-case .xml: the folder check lists *.xml, which is case-sensitive under Mono.
        Dim dir As String = TempDir()
        Dim good1 As String = WritePackage(Path.Combine(dir, "a"), "DOC001", "1", "001", ".xml")
        Dim good2 As String = WritePackage(Path.Combine(dir, "b"), "DOC002", "1", "002", ".xml")
        Dim broken As String = WritePackage(Path.Combine(dir, "c"), "DOC003", "1", "003", ".xml")
        ' Appending text changes P1.TIF after its digest was written, so only package c fails its
        ' hash check.
        File.AppendAllText(Path.Combine(dir, "c", "P1.TIF"), "changed")
        Using form As New frmDetailScreen()
            form.Show()
            Application.DoEvents()
            ' The radio buttons choose no signature checking and a whole folder as the input.
            Find(Of RadioButton)(form, "rbtCheckSignature_False").Checked = True
            Find(Of RadioButton)(form, "rbtOpenDirectory").Checked = True
            Find(Of TextBox)(form, "txtCheckXMLPath").Text = dir
            Click(Find(Of Button)(form, "btnCheckXML"))

            WithDialog(Of Report)(Find(Of Label)(form, "lblSubMenu1_3"),
                Sub(report)
                    Dim filter As ComboBox = Find(Of ComboBox)(report, "comboBoxFilter")
                    ' listed reads the XMLFile list bound to the first report viewer and returns
                    ' the file names sorted, so each filter setting can be compared with an
                    ' ordered array.
                    Dim listed = Function() DirectCast(Find(Of ReportViewer)(report, "reportViewer1").LocalReport.DataSources(0).Value, List(Of XMLFile)).Select(Function(xf) xf.fileName).OrderBy(Function(n) n).ToArray()
                    Assert.Equal({good1, good2, broken}.OrderBy(Function(n) n).ToArray(), listed())
                    ' Index 1 must list only the two good packages, and index 2 only the broken
                    ' one.
                    filter.SelectedIndex = 1
                    Assert.Equal({good1, good2}.OrderBy(Function(n) n).ToArray(), listed())
                    filter.SelectedIndex = 2
                    Assert.Equal({broken}, listed())

                    ' After button1, the second viewer's data source must hold a single Statistics
                    ' row: 2 passed, 1 failed.
                    Click(Find(Of Button)(report, "button1"))
                    Dim stat As Statistics = DirectCast(Find(Of ReportViewer)(report, "reportViewer2").LocalReport.DataSources(0).Value, List(Of Statistics)).Single()
                    Assert.Equal(2, stat.Successed)
                    Assert.Equal(1, stat.Failed)
                End Sub)
        End Using
    End Sub

    ''' <summary>A package whose only finding is a page of a kind not allowed (外部檔案不符規定) is a warning.</summary>
    <Fact>
    Public Sub WarningOnlyPackageCountsAsPassedButIsListedAsFailed()
        Dim dir As String = TempDir()
        Using form As New frmDetailScreen()
            form.Show()
            Application.DoEvents()
            Dim xfc As New XMLFileCollection
            xfc.Add(New XMLFile(WritePackage(Path.Combine(dir, "a"), "DOC001", "1", "001"), False, False))
            ' BMP pages make the result exactly 外部檔案不符規定, since the pages otherwise match their
            ' digests.
            Dim warned As New XMLFile(WritePackage(Path.Combine(dir, "b"), "DOC002", "1", "002", pageExtension:=".BMP"), False, False)
            Assert.Equal(EnumModule.XMLFile驗證結果.外部檔案不符規定, warned.xMLFile驗證結果)
            xfc.Add(warned)

            ' The success filter of XMLFileC leaves out the warned package, while StatisticsC
            ' counts both packages as passed and none as failed.
            Assert.Equal({xfc(0)}, New XMLFileC(xfc, "僅列出成功的檔案").GetXMLFiles())
            Assert.Equal({warned}, New XMLFileC(xfc, "僅列出失敗的檔案").GetXMLFiles())
            Dim stat As Statistics = New StatisticsC(xfc).GetStatistics().Single()
            Assert.Equal(2, stat.Successed)
            Assert.Equal(0, stat.Failed)
        End Using
    End Sub

    <Fact>
    Public Sub CheckLogListsTheFilesRowOfACheckedPackage()
        Dim package As String = WritePackage(TempDir(), "DOC001", "1", "001")
        Using form As New frmDetailScreen()
            form.Show()
            Application.DoEvents()
            Find(Of RadioButton)(form, "rbtCheckSignature_False").Checked = True
            ' rbtOpenFile makes the check take the single package named in txtCheckXMLPath.
            Find(Of RadioButton)(form, "rbtOpenFile").Checked = True
            Find(Of TextBox)(form, "txtCheckXMLPath").Text = package
            Click(Find(Of Button)(form, "btnCheckXML"))

            WithDialog(Of Logs)(Find(Of Label)(form, "lblSubMenu1_4"),
                Sub(logs)
                    Dim rows As DataTable = DirectCast(Find(Of DataGridView)(logs, "dataGridViewLogs").DataSource, DataTable)
                    ' Among all rows of the log table, exactly one must have this package's path
                    ' as FileName, with ErrorMessage 無錯誤.
                    Assert.Equal("無錯誤", rows.Select().Single(Function(r) r("FileName").ToString() = package)("ErrorMessage").ToString())
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub QueryListsTheRowsInsideTheDatesAndAgencyAndSplitsThemByResult()
        ' Eight hex digits of a GUID keep the agency name unique, so neither the Orgs lookup nor
        ' the LIKE cleanup touches rows from other runs.
        Dim org As String = "查詢測試機關" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Using form As New frmDetailScreen()
            form.Show()
            Application.DoEvents()
            Dim orgId As Object = Nothing
            Try
                ' The Insert returns no value, so the OrgID is read back by the unique name on the
                ' next line.
                orgId = Sql("Insert Into Orgs (OrgCode,OrgFullName) Values(?,?)", "9999999999", org)
                orgId = Sql("Select OrgID From Orgs Where OrgFullName = ?", org)
                ' There are four rows: yesterday passing, today failing, thirty days ago, and
                ' today under another agency. With the last seven days and this agency as the
                ' criteria, only the first two are inside.
                Sql("Insert Into Files (FileName,CheckDate,OrgID,ErrorMessage,PlanNo) Values(?,?,?,?,?)", org & "_inside_pass", DateTime.Today.AddDays(-1), orgId, "無錯誤", "")
                Sql("Insert Into Files (FileName,CheckDate,OrgID,ErrorMessage,PlanNo) Values(?,?,?,?,?)", org & "_inside_fail", DateTime.Today, orgId, "外部檔案雜湊值錯誤", "")
                Sql("Insert Into Files (FileName,CheckDate,OrgID,ErrorMessage,PlanNo) Values(?,?,?,?,?)", org & "_before", DateTime.Today.AddDays(-30), orgId, "無錯誤", "")
                Sql("Insert Into Files (FileName,CheckDate,OrgID,ErrorMessage,PlanNo) Values(?,?,?,?,?)", org & "_other_agency", DateTime.Today, AppSettings.OrgID, "無錯誤", "")

                WithDialog(Of Query)(Find(Of Label)(form, "lblSubMenu1_5"),
                    Sub(query)
                        Find(Of TextBox)(query, "textBoxOrgan").Text = org
                        Find(Of DateTimePicker)(query, "dateTimePickerStart").Value = DateTime.Today.AddDays(-7)
                        Find(Of DateTimePicker)(query, "dateTimePickerEnd").Value = DateTime.Today
                        ' listed sets the result category, runs the query, and returns the
                        ' FileName column of the report's only data source, sorted.
                        Dim listed = Function(result As String)
                                         Find(Of ComboBox)(query, "comboBoxErrCategory").Text = result
                                         Click(Find(Of Button)(query, "buttonQuery"))
                                         Dim table As DataTable = DirectCast(Find(Of ReportViewer)(query, "reportViewer1").LocalReport.DataSources.Single().Value, DataTable)
                                         Return table.Select().Select(Function(r) r("FileName").ToString()).OrderBy(Function(n) n).ToArray()
                                     End Function
                        ' Sorted, _inside_fail comes before _inside_pass because f precedes p.
                        Assert.Equal({org & "_inside_fail", org & "_inside_pass"}, listed("全部"))
                        Assert.Equal({org & "_inside_pass"}, listed("成功"))
                        Assert.Equal({org & "_inside_fail"}, listed("失敗"))
                    End Sub)
            Finally
                ' Finally removes the rows by prefix and the agency even when an assertion fails,
                ' so the log database holds none of them afterwards.
                Sql("Delete From Files Where FileName like ?", org & "%")
                Sql("Delete From Orgs Where OrgFullName = ?", org)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub TransferCheckCountsEveryPackageOfATwoVolumeTree()
        Dim root As String = WriteTransferTree(TempDir())
        Using form As New frmDetailScreen()
            form.Show()
            Application.DoEvents()
            CheckTransferTree(form, root)
            ' The tree holds one transfer package, two media packages and three electronic file
            ' packages. Only the prefix of the transfer label is checked.
            Assert.StartsWith("受檢數量：1，錯誤數量：0", Find(Of Label)(form, "LblTransferEnvelopeCount").Text)
            Assert.Equal("受檢數量：2，錯誤數量：0(應檢數量：2)", Find(Of Label)(form, "LblMediaEnvelopeCount").Text)
            Assert.Equal("受檢數量：3，錯誤數量：0(應檢數量：3)", Find(Of Label)(form, "LblElectronicEnvelopeCount").Text)
        End Using
    End Sub

    ''' <summary>A changed page makes its package invalid; a package listed but missing counts as an error too.</summary>
    <Fact>
    Public Sub TransferCheckCountsChangedAndMissingPackagesAsErrors()
        Dim root As String = WriteTransferTree(TempDir())
        ' Sorting full paths puts the <date>001 volume before <date>002, giving DOC001, DOC002,
        ' DOC003.
        Dim docs As String() = Directory.GetFiles(root, "DOC*O.XML", SearchOption.AllDirectories).OrderBy(Function(p) p).ToArray()
        File.AppendAllText(Path.Combine(Path.GetDirectoryName(docs(0)), "P1.TIF"), "changed")
        ' DOC001's package file stays as written but its page has changed, while DOC003's package
        ' is deleted from the second volume.
        File.Delete(docs(2))
        Using form As New frmDetailScreen()
            form.Show()
            Application.DoEvents()
            CheckTransferTree(form, root)
            ' The second media package lists the deleted one, so it fails its own check.
            Assert.Equal("受檢數量：2，錯誤數量：1(應檢數量：2)", Find(Of Label)(form, "LblMediaEnvelopeCount").Text)
            ' Media references hash the package files only, so the changed page leaves the first
            ' media package valid. Of the three listed packages two are checked, and both the
            ' changed and the missing one count as errors.
            Assert.Equal("受檢數量：2，錯誤數量：2(應檢數量：3)", Find(Of Label)(form, "LblElectronicEnvelopeCount").Text)
        End Using
    End Sub

    ''' <summary>A folder without any xml file: the check ends with zero counts.</summary>
    <Fact>
    Public Sub TransferCheckOfAFolderWithoutXmlFilesGivesZeroCounts()
        Using form As New frmDetailScreen()
            form.Show()
            Application.DoEvents()
            CheckTransferTree(form, TempDir())
            Assert.Equal("受檢數量：0，錯誤數量：0", Find(Of Label)(form, "LblTransferEnvelopeCount").Text)
        End Using
    End Sub

    ''' <summary>
    ''' Every folder made here is recorded so that Dispose deletes it.
    ''' </summary>
    Private Function TempDir() As String
        _dirs.Add(NewTempDir())
        Return _dirs.Last()
    End Function

    ''' <summary>
    ''' Opens the transfer check under the third menu's fourth sub-menu and starts it on root.
    ''' </summary>
    Private Shared Sub CheckTransferTree(form As frmDetailScreen, root As String)
        Click(Find(Of Label)(form, "lblMenu3"))
        Click(Find(Of Label)(form, "lblSubMenu3_4"))
        Find(Of TextBox)(form, "TxtEnvePath").Text = root
        Click(Find(Of Button)(form, "BtnEnveStartCheck"))
    End Sub

    ''' <summary>As the settings screen saves the signature switch (btnSaveSettings).</summary>
    Private Shared Sub SaveSignatureCheck(value As String)
        ' OpenExeConfiguration with None edits the running executable's own config file.
        ' RefreshSection makes later reads of appSettings see the saved value instead of the
        ' cached one.
        Dim config As System.Configuration.Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        config.AppSettings.Settings("rbtCheckSignature").Value = value
        config.Save(ConfigurationSaveMode.Modified)
        ConfigurationManager.RefreshSection("appSettings")
    End Sub

    ''' <summary>Clicks a label whose handler shows a dialog (ShowDialog), checks the dialog while it is open, then closes it.</summary>
    Private Shared Sub WithDialog(Of T As Form)(opener As Control, check As Action(Of T))
        ' ShowDialog blocks the click, so a timer on the UI thread polls OpenForms for the dialog.
        ' Failures are captured with ExceptionDispatchInfo and rethrown after the dialog has
        ' closed and Click has returned, keeping the original stack trace.
        Dim ran As Boolean = False
        Dim failure As ExceptionDispatchInfo = Nothing
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    Dim dialog As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                    If dialog Is Nothing OrElse Not dialog.Visible Then Return
                    ' Stopping first keeps later ticks from running check again while it works.
                    timer.Stop()
                    ran = True
                    Try
                        check(dialog)
                    Catch ex As Exception
                        failure = ExceptionDispatchInfo.Capture(ex)
                    End Try
                    ' The dialog is closed even after a failed check, so ShowDialog returns and
                    ' the test does not hang.
                    dialog.Close()
                End Sub
            timer.Start()
            Click(opener)
        End Using
        Assert.True(ran, GetType(T).Name & " was not shown")
        If failure IsNot Nothing Then failure.Throw()
    End Sub

    ''' <summary>Runs SQL on the log database with ? parameters; returns the first value read.</summary>
    Private Shared Function Sql(text As String, ParamArray values As Object()) As Object
        ' Each call opens its own connection. Parameters are added unnamed and in order, so the
        ' values must follow the order of the ? marks.
        Using cnn As DbConnection = CommonDB.CreateConnection(DataAcess.configuration.連結字串)
            cnn.Open()
            Using cmd As DbCommand = cnn.CreateCommand()
                cmd.CommandText = text
                For Each value As Object In values
                    Dim p As DbParameter = cmd.CreateParameter()
                    p.Value = value
                    cmd.Parameters.Add(p)
                Next
                ' ExecuteScalar gives the first column of the first row, or Nothing when there is
                ' no result set, as for Insert and Delete.
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

#Region "Packages as EnvelopProcess writes them (unsigned)"
    Private Shared Function Hash(path As String) As String
        Using sha As SHA1 = SHA1.Create()
            ' Returns the Base64 of the SHA-1 of the raw bytes, the form a DigestValue holds.
            Return Convert.ToBase64String(sha.ComputeHash(File.ReadAllBytes(path)))
        End Using
    End Function

    Private Shared Function Ref(uri As String, digest As String) As String
        ' Callers pass an empty digest for the internal references #Wrap, #SignTime and
        ' #MediaObjId.
        Return $"<Reference URI=""{uri}""><DigestMethod Algorithm=""{D}"" /><DigestValue>{digest}</DigestValue></Reference>"
    End Function

    Private Shared Function Sig(refs As String, Optional idAttribute As String = "", Optional obj As String = "") As String
        ' idAttribute must start with a space, as in " Id=""EnveSign""". obj is placed after
        ' KeyInfo inside Signature.
        Return $"<Signature{idAttribute}><SignedInfo><CanonicalizationMethod Algorithm=""http://www.w3.org/TR/2001/REC-xml-c14n-20010315"" />" &
               $"<SignatureMethod Algorithm=""http://www.w3.org/2000/09/xmldsig#rsa-sha1"" />{refs}</SignedInfo><SignatureValue></SignatureValue>" &
               $"<KeyInfo><X509Data><X509Certificate>{SignerCert}</X509Certificate></X509Data></KeyInfo>{obj}</Signature>"
    End Function

    Private Shared Function SignTime() As String
        ' The year is the Gregorian year minus 1911, padded to three digits and followed by
        ' MMddHHmm, so the text is always 11 digits.
        Return $"<加簽時間 Id=""SignTime"">{(Date.Now.Year - 1911).ToString("000")}{Date.Now.ToString("MMddHHmm")}</加簽時間>"
    End Function

    Private Shared Sub WriteXml(path As String, docType As String, body As String)
        ' UTF8Encoding(False) writes no byte order mark, and lines end in LF only.
        File.WriteAllText(path, $"<?xml version=""1.0"" encoding=""utf-8""?>{vbLf}<!DOCTYPE {docType}>{vbLf}{body}{vbLf}", New UTF8Encoding(False))
    End Sub

    ''' <summary>Writes &lt;docNo&gt;O.XML (case 115=0101=caseNo=1=docId) and its two pages in dir.</summary>
    Private Shared Function WritePackage(dir As String, docNo As String, caseNo As String, docId As String, Optional extension As String = ".XML", Optional pageExtension As String = ".TIF") As String
        Directory.CreateDirectory(dir)
        Dim refs As New StringBuilder, infos As New StringBuilder
        For Each page As String In {"P1" & pageExtension, "P2" & pageExtension}
            Dim pagePath As String = Path.Combine(dir, page)
            ' Each page holds its document number and name, for example DOC001P1.TIF, so every
            ' page in a tree has a different digest.
            File.WriteAllText(pagePath, docNo & page)
            refs.Append(Ref(page, Hash(pagePath)))
            ' 檔案格式 is the extension without its dot, so .BMP gives BMP.
            infos.Append($"<電子影音檔案資訊><檔案名稱>{page}</檔案名稱><檔案大小>{New FileInfo(pagePath).Length}</檔案大小><檔案格式>{pageExtension.Substring(1)}</檔案格式></電子影音檔案資訊>")
        Next
        refs.Append(Ref("#Wrap", "")).Append(Ref("#SignTime", ""))
        Dim caseXml As String = $"<案件><年度號>115</年度號><分類號>0101</分類號><案次號>{caseNo}</案次號><卷次號>1</卷次號><目次號>{docId}</目次號>" &
            $"<機關代碼>0000000000</機關代碼><案由>測試案由</案由><文件產生日期>1150101</文件產生日期><電子檔案名稱>{docNo}O.XML</電子檔案名稱>" &
            "<電子檔案確認日期>1150102</電子檔案確認日期><密等 代碼=""1"" /><檔案類別 代碼=""1"" /><數量>2</數量></案件>"
        ' docNo DOC001 with the default extension gives DOC001O.XML, the same name caseXml gives
        ' as 電子檔案名稱.
        Dim packagePath As String = Path.Combine(dir, docNo & "O" & extension)
        WriteXml(packagePath, "電子封裝檔 SYSTEM ""104_erencaps_utf8.dtd""",
            $"<電子封裝檔><封裝檔電子簽章>{Sig(refs.ToString(), " Id=""EnveSign""")}{SignTime()}</封裝檔電子簽章>" &
            $"<封裝檔內容 Id=""Wrap""><封裝檔資訊>電子影音檔案</封裝檔資訊><詮釋資料>{caseXml}</詮釋資料><電子影音檔案 文號=""{docNo}"">" &
            $"<歸檔掃描影像 群組數=""1"" 總頁數=""2""><頁面群組 頁數=""2"" 檔案數=""2"" 群組名稱=""本文"" 群組型別=""本文"">{infos}</頁面群組>" &
            "</歸檔掃描影像></電子影音檔案></封裝檔內容></電子封裝檔>")
        Return packagePath
    End Function

    ''' <summary>
    ''' A two-volume tree as ExeEnvelop writes it: out\&lt;date&gt;001 holding the volumes &lt;date&gt;001
    ''' (with TRANSFER_ENVE.XML) and &lt;date&gt;002, each with MEDIA_ENVE.XML, MetaData.XML and its
    ''' packages under 0000000000\115=0101=c\115=0101=c=1=d\DocNo. Returns out\&lt;date&gt;001.
    ''' </summary>
    Private Shared Function WriteTransferTree(out As String) As String
        Dim sysDate As String = Date.Now.ToString("yyyyMMdd")
        ' The returned root is out\<date>001. Both volume folders sit inside it, the first with
        ' the same name.
        Dim root As String = Path.Combine(out, sysDate & "001")
        Dim volumes = {New With {.Name = sysDate & "001", .Docs = {"DOC001", "DOC002"}, .CaseNo = "1"},
                       New With {.Name = sysDate & "002", .Docs = {"DOC003"}, .CaseNo = "2"}}
        Dim transferRefs As New StringBuilder, mediaIds As New StringBuilder
        For Each volume In volumes
            Dim volumePath As String = Path.Combine(root, volume.Name)
            Dim mediaRefs As New StringBuilder, caseList As New StringBuilder
            For i As Integer = 0 To volume.Docs.Length - 1
                ' Document numbers restart in each volume: 001 and 002 in the first, 001 in the
                ' second.
                Dim docNo As String = volume.Docs(i), docId As String = (i + 1).ToString("000")
                Dim folder As String = $"0000000000\115=0101={volume.CaseNo}\115=0101={volume.CaseNo}=1={docId}\{docNo}"
                ' The folder keeps backslashes for the URIs in the XML and is converted to the
                ' platform separator only for the path on disk.
                Dim packagePath As String = WritePackage(Path.Combine(volumePath, folder.Replace("\"c, Path.DirectorySeparatorChar)), docNo, volume.CaseNo, docId)
                ' A media reference hashes the package file itself, not its pages.
                mediaRefs.Append(Ref(folder & "\" & docNo & "O.XML", Hash(packagePath)))
                caseList.Append($"<案件資訊><年度號>115</年度號><分類號>0101</分類號><案次號>{volume.CaseNo}</案次號><卷次號>1</卷次號><目次號>{docId}</目次號><檔案路徑>{folder}</檔案路徑><電子檔案名稱>{docNo}O.XML</電子檔案名稱></案件資訊>")
            Next
            Dim metaPath As String = Path.Combine(volumePath, "MetaData.XML")
            WriteXml(metaPath, "ROWSET SYSTEM ""104_ermeta_utf8.dtd""",
                $"<ROWSET><案卷><年度號>115</年度號><分類號>0101</分類號><案次號>{volume.CaseNo}</案次號><卷次號>1</卷次號><案名>測試案名</案名><保存年限>10</保存年限>" &
                $"<密等 代碼=""1"" /><計量單位>卷</計量單位><案件清單>{caseList}</案件清單></案卷></ROWSET>")
            mediaRefs.Append(Ref("MetaData.XML", Hash(metaPath))).Append(Ref("#SignTime", ""))
            Dim mediaPath As String = Path.Combine(volumePath, "MEDIA_ENVE.XML")
            WriteXml(mediaPath, "媒體封裝檔 SYSTEM ""104_ermedia_utf8.dtd""", $"<媒體封裝檔>{Sig(mediaRefs.ToString())}{SignTime()}</媒體封裝檔>")
            ' The transfer package lives in the first volume, so both media packages are
            ' referenced through ..\<volume>, its own included.
            transferRefs.Append(Ref($"..\{volume.Name}\MEDIA_ENVE.XML", Hash(mediaPath)))
            mediaIds.Append($"<電子媒體編號>{volume.Name}</電子媒體編號>")
        Next
        ' #MediaObjId points at the Object holding the media number list that Sig places inside
        ' the transfer signature.
        transferRefs.Append(Ref("#MediaObjId", "")).Append(Ref("#SignTime", ""))
        WriteXml(Path.Combine(root, volumes(0).Name, "TRANSFER_ENVE.XML"), "移轉封裝檔 SYSTEM ""104_ertransfer_utf8.dtd""",
            $"<移轉封裝檔>{Sig(transferRefs.ToString(), obj:=$"<Object Id=""MediaObjId""><電子媒體編號清單>{mediaIds}</電子媒體編號清單></Object>")}{SignTime()}</移轉封裝檔>")
        Return root
    End Function
#End Region
End Class
