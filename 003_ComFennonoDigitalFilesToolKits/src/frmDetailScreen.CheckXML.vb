Imports Com.Fennono.DigitalFilesToolKits.Entity
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.Schema
Imports System.Text
Imports System.Collections.ObjectModel
Imports CertUtil
Imports Newtonsoft.Json
Imports System.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices

Partial Public Class frmDetailScreen
    Inherits System.Windows.Forms.Form

#Region "檢核工具"
    ''' <summary>
    ''' Runs the checking tab of the detail form: it validates package XML files, picked as a single
    ''' file or as a directory tree, and it provides tools to maintain the CA whitelist and to
    ''' decrypt a digitally enveloped package. Before each check, the SHA1 hex digest of
    ''' Datas\CAWhiteList.xml is compared with the text in Datas\CA_Hash.txt, and the user may
    ''' restore both files from lib. A directory check has two recursive passes. checkMediaXML first
    ''' fills XMLFile.mediaEnveFiles from envelope files, then checkDirectory builds DirTreeNode and
    ''' XMLFileTreeNode entries. The form field _break is shared by both recursions and by the
    ''' decryption loops to stop early, so it is reset between stages. Selecting a tree node shows
    ''' validation results and sign steps, and switchDTDEx with selectLine steps through schema
    ''' errors and highlights them in richTextBox1.
    ''' </summary>
    Private Sub btnCheckXML_Click(sender As Object, e As EventArgs) Handles btnCheckXML.Click
        ' The digest is written as uppercase hex, two characters per byte, so a 20-byte SHA1
        ' result gives 40 characters. This is the same format btnRenewCA_Click writes into
        ' CA_Hash.txt.
        Dim hashAlgorithmName As String = "SHA1"
        Dim hashingStandardWhiteList As String = AppDomain.CurrentDomain.BaseDirectory + "\Datas\CAWhiteList.xml"
        Dim hashingStandardTXT As String = AppDomain.CurrentDomain.BaseDirectory + "\Datas\CA_Hash.txt"
        Dim DupRet As DialogResult
        Dim WhiteListRet As DialogResult
        '2020-09-28工單19227-檢查白名單
        If File.Exists(hashingStandardWhiteList) = False Or File.Exists(hashingStandardTXT) = False Then
            DupRet = MessageBox.Show("憑證CA信任白名單已被異動，請問是否要回復標準版白名單？", "問題", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If DupRet = Windows.Forms.DialogResult.Yes Then
                My.Computer.FileSystem.CopyFile(AppDomain.CurrentDomain.BaseDirectory + "\lib\CAWhiteList.xml", AppDomain.CurrentDomain.BaseDirectory + "\Datas\CAWhiteList.xml", True)
                My.Computer.FileSystem.CopyFile(AppDomain.CurrentDomain.BaseDirectory + "\lib\CA_Hash.txt", AppDomain.CurrentDomain.BaseDirectory + "\Datas\CA_Hash.txt", True)
            End If
        Else
            '比對白名單是否異動
            Dim new_hashingStandardTXT As String = My.Computer.FileSystem.ReadAllText(AppDomain.CurrentDomain.BaseDirectory + "\Datas\CA_Hash.txt")
            ' The algorithm is created by name and disposed by the Using block below.
            Dim new_hashAlg As HashAlgorithm = HashAlgorithm.Create(hashAlgorithmName)

            Using new_hashAlg
                Using new_Fs As System.IO.Stream = New System.IO.FileStream(hashingStandardWhiteList, FileMode.Open, FileAccess.Read)
                    ' The hash streams over the raw bytes of the whitelist file, so any byte
                    ' change, including line endings or encoding, gives a different digest.
                    Dim newStndByte() As Byte = new_hashAlg.ComputeHash(new_Fs)
                    Dim new_sOutput As New System.Text.StringBuilder(newStndByte.Length)
                    For Each newByte In newStndByte
                        new_sOutput.AppendFormat("{0:X2}", newByte)
                    Next

                    ' The whole text is compared exactly and case-sensitively, so CA_Hash.txt must
                    ' hold only the hex string; a trailing line break counts as a change.
                    If new_hashingStandardTXT = new_sOutput.ToString Then
                        '沒異動
                    Else
                        '有異動，詢問是否回覆
                        WhiteListRet = MessageBox.Show("憑證CA信任白名單已被異動，請問是否要回復標準版白名單？", "問題", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    End If
                End Using
            End Using
            ' When the digests match, WhiteListRet keeps its default value, which is not Yes, so
            ' nothing is copied.
            If WhiteListRet = Windows.Forms.DialogResult.Yes Then
                My.Computer.FileSystem.CopyFile(AppDomain.CurrentDomain.BaseDirectory + "\lib\CAWhiteList.xml", AppDomain.CurrentDomain.BaseDirectory + "\Datas\CAWhiteList.xml", True)
                My.Computer.FileSystem.CopyFile(AppDomain.CurrentDomain.BaseDirectory + "\lib\CA_Hash.txt", AppDomain.CurrentDomain.BaseDirectory + "\Datas\CA_Hash.txt", True)
            End If
        End If

        panelFileNameErr.Controls.Clear()
        ' Single-file mode. An empty path does nothing in either branch, apart from clearing the
        ' file-name error panel.
        If (rbtOpenFile.Checked = True) And (txtCheckXMLPath.Text.Length <> 0) Then
            _XMLFileCollection.Clear()
            treeViewFiles.Nodes.Clear()
            ' checkFile adds the package to _XMLFileCollection and to the tree, and selects it.
            checkFile(txtCheckXMLPath.Text)
            '2014.8.22 支援MetaData.xml 的檔名查核
            If (txtCheckXMLPath.Text.ToLower.Contains("metadata")) Then
                Dim xf As New XMLFile(txtCheckXMLPath.Text, False, False, "")
                writeLog("", xf)
                showFileNameResult(xf)
            End If
        ElseIf rbtOpenDirectory.Checked = True And txtCheckXMLPath.Text.Length <> 0 Then
            _XMLFileCollection.Clear()
            treeViewFiles.Nodes.Clear()
            ' Shows the progress panel. The LostFocus handler keeps focus on labelMessage1 for the
            ' whole run and is removed afterwards.
            panelMessage.Visible = True
            lblCount.Text = "0"
            lblCount.Visible = True
            lblCountLabel.Visible = True
            AddHandler labelMessage1.LostFocus, AddressOf Me.labelMessage_LostFocus
            buttonBreak.Visible = True
            ' A fresh table for each run, so envelope entries from an earlier directory do not
            ' carry over. It is filled before checkDirectory constructs any XMLFile.
            XMLFile.mediaEnveFiles = New Hashtable
            checkMediaXML(txtCheckXMLPath.Text)
            ' checkMediaXML sets _break to stop its own scan once an envelope is found. Without
            ' this reset, checkDirectory would stop after its first file.
            _break = False

            If XMLFile.mediaEnveFiles.Count > 0 Then
                ' This is only a notice; the directory check still runs on the encrypted files.
                MessageBox.Show("可至工具箱進行解密後執行檢測")
            End If
            checkDirectory(txtCheckXMLPath.Text, treeViewFiles.Nodes)
            _break = False

            RemoveHandler labelMessage1.LostFocus, AddressOf Me.labelMessage_LostFocus
            panelMessage.Visible = False
            lblCount.Visible = False
            lblCountLabel.Visible = False
            '2016-06-02 在未選取時，系統強制選取顯示第一個套件檔
            If treeViewFiles.Nodes.Count > 0 Then
                Dim aNode As TreeNode = treeViewFiles.Nodes(0)
                Do While aNode.Nodes.Count > 0
                    aNode = aNode.Nodes(0)
                Loop
                treeViewFiles.SelectedNode = aNode
            End If

            '2014.8.22 支援MetaData.xml 的檔名查核
            Dim XML As New DirectoryInfo(txtCheckXMLPath.Text)
            ' Searches every subfolder, but only the first match is checked, in file-system
            ' enumeration order.
            Dim fi() As FileInfo = XML.GetFiles("*", SearchOption.AllDirectories).Where(Function(f) f.Name.Equals("MetaData.xml", StringComparison.OrdinalIgnoreCase)).ToArray()
            If fi.Count <> 0 Then
                Dim xf As New XMLFile(fi(0).FullName, False, False, "")

                writeLog("", xf)
                showFileNameResult(xf)
            End If

        End If
    End Sub
    ''' <summary>
    ''' With no command-line arguments the tree and collection are cleared first; with arguments,
    ''' earlier entries are kept, so several files can accumulate.
    ''' </summary>
    Private Sub checkFile(ByVal pfileName As String)
        If My.Application.CommandLineArgs.Count = 0 Then
            treeViewFiles.Nodes.Clear()
            _XMLFileCollection.Clear()
        End If

        ' Any package type other than 不是封裝檔 is accepted; otherwise the user only gets a warning.
        If Util.是否為封裝檔(pfileName) <> 封裝檔類型.不是封裝檔 Then
            Dim xf As New XMLFile(pfileName, rbtOCSP_True.Checked, rbtCheckSignature_True.Checked, "")
            writeLog("", xf)
            _XMLFileCollection.Add(xf)
            treeViewFiles.Nodes.Add(xf.xMLFileTreeNode)
            treeViewFiles.SelectedNode = xf.xMLFileTreeNode
        Else
            ShowWarnMsg("所瀏覽的檔案並非封裝檔!")
        End If
    End Sub
    ''' <summary>
    ''' Recursively scans .xml files for the first file of type 電子媒體封裝檔格式 whose root has a 受移轉機關金鑰信封
    ''' child. Each Reference URI, resolved through CheckTransferEnvelope.RelativePathTo against the
    ''' directory, becomes a key mapped to that envelope node. Setting _break ends this loop and
    ''' every caller's loop. Load errors are swallowed and the file is skipped. A duplicate URI
    ''' makes Hashtable.Add throw, which the Catch absorbs, so later references are not added and
    ''' _break stays unset.
    ''' </summary>
    Private Function checkMediaXML(path As String) As Boolean
        Dim retBool As Boolean
        Dim HasfoundFile As Boolean = False
        Dim directory As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(path)
        Dim cFiles As System.IO.FileInfo() = directory.GetFiles().Where(Function(f) f.Extension.Equals(".xml", StringComparison.OrdinalIgnoreCase)).ToArray()
        For j As Integer = 0 To cFiles.Length - 1
            If Util.是否為封裝檔(cFiles(j).FullName) = 封裝檔類型.電子媒體封裝檔格式 Then
                Try
                    Dim doc As New XmlDocument()
                    ' With no resolver, external DTDs and entities are not fetched while loading.
                    doc.XmlResolver = Nothing
                    doc.Load(cFiles(j).FullName)
                    ' A relative name, so only a direct child of the document element matches.
                    Dim 受移轉機關金鑰信封 As XmlNode = doc.DocumentElement.SelectSingleNode("受移轉機關金鑰信封")
                    If Not 受移轉機關金鑰信封 Is Nothing Then
                        ' Collects Reference elements at any depth in the document, not only under
                        ' the envelope node.
                        Dim nodeList As XmlNodeList = doc.SelectNodes("//Reference")
                        For i As Integer = 0 To nodeList.Count - 1
                            Dim str As String = CheckTransferEnvelope.RelativePathTo(directory.FullName, nodeList(i).Attributes("URI").Value)
                            XMLFile.mediaEnveFiles.Add(str, 受移轉機關金鑰信封)
                        Next
                        _break = True
                    End If
                Catch ex As Exception
                End Try
            End If
            If _break Then
                Exit For
            End If
            HasfoundFile = True
        Next
        ' Depth-first recursion into subfolders, which stops as soon as any deeper call has set
        ' _break.
        Dim subdirectory As System.IO.DirectoryInfo() = directory.GetDirectories()
        For i As Integer = 0 To subdirectory.Length - 1
            If HasfoundFile = False Then
                HasfoundFile = checkMediaXML(subdirectory(i).FullName)
            Else
                checkMediaXML(subdirectory(i).FullName)
            End If
            If _break Then
                Exit For
            End If
        Next
        Return retBool
    End Function
    ''' <summary>
    ''' Adds a node for path to tc before scanning. It processes .xml files then .si files, then
    ''' recurses into subfolders. The node is removed again if neither the folder nor any subfolder
    ''' produced a package, so the tree shows only folders that lead to packages. Returns whether a
    ''' package was found.
    ''' </summary>
    Private Function checkDirectory(path As String, tc As System.Windows.Forms.TreeNodeCollection) As Boolean
        labelMessage1.Text = "處理目錄" + path
        panelMessage.Update()
        Dim HasfoundFile As Boolean = False
        Dim dirTreeNode As New DirTreeNode(path, 2, 2)
        tc.Add(dirTreeNode)
        Dim directory As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(path)
        Dim cFiles As System.IO.FileInfo() = directory.GetFiles().Where(Function(f) f.Extension.Equals(".xml", StringComparison.OrdinalIgnoreCase)).ToArray()
        Dim signFiles As System.IO.FileInfo() = directory.GetFiles().Where(Function(f) f.Extension.Equals(".si", StringComparison.OrdinalIgnoreCase)).ToArray()
        ' The upper bound is count minus one, giving exactly count slots. For 3 .xml and 2 .si
        ' files, the bound is 4: xml files fill slots 0 to 2 and si files fill 3 and 4. With no
        ' files the bound is -1, giving an empty array.
        Dim cFiles1 As System.IO.FileInfo() = New FileInfo(cFiles.Length + signFiles.Length - 1) {}
        Array.ConstrainedCopy(cFiles, 0, cFiles1, 0, cFiles.Length)
        Array.ConstrainedCopy(signFiles, 0, cFiles1, cFiles.Length, signFiles.Length)

        For i As Integer = 0 To cFiles1.Length - 1
            ' Lets pending window messages, including clicks, be processed between files, and this
            ' is the only point inside the loop where _break can change.
            System.Windows.Forms.Application.DoEvents()
            Try
                ' The counter is parsed back from the label and counts every candidate file,
                ' including non-packages. A parse failure just leaves the label unchanged.
                If lblCount.Text.Equals(String.Empty) = False Then
                    Dim cnt As Integer = Integer.Parse(lblCount.Text)
                    lblCount.Text = (cnt + 1).ToString()
                End If
            Catch ex As Exception
            End Try
            labelMessage1.Text = String.Format("處理檔案{0}", cFiles1(i).FullName)
            labelMessage2.Text = ""
            panelMessage.Update()

            If Util.是否為封裝檔(cFiles1(i).FullName) <> 封裝檔類型.不是封裝檔 Then
                Dim xf As New XMLFile(cFiles1(i).FullName, rbtOCSP_True.Checked, rbtCheckSignature_True.Checked, "")

                writeLog("", xf)
                _XMLFileCollection.Add(xf)
                '2019/08/08 套件檔顯示OCSP所需時間訊息
                If xf.憑證陣列 IsNot Nothing Then
                    If rbtOCSP_True.Checked Then
                        For j As Integer = 0 To xf.憑證陣列.Length - 1
                            If xf.憑證陣列(j).需作OCSP檢查 = True Then
                                labelMessage2.Text = "OCSP檢查憑證狀態,這可能需要幾秒鐘"
                                Exit For
                            End If
                        Next
                    End If
                End If
                dirTreeNode.Nodes.Add(xf.xMLFileTreeNode)
                HasfoundFile = True
            End If
            ' Checked after each file, whether or not it was a package.
            If _break Then
                Exit For
            End If
        Next
        Dim subdirectory As System.IO.DirectoryInfo() = directory.GetDirectories()
        For i As Integer = 0 To subdirectory.Length - 1
            ' Only the first true result needs capturing, but later subfolders are still scanned
            ' so their nodes get added.
            If HasfoundFile = False Then
                HasfoundFile = checkDirectory(subdirectory(i).FullName, dirTreeNode.Nodes)
            Else
                checkDirectory(subdirectory(i).FullName, dirTreeNode.Nodes)
            End If
            If _break Then
                Exit For
            End If
        Next
        If HasfoundFile = False Then
            tc.Remove(dirTreeNode)
        Else
            ' Toggle on the freshly added, collapsed node expands it.
            dirTreeNode.Toggle()
        End If

        treeViewFiles.Update()
        Return HasfoundFile
    End Function

    Private Sub selectLine(ByVal rtb As RichTextBox, ByVal line As Integer)
        Dim offset As Integer = 0
        For i As Integer = 0 To line - 1 - 1
            If i < rtb.Lines.Length Then
                offset += rtb.Lines(i).Length + 1
            End If
        Next
        rtb.Focus()
        If line <> 0 Then
            rtb.Select(offset, rtb.Lines(line - 1).Length)
            ' Colouring changes the text itself, so earlier red lines stay red when the next error
            ' is shown.
            rtb.SelectionColor = System.Drawing.Color.Red
        End If
    End Sub
    ''' <summary>
    ''' While registered, this handler returns focus to labelMessage1 whenever it loses focus,
    ''' during a directory check or a decryption run.
    ''' </summary>
    Private Sub labelMessage_LostFocus(sender As Object, e As EventArgs)
        labelMessage1.Focus()
    End Sub
    Private Sub btnDTDPathSetting_Click(sender As Object, e As EventArgs) Handles btnDTDPathSetting.Click
        Dim d As DialogResult = oFolderBrowser.ShowDialog()
        If d = System.Windows.Forms.DialogResult.OK Then
            txtDTDPath.Text = oFolderBrowser.SelectedPath
        End If
    End Sub
    Private Sub btnJAVAPathSetting_Click(sender As Object, e As EventArgs) Handles btnJAVAPathSetting.Click
        ' oOpenFile is shared, so this filter stays in effect for later dialogs such as
        ' btnMediaPathSetting_Click until another handler changes it.
        oOpenFile.Filter = "Excel (*.Exe)|*.exe"
        Dim d As DialogResult = oOpenFile.ShowDialog()
        If d = System.Windows.Forms.DialogResult.OK Then
            txtJAVAPath.Text = oOpenFile.FileName
        End If
    End Sub
    Private Sub btnCAPathSetting_Click(sender As Object, e As EventArgs) Handles btnCAPathSetting.Click
        oOpenFile.Filter = "Excel (*.Xml)|*.xml"
        Dim d As DialogResult = oOpenFile.ShowDialog()
        If d = System.Windows.Forms.DialogResult.OK Then
            txtCAPath.Text = oOpenFile.FileName
        End If
    End Sub
    ''' <summary>
    ''' Accepts only a file named CAWhiteList.xml, compared case-insensitively through ToUpper. It
    ''' writes that file's SHA1 hex digest to Datas\CA_Hash.txt, then copies the file into Datas, so
    ''' the pair passes the comparison in btnCheckXML_Click.
    ''' </summary>
    Private Sub btnRenewCA_Click(sender As Object, e As EventArgs) Handles btnRenewCA.Click
        Dim fileName As String = txtCAPath.Text
        Dim CA_Name As String = Path.GetFileName(fileName).ToUpper
        If txtCAPath.Text = "" Then
            ShowWarnMsg("路徑不可為空白")
            Exit Sub
        End If
        If File.Exists(txtCAPath.Text) = False Then
            ShowWarnMsg("檔案不存在")
            Exit Sub
        End If
        If CA_Name <> "CAWHITELIST.XML" Then
            ShowWarnMsg("標準白名單檔名錯誤，無法更新")
            Exit Sub
        End If
        Dim hashAlgorithmName As String = "SHA1"
        Dim hashAlg As HashAlgorithm = HashAlgorithm.Create(hashAlgorithmName)

        Using hashAlg
            Using Fs As System.IO.Stream = New System.IO.FileStream(fileName, FileMode.Open, FileAccess.Read)
                Dim hashByte() As Byte = hashAlg.ComputeHash(Fs)
                Dim sOutput As New System.Text.StringBuilder(hashByte.Length)
                For Each hByte In hashByte
                    sOutput.AppendFormat("{0:X2}", hByte)
                Next

                ' Overwrites the digest file with just the hex string and no line break, which the
                ' exact comparison in btnCheckXML_Click requires.
                My.Computer.FileSystem.WriteAllText(System.AppDomain.CurrentDomain.BaseDirectory + "\Datas\CA_Hash.txt", sOutput.ToString, False)
                My.Computer.FileSystem.CopyFile(txtCAPath.Text, AppDomain.CurrentDomain.BaseDirectory + "\Datas\CAWhiteList.xml", True)
            End Using
        End Using
        ShowWarnMsg("更新成功")
    End Sub
    Private Sub btnMediaPathSetting_Click(sender As Object, e As EventArgs) Handles btnMediaPathSetting.Click
        Dim d As DialogResult = oOpenFile.ShowDialog()
        If d = System.Windows.Forms.DialogResult.OK Then
            txtMediaPath.Text = oOpenFile.FileName
        End If
    End Sub
    Private Sub btnDecPathSetting_Click(sender As Object, e As EventArgs) Handles btnDecPathSetting.Click
        Dim d As DialogResult = oFolderBrowser.ShowDialog()
        If d = System.Windows.Forms.DialogResult.OK Then
            txtDecPath.Text = oFolderBrowser.SelectedPath
        End If
    End Sub
    '2020/02/12 增加數位信封解密功能
    '2021/11/02 增加必選起迄目錄
    Private Sub btnDec_Click(sender As Object, e As EventArgs) Handles btnDec.Click
        ' Clears any earlier stop request so this run is not ended at its first check.
        _break = False
        If txtMediaPath.Text = "" Or txtDecPath.Text = "" Then
            ShowWarnMsg("路徑不可為空白")
            Exit Sub
        End If

        Dim filePath As String = txtMediaPath.Text
        Dim desPath As String = txtDecPath.Text

        Dim symmetricKey() As Byte = Nothing
        Dim doc As New XmlDocument()

        doc.XmlResolver = Nothing
        Dim x509Cer As X509Certificate2 = Nothing
        Dim x509Cer1 As X509Certificate2 = Nothing
        Try
            doc.Load(filePath)
            ' The first CipherValue anywhere in the document is taken as the encrypted symmetric
            ' key. If it or the certificate node is missing, the NullReferenceException lands in
            ' the Catch below.
            Dim CipherValue As XmlNode = doc.DocumentElement.SelectSingleNode("//CipherValue")
            Dim X509Certificate As XmlNode = doc.DocumentElement.SelectSingleNode("//EncryptedKey/KeyInfo/X509Data/X509Certificate")

            symmetricKey = Convert.FromBase64String(CipherValue.InnerText)
            x509Cer1 = New X509Certificate2(Convert.FromBase64String(X509Certificate.InnerText))

            Dim x509Store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
            x509Store.Open(OpenFlags.[ReadOnly])

            '根據UseEnvelopeEncrype.vb取得x509Cer1
            For Each c As X509Certificate2 In x509Store.Certificates
                ' Thumbprints are compared case-insensitively, and only certificates with a
                ' private key qualify. The matched certificate only gates the run; the key used
                ' for decryption comes from the provider's default container below.
                If (c.HasPrivateKey AndAlso c.Thumbprint.Equals(x509Cer1.Thumbprint, StringComparison.OrdinalIgnoreCase)) Then
                    x509Cer = c
                    Exit For
                End If
            Next
            x509Store.Close()

            '如果x509Cer = Nothing 代表該憑證只有公鑰，沒有私鑰，無法解密
            If x509Cer Is Nothing Then
                ShowWarnMsg("解密失敗，找不到對應私鑰憑證")
                ' Exit Sub inside Try still runs the Finally block, which hides the panel;
                ' removing a handler that was never added has no effect.
                Exit Sub
            End If

            Dim pinSecure As New SecureString
            ' A non-empty cached u_strPinCode is reused; otherwise the PIN dialog is shown once.
            Dim tmpPinCode As String = u_strPinCode
            If String.IsNullOrEmpty(tmpPinCode) Then
                Dim v_Dialog As New frmPinCode
                v_Dialog.ShowDialog()
                tmpPinCode = v_Dialog.PinCode
            End If

            For Each cc In tmpPinCode.ToCharArray()
                pinSecure.AppendChar(cc)
            Next
            ' Private-key operations go through the named smart-card service provider, with the
            ' PIN passed as KeyPassword.
            Dim spara As New CspParameters(1, "HiCOS PKI Smart Card Cryptographic Service Provider")
            spara.Flags = CspProviderFlags.UseDefaultKeyContainer
            spara.KeyPassword = pinSecure
            spara.KeyNumber = 1 ' (KeyNumber)KeySpec.Exchange
            Dim rsa As New RSACryptoServiceProvider(spara)
            ' With fOAEP False, RSA uses PKCS#1 v1.5 padding. The result must be a valid TripleDES
            ' key length, or setting tdes.Key later throws into the Catch.
            symmetricKey = rsa.Decrypt(symmetricKey, False)

            panelMessage1.Visible = True
            lblCount1.Text = "0"
            lblCount1.Visible = True
            lblCountLabel1.Visible = True
            AddHandler labelMessage11.LostFocus, AddressOf Me.labelMessage_LostFocus

            ' The package folder is the envelope file's folder, and output goes to desPath\<that
            ' folder's name>.
            Dim bigPacketFolder As New FileInfo(filePath)
            Dim bigPacket As String = bigPacketFolder.DirectoryName
            Dim bigPacketName As String = Path.GetFileName(bigPacket)

            labelMessage11.Text = "處理目錄 " + bigPacket
            buttonBreak1.Visible = True
            panelMessage1.Update()

            Dim fileCount As Integer = 0
            ' 在套件檔下層目錄的檔案
            Dim packetFiles As ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(bigPacket, FileIO.SearchOption.SearchTopLevelOnly)
            '檔案的參考路徑包括小套件檔與電子憑證檔
            Dim refFiles As New ArrayList

            ' Each URI is joined to the package folder and normalised through FileInfo.FullName,
            ' so it can equal a GetFiles entry. For example, "a.xml" under C:\P becomes
            ' C:\P\a.xml. Contains uses case-sensitive string equality.
            For Each nd As XmlNode In doc.DocumentElement.SelectNodes("//Reference")
                Dim refFile As New FileInfo(Path.Combine(bigPacket, nd.Attributes("URI").Value))
                refFiles.Add(refFile.FullName)
            Next

            '解密檔案
            For Each smallPacketFile In packetFiles
                System.Windows.Forms.Application.DoEvents()

                If refFiles.Contains(smallPacketFile) Then
                    '小套件檔或電子憑證檔則解密
                    Dim packetFile As New FileInfo(smallPacketFile)
                    Dim desFile As String = Path.Combine(desPath, bigPacketName, packetFile.Name)
                    My.Computer.FileSystem.CreateDirectory(Path.GetDirectoryName(desFile))
                    Using sourceStream As New FileStream(packetFile.FullName, FileMode.Open, FileAccess.Read)
                        ' FileMode.Create overwrites any earlier output of the same name.
                        Using targetStream As New FileStream(desFile, FileMode.Create)
                            Dim tdes As New TripleDESCryptoServiceProvider()
                            tdes.Key = symmetricKey
                            ' The IV is eight zero bytes, the TripleDES block size, with the
                            ' provider's default mode and padding.
                            tdes.IV = New Byte(7) {}
                            Using decryptedStream As New CryptoStream(sourceStream, tdes.CreateDecryptor(), CryptoStreamMode.Read) '會自動補齊block
                                Dim bytes(999) As [Byte]
                                Dim n As Integer
                                ' Copies the plaintext in 1000-byte chunks until Read returns 0.
                                While (EnvelopProcess.InlineAssignHelper(n, decryptedStream.Read(bytes, 0, bytes.Length))) > 0
                                    targetStream.Write(bytes, 0, n)
                                End While
                            End Using
                        End Using
                    End Using
                    fileCount = fileCount + 1
                    lblCount1.Text = fileCount.ToString()
                    labelMessage11.Text = "處理檔案 " + packetFile.FullName
                    panelMessage1.Update()
                Else
                    '其他檔案直接複製
                    Dim otherFile As New FileInfo(smallPacketFile)
                    My.Computer.FileSystem.CopyFile(smallPacketFile, Path.Combine(desPath, bigPacketName, otherFile.Name), True)
                End If
                If _break Then
                    Exit For
                End If
            Next
            '目錄結構檔
            Dim directories = My.Computer.FileSystem.GetFiles(bigPacket, FileIO.SearchOption.SearchAllSubDirectories)
            For Each directory In directories
                If packetFiles.Contains(directory) = False Then
                    System.Windows.Forms.Application.DoEvents()
                    Dim DirStructureFile As New FileInfo(directory)
                    ' Removes the package-folder prefix, and the leading separator, so
                    ' Path.Combine does not treat the rest as rooted. For example, C:\P\sub\x.xml
                    ' becomes desPath\P\sub\x.xml.
                    Dim desFile As String = Path.Combine(desPath, bigPacketName, DirStructureFile.FullName.Substring(bigPacket.Length).TrimStart("\"c, "/"c))
                    My.Computer.FileSystem.CreateDirectory(Path.GetDirectoryName(desFile))
                    Using sourceStream As New FileStream(DirStructureFile.FullName, FileMode.Open, FileAccess.Read)
                        Using targetStream As New FileStream(desFile, FileMode.Create)
                            Dim tdes As New TripleDESCryptoServiceProvider()
                            tdes.Key = symmetricKey
                            tdes.IV = New Byte(7) {}
                            Using decryptedStream As New CryptoStream(sourceStream, tdes.CreateDecryptor(), CryptoStreamMode.Read) '會自動補齊block
                                Dim bytes(999) As [Byte]
                                Dim n As Integer
                                While (EnvelopProcess.InlineAssignHelper(n, decryptedStream.Read(bytes, 0, bytes.Length))) > 0
                                    targetStream.Write(bytes, 0, n)
                                End While
                            End Using
                        End Using
                    End Using
                    fileCount = fileCount + 1
                    lblCount1.Text = fileCount.ToString()
                    labelMessage11.Text = "處理檔案 " + DirStructureFile.FullName
                    panelMessage1.Update()
                    If _break Then
                        Exit For
                    End If
                End If
            Next
            ' Also reached when _break stopped the loops early.
            ShowWarnMsg("解密成功")
        Catch ex As Exception
            ' Any failure, such as a wrong PIN, a missing node or a bad key length, ends the run
            ' here. Files already written are left in place.
            ShowWarnMsg("解密失敗：" + ex.Message)
        Finally
            RemoveHandler labelMessage11.LostFocus, AddressOf Me.labelMessage_LostFocus
            panelMessage1.Visible = False
            lblCount1.Visible = False
            lblCountLabel1.Visible = False
        End Try
    End Sub
    Private Sub checkOCSPByFile(ByVal certFile As String)
        ' Loads the certificate file through CertUtil's Cert and runs its OCSP query.
        Dim cert As New Cert(Cert.CertificateType.File, certFile)
        Dim myOCSP查詢結果 As CertUtil.OCSP查詢結果 = cert.checkOCSP()
    End Sub

    ''' <summary>
    ''' Shows schema error number idx, counted from 0, of the selected file's 格式錯誤項目. A negative or
    ''' out-of-range index, or no selection, does nothing. For idx 0 of 3 errors the counter reads
    ''' position 1 of 3. The current index is kept in labelDTDErrorDetail.Tag.
    ''' </summary>
    Private Sub switchDTDEx(ByVal idx As Integer)
        If idx < 0 Then
            Exit Sub
        End If
        If treeViewFiles.SelectedNode Is Nothing Then
            Exit Sub
        End If
        Dim fn As XMLFileTreeNode = DirectCast(treeViewFiles.SelectedNode, XMLFileTreeNode)
        Dim xmlf As XMLFile = fn.xmlFile
        If xmlf Is Nothing Then
            Exit Sub
        End If
        If idx >= xmlf.格式錯誤項目.Length Then
            Exit Sub
        End If
        labelDTDErrorDetail.ForeColor = Drawing.Color.Red
        labelDTDErrorCount.Visible = True
        labelDTDErrorCount.Text = String.Format("共有{0}個錯誤, 目前在第{1}個錯誤", xmlf.格式錯誤項目.Length, idx + 1)
        Dim ex As XmlSchemaException = xmlf.格式錯誤項目(idx)
        labelDTDErrorDetail.Tag = idx
        labelDTDErrorDetail.Text = ex.Message + ";" + "行: " + ex.LineNumber.ToString() + "," + "位置:" + ex.LinePosition.ToString()
        ' Highlights the offending line in the source view, or only focuses it when the exception
        ' has no line number.
        selectLine(richTextBox1, ex.LineNumber)

    End Sub
    Private Sub treeViewFiles_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles treeViewFiles.AfterSelect
        ' An exact type comparison, so a subclass of either node type matches neither branch.
        ' Moving the splitter to full height hides the sign-step tree.
        If e.Node.GetType().Equals(GetType(DirTreeNode)) Then
            panelValidateResult.Visible = False
            treeSplitPanel.SplitterDistance = treeSplitPanel.Height
            Return
        End If
        If e.Node.GetType().Equals(GetType(XMLFileTreeNode)) Then
            panelValidateResult.Visible = True
            panelViewer.Visible = False
            PanelPDFView.Visible = False
            PanelComments.Visible = False
            showValidationResult(DirectCast(e.Node, XMLFileTreeNode))
            tabControlValidateResult.SelectedIndex = 0
            Dim selectXMLFile As XMLFile = TryCast(e.Node, XMLFileTreeNode).xmlFile
            ' Sign steps are drawn only for viewable files; otherwise the step tree is emptied and
            ' collapsed.
            If selectXMLFile.viewable Then
                showSignStepTreeView(selectXMLFile)
            Else
                treeViewSignSteps.Nodes.Clear()
                treeSplitPanel.SplitterDistance = treeSplitPanel.Height

            End If
        End If
    End Sub
    Private Sub showSignStepTreeView(ByVal xf As XMLFile)
        treeViewSignSteps.Nodes.Clear()
        ' makeFlowSteps fills the tree, and the pane is split only if it produced nodes.
        xf.makeFlowSteps(treeViewSignSteps)

        If treeViewSignSteps.Nodes.Count > 0 Then
            ' CInt rounds half to even, so a height of 301 gives 150.5, which becomes 150.
            treeSplitPanel.SplitterDistance = CInt(treeSplitPanel.Height / 2)
        Else
            treeSplitPanel.SplitterDistance = treeSplitPanel.Height
        End If
    End Sub
    ''' <summary>
    ''' For a viewable file, the prompt is shown only when it is non-empty, then proccessTo expands
    ''' tn. For a non-viewable file, the prompt is always shown, even when empty, and nothing is
    ''' expanded.
    ''' </summary>
    Private Sub generateImageNodes(ByVal tn As FlowNodeTreeNode)
        Dim xmlf As XMLFile = tn.xmlFile
        If xmlf.viewable Then
            If xmlf.viewPrompt.Equals(String.Empty) = False Then
                MessageBox.Show(xmlf.viewPrompt, "提示", MessageBoxButtons.OK)
            End If
            xmlf.proccessTo(tn)
        Else
            MessageBox.Show(xmlf.viewPrompt, "提示", MessageBoxButtons.OK)
        End If
    End Sub
#End Region

End Class
