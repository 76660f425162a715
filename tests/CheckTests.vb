Imports System.Configuration
Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml
Imports System.Text
Imports System.Xml
Imports Com.Fennono.DigitalFilesToolKits
Imports Com.Fennono.DigitalFilesToolKits.DataAcess
Imports Com.Fennono.DigitalFilesToolKits.Entity

''' <summary>
''' 一個拋棄式的簽發CA與其簽發的簽章憑證：CA暫時放進使用者的中繼CA存放區，讓檢測時能建出憑證鏈
''' </summary>
Public NotInheritable Class ThrowawayCA
    Implements IDisposable

    Public ReadOnly CA As X509Certificate2
    Public ReadOnly Signer As X509Certificate2
    ''' <summary>
    ''' PersistKeyInCsp False keeps the generated signer key out of a stored key container.
    ''' </summary>
    Public ReadOnly SignerKey As New RSACryptoServiceProvider(2048) With {.PersistKeyInCsp = False}

    Public Sub New()
        ' The CA key exists only in the constructor. It self-signs the CA and signs the signer
        ' certificate.
        Dim caKey As New RSACryptoServiceProvider(2048) With {.PersistKeyInCsp = False}
        ' The GUID makes the CA subject unique, so each fixture adds and removes its own entry in
        ' the store.
        CA = Issue("CN=Throwaway Check CA " & Guid.NewGuid().ToString("N"), Nothing, caKey, caKey)
        Signer = Issue("CN=Throwaway Signer", CA.Subject, caKey, SignerKey)
        ' The CA is added to the current user's intermediate CA store so that chain building finds
        ' the issuer. Dispose removes it again.
        Using store As New X509Store(StoreName.CertificateAuthority, StoreLocation.CurrentUser)
            store.Open(OpenFlags.ReadWrite)
            store.Add(CA)
        End Using
    End Sub

    Private Shared Function Issue(subject As String, issuer As String, issuerKey As RSA, key As RSA) As X509Certificate2
        Dim b As New Mono.Security.X509.X509CertificateBuilder(3)
        b.SerialNumber = New Byte() {1, CByte(DateTime.Now.Second), CByte(DateTime.Now.Millisecond Mod 256)}
        b.SubjectName = subject
        ' A Nothing issuer makes the certificate self-issued, with the issuer equal to the
        ' subject.
        b.IssuerName = If(issuer, subject)
        ' The validity window runs from one day back to one year ahead, so both certificates are
        ' valid while the tests run.
        b.NotBefore = DateTime.Now.AddDays(-1)
        b.NotAfter = DateTime.Now.AddYears(1)
        b.SubjectPublicKey = key
        b.Hash = "SHA256"
        ' Only the self-issued CA gets a basic-constraints extension marking it as a CA.
        If issuer Is Nothing Then
            b.Extensions.Add(New Mono.Security.X509.Extensions.BasicConstraintsExtension() With {.CertificateAuthority = True})
        End If
        Return New X509Certificate2(b.Sign(issuerKey))
    End Function

    ''' <summary>標準白名單格式的 CAWhiteList.xml，只列此CA</summary>
    Public Function WriteWhiteList(dir As String) As String
        ' The file must be named CAWhiteList.xml; RenewRefusesAWhiteListNotNamedCAWhiteList shows
        ' a list under another name is refused.
        Dim list As String = Path.Combine(dir, "CAWhiteList.xml")
        File.WriteAllText(list, "<?xml version=""1.0"" encoding=""utf-8""?>" & vbLf & "<CAWhiteList><CA><subject>" & CA.Subject &
            "</subject><issuer>" & CA.Issuer & "</issuer><thumbprint>" & CA.Thumbprint.ToLower() & "</thumbprint></CA></CAWhiteList>")
        Return list
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Using store As New X509Store(StoreName.CertificateAuthority, StoreLocation.CurrentUser)
            store.Open(OpenFlags.ReadWrite)
            store.Remove(CA)
        End Using
    End Sub
End Class

''' <summary>
''' 檢測封裝檔、命令列檢測、系統設定與CA白名單
''' </summary>
Public Class CheckTests
    Implements IClassFixture(Of ThrowawayCA)

    Private ReadOnly _ca As ThrowawayCA

    Public Sub New(ca As ThrowawayCA)
        ' xUnit supplies one ThrowawayCA for the whole class and disposes it after the last test.
        _ca = ca
    End Sub

    ''' <summary>
    ''' 依 EnvelopProcess.CreateElecEnve 的樣式(SHA256)做一個電子封裝檔 &lt;文號&gt;O.XML 與其一個影像檔，
    ''' 以拋棄式憑證簽章；extra 放進詮釋資料/案件(簽章前)；withSignTime 為 False 時不加加簽時間。
    ''' </summary>
    Private Function WritePackage(dir As String, docNo As String, Optional extra As String = "", Optional withSignTime As Boolean = True) As String
        Directory.CreateDirectory(dir)
        Dim tif As String = docNo & "01.TIF"
        ' The "TIF" is only the ASCII bytes "II*" plus the document number. Its SHA256 digest goes
        ' into the first Reference.
        File.WriteAllBytes(Path.Combine(dir, tif), Encoding.ASCII.GetBytes("II*" & docNo))
        Dim digestMethod As String = "http://www.w3.org/2001/04/xmldsig-more#sha256"
        ' The year is shifted by 1911 and padded to three digits, then month, day, hour and minute
        ' follow. For example, 2024-08-24 13:05 gives 11308241305.
        Dim signTime As String = (Date.Now.Year - 1911).ToString("000") & Date.Now.ToString("MMddHHmm")
        Dim doc As New XmlDocument With {.XmlResolver = Nothing}
        ' The #Wrap and #SignTime digests and the SignatureValue start empty and are filled in
        ' below, in that order.
        doc.LoadXml("<?xml version=""1.0"" encoding=""utf-8""?><!DOCTYPE 電子封裝檔 SYSTEM ""104_erencaps_utf8.dtd"">" &
            "<電子封裝檔><封裝檔電子簽章><Signature Id=""EnveSign""><SignedInfo>" &
            "<CanonicalizationMethod Algorithm=""http://www.w3.org/TR/2001/REC-xml-c14n-20010315""/>" &
            "<SignatureMethod Algorithm=""http://www.w3.org/2001/04/xmldsig-more#rsa-sha256""/>" &
            "<Reference URI=""" & tif & """><DigestMethod Algorithm=""" & digestMethod & """/><DigestValue>" &
            Convert.ToBase64String(SHA256.Create().ComputeHash(File.ReadAllBytes(Path.Combine(dir, tif)))) & "</DigestValue></Reference>" &
            "<Reference URI=""#Wrap""><DigestMethod Algorithm=""" & digestMethod & """/><DigestValue/></Reference>" &
            If(withSignTime, "<Reference URI=""#SignTime""><DigestMethod Algorithm=""" & digestMethod & """/><DigestValue/></Reference>", "") &
            "</SignedInfo><SignatureValue/><KeyInfo><X509Data><X509Certificate>" & Convert.ToBase64String(_ca.Signer.RawData) &
            "</X509Certificate></X509Data></KeyInfo></Signature>" & If(withSignTime, "<加簽時間 Id=""SignTime"">" & signTime & "</加簽時間>", "") & "</封裝檔電子簽章>" &
            "<封裝檔內容 Id=""Wrap""><封裝檔資訊>電子影音檔案</封裝檔資訊><詮釋資料><案件><年度號>113</年度號><分類號>0101</分類號>" &
            "<案次號>1</案次號><卷次號>1</卷次號><目次號>1</目次號><案由>測試案由</案由>" & extra & "</案件></詮釋資料>" &
            "<電子影音檔案 文號=""" & docNo & """><歸檔掃描影像 群組數=""1"" 總頁數=""1""><頁面群組 頁數=""1"" 檔案數=""1"" 群組名稱=""本文"" 群組型別=""本文"">" &
            "<電子影音檔案資訊><檔案名稱>" & tif & "</檔案名稱><檔案大小>8</檔案大小><檔案格式>TIF</檔案格式></電子影音檔案資訊>" &
            "</頁面群組></歸檔掃描影像></電子影音檔案></封裝檔內容></電子封裝檔>")
        Dim root As XmlElement = doc.DocumentElement
        Dim signedInfo As XmlNode = root.SelectSingleNode("封裝檔電子簽章/Signature/SignedInfo")
        ' Both digests must be set before SignedInfo is signed, because the signature covers
        ' SignedInfo including the digests. Editing the package after this step breaks the #Wrap
        ' digest, which FolderListsEachPackage... relies on.
        signedInfo.SelectSingleNode("Reference[@URI='#Wrap']/DigestValue").InnerText = Convert.ToBase64String(SHA256.Create().ComputeHash(C14N(root.SelectSingleNode("封裝檔內容"))))
        If withSignTime Then signedInfo.SelectSingleNode("Reference[@URI='#SignTime']/DigestValue").InnerText = Convert.ToBase64String(SHA256.Create().ComputeHash(C14N(root.SelectSingleNode("封裝檔電子簽章/加簽時間"))))
        ' SignData hashes the canonical SignedInfo bytes with SHA256 and signs the hash with the
        ' signer's RSA key.
        root.SelectSingleNode("封裝檔電子簽章/Signature/SignatureValue").InnerText = Convert.ToBase64String(_ca.SignerKey.SignData(C14N(signedInfo), "SHA256"))
        Dim pkg As String = Path.Combine(dir, docNo & "O.XML")
        doc.Save(pkg)
        Return pkg
    End Function

    Private Shared Function C14N(node As XmlNode) As Byte()
        Dim t As New XmlDsigC14NTransform()
        ' The node is reparsed from its OuterXml alone, so it is canonicalized apart from its
        ' document, by the inclusive C14N transform.
        t.LoadInput(New MemoryStream(Encoding.UTF8.GetBytes(node.OuterXml)))
        Using s As Stream = CType(t.GetOutput(), Stream), m As New MemoryStream()
            s.CopyTo(m)
            Return m.ToArray()
        End Using
    End Function

    ''' <summary>答覆程式顯示的每個訊息方塊(使用者按下 answer)</summary>
    Private Shared Function AnswerBoxes(answer As DialogResult) As IDisposable
        ' Every 50 ms, any open form whose type name is MessageBoxForm gets the answer as its
        ' DialogResult, which closes the modal box. Ticks also run while a modal box pumps its own
        ' message loop.
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                   If f.GetType().Name = "MessageBoxForm" Then f.DialogResult = answer
                               Next
                           End Sub
        t.Start()
        ' The Timer is returned as IDisposable, so ending the Using block disposes it and stops
        ' the polling.
        Return t
    End Function

    Private Shared Function DatasFile(name As String) As String
        Return Path.Combine(Application.StartupPath, "Datas", name)
    End Function

    ''' <summary>把 lib\ 的標準白名單放回 Datas\</summary>
    Private Shared Sub RestoreStandardWhiteList()
        For Each name As String In {"CAWhiteList.xml", "CA_Hash.txt"}
            ' The third argument, True, lets the copies overwrite whatever the test left in Datas.
            File.Copy(Path.Combine(Application.StartupPath, "lib", name), DatasFile(name), True)
        Next
    End Sub

    Private Shared Function FileNodes(nodes As TreeNodeCollection) As List(Of XMLFileTreeNode)
        Dim found As New List(Of XMLFileTreeNode)
        For Each n As TreeNode In nodes
            If TypeOf n Is XMLFileTreeNode Then found.Add(DirectCast(n, XMLFileTreeNode))
            ' The search recurses into every level, so package nodes nested under folder nodes are
            ' found too.
            found.AddRange(FileNodes(n.Nodes))
        Next
        Return found
    End Function

    Private Shared Sub CheckPath(form As Form, path As String, folder As Boolean)
        ' The check screen is opened again on each call, so CheckPath works from any screen.
        Click(Find(Of Label)(form, "lblSubMenu1_1"))
        Find(Of RadioButton)(form, If(folder, "rbtOpenDirectory", "rbtOpenFile")).Checked = True
        Find(Of TextBox)(form, "txtCheckXMLPath").Text = path
        Click(Find(Of Button)(form, "btnCheckXML"))
    End Sub

    Private Shared Function TabIcon(form As Form, tab As String) As Integer
        ' These tests read ImageIndex 0 as a clean result and 1 as an error.
        Return Find(Of TabPage)(form, tab).ImageIndex
    End Function

    Private Shared Function PanelText(form As Form, panel As String) As String
        Return String.Join(vbLf, Find(Of Panel)(form, panel).Controls.Cast(Of Control)().Select(Function(c) c.Text))
    End Function

    <Fact>
    Public Sub J1_GoodPackageSignedByWhiteListedCAChecksCleanInEveryTabAndIsLogged()
        Dim pkg As String = WritePackage(NewTempDir(), "A0001")
        Try
            Using form As New frmDetailScreen()
                form.Show()
                Application.DoEvents()
                ' 系統設定：更新白名單，如使用者安裝含此CA的標準白名單
                Click(Find(Of Label)(form, "lblSubMenu1_6"))
                ' The whitelist is renewed from a list naming the throwaway CA, and the
                ' confirmation is answered OK.
                Find(Of TextBox)(form, "txtCAPath").Text = _ca.WriteWhiteList(NewTempDir())
                Using AnswerBoxes(DialogResult.OK)
                    Click(Find(Of Button)(form, "btnRenewCA"))
                End Using

                CheckPath(form, pkg, False)

                Dim tree As TreeView = Find(Of TreeView)(form, "treeViewFiles")
                Assert.Equal("A0001O.XML", tree.Nodes.Cast(Of TreeNode).Single().Text)
                Assert.Equal(0, tree.Nodes(0).ImageIndex)
                For Each tab As TabPage In Find(Of TabControl)(form, "tabControlValidateResult").TabPages
                    Assert.True(tab.ImageIndex = 0, tab.Text)
                Next
                Assert.Contains("CN=Throwaway Signer", PanelText(form, "panelCert"))
                Assert.Equal("簽章檢驗無誤", PanelText(form, "panelSignature"))
            End Using
            ' Each checked file is logged in the Files table. The clean package must appear with
            ' 無錯誤.
            Dim logged = CommonDB.ExecuteSelectQuery("Select FileName, ErrorMessage From Files").Rows.Cast(Of DataRow)()
            Assert.Contains(logged, Function(r) CStr(r("FileName")) = pkg AndAlso CStr(r("ErrorMessage")) = "無錯誤")
        Finally
            ' The standard lists are put back even when an assertion fails, so later tests see the
            ' usual trusted CAs.
            RestoreStandardWhiteList()
        End Try
    End Sub

    <Fact>
    Public Sub PackageWithoutSigningTimeHasNoSigningTimeError()
        ' Without the sign time, both the #SignTime reference and the 加簽時間 element are left out.
        Dim pkg As String = WritePackage(NewTempDir(), "A0008", withSignTime:=False)
        Using form As New frmDetailScreen()
            form.Show()
            Application.DoEvents()
            CheckPath(form, pkg, False)
            Assert.DoesNotContain("簽章時間", PanelText(form, "panelCert"))
        End Using
        ' 沒有加簽時間(1900/1/1)不算時戳錯誤
        Dim xf As New XMLFile(pkg, False, False)
        ' 時戳錯誤 is a flag, and masking it out of the result must give 0.
        Assert.Equal(0, xf.xMLFile驗證結果 And EnumModule.XMLFile驗證結果.時戳錯誤)
        Assert.DoesNotContain("簽章時間不在憑證有效期限內", xf.簽章錯誤元素ID集合.Cast(Of String))
    End Sub

    ''' <summary>簽章所在節點有 URI 而沒有 Id，另有補簽人員：比對補簽憑證，檢測照常完成</summary>
    <Fact>
    Public Sub SignatureNodeWithUriButNoIdIsMatchedToItsCoSigner()
        Dim signature As String = "<Signature><KeyInfo><X509Data><X509Certificate>" & Convert.ToBase64String(_ca.Signer.RawData) & "</X509Certificate></X509Data></KeyInfo></Signature>"
        ' The 簽核點 and the 補簽人員 both point at #P1, and neither has an Id. Both carry only the
        ' signer certificate.
        Dim pkg As String = WritePackage(NewTempDir(), "A0009", "<簽核點 URI=""#P1"">" & signature & "</簽核點><補簽人員 URI=""#P1""><補簽>" & signature & "</補簽></補簽人員>")
        Using form As New frmDetailScreen()
            form.Show()
            Application.DoEvents()
        End Using
        Dim xf As New XMLFile(pkg, False, False)
        ' The standard whitelist does not list the throwaway CA, so the co-sign certificate's CA
        ' is reported as untrusted.
        Assert.Contains("此臨時憑證之補簽憑證CA不在信任名單中", xf.簽章錯誤元素ID集合.Cast(Of String))
    End Sub

    <Fact>
    Public Sub J3_CommandLineWritesOneResultPerPackageAndCloses()
        Dim dir As String = NewTempDir()
        Dim good As String = WritePackage(Path.Combine(dir, "a"), "A0001")
        Dim changed As String = WritePackage(Path.Combine(dir, "b"), "A0002")
        ' Appending bytes after signing makes the image no longer match its signed digest.
        File.AppendAllText(Path.Combine(dir, "b", "A000201.TIF"), "changed")
        ' 列出的資料夾是唯讀的(如光碟上的)
        File.SetAttributes(Path.Combine(dir, "b"), FileAttributes.Directory Or FileAttributes.ReadOnly)
        Dim list As String = Path.Combine(dir, "list.txt")
        ' The list names one package file and one folder. The folder entry must be resolved to the
        ' package it holds.
        File.WriteAllLines(list, {good, Path.Combine(dir, "b")})
        Dim outDir As String = Directory.CreateDirectory(Path.Combine(dir, "out")).FullName

        ' The process must exit with 0 and write exactly one 檢測結果 file into outDir.
        Assert.Equal(0, RunProgram("1", list, outDir, "Y"))

        Dim result As New XmlDocument()
        result.Load(Directory.GetFiles(outDir, "檢測結果*.xml").Single())
        Dim files As XmlNodeList = result.SelectNodes("/檢測結果/檔案")
        ' Results follow the list order, and the folder entry is reported under its package's full
        ' path.
        Assert.Equal({good, changed}, files.Cast(Of XmlElement).Select(Function(f) f.GetAttribute("檔名")))
        Assert.Equal("外部檔案雜湊值檢測正確", files(0).SelectSingleNode("外部檔案雜湊值檢測").InnerText)
        Assert.Equal("A000201.TIF", files(1).SelectSingleNode("外部檔案雜湊值檢測/檢測錯誤").InnerText)
        ' The changed image also breaks the signature check, so 驗簽失敗 appears under 簽章檢測.
        Assert.Contains("驗簽失敗", files(1).SelectSingleNode("簽章檢測/檢測錯誤").InnerText)
    End Sub

    <Fact>
    Public Sub PackagingSettingsScreenShowsTheSavedPathsSoItCanSave()
        Using form As New frmDetailScreen()
            form.Show()
            Application.DoEvents()
            Click(Find(Of Label)(form, "lblMenu3"))
            Click(Find(Of Label)(form, "lblSubMenu3_6"))
            Assert.True(Find(Of GroupBox)(form, "gbSignMethod").Visible)
            Assert.Equal("java", Find(Of TextBox)(form, "txtJAVAPath").Text)
            Assert.NotEqual("", Find(Of TextBox)(form, "txtDTDPath").Text)
        End Using
    End Sub

    <Fact>
    Public Sub J8_SavedSettingsAreReadBackAfterARestartAndDefaultsCanBeRestored()
        ' The configuration file is saved byte for byte and written back in Finally, so saved
        ' settings do not leak into other tests.
        Dim configFile As String = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).FilePath
        Dim saved As Byte() = File.ReadAllBytes(configFile)
        Dim dtdDir As String = NewTempDir()
        Try
            Using form As New frmDetailScreen()
                form.Show()
                Application.DoEvents()
                Click(Find(Of Label)(form, "lblSubMenu1_6"))
                Find(Of TextBox)(form, "txtDTDPath").Text = dtdDir
                Find(Of TextBox)(form, "txtJAVAPath").Text = "/opt/jre/bin/java"
                Find(Of RadioButton)(form, "rbtOCSP_True").Checked = True
                Find(Of RadioButton)(form, "rbtCheckSignature_False").Checked = True
                Using AnswerBoxes(DialogResult.OK)
                    Click(Find(Of Button)(form, "btnSaveSettings"))
                End Using
            End Using

            ' A new form must read the settings saved by the first one.
            Using form As New frmDetailScreen()
                form.Show()
                Application.DoEvents()
                Click(Find(Of Label)(form, "lblSubMenu1_6"))
                Assert.Equal(dtdDir, Find(Of TextBox)(form, "txtDTDPath").Text)
                Assert.Equal(dtdDir, AppSettings.CustomDTDPath)
                Assert.Equal("/opt/jre/bin/java", Find(Of TextBox)(form, "txtJAVAPath").Text)
                Assert.True(Find(Of RadioButton)(form, "rbtOCSP_True").Checked)
                Assert.True(Find(Of RadioButton)(form, "rbtCheckSignature_False").Checked)

                Click(Find(Of Button)(form, "btnReturnDefault"))
                ' The defaults are the DTDS folder under the start-up path, java, OCSP off and
                ' signature check on.
                Assert.Equal(Application.StartupPath & "\DTDS", Find(Of TextBox)(form, "txtDTDPath").Text)
                Assert.Equal("java", Find(Of TextBox)(form, "txtJAVAPath").Text)
                Assert.True(Find(Of RadioButton)(form, "rbtOCSP_False").Checked)
                Assert.True(Find(Of RadioButton)(form, "rbtCheckSignature_True").Checked)
            End Using
        Finally
            File.WriteAllBytes(configFile, saved)
            ' Refreshing appSettings makes ConfigurationManager reread the restored file rather
            ' than use cached values.
            ConfigurationManager.RefreshSection("appSettings")
            AppSettings.CustomDTDPath = ""
        End Try
    End Sub

    <Fact>
    Public Sub SwitchingOCSPAfterASingleFileCheckChecksThatFileAgain()
        Dim pkg As String = WritePackage(NewTempDir(), "A0007")
        Using form As New frmDetailScreen()
            form.Show()
            Application.DoEvents()
            CheckPath(form, pkg, False)
            Click(Find(Of Label)(form, "lblSubMenu1_6"))

            ' Switching OCSP checks the selected file again without any message, and the check
            ' screen comes back with that file selected.
            Assert.Empty(Answering(Sub() Find(Of RadioButton)(form, "rbtOCSP_True").Checked = True, DialogResult.OK))

            Assert.Equal("A0007O.XML", Find(Of TreeView)(form, "treeViewFiles").SelectedNode.Text)
            Assert.True(Find(Of Panel)(form, "pnlSubMenu1_1Content").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub RenewRefusesAWhiteListNotNamedCAWhiteList()
        Dim other As String = Path.Combine(NewTempDir(), "MyList.xml")
        ' The content is a valid list for this CA, and only the file name differs.
        File.Copy(_ca.WriteWhiteList(NewTempDir()), other)
        Dim before As String = File.ReadAllText(DatasFile("CA_Hash.txt"))
        Using form As New frmDetailScreen()
            form.Show()
            Application.DoEvents()
            Click(Find(Of Label)(form, "lblSubMenu1_6"))
            Find(Of TextBox)(form, "txtCAPath").Text = other
            Using AnswerBoxes(DialogResult.OK)
                Click(Find(Of Button)(form, "btnRenewCA"))
            End Using
        End Using
        ' A refused renew must leave both CA_Hash.txt and CAWhiteList.xml untouched.
        Assert.Equal(before, File.ReadAllText(DatasFile("CA_Hash.txt")))
        Assert.DoesNotContain(_ca.CA.Thumbprint.ToLower(), File.ReadAllText(DatasFile("CAWhiteList.xml")))
    End Sub

    <Fact>
    Public Sub FolderListsEachPackageWithItsHashMissingAndSignatureErrors()
        Dim dir As String = NewTempDir()
        ' Package 1's image is changed, package 2's image is deleted, and package 3's XML text is
        ' edited after signing.
        WritePackage(Path.Combine(dir, "1"), "A0002")
        File.AppendAllText(Path.Combine(dir, "1", "A000201.TIF"), "changed")
        WritePackage(Path.Combine(dir, "2"), "A0003")
        File.Delete(Path.Combine(dir, "2", "A000301.TIF"))
        Dim altered As String = WritePackage(Path.Combine(dir, "3"), "A0004")
        File.WriteAllText(altered, File.ReadAllText(altered).Replace("測試案由", "改過案由"))

        Using form As New frmDetailScreen()
            form.Show()
            Application.DoEvents()
            CheckPath(form, dir, True)

            Dim tree As TreeView = Find(Of TreeView)(form, "treeViewFiles")
            ' The nodes are sorted by text, so the checks do not depend on the order the folder is
            ' walked.
            Dim nodes As List(Of XMLFileTreeNode) = FileNodes(tree.Nodes).OrderBy(Function(n) n.Text).ToList()
            Assert.Equal({"A0002O.XML", "A0003O.XML", "A0004O.XML"}, nodes.Select(Function(n) n.Text))
            Assert.All(nodes, Sub(n) Assert.Equal(1, n.ImageIndex))

            tree.SelectedNode = nodes(0)
            Assert.Equal(1, TabIcon(form, "tabPageExtFile"))
            Assert.Contains("A000201.TIF", Find(Of Label)(form, "labelExtFileHashStatus").Text)
            Assert.Equal("外部檔案存在", Find(Of Label)(form, "labelExtFileExistStatus").Text)

            tree.SelectedNode = nodes(1)
            Assert.Equal(1, TabIcon(form, "tabPageExtFile"))
            Assert.Contains("A000301.TIF", Find(Of Label)(form, "labelExtFileExistStatus").Text)

            tree.SelectedNode = nodes(2)
            ' Package 3's external file passes, but its signature fails because the edited 案由
            ' changes the #Wrap digest.
            Assert.Equal(0, TabIcon(form, "tabPageExtFile"))
            Assert.Equal(1, TabIcon(form, "tabPageSignature"))
            Assert.Contains("驗簽失敗", PanelText(form, "panelSignature"))
            Assert.Contains("Reference URI : #Wrap  雜湊值不正確", PanelText(form, "panelSignature"))
        End Using
    End Sub

    <Fact>
    Public Sub ElementTheDtdForbidsShowsDtdErrorsWithNextAndPrevious()
        ' The two extra elements give three DTD errors in all.
        Dim pkg As String = WritePackage(NewTempDir(), "A0005", "<多餘>x</多餘><又一個/>")
        Using form As New frmDetailScreen()
            form.Show()
            Application.DoEvents()
            CheckPath(form, pkg, False)

            Assert.Equal(1, TabIcon(form, "tabPageDTD"))
            Dim count As Label = Find(Of Label)(form, "labelDTDErrorCount")
            Dim detail As Label = Find(Of Label)(form, "labelDTDErrorDetail")
            Assert.Equal("共有3個錯誤, 目前在第1個錯誤", count.Text)
            Click(Find(Of Button)(form, "buttonDTDNextErr"))
            Assert.Equal("共有3個錯誤, 目前在第2個錯誤", count.Text)
            Assert.Contains("多餘", detail.Text)
            ' Two Nexts from error 2 must stop at error 3, since there is no fourth error.
            Click(Find(Of Button)(form, "buttonDTDNextErr"))
            Click(Find(Of Button)(form, "buttonDTDNextErr"))
            Assert.Equal("共有3個錯誤, 目前在第3個錯誤", count.Text)
            Click(Find(Of Button)(form, "buttonDTDPreErr"))
            Assert.Equal("共有3個錯誤, 目前在第2個錯誤", count.Text)
        End Using
    End Sub

    <Fact>
    Public Sub MissingCAHashAsksToRestoreTheStandardWhiteList()
        Dim pkg As String = WritePackage(NewTempDir(), "A0006")
        Try
            ' With CA_Hash.txt deleted, each check asks whether to restore the standard whitelist.
            File.Delete(DatasFile("CA_Hash.txt"))
            Using form As New frmDetailScreen()
                form.Show()
                Application.DoEvents()
                Using AnswerBoxes(DialogResult.No)
                    CheckPath(form, pkg, False)
                End Using
                ' Answering No leaves the hash file missing and fails the certificate tab.
                Assert.False(File.Exists(DatasFile("CA_Hash.txt")))
                Assert.Equal(1, TabIcon(form, "tabPageCert"))
                Assert.Equal("憑證CA信任白名單已被異動，無法檢測", PanelText(form, "panelCert"))

                Using AnswerBoxes(DialogResult.Yes)
                    CheckPath(form, pkg, False)
                End Using
                ' Answering Yes copies the lib file back. The check then runs, and the throwaway
                ' CA is reported as untrusted.
                Assert.Equal(File.ReadAllBytes(Path.Combine(Application.StartupPath, "lib", "CA_Hash.txt")), File.ReadAllBytes(DatasFile("CA_Hash.txt")))
                Assert.Contains("憑證CA不在信任名單中", PanelText(form, "panelCert"))
            End Using
        Finally
            RestoreStandardWhiteList()
        End Try
    End Sub

    <Fact>
    Public Sub StopButtonEndsAFolderRunAfterTheCurrentPackage()
        Dim dir As String = NewTempDir()
        For i As Integer = 1 To 4
            ' All four packages share one folder, so a full run would add four file nodes.
            WritePackage(dir, "B000" & i)
        Next
        Using form As New frmDetailScreen()
            form.Show()
            Application.DoEvents()
            Dim stopper As New Timer With {.Interval = 1}
            AddHandler stopper.Tick, Sub()
                                         stopper.Stop()
                                         Click(Find(Of Button)(form, "buttonBreak"))
                                     End Sub
            Click(Find(Of Label)(form, "lblSubMenu1_1"))
            Find(Of RadioButton)(form, "rbtOpenDirectory").Checked = True
            Find(Of TextBox)(form, "txtCheckXMLPath").Text = dir
            ' 第一次 DoEvents 在檢測第一個封裝檔之前，使用者此時按下「中斷」
            stopper.Start()
            ' The 1 ms tick is already due when the check starts, so the first DoEvents of the run
            ' raises it and presses 中斷 before the second package.
            Threading.Thread.Sleep(50)
            Click(Find(Of Button)(form, "btnCheckXML"))

            ' Only the package being checked when 中斷 was pressed gets a node.
            Assert.Single(FileNodes(Find(Of TreeView)(form, "treeViewFiles").Nodes))
        End Using
    End Sub
End Class
