Imports System
Imports System.Data
Imports System.Xml
Imports System.Text
Imports System.Collections
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography

''' <summary>
''' Builds the signed package for one transfer run. For each checked document row it copies the
''' scanned files into a volume folder and writes a signed per-document envelope XML. Each volume is
''' closed with a signed MEDIA_ENVE.XML and a MetaData.XML, and the run ends with one signed
''' TRANSFER_ENVE.XML listing every volume. The steps pass state to each other through the fields
''' below, so ExeEnvelop is the entry point and the private steps assume it has already created the
''' folders and, when encrypting, the key.
''' </summary>
Public Class EnvelopProcess
    ''' <summary>
    ''' Holds the message of the exception caught by ExeEnvelop; GetErrorMsg returns it, and it
    ''' stays unset while no exception has reached that catch.
    ''' </summary>
    Private m_ErrorMsg As String
    ''' <summary>
    ''' Tables are read by name from this DataSet, and several of their DefaultView.RowFilter values
    ''' are overwritten here and left in place after the methods return.
    ''' </summary>
    Private m_DataSet As DataSet
    ''' <summary>
    ''' Root output folder; each run creates a new numbered subfolder under it and never writes
    ''' directly into it.
    ''' </summary>
    Private EnvelopOutputPath As String
    Private m_log As WriteLogFile
    ''' <summary>
    ''' Date text from GetSysDateTime(0, 0), fixed at construction; it prefixes the run folder and
    ''' every volume folder name, so all runs of one instance share it.
    ''' </summary>
    Private u_strSysDate As String = ""
    Private u_strCardCert As String = ""
    Private u_strPinCode As String = ""
    Private u_cerd As X509Certificate2
    ''' <summary>
    ''' Folder of the volume currently being filled; CreateElecEnve moves it to the next volume, and
    ''' CreateMediaEnve strips it from envelope paths to build relative URIs.
    ''' </summary>
    Private u_strVolumePath As String = ""
    ''' <summary>
    ''' 1-based volume number, padded to three digits in folder names, e.g. 2 becomes "002".
    ''' </summary>
    Private u_nVolumeCnt As Integer = 1
    ''' <summary>
    ''' Bytes of plaintext scanned files already placed in the current volume, compared with
    ''' u_nVolumeMaxSize before each document is added.
    ''' </summary>
    Private u_nVolumeSize As Long = 0
    ''' <summary>
    ''' Volume capacity in bytes, set once by the constructor.
    ''' </summary>
    Private u_nVolumeMaxSize As Long = 0
    ''' <summary>
    ''' Serial consumed by GetTSA and incremented after each use.
    ''' </summary>
    Private u_nTimeStampSN As Integer = 1
    Private u_nSignCnt As Integer = 0
    ''' <summary>
    ''' Full paths of the per-document envelope XML files written into the current volume;
    ''' CreateMediaEnve hashes each one and then clears the list.
    ''' </summary>
    Private arrElecEnve As New ArrayList
    ''' <summary>
    ''' Paths of each finished MEDIA_ENVE.XML, one per closed volume, consumed and cleared by
    ''' CreateTransferEnve.
    ''' </summary>
    Private arrMediaEnve As New ArrayList
    Private strDigitFilePath As String
    ''' <summary>
    ''' Three-digit run number chosen by ExeEnvelop, e.g. "003"; CreateElecEnve needs it to rebuild
    ''' the run folder path when it opens a new volume.
    ''' </summary>
    Private strTodayCount As String
    ''' <summary>
    ''' Source organisation code: first segment of each document's folder path inside a volume and
    ''' prefix of the catalogue file names.
    ''' </summary>
    Private m_SourceOrgno As String
    ''' <summary>
    ''' Algorithm identifiers. C is written as the canonicalisation method, S and S_256 as signature
    ''' methods, and D and D_256 as digest methods; the digest identifiers are also passed to Util
    ''' for hashing. isSha1 picks between the plain pair and the _256 pair.
    ''' </summary>
    Private _C_Algorithm As String
    Private _S_Algorithm As String
    Private _D_Algorithm As String
    Private _E_Algorithm As String
    Private _S_256_Algorithm As String
    Private _D_256_Algorithm As String
    '#### for encryption
    Private _tDESkey As TripleDESCryptoServiceProvider

    ''' <summary>
    ''' Per-volume map from "年度號=分類號=案次號" to the first 案卷 node read for that key; CreateMetaFile99
    ''' turns it into MetaData.XML, and CreateMediaEnve clears it.
    ''' </summary>
    Private metaDict As New Hashtable
    ''' <summary>
    ''' Per-volume map, keyed like metaDict, to a list of ArchiveFileInfo with one entry per
    ''' document placed in the volume; it supplies each 案卷's 案件清單.
    ''' </summary>
    Private mediaFileList As New Hashtable
    Private isExceptionGCA As Boolean = True
    ''' <summary>
    ''' Distinct year/class/case entries of packaged documents, as judged by DocInfo's Equals; it is
    ''' never cleared per volume, and GetResultInfo reports its count.
    ''' </summary>
    Private CaseInfoAL As New ArrayList
    Private CorrectCaseAmount As Integer = 0
    ''' <summary>
    ''' Number of documents whose envelope was written successfully, accumulated over the instance's
    ''' lifetime.
    ''' </summary>
    Private CorrectDocAmount As Integer = 0
    ''' <summary>
    ''' True selects the SHA-1 identifiers and SHA1 signing throughout; False selects the _256
    ''' identifiers and SHA256 signing.
    ''' </summary>
    Private isSha1 As Boolean = True
    Private isDESSha1 As Boolean = True
    ''' <summary>
    ''' When True, ExeEnvelop loads the recipient certificate and creates a TripleDES key, and
    ''' scanned files, envelopes and MetaData.XML are encrypted after they have been hashed.
    ''' </summary>
    Private isEncryption As Boolean = False
    ''' <summary>
    ''' File name handed to the X509Certificate2 constructor to load the recipient certificate when
    ''' encrypting.
    ''' </summary>
    Private u_encryptedName As String

    Public Property Log() As WriteLogFile
        Get
            Return m_log
        End Get
        Set(ByVal Value As WriteLogFile)
            m_log = Value
        End Set
    End Property

    Public Property C_Algorithm() As String
        Get
            Return _C_Algorithm
        End Get
        Set(ByVal Value As String)
            _C_Algorithm = Value
        End Set
    End Property

    Public Property S_Algorithm() As String
        Get
            Return _S_Algorithm
        End Get
        Set(ByVal Value As String)
            _S_Algorithm = Value
        End Set
    End Property

    Public Property D_Algorithm() As String
        Get
            Return _D_Algorithm
        End Get
        Set(ByVal Value As String)
            _D_Algorithm = Value
        End Set
    End Property

    Public Property E_Algorithm() As String
        Get
            Return _E_Algorithm
        End Get
        Set(ByVal Value As String)
            _E_Algorithm = Value
        End Set
    End Property

    Public Property S_256_Algorithm() As String
        Get
            Return _S_256_Algorithm
        End Get
        Set(ByVal Value As String)
            _S_256_Algorithm = Value
        End Set
    End Property

    Public Property D_256_Algorithm() As String
        Get
            Return _D_256_Algorithm
        End Get
        Set(ByVal Value As String)
            _D_256_Algorithm = Value
        End Set
    End Property

    Public WriteOnly Property Cerd() As X509Certificate2
        Set(ByVal Value As X509Certificate2)
            u_cerd = Value
        End Set
    End Property
    ''' <summary>
    ''' PIN for the smart-card signing key; GetSignatureValue copies it character by character into
    ''' a SecureString that is used as the CSP key password.
    ''' </summary>
    Public WriteOnly Property strPinCode() As String
        Set(ByVal Value As String)
            u_strPinCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Base64 certificate text written into every KeyInfo/X509Certificate whenever
    ''' GetX509Certificate does not return a store certificate.
    ''' </summary>
    Public WriteOnly Property strCardCert() As String
        Set(ByVal Value As String)
            u_strCardCert = Value
        End Set
    End Property
    ''' <summary>
    ''' Stores settings only; no folder or file is touched until ExeEnvelop runs. argVolumeSize is
    ''' in units of 1,000,000 bytes.
    ''' </summary>
    Public Sub New(ByVal argSourceOrgno As String, ByVal argEnvelopOutputPath As String, ByVal argDigitFilePath As String, ByVal argDS As DataSet, _
        ByVal argVolumeSize As Integer, ByVal isSha1b As Boolean, ByVal encryption As Boolean, ByVal encryptedName As String)
        EnvelopOutputPath = argEnvelopOutputPath
        strDigitFilePath = argDigitFilePath
        m_DataSet = argDS
        ' The 1000L literals make the product Long, so argVolumeSize 4700 yields 4,700,000,000
        ' bytes instead of overflowing Integer. A value of 0 makes every document with nonzero
        ' size start a new volume.
        u_nVolumeMaxSize = argVolumeSize * 1000L * 1000L
        u_strSysDate = GetSysDateTime(0, 0)

        m_SourceOrgno = argSourceOrgno

        isSha1 = isSha1b
        isEncryption = encryption
        u_encryptedName = encryptedName
    End Sub

    ''' <summary>
    ''' Entry point for one packaging run. It creates the run folder and the first volume folder,
    ''' builds one envelope per filtered row through CreateElecEnve, closes the last volume with
    ''' CreateMediaEnve, and writes the transfer envelope. Any exception from these steps ends the
    ''' run; it is logged and shown, and its message is kept for GetErrorMsg. Folders already
    ''' written stay on disk.
    ''' </summary>
    Public Sub ExeEnvelop(ByVal argInfoPanel As Panel)
        '單次執行封裝動作，將附件四資訊依照案件逐一建立電子檔案封裝檔，及相關的媒體封裝檔
        Dim dt As DataTable = m_DataSet.Tables("附件四檢核完成")

        ' Base of the run folder; the loop below appends the first free three-digit number, giving
        ' EnvelopOutputPath\S003 when S001 and S002 already exist, where S is u_strSysDate.
        Dim strNewFolderPath As String = EnvelopOutputPath.TrimEnd("\") & "\" & u_strSysDate
        Dim i As Integer = 1

        ' Only the size counter restarts here; u_nVolumeCnt and the shared lists keep whatever
        ' construction or earlier calls left in them.
        u_nVolumeSize = 0

        Dim isEncryption_local As Boolean = isEncryption
        Dim tDESkey As TripleDESCryptoServiceProvider
        Dim cert As X509Certificate2
        ' Without encryption, tDESkey and cert stay Nothing, and that is how CreateElecEnve and
        ' CreateMediaEnve decide not to encrypt.
        If isEncryption_local Then
            cert = New X509Certificate2(u_encryptedName)
            Dim localCertStr As String = Convert.ToBase64String(cert.RawData)
            ' The new provider supplies its own generated key. That one key serves every volume of
            ' the run: it is stored in _tDESkey for CreateEncryptionFile and wrapped with the
            ' certificate's RSA public key in each media envelope.
            tDESkey = New TripleDESCryptoServiceProvider()
            tDESkey.IV = New Byte(7) {}
            _tDESkey = tDESkey
        End If

        Try
            '1.檢查需要產生的資料夾是否存在（當天執行的起始編號）
            While True
                ' Probes 001, 002 and upward, and creates the first folder that does not exist
                ' yet; strTodayCount keeps that number so later volume paths can be rebuilt.
                If Not Directory.Exists(strNewFolderPath & i.ToString.PadLeft(3, "0")) Then
                    strTodayCount = i.ToString.PadLeft(3, "0")
                    strNewFolderPath = strNewFolderPath & strTodayCount
                    Directory.CreateDirectory(strNewFolderPath)
                    Exit While
                Else
                    i = i + 1
                End If
            End While
            Log.AddLog("建立本次移轉封裝資料夾，路徑為：" & strNewFolderPath)
            '2.建立Volume的資料夾
            u_strVolumePath = strNewFolderPath & "\" & u_strSysDate & u_nVolumeCnt.ToString.PadLeft(3, "0")
            Directory.CreateDirectory(u_strVolumePath)
            Log.AddLog("建立第" & u_nVolumeCnt.ToString & "個Volume，路徑為：" & u_strVolumePath)
            '2.來個迴圈，一筆一筆產生
            dt.DefaultView.RowFilter = "DigitFileFlderPath <>'' "
            For Each dr As DataRowView In dt.DefaultView
                Try
                    ' Lets the form repaint between documents; any failure here is ignored so that
                    ' it never stops packaging.
                    System.Windows.Forms.Application.DoEvents()
                Catch ex As Exception
                End Try
                ' Requires a child control keyed "labelMessage1" on argInfoPanel; otherwise
                ' IndexOfKey returns -1, the indexer throws, and the run ends in the catch below.
                argInfoPanel.Controls(argInfoPanel.Controls.IndexOfKey("labelMessage1")).Text = "開始產生文號「" & dr("DocNo") & "」對應的「電子檔案封裝檔」"
                argInfoPanel.Update()
                ' 大道理允許一個案件數再切一次，但真的支援到要切時的案件的確很麻煩，這邊考慮若同時要產兩個大小時，又涉及同時下載速度等問題，
                ' 故目前只以切在案件間為準。也因此，檢查的最大檔案大小以案件大小為準，
                ' 若案件大於最大size時，會產生一卷內只有一案件，但此案件大於最大檔案大小時，以當次volum只放此一案件為準。
                ' Ex. 大小為 1個G時， 若最後一個volumn空間只剩一半，但此時遇到案件大小為80G時，此volumn只會裝上此案件，剩下的空間不會再放其它案件了。
                CreateElecEnve(dr, tDESkey, cert)
            Next

            ' CreateElecEnve closes a volume only when the next document would overflow it, so the
            ' last volume's media envelope is written here. This call must come before
            ' CreateTransferEnve, which lists only media envelopes already recorded in
            ' arrMediaEnve.
            CreateMediaEnve(u_strVolumePath, tDESkey, cert)
            If isEncryption_local Then
            End If
            ' Passes the run folder; CreateTransferEnve places TRANSFER_ENVE.XML inside the first
            ' volume folder under it.
            CreateTransferEnve(strNewFolderPath)
        Catch ex As Exception
            ' Exceptions from the three steps arrive here already rethrown as new Exception
            ' objects, so the logged stack trace starts at that rethrow rather than at the
            ' original failure.
            Log.WriteLog("處理「執行封裝」過程發生錯誤，錯誤訊息：" & ex.Message & "，堆疊追蹤：" & ex.StackTrace)
            MsgBox("處理「執行封裝」過程發生錯誤", MsgBoxStyle.Critical, "提示訊息")
            m_ErrorMsg = ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' Loads an XML file by path and returns True only when the 主要發文者 text of the first ROWSET/案件
    ''' node equals the one sender name compared below. A missing node or field gives an empty
    ''' string from GetSingleNodeValue, and therefore False.
    ''' </summary>
    Private Function IsException(ByVal argString As String) As Boolean
        Dim xmlDoc As New XmlDocument
        ' Setting XmlResolver to Nothing keeps the DTD and any external references named in the
        ' file from being fetched while loading; every Load in this class does the same.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(argString)
        Dim cases As XmlNode
        cases = xmlDoc.SelectSingleNode("//ROWSET/案件")
        Dim sender As String = GetSingleNodeValue(cases, "./主要發文者")
        If sender = "行政院青年輔導委員會" Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Handles one checked row. It validates the row and copies its scanned files into the current
    ''' volume, opening a new volume first when the size limit would be passed. It then writes and
    ''' signs the document envelope XML, records the document for the volume's metadata and media
    ''' envelope, and deletes the source metadata file. Exceptions are rethrown with the source and
    ''' message joined as the new message.
    ''' </summary>
    Private Sub CreateElecEnve(ByVal argEnveInfoDr As DataRowView, ByVal tDESkey As TripleDESCryptoServiceProvider, ByVal cert As X509Certificate2)
        ' Encryption is on only when ExeEnvelop supplied both the key and the certificate.
        Dim isEncryption As Boolean = (tDESkey IsNot Nothing And cert IsNot Nothing)

        Dim u As New Util
        Dim strFolderFileCount As String = ""
        '先複製關於此文號的待封裝資料並清點案件附件數量，再處理電子檔案封存檔的部分。
        strFolderFileCount = argEnveInfoDr("年度號") & argEnveInfoDr("分類號") & argEnveInfoDr("案次號") & argEnveInfoDr("卷次號") & argEnveInfoDr("目次號")
        Dim strDocNo As String = argEnveInfoDr("DocNo")
        Dim strDigitFilePath As String = argEnveInfoDr("DigitFileFlderPath")   '封裝檔案來處
        Dim strXMLPath As String = argEnveInfoDr("Att4Path")

        Try

            ' The checks run in order. An empty DocNo deletes the metadata file. An empty metadata
            ' path or a missing source folder only logs, which leaves the file in place for a
            ' later run.
            If strDocNo = "" Then
                Log.AddLog("取得文號為空白，忽略不處理")
                If System.IO.File.Exists(strXMLPath) Then
                    System.IO.File.Delete(strXMLPath)
                End If
                Return
            ElseIf strXMLPath = "" Then
                Log.AddLog("詮釋資料檔案路徑為空白，忽略不處理")
                Return
            ElseIf Not Directory.Exists(strDigitFilePath) Then
                Log.AddLog("文號「" & strDocNo & "」對應的「待封裝電子檔案(路徑：" & strDigitFilePath & ")」找不到資料夾，忽略不處理")
                Return
            Else
                ' Only .tif files are taken when any exist, and .pdf files are used only when the
                ' folder has no .tif at all; .tiff and other extensions never count. The files
                ' arrive sorted by name, and that order fixes the page order.
                Dim tifFiles() As String = FilesWithExtension(strDigitFilePath, ".tif")
                If tifFiles.Length = 0 Then
                    tifFiles = FilesWithExtension(strDigitFilePath, ".pdf")
                End If
                ' The file count fixed here is the page total against which the table counts are
                ' reconciled further down.
                Dim tifianumber As Integer = tifFiles.Length
                If tifFiles.Length > 0 Then
                    Log.WriteLog("====================================================================================================")

                    Log.AddLog("開始產生文號「" & strDocNo & "」對應的「電子檔案封裝檔」")

                    '清點tiff檔案大小並複製檔案
                    Dim totalFileSize As Long = 0
                    ' Names are upper-cased here, and the copies below use the same upper-case
                    ' names, so Reference URIs and 檔案名稱 entries match the files in the volume.
                    Dim tifFileNameAL As New ArrayList
                    Dim tifFileSizeAL As New ArrayList
                    For i As Integer = 0 To tifFiles.Length - 1
                        Dim fi As New FileInfo(tifFiles(i))
                        Log.AddLog(tifFiles(i))
                        totalFileSize += fi.Length

                        tifFileNameAL.Add(fi.Name.ToUpper())
                        tifFileSizeAL.Add(fi.Length)
                    Next
                    Dim xmlDoc As New XmlDocument
                    xmlDoc.XmlResolver = Nothing
                    ' The row's metadata XML: its first ROWSET/案卷 node later goes into
                    ' MetaData.XML, and its first ROWSET/案件 node into this envelope's 詮釋資料.
                    xmlDoc.Load(argEnveInfoDr("Att4Path"))
                    '取得附件四案卷、案件及小案件節點便於後面使用
                    Dim smallCases As XmlNode
                    Dim cases As XmlNode
                    smallCases = xmlDoc.SelectSingleNode("//ROWSET/案卷")
                    cases = xmlDoc.SelectSingleNode("//ROWSET/案件")
                    '設定案件資訊以便記錄對應關係
                    Dim module1 As String = GetSingleNodeValue(cases, "./年度號")
                    Dim kind As String = GetSingleNodeValue(cases, "./分類號")
                    Dim caseid As String = GetSingleNodeValue(cases, "./案次號")
                    Dim folderid As String = GetSingleNodeValue(cases, "./卷次號")
                    Dim docid As String = GetSingleNodeValue(cases, "./目次號")
                    Dim archiveFileInfoClass As New ArchiveFileInfo
                    archiveFileInfoClass.年度號 = module1
                    archiveFileInfoClass.分類號 = kind
                    archiveFileInfoClass.案次號 = caseid
                    archiveFileInfoClass.卷次號 = folderid
                    archiveFileInfoClass.目次號 = docid
                    ' Path relative to the volume root, equal to strDestFolderPath below without
                    ' its volume prefix: organisation "A", ids 1/2/3/4/5 and DocNo "N" give
                    ' "A\1=2=3\1=2=3=4=5\N".
                    archiveFileInfoClass.檔案路徑 = Me.m_SourceOrgno.Trim & "\" & module1 & "=" & kind & "=" & caseid & "\" & module1 & "=" & kind & "=" & caseid & "=" & folderid & "=" & docid & "\" & strDocNo
                    ' The envelope name is DocNo followed by "O.XML", so DocNo "N" gives "NO.XML".
                    archiveFileInfoClass.電子檔案名稱 = strDocNo & "O.XML"

                    '判斷案件累計超過最大單卷大小，要跳換到下一卷Volume
                    If u_nVolumeSize + totalFileSize > u_nVolumeMaxSize Then
                        ' A document is never split across volumes. If it would push the volume
                        ' past the limit, the current volume is closed first. CreateMediaEnve must
                        ' run before u_strVolumePath changes, because it strips that field from
                        ' envelope paths. Example: with a limit of 1,000,000,000, 700,000,000
                        ' bytes used and a 400,000,000-byte document, the new volume starts at
                        ' 400,000,000. A document larger than the limit ends up alone in its
                        ' volume.
                        CreateMediaEnve(u_strVolumePath, tDESkey, cert)
                        u_nVolumeCnt += 1
                        ' Rebuilds the run folder from EnvelopOutputPath, the date and
                        ' strTodayCount, so it equals ExeEnvelop's strNewFolderPath; volume n is
                        ' named after the date plus n padded, e.g. S002.
                        u_strVolumePath = EnvelopOutputPath.Trim.TrimEnd("\") & "\" & u_strSysDate & strTodayCount & "\" & u_strSysDate & u_nVolumeCnt.ToString.PadLeft(3, "0")
                        Directory.CreateDirectory(u_strVolumePath)
                        Log.AddLog("建立第" & u_nVolumeCnt.ToString & "個Volume，路徑為：" & u_strVolumePath)
                        u_nVolumeSize = totalFileSize
                    Else
                        u_nVolumeSize += totalFileSize
                    End If

                    '儲存案卷件號與檔案資訊對應的Hashtable
                    If mediaFileList.ContainsKey(module1 & "=" & kind & "=" & caseid) Then
                        Dim AL As ArrayList = CType(mediaFileList(module1 & "=" & kind & "=" & caseid), ArrayList)
                        AL.Add(archiveFileInfoClass)
                    Else
                        Dim AL As New ArrayList()
                        AL.Add(archiveFileInfoClass)
                        mediaFileList.Add(module1 & "=" & kind & "=" & caseid, AL)
                    End If
                    ' Only the first 案卷 node per case in the volume is kept; later rows of the
                    ' same case do not replace it.
                    If Not metaDict.ContainsKey(module1 & "=" & kind & "=" & caseid) Then
                        metaDict.Add(module1 & "=" & kind & "=" & caseid, smallCases)
                    End If

                    Dim strDestFolderPath As String = u_strVolumePath & "\" & Me.m_SourceOrgno.Trim & "\" & module1 & "=" & kind & "=" & caseid & "\" & module1 & "=" & kind & "=" & caseid & "=" & folderid & "=" & docid & "\" & strDocNo
                    ' An existing folder for the same DocNo in this volume is removed and
                    ' recreated. Directory.Delete without the recursive flag succeeds only on an
                    ' empty folder; otherwise it throws and the run stops.
                    If Directory.Exists(strDestFolderPath) Then
                        Directory.Delete(strDestFolderPath)
                    End If
                    Directory.CreateDirectory(strDestFolderPath)
                    Log.AddLog("建立文號「" & strDocNo & "」對應的「電子檔案封裝檔資料夾(路徑：" & strDestFolderPath & ")」完成")

                    For i As Integer = 0 To tifFiles.Length - 1
                        Dim fi As New FileInfo(tifFiles(i))
                        ' Copies keep the source bytes under upper-case names and overwrite
                        ' existing files; when encrypting, these copies are overwritten again
                        ' further down with ciphertext.
                        File.Copy(fi.FullName, strDestFolderPath.TrimEnd("\") & "\" & fi.Name.ToUpper(), True)
                    Next
                    Log.AddLog("複製「待封裝電子檔案」到文號「" & strDocNo & "」對應的「電子檔案封裝檔資料夾(路徑：" & strDestFolderPath & ")」完成")


                    ' The envelope is first written with empty DigestValue and SignatureValue for
                    ' #Wrap and #SignTime. It is then reloaded, filled in and signed, because
                    ' those values depend on the finished content.
                    Dim strTargetXMLPath As String = strDestFolderPath & "\" & strDocNo & "O.XML"
                    Dim textWriter As XmlTextWriter = New XmlTextWriter(strTargetXMLPath, System.Text.Encoding.GetEncoding("UTF-8"))
                    textWriter.Formatting = Formatting.Indented
                    textWriter.Indentation = 4
                    textWriter.WriteStartDocument()
                    textWriter.WriteDocType("電子封裝檔", Nothing, "104_erencaps_utf8.dtd", Nothing)
                    textWriter.WriteStartElement("電子封裝檔")
                    textWriter.WriteStartElement("封裝檔電子簽章")
                    textWriter.WriteStartElement("Signature")
                    textWriter.WriteAttributeString("Id", "EnveSign")
                    textWriter.WriteStartElement("SignedInfo")
                    textWriter.WriteStartElement("CanonicalizationMethod")
                    ' Verifiers canonicalise with the method named here, while the digests and the
                    ' signature below are computed over the text returned by Util.GetCanonicalXML.
                    textWriter.WriteAttributeString("Algorithm", Me.C_Algorithm)
                    textWriter.WriteEndElement()
                    textWriter.WriteStartElement("SignatureMethod")
                    If isSha1 Then
                        textWriter.WriteAttributeString("Algorithm", Me.S_Algorithm)
                    Else
                        textWriter.WriteAttributeString("Algorithm", Me.S_256_Algorithm)
                    End If
                    textWriter.WriteEndElement()
                    '每一份電子檔案的Hash
                    For i As Integer = 0 To tifFiles.Length - 1
                        ' One Reference per scanned file, with the upper-case file name as URI, in
                        ' the same sorted order as the pages.
                        textWriter.WriteStartElement("Reference")
                        textWriter.WriteAttributeString("URI", tifFileNameAL(i).ToString)
                        textWriter.WriteStartElement("DigestMethod")
                        If isSha1 Then
                            textWriter.WriteAttributeString("Algorithm", Me.D_Algorithm)
                        Else
                            textWriter.WriteAttributeString("Algorithm", Me.D_256_Algorithm)
                        End If
                        textWriter.WriteEndElement()
                        textWriter.WriteStartElement("DigestValue")
                        If isSha1 Then
                            ' The digest is taken from the source file, so even when the volume
                            ' copy is encrypted, DigestValue covers the plaintext.
                            textWriter.WriteString(u.GetFileHash(tifFiles(i), Me.D_Algorithm))
                        Else
                            textWriter.WriteString(u.GetFileHash(tifFiles(i), Me.D_256_Algorithm))
                        End If

                        textWriter.WriteEndElement()
                        textWriter.WriteEndElement()

                        ' if has encryption
                        If isEncryption Then
                            ' Reads the source file through an encrypting CryptoStream and writes
                            ' the ciphertext over the plain copy of the same name. With the
                            ' default PKCS7 padding the result is 1 to 8 bytes longer, while
                            ' totalFileSize and 檔案大小 keep the plaintext sizes.
                            Dim fi As New FileInfo(tifFiles(i))
                            Dim dataInByte(999) As Byte
                            Dim rl As Integer
                            Dim fs As New FileStream(fi.FullName, FileMode.Open)

                            Dim ws As New FileStream(strDestFolderPath.TrimEnd("\") & "\" & fi.Name.ToUpper(), FileMode.Create)
                            Dim cs As New CryptoStream(fs, tDESkey.CreateEncryptor(), CryptoStreamMode.Read)

                            Try

                                ' Reads up to 1000 bytes per pass; InlineAssignHelper stores the
                                ' count in rl, and the loop ends when Read returns 0.
                                While ((InlineAssignHelper(rl, cs.Read(dataInByte, 0, 1000))) > 0)
                                    ws.Write(dataInByte, 0, rl)
                                End While
                            Catch excSafe As Exception
                                Throw
                            Finally
                                ' The streams close in Finally, so the source and target files are
                                ' released even when encryption fails; the exception still
                                ' propagates to the outer catch.
                                cs.Close()
                                fs.Close()
                                ws.Close()
                            End Try


                        End If
                    Next

                    '一第二部分  <Reference URI="#Wrap">
                    textWriter.WriteStartElement("Reference")
                    ' Reference to the element whose Id is "Wrap" (封裝檔內容); its digest is filled in
                    ' after the file is reloaded.
                    textWriter.WriteAttributeString("URI", "#" & "Wrap")
                    textWriter.WriteStartElement("DigestMethod")
                    If isSha1 Then
                        textWriter.WriteAttributeString("Algorithm", Me.D_Algorithm)
                    Else
                        textWriter.WriteAttributeString("Algorithm", Me.D_256_Algorithm)
                    End If
                    textWriter.WriteEndElement()
                    textWriter.WriteStartElement("DigestValue")
                    textWriter.WriteString("")
                    textWriter.WriteEndElement()
                    textWriter.WriteEndElement()

                    '一第五部分 加簽時間的Hash
                    textWriter.WriteStartElement("Reference")
                    ' Reference to 加簽時間, whose Id is "SignTime"; this digest is also filled in
                    ' after reloading.
                    textWriter.WriteAttributeString("URI", "#" & "SignTime")
                    textWriter.WriteStartElement("DigestMethod")
                    If isSha1 Then
                        textWriter.WriteAttributeString("Algorithm", Me.D_Algorithm)
                    Else
                        textWriter.WriteAttributeString("Algorithm", Me.D_256_Algorithm)
                    End If
                    textWriter.WriteEndElement()
                    textWriter.WriteStartElement("DigestValue")
                    textWriter.WriteString("")
                    textWriter.WriteEndElement()
                    textWriter.WriteEndElement()

                    textWriter.WriteEndElement() '</SignedInfo>

                    textWriter.WriteStartElement("SignatureValue")
                    textWriter.WriteString("")
                    textWriter.WriteEndElement()

                    textWriter.WriteStartElement("KeyInfo")
                    textWriter.WriteStartElement("X509Data")
                    textWriter.WriteStartElement("X509Certificate")
                    ' Certificate text comes from GetX509Certificate: the store certificate in
                    ' software mode when one is found, otherwise strCardCert.
                    textWriter.WriteString(GetX509Certificate())
                    textWriter.WriteEndElement()
                    textWriter.WriteEndElement()
                    textWriter.WriteEndElement()
                    textWriter.WriteEndElement()

                    '============================= 加上加簽時間==============================

                    textWriter.WriteStartElement("加簽時間")
                    textWriter.WriteAttributeString("Id", "SignTime")
                    ' Signing time as 11 digits in local time: the year minus 1911 padded to three
                    ' digits, then month, day, hour and minute padded to two each. For example, 7
                    ' March at 09:05 ends in "03070905".
                    textWriter.WriteString((Date.Now.Year - 1911).ToString("000") + Date.Now.Month.ToString("00") + Date.Now.Day.ToString("00") + Date.Now.Hour.ToString("00") + Date.Now.Minute.ToString("00"))
                    textWriter.WriteEndElement()

                    textWriter.WriteEndElement()

                    ' 封裝檔內容 carries the Id "Wrap", so everything inside it, including the 詮釋資料
                    ' inserted later, is covered by the #Wrap digest.
                    textWriter.WriteStartElement("封裝檔內容")

                    textWriter.WriteAttributeString("Id", "Wrap")
                    textWriter.WriteStartElement("封裝檔資訊")
                    textWriter.WriteString("電子影音檔案")
                    textWriter.WriteEndElement()
                    ' Left empty here; it receives the source 案件 node after the file is reloaded.
                    textWriter.WriteStartElement("詮釋資料")
                    textWriter.WriteEndElement()
                    textWriter.WriteStartElement("電子影音檔案")
                    textWriter.WriteAttributeString("文號", strDocNo)

                    '計算檔案數量 ＝ 案件本文檔案數量 + 案件附件檔案數量
                    Dim iFolderFileCount As String = "1"
                    Dim iTifFileCount As Integer = tifianumber
                    Dim ifilecount As Integer = 0
                    Dim ipagecount As Integer = 0

                    ' The RowFilter stays set on the shared DefaultView after this method. Only
                    ' the first matching row's MainFileNumber is used, and the count stays 0 when
                    ' no row matches.
                    m_DataSet.Tables("案件本文檔案").DefaultView.RowFilter = "DocNo='" & strFolderFileCount & "'"
                    If m_DataSet.Tables("案件本文檔案").DefaultView.Count > 0 Then
                        ifilecount = CType(m_DataSet.Tables("案件本文檔案").DefaultView(0)("MainFileNumber"), Integer)
                    End If

                    ' Sums AttFileNumber over all attachment rows matching the same joined
                    ' identifier.
                    m_DataSet.Tables("案件附件檔案").DefaultView.RowFilter = "DocNo='" & strFolderFileCount & "'"
                    For I As Integer = 0 To m_DataSet.Tables("案件附件檔案").DefaultView.Count - 1
                        ipagecount += CInt(m_DataSet.Tables("案件附件檔案").DefaultView(I)("AttFileNumber"))
                    Next

                    '判斷檔案數量是否與「頁數」一致
                    If ifilecount + ipagecount > iTifFileCount Then
                        ' Reconciles the table counts with the real file count so that 本文 plus
                        ' attachment pages equals it. With 10 files, 本文 3 and attachments 9,
                        ' attachments become 7. With 10 files and 本文 12, 本文 becomes 10 and
                        ' attachments 0.
                        If ifilecount < iTifFileCount Then
                            ipagecount = iTifFileCount - ifilecount
                        Else
                            ifilecount = iTifFileCount
                            ipagecount = 0
                        End If
                    ElseIf ifilecount + ipagecount < iTifFileCount Then
                        ' When the tables count too few pages, the shortfall goes to 本文: with 10
                        ' files, 本文 3 and attachments 4, 本文 becomes 6.
                        ifilecount = iTifFileCount - ipagecount
                    End If

                    ' Keeps the reconciled totals for 總頁數 and 數量, because ipagecount is reused
                    ' below as a per-group count.
                    Dim ifileCount_local As Integer = ifilecount
                    Dim ipageCount_local As Integer = ipagecount
                    If ipageCount_local > 0 Then
                        iFolderFileCount = CStr((1 + m_DataSet.Tables("案件附件檔案").DefaultView.Count))
                    End If

                    textWriter.WriteStartElement("歸檔掃描影像")
                    ' After reconciliation, 總頁數 always equals the number of files found.
                    textWriter.WriteAttributeString("群組數", iFolderFileCount)
                    textWriter.WriteAttributeString("總頁數", (ifileCount_local + ipageCount_local).ToString)

                    textWriter.WriteStartElement("頁面群組")
                    textWriter.WriteAttributeString("頁數", ifileCount_local.ToString)
                    textWriter.WriteAttributeString("檔案數", ifilecount.ToString)
                    textWriter.WriteAttributeString("群組名稱", "本文")
                    textWriter.WriteAttributeString("群組型別", "本文")
                    ' 本文 takes the first ifilecount files in sorted order; 檔案格式 is the text after
                    ' the last dot, e.g. "P0001.TIF" gives "TIF".
                    For I As Integer = 0 To ifilecount - 1
                        textWriter.WriteStartElement("電子影音檔案資訊")
                        textWriter.WriteStartElement("檔案名稱")
                        textWriter.WriteString(tifFileNameAL(I).ToString)
                        textWriter.WriteEndElement()
                        textWriter.WriteStartElement("檔案大小")
                        textWriter.WriteString(tifFileSizeAL(I).ToString)
                        textWriter.WriteEndElement()
                        textWriter.WriteStartElement("檔案格式")
                        Dim retStr() As String = tifFileNameAL(I).ToString.Split(".")
                        Array.Reverse(retStr)
                        textWriter.WriteString(retStr(0))
                        textWriter.WriteEndElement()
                        textWriter.WriteEndElement() '電子影音檔案資訊
                    Next
                    textWriter.WriteEndElement()   '頁面群組_本文 end

                    ' Attachment groups take the following files in row order, each getting the
                    ' smaller of its AttFileNumber and the pages left. With 7 pages left and rows
                    ' of 4 and 5, the groups list 4 and 3 files. Rows after the pages run out get
                    ' no group.
                    If ipagecount > 0 Then
                        Dim remainPageCount As Integer = ipagecount
                        Dim startIFileCnt As Integer = ifilecount
                        For I As Integer = 0 To m_DataSet.Tables("案件附件檔案").DefaultView.Count - 1
                            If CInt(m_DataSet.Tables("案件附件檔案").DefaultView(I)("AttFileNumber")) <= remainPageCount Then
                                ipagecount = CInt(m_DataSet.Tables("案件附件檔案").DefaultView(I)("AttFileNumber"))
                            Else
                                ipagecount = remainPageCount
                            End If

                            textWriter.WriteStartElement("頁面群組")
                            ' 頁數 reports the row's declared count, while 檔案數 reports the files
                            ' actually listed, so they differ for a truncated last group.
                            textWriter.WriteAttributeString("頁數", CInt(m_DataSet.Tables("案件附件檔案").DefaultView(I)("AttFileNumber")).ToString)
                            textWriter.WriteAttributeString("檔案數", ipagecount.ToString)
                            textWriter.WriteAttributeString("群組名稱", m_DataSet.Tables("案件附件檔案").DefaultView(I)("AttFileName"))
                            textWriter.WriteAttributeString("群組型別", "附件")
                            Dim startPageCnt As Integer = startIFileCnt
                            For J As Integer = startPageCnt To startPageCnt + ipagecount - 1
                                textWriter.WriteStartElement("電子影音檔案資訊")
                                textWriter.WriteStartElement("檔案名稱")
                                textWriter.WriteString(tifFileNameAL(J).ToString)
                                textWriter.WriteEndElement()
                                textWriter.WriteStartElement("檔案大小")
                                textWriter.WriteString(tifFileSizeAL(J).ToString)
                                textWriter.WriteEndElement()
                                textWriter.WriteStartElement("檔案格式")
                                textWriter.WriteString("TIF")
                                textWriter.WriteEndElement()
                                textWriter.WriteEndElement() '電子影音檔案資訊
                            Next
                            remainPageCount = remainPageCount - ipagecount
                            startIFileCnt = startIFileCnt + ipagecount
                            ' Exit For skips this group's own WriteEndElement, so after
                            ' attachments the closing calls below start one level deeper than when
                            ' only 本文 was written.
                            If remainPageCount <= 0 Then
                                Exit For
                            End If
                            textWriter.WriteEndElement()   '頁面群組_附件 end

                        Next

                    End If
                    textWriter.WriteEndElement()
                    textWriter.WriteEndElement()
                    textWriter.WriteEndElement()
                    textWriter.WriteEndElement()
                    textWriter.Flush()
                    textWriter.Close()

                    '此時還不會加上「加簽時間電子簽章值」及「簽章值」
                    '要先計算完全部的Hash值後，要非對稱加密之前，才計算完整個Canonicalization，再進行加密。
                    Dim xmlIn As New XmlDocument()
                    xmlIn.XmlResolver = Nothing
                    ' Reloads the written file so that the empty values can be set through the DOM
                    ' before hashing and signing.
                    xmlIn.Load(strTargetXMLPath)
                    Dim xmlTargetNodeList As XmlNodeList = Nothing

                    xmlTargetNodeList = xmlIn.GetElementsByTagName("詮釋資料")
                    If xmlTargetNodeList IsNot Nothing Then
                        '複製來源詮釋資料附件
                        xmlTargetNodeList(0).InnerXml = cases.OuterXml
                        ' Copies the source 案件 node whole and overwrites its 數量 with the
                        ' reconciled page total; if that node has no 數量 child, SelectSingleNode
                        ' returns Nothing and the resulting exception ends the run.
                        xmlTargetNodeList(0).SelectSingleNode("案件/數量").InnerText = (ifileCount_local + ipageCount_local).ToString
                    End If

                    Dim D_WrapEnveHeadValue As String = ""
                    Dim D_SignTimeHeadValue As String = ""
                    Dim xml_I_CFR As String = ""

                    '第一部分
                    '(1) 計算<封裝檔內容> (即Wrap) 標籤內的所有子標籤(含<封裝檔內容>及內部所有標籤)的文件雜湊值 

                    xmlTargetNodeList = xmlIn.GetElementsByTagName("封裝檔內容")
                    If Not xmlTargetNodeList Is Nothing Then
                        For ii As Integer = 0 To xmlTargetNodeList.Count - 1
                            If xmlTargetNodeList(ii).Attributes("Id") Is Nothing Then
                                Continue For
                            End If
                            If xmlTargetNodeList(ii).Attributes("Id").Value.ToString.ToUpper = "WRAP" Then
                                ' The digest covers the canonical form of the whole 封裝檔內容 element,
                                ' including the inserted metadata, so it must follow the 詮釋資料
                                ' step. Only an element whose Id is "WRAP" in any letter case is
                                ' used.
                                xml_I_CFR = u.GetCanonicalXML(xmlTargetNodeList(ii).OuterXml)
                                If isSha1 Then
                                    D_WrapEnveHeadValue = u.GetStrHash(xml_I_CFR, Me.D_Algorithm)
                                Else
                                    D_WrapEnveHeadValue = u.GetStrHash(xml_I_CFR, Me.D_256_Algorithm)
                                End If
                            End If
                        Next
                    End If

                    '第五部分
                    '(2) 計算加簽時間電子簽章值的<加簽時間>標籤文件雜湊值。
                    If xmlIn.DocumentElement.SelectSingleNode("封裝檔電子簽章/加簽時間") IsNot Nothing Then
                        ' Hashes the canonical 加簽時間 element under 封裝檔電子簽章; if that element is
                        ' absent, the digest stays an empty string.
                        xml_I_CFR = u.GetCanonicalXML(xmlIn.DocumentElement.SelectSingleNode("封裝檔電子簽章/加簽時間").OuterXml)
                        If isSha1 Then
                            D_SignTimeHeadValue = u.GetStrHash(xml_I_CFR, Me.D_Algorithm)
                        Else
                            D_SignTimeHeadValue = u.GetStrHash(xml_I_CFR, Me.D_256_Algorithm)
                        End If
                    End If

                    '(3) 計算第一個及其後所有電子影音檔案Tiff檔案的文件雜湊值。(已於寫入時完成)

                    ' (4)將步驟1至步驟3所得雜湊值之結果填入電子封裝檔之簽章範圍節點內相對應節點內。

                    xmlTargetNodeList = xmlIn.GetElementsByTagName("Reference")

                    If Not xmlTargetNodeList Is Nothing Then
                        For ii As Integer = 0 To xmlTargetNodeList.Count - 1
                            If xmlTargetNodeList(ii).Attributes("URI") Is Nothing Then
                                Continue For
                            End If
                            ' Both placeholders are located by URI, compared in upper case, and
                            ' only their DigestValue children are overwritten.
                            If xmlTargetNodeList(ii).Attributes("URI").Value.ToString.ToUpper = "#WRAP" Then
                                Dim xml_dt_k_CFR As Xml.XmlElement = CType(xmlTargetNodeList(ii), Xml.XmlElement)
                                For jj As Integer = 0 To xml_dt_k_CFR.ChildNodes.Count - 1
                                    Dim xmlNode As Xml.XmlNode = xml_dt_k_CFR.ChildNodes.Item(jj)
                                    If xmlNode.Name.ToUpper = "DIGESTVALUE" Then
                                        xmlNode.InnerText = D_WrapEnveHeadValue
                                    End If
                                Next

                            End If

                            If xmlTargetNodeList(ii).Attributes("URI").Value.ToString.ToUpper = "#SIGNTIME" Then
                                Dim xml_dt_k_CFR As Xml.XmlElement = CType(xmlTargetNodeList(ii), Xml.XmlElement)
                                For jj As Integer = 0 To xml_dt_k_CFR.ChildNodes.Count - 1
                                    Dim xmlNode As Xml.XmlNode = xml_dt_k_CFR.ChildNodes.Item(jj)
                                    If xmlNode.Name.ToUpper = "DIGESTVALUE" Then
                                        xmlNode.InnerText = D_SignTimeHeadValue
                                    End If
                                Next
                            End If

                        Next
                    End If

                    ' (5)計算簽章值欄位值
                    Dim final_signature As String = ""
                    xmlTargetNodeList = xmlIn.GetElementsByTagName("SignedInfo")  '/封裝檔電子簽章/Signature/
                    If Not xmlTargetNodeList Is Nothing Then
                        ' The signature is computed over SignedInfo only after all its
                        ' DigestValues are filled; any later change to SignedInfo would no longer
                        ' match SignatureValue.
                        final_signature = GetSignatureValue(xmlTargetNodeList(0).OuterXml)
                    End If

                    '最後的檔案簽章值
                    xmlTargetNodeList = xmlIn.GetElementsByTagName("SignatureValue") '/封裝檔電子簽章/
                    If Not xmlTargetNodeList Is Nothing Then
                        xmlTargetNodeList(0).InnerText = final_signature
                    End If

                    ' CreateMediaEnve later hashes this saved file, and when encrypting it
                    ' replaces the file with ciphertext only after that hash.
                    xmlIn.Save(strTargetXMLPath)
                    arrElecEnve.Add(strTargetXMLPath)


                    Log.AddLog("完成文號「" & strDocNo & "」對應的「電子檔案封裝檔」")

                    ' The source metadata file is deleted only once the envelope is complete, so a
                    ' failure earlier leaves it for another run.
                    If System.IO.File.Exists(strXMLPath) Then
                        System.IO.File.Delete(strXMLPath)
                    End If

                    CorrectDocAmount += 1

                    Dim docSC As EnumModule.DocInfo = New EnumModule.DocInfo()
                    docSC.年度號 = module1
                    docSC.分類號 = kind
                    docSC.案次號 = caseid
                    ' Adds the case only when no equal DocInfo is present, so several documents of
                    ' one case count once in GetResultInfo.
                    If Not CaseInfoAL.Contains(docSC) Then
                        CaseInfoAL.Add(docSC)
                    End If
                Else
                    Log.AddLog("文號「" & strDocNo & "」對應的「待封裝電子檔案(路徑：" & strDigitFilePath & ")」找不到檔案，忽略不處理")
                    If System.IO.File.Exists(strXMLPath) Then
                        System.IO.File.Delete(strXMLPath)
                    End If
                End If
            End If

        Catch ex As Exception
            Throw New Exception(ex.Source & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Summary text for the run: the 案卷 figure is the number of distinct cases in CaseInfoAL, and
    ''' the 案件 figure is CorrectDocAmount; both accumulate over the instance's lifetime.
    ''' </summary>
    Public Function GetResultInfo() As String
        Dim dt As DataTable = m_DataSet.Tables("附件七_案件")
        Dim strResult As String = ""
        strResult += "正確封裝的詮釋資料共，案卷：" & CaseInfoAL.Count & "筆，案件：" & CorrectDocAmount & "筆" & vbNewLine

        Return strResult
    End Function

    ''' <summary>
    ''' Closes one volume by writing argVolumePath\MEDIA_ENVE.XML. The file holds an optional key
    ''' envelope, one Reference per document envelope in arrElecEnve, a Reference to the
    ''' MetaData.XML generated here, and one to its signing time. It then fills the SignTime digest,
    ''' signs SignedInfo, records the file and resets the per-volume state. With an empty
    ''' arrElecEnve it only logs and returns, leaving metaDict and mediaFileList untouched.
    ''' </summary>
    Private Sub CreateMediaEnve(ByVal argVolumePath As String, ByVal tDESkey As TripleDESCryptoServiceProvider, ByVal cert As X509Certificate2)
        ' 每個Volume產生一個
        '1.選擇一筆資料(屬於該Volume的)
        '2.取出詮釋資料檔(要複製過來)
        '3.檢核在XML檔中描述的電子檔案是否存在(要組認XML檔內容)
        '4.產生媒體封裝檔
        '   包含每一個以文號為單位的電子檔案封裝檔及其Hash值(來源在XML檔中)
        '   包含對媒體封裝檔的檔名及Hash值
        Dim u As New Util

        Try
            If arrElecEnve.Count = 0 Then
                Log.AddLog("第" & u_nVolumeCnt.ToString & "個Volume內未有任何「電子檔案封裝檔」，故不產生對應的「附件五媒體封裝檔」。")
                Return
            End If
            Log.AddLog("開始產生第" & u_nVolumeCnt.ToString & "個Volume對應的「附件五媒體封裝檔」")

            '開始寫媒體封裝檔，注意開啟的是argVolumePath資料夾下的檔案，將所有文號的封裝檔的相對路徑(\DocNo\DocNo.XML)加到XML檔後再加入Hash值資料
            Dim strMediaEnveFilePath As String = argVolumePath & "\MEDIA_ENVE.XML"

            Dim textWriter As XmlTextWriter = New XmlTextWriter(strMediaEnveFilePath, System.Text.Encoding.GetEncoding("UTF-8"))
            textWriter.Formatting = Formatting.Indented
            textWriter.Indentation = 4
            textWriter.WriteStartDocument()
            textWriter.WriteDocType("媒體封裝檔", Nothing, "104_ermedia_utf8.dtd", Nothing)
            textWriter.WriteStartElement("媒體封裝檔")

            ' Uses the same rule as CreateElecEnve: encryption is on only when both the key and
            ' the certificate were supplied.
            Dim isEncryption As Boolean = (tDESkey IsNot Nothing And cert IsNot Nothing)
            If isEncryption Then
                Dim certContent As String = Convert.ToBase64String(cert.RawData)

                ' The key envelope is written before Signature and is not covered by any of the
                ' signed References.
                textWriter.WriteStartElement("受移轉機關金鑰信封")
                textWriter.WriteStartElement("EncryptionMethod")
                textWriter.WriteAttributeString("Algorithm", "http://www.w3.org/2001/04/xmlenc#tripledes-cbc")
                textWriter.WriteEndElement() ' EncryptionMethod
                textWriter.WriteStartElement("EncryptedKey")
                textWriter.WriteStartElement("EncryptionMethod")
                textWriter.WriteAttributeString("Algorithm", "http://www.w3.org/2001/04/xmlenc#rsa-1_5")
                textWriter.WriteEndElement() ' EncryptionMethod
                textWriter.WriteStartElement("KeyInfo")
                textWriter.WriteStartElement("X509Data")
                textWriter.WriteStartElement("X509Certificate")
                textWriter.WriteString(certContent)
                textWriter.WriteEndElement() 'X509Certificate
                textWriter.WriteEndElement() 'X509Data
                textWriter.WriteEndElement() 'KeyInfo
                textWriter.WriteStartElement("CipherData")
                textWriter.WriteStartElement("CipherValue") '以憑證公鑰RSA加密的TripleDES金鑰
                ' The run's TripleDES key is encrypted with the recipient's RSA public key using
                ' PKCS#1 v1.5 padding (the False argument), matching the rsa-1_5 identifier above.
                ' The cast throws if the key is not an RSACryptoServiceProvider, and every volume
                ' wraps the same key.
                Dim rsapubKey As RSACryptoServiceProvider = CType(cert.PublicKey.Key, RSACryptoServiceProvider)
                Dim cipher1b As Byte() = rsapubKey.Encrypt(tDESkey.Key, False)
                Dim cipher2b((cipher1b.Length - 1)) As Byte
                Array.Copy(cipher1b, cipher2b, cipher1b.Length)
                textWriter.WriteString(Convert.ToBase64String(cipher2b))
                textWriter.WriteEndElement() 'CipherValue
                textWriter.WriteEndElement() 'CipherData
                textWriter.WriteEndElement() 'EncryptedKey
                textWriter.WriteEndElement() '受移轉機關金鑰信封
            End If

            ' MetaData.XML is generated before its Reference is written, because that Reference
            ' hashes the saved file.
            CreateMetaFile99(Me.metaDict, argVolumePath)

            textWriter.WriteStartElement("Signature")
            textWriter.WriteStartElement("SignedInfo")
            textWriter.WriteStartElement("CanonicalizationMethod")
            textWriter.WriteAttributeString("Algorithm", Me.C_Algorithm)
            textWriter.WriteEndElement()
            textWriter.WriteStartElement("SignatureMethod")
            If isSha1 Then
                textWriter.WriteAttributeString("Algorithm", Me.S_Algorithm)
            Else
                textWriter.WriteAttributeString("Algorithm", Me.S_256_Algorithm)
            End If
            textWriter.WriteEndElement()
            For i As Integer = 0 To arrElecEnve.Count - 1
                Dim strXMLPath As String = arrElecEnve(i).ToString
                ' The relative URI is the envelope path with the current volume folder removed,
                ' e.g. "A\1=2=3\1=2=3=4=5\N\NO.XML". This relies on u_strVolumePath still naming
                ' this volume, which is why CreateElecEnve calls here before switching volumes.
                Dim strRelativePath As String = strXMLPath.Replace(u_strVolumePath & "\", "")
                textWriter.WriteStartElement("Reference")
                textWriter.WriteAttributeString("URI", strRelativePath)
                textWriter.WriteStartElement("DigestMethod")
                If isSha1 Then
                    textWriter.WriteAttributeString("Algorithm", Me.D_Algorithm)
                Else
                    textWriter.WriteAttributeString("Algorithm", Me.D_256_Algorithm)
                End If
                textWriter.WriteEndElement()
                textWriter.WriteStartElement("DigestValue")
                If isSha1 Then
                    textWriter.WriteString(u.GetFileHash(strXMLPath, Me.D_Algorithm))
                Else
                    textWriter.WriteString(u.GetFileHash(strXMLPath, Me.D_256_Algorithm))
                End If

                textWriter.WriteEndElement()
                textWriter.WriteEndElement()  'Reference

                ' Encryption follows hashing, so the digest covers the plaintext envelope;
                ' CreateEncryptionFile then replaces the file in place with ciphertext.
                If isEncryption Then
                    CreateEncryptionFile(strXMLPath)
                End If
            Next

            '產生詮釋資料
            textWriter.WriteStartElement("Reference")
            textWriter.WriteAttributeString("URI", "MetaData.XML")
            textWriter.WriteStartElement("DigestMethod")
            If isSha1 Then
                textWriter.WriteAttributeString("Algorithm", Me.D_Algorithm)
            Else
                textWriter.WriteAttributeString("Algorithm", Me.D_256_Algorithm)
            End If
            textWriter.WriteEndElement()
            textWriter.WriteStartElement("DigestValue")
            If isSha1 Then
                textWriter.WriteString(u.GetFileHash(argVolumePath & "\MetaData.XML", Me.D_Algorithm))
            Else
                textWriter.WriteString(u.GetFileHash(argVolumePath & "\MetaData.XML", Me.D_256_Algorithm))
            End If

            textWriter.WriteEndElement()

            textWriter.WriteEndElement()  'Reference

            ' MetaData.XML is likewise hashed first and encrypted afterwards.
            If isEncryption Then
                CreateEncryptionFile(argVolumePath & "\MetaData.XML")
            End If

            '加簽時間
            textWriter.WriteStartElement("Reference")
            textWriter.WriteAttributeString("URI", "#SignTime")
            textWriter.WriteStartElement("DigestMethod")
            If isSha1 Then
                textWriter.WriteAttributeString("Algorithm", Me.D_Algorithm)
            Else
                textWriter.WriteAttributeString("Algorithm", Me.D_256_Algorithm)
            End If
            textWriter.WriteEndElement()
            textWriter.WriteStartElement("DigestValue")
            ' Left empty; it is filled with the digest of 加簽時間 once the file is reloaded.
            textWriter.WriteString("")
            textWriter.WriteEndElement()
            textWriter.WriteEndElement()  'Reference

            textWriter.WriteEndElement()  'SignedInfo
            textWriter.WriteStartElement("SignatureValue")
            textWriter.WriteString("")
            textWriter.WriteEndElement()

            textWriter.WriteStartElement("KeyInfo")
            textWriter.WriteStartElement("X509Data")
            textWriter.WriteStartElement("X509Certificate")
            textWriter.WriteString(GetX509Certificate())
            textWriter.WriteEndElement()  'X509Certificate
            textWriter.WriteEndElement()  'X509Data
            textWriter.WriteEndElement()  'KeyInfo

            textWriter.WriteEndElement() 'Signature

            '加簽時間
            textWriter.WriteStartElement("加簽時間")
            ' Here 加簽時間 comes after Signature as a direct child of the root, and the //加簽時間 search
            ' below picks up the first one in document order.
            textWriter.WriteAttributeString("Id", "SignTime")
            textWriter.WriteString((Date.Now.Year - 1911).ToString("000") + Date.Now.Month.ToString("00") + Date.Now.Day.ToString("00") + Date.Now.Hour.ToString("00") + Date.Now.Minute.ToString("00"))
            textWriter.WriteEndElement()

            textWriter.WriteEndElement() '媒體封裝檔

            textWriter.Flush()
            textWriter.Close()

            '開始計算各個電子檔案封裝檔的Hash值及最後媒體封裝檔的Hash值
            Dim media_Enve_XMLDoc As New XmlDocument()
            media_Enve_XMLDoc.XmlResolver = Nothing
            media_Enve_XMLDoc.Load(strMediaEnveFilePath)
            Dim elec_nodelist As XmlNodeList = Nothing
            Dim D_SignTimeHeadValue As String = ""

            Dim xml_I_CFR As String = ""

            '(2) 計算加簽時間電子簽章值的<加簽時間>標籤文件雜湊值。
            If media_Enve_XMLDoc.DocumentElement.SelectSingleNode("//加簽時間") IsNot Nothing Then
                ' The canonical 加簽時間 element is hashed with the identifier chosen by isSha1 and
                ' written into the #SignTime Reference.
                xml_I_CFR = u.GetCanonicalXML(media_Enve_XMLDoc.DocumentElement.SelectSingleNode("//加簽時間").OuterXml)
                D_SignTimeHeadValue = u.GetStrHash(xml_I_CFR, IIf(isSha1, Me.D_Algorithm, Me.D_256_Algorithm))
            End If

            elec_nodelist = media_Enve_XMLDoc.GetElementsByTagName("Reference")
            If Not elec_nodelist Is Nothing Then
                For ii As Integer = 0 To elec_nodelist.Count - 1
                    If elec_nodelist(ii).Attributes("URI") Is Nothing Then
                        Continue For
                    End If
                    If elec_nodelist(ii).Attributes("URI").Value.ToString.ToUpper = "#SIGNTIME" Then
                        Dim xml_dt_k_CFR As Xml.XmlElement = CType(elec_nodelist(ii), Xml.XmlElement)
                        For jj As Integer = 0 To xml_dt_k_CFR.ChildNodes.Count - 1
                            Dim xmlNode As Xml.XmlNode = xml_dt_k_CFR.ChildNodes.Item(jj)
                            If xmlNode.Name.ToUpper = "DIGESTVALUE" Then
                                xmlNode.InnerText = D_SignTimeHeadValue
                            End If
                        Next
                    End If
                Next
            End If

            '媒體封裝檔加上<SignatureValue>內容。
            Dim signature2 As String = ""

            elec_nodelist = media_Enve_XMLDoc.GetElementsByTagName("SignedInfo") '/媒體封裝檔/
            If Not elec_nodelist Is Nothing Then
                ' Signs the first SignedInfo only after its SignTime digest has been set.
                signature2 = GetSignatureValue(elec_nodelist(0).OuterXml)
            End If


            elec_nodelist = media_Enve_XMLDoc.GetElementsByTagName("SignatureValue")
            If Not elec_nodelist Is Nothing Then
                elec_nodelist(0).InnerText = signature2
            End If

            media_Enve_XMLDoc.Save(strMediaEnveFilePath)
            arrMediaEnve.Add(strMediaEnveFilePath)

            ' Per-volume state is reset only here, after a successful write, so the next volume's
            ' documents start from empty lists.
            arrElecEnve.Clear()


            '2.2 清掉 arrElecEnve, metaDict, mediaFileList
            metaDict.Clear()
            mediaFileList.Clear()

            Log.AddLog("完成產生第" & u_nVolumeCnt.ToString & "個Volume對應的「附件五媒體封裝檔」")
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Encrypts a file in place with the run's TripleDES key held in _tDESkey, which ExeEnvelop
    ''' must have set. The ciphertext goes to a sibling file whose ".XML" is replaced by "1.XML",
    ''' e.g. NO.XML becomes NO1.XML. File.Replace then moves it over the original without keeping a
    ''' backup.
    ''' </summary>
    Private Sub CreateEncryptionFile(ByVal argPath As String)
        Dim fi As New FileInfo(argPath)
        Dim dataInByte(999) As Byte
        Dim rl As Integer
        Dim fs As New FileStream(fi.FullName, FileMode.Open)
        Dim ws As New FileStream(argPath.Replace(".XML", "1.XML"), FileMode.Create)
        Dim cs As New CryptoStream(fs, _tDESkey.CreateEncryptor(), CryptoStreamMode.Read)

        Try
            While ((InlineAssignHelper(rl, cs.Read(dataInByte, 0, 1000))) > 0)
                ws.Write(dataInByte, 0, rl)
            End While
        Catch excSafe As Exception
            '例外處理
            Throw
        Finally
            cs.Close()
            fs.Close()
            ws.Close()
        End Try

        ' After the swap only the encrypted content remains under the original name, and the
        ' temporary "1.XML" name no longer exists.
        If System.IO.File.Exists(argPath.Replace(".XML", "1.XML")) Then
            System.IO.File.Replace(argPath.Replace(".XML", "1.XML"), argPath, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Writes the single TRANSFER_ENVE.XML for the run into the first volume folder. It references
    ''' each media envelope by relative path, adds an Object listing the volume names and the
    ''' signing time, and then fills the digests and signs like the other envelopes. Nothing is
    ''' written when no media envelope exists.
    ''' </summary>
    Private Sub CreateTransferEnve(ByVal argRootPath As String)
        ' 只產生一個
        '1.選擇一筆資料(屬於該Volume的)
        '2.取出媒體封裝檔(要複製過來)
        '3.檢核在XML檔中描述的電子檔案是否存在(要組認XML檔內容)
        '4.產生移轉封裝檔
        '   包含每一個媒體封裝檔及其Hash值
        '開始寫移轉封裝檔，只放在argRootPath資料夾下，將所有Volume資料夾的媒體封裝檔的相對路徑(\VolumeN\XML)加到XML檔後再加入Hash值資料(注意尚未寫入「加簽時間電子簽章值」的<Reference>)，
        '最後於完成Flush及Close後加入<加簽時間電子簽章值>的Hash值，於寫入「加簽時間電子簽章值」的<SignatureValue>
        Dim u As New Util
        Try
            If arrMediaEnve.Count = 0 Then
                Log.AddLog("未產生任何「媒體封裝檔」，故不產生執行封裝的「附件六移轉封裝檔」。")
                Return
            End If
            Log.AddLog("開始產生本次執行封裝的「附件六移轉封裝檔」")
            ' argRootPath is the run folder, so the file lands in volume 001 beside its
            ' MEDIA_ENVE.XML, and the "..\" URIs below are relative to that folder.
            Dim strTransferEnveFilePath As String = argRootPath & "\" & u_strSysDate & "001\TRANSFER_ENVE.XML"

            Dim textWriter As XmlTextWriter = New XmlTextWriter(strTransferEnveFilePath, System.Text.Encoding.GetEncoding("UTF-8"))
            textWriter.Formatting = Formatting.Indented
            textWriter.Indentation = 4
            textWriter.WriteStartDocument()
            textWriter.WriteDocType("移轉封裝檔", Nothing, "104_ertransfer_utf8.dtd", Nothing)
            textWriter.WriteStartElement("移轉封裝檔")
            textWriter.WriteStartElement("Signature")
            textWriter.WriteStartElement("SignedInfo")
            textWriter.WriteStartElement("CanonicalizationMethod")
            textWriter.WriteAttributeString("Algorithm", Me.C_Algorithm)
            textWriter.WriteEndElement()
            textWriter.WriteStartElement("SignatureMethod")
            If isSha1 Then
                textWriter.WriteAttributeString("Algorithm", Me.S_Algorithm)
            Else
                textWriter.WriteAttributeString("Algorithm", Me.S_256_Algorithm)
            End If
            textWriter.WriteEndElement()
            For i As Integer = 0 To arrMediaEnve.Count - 1
                Dim strMediaEnveFilePath As String = arrMediaEnve(i).ToString
                Dim fi As New FileInfo(strMediaEnveFilePath)
                ' For example, ...\S003\S002\MEDIA_ENVE.XML gives "..\S002\MEDIA_ENVE.XML".
                Dim strRelativePath As String = ".." & "\" & fi.Directory.Name & "\" & fi.Name
                textWriter.WriteStartElement("Reference")
                textWriter.WriteAttributeString("URI", strRelativePath)
                textWriter.WriteStartElement("DigestMethod")
                If isSha1 Then
                    textWriter.WriteAttributeString("Algorithm", Me.D_Algorithm)
                Else
                    textWriter.WriteAttributeString("Algorithm", Me.D_256_Algorithm)
                End If
                textWriter.WriteEndElement()
                textWriter.WriteStartElement("DigestValue")
                If isSha1 Then
                    ' Media envelopes are hashed as saved, after their own signatures have been
                    ' set, so they must not change afterwards.
                    textWriter.WriteString(u.GetFileHash(strMediaEnveFilePath, Me.D_Algorithm))
                Else
                    textWriter.WriteString(u.GetFileHash(strMediaEnveFilePath, Me.D_256_Algorithm))
                End If
                textWriter.WriteEndElement()
                textWriter.WriteEndElement()
            Next

            textWriter.WriteStartElement("Reference")
            ' References the Object whose Id is MediaObjId; its digest is filled in after the file
            ' is reloaded.
            textWriter.WriteAttributeString("URI", "#MediaObjId") '媒體編號
            textWriter.WriteStartElement("DigestMethod")
            If isSha1 Then
                textWriter.WriteAttributeString("Algorithm", Me.D_Algorithm)
            Else
                textWriter.WriteAttributeString("Algorithm", Me.D_256_Algorithm)
            End If
            textWriter.WriteEndElement()  'DigestMethod
            textWriter.WriteStartElement("DigestValue")
            textWriter.WriteString("")
            textWriter.WriteEndElement() '/DigestValue
            textWriter.WriteEndElement()  'Reference
            '加簽時間
            textWriter.WriteStartElement("Reference")
            textWriter.WriteAttributeString("URI", "#SignTime")
            textWriter.WriteStartElement("DigestMethod")
            If isSha1 Then
                textWriter.WriteAttributeString("Algorithm", Me.D_Algorithm)
            Else
                textWriter.WriteAttributeString("Algorithm", Me.D_256_Algorithm)
            End If
            textWriter.WriteEndElement()  'DigestMethod
            textWriter.WriteStartElement("DigestValue")
            textWriter.WriteString("")
            textWriter.WriteEndElement() '/DigestValue
            textWriter.WriteEndElement()  'Reference

            textWriter.WriteEndElement()  'SignedInfo
            textWriter.WriteStartElement("SignatureValue")
            textWriter.WriteString("")
            textWriter.WriteEndElement()

            textWriter.WriteStartElement("KeyInfo")
            textWriter.WriteStartElement("X509Data")
            textWriter.WriteStartElement("X509Certificate")
            textWriter.WriteString(GetX509Certificate())
            textWriter.WriteEndElement()  'X509Certificate
            textWriter.WriteEndElement()  'X509Data
            textWriter.WriteEndElement()  'KeyInfo

            '媒體編號清單
            textWriter.WriteStartElement("Object")
            ' The Object sits inside Signature after KeyInfo, so its content is covered through
            ' the #MediaObjId Reference rather than by SignedInfo directly.
            textWriter.WriteAttributeString("Id", "MediaObjId")
            textWriter.WriteStartElement("電子媒體編號清單")
            For I As Integer = 0 To arrMediaEnve.Count - 1
                Dim vsubfolder As String() = arrMediaEnve(I).ToString.Split("\")
                '清單中的電子媒體編號的名稱，「VolumeN」的資料夾名稱。
                textWriter.WriteStartElement("電子媒體編號")
                ' The second-to-last path segment is the volume folder name, e.g. "S002" for
                ' ...\S002\MEDIA_ENVE.XML.
                textWriter.WriteString(vsubfolder((vsubfolder.Length - 2)))
                textWriter.WriteEndElement()
            Next
            textWriter.WriteEndElement() '電子媒體編號清單
            textWriter.WriteEndElement() 'Object

            textWriter.WriteEndElement() 'Signature

            '加簽時間
            textWriter.WriteStartElement("加簽時間")
            textWriter.WriteAttributeString("Id", "SignTime")
            textWriter.WriteString((Date.Now.Year - 1911).ToString("000") + Date.Now.Month.ToString("00") + Date.Now.Day.ToString("00") + Date.Now.Hour.ToString("00") + Date.Now.Minute.ToString("00"))
            textWriter.WriteEndElement()

            textWriter.WriteEndElement() '移轉封裝檔

            textWriter.Flush()
            textWriter.Close()

            '開始計算媒體封裝檔的Hash值
            Dim elec_bookEnve_XMLDoc As New XmlDocument()
            elec_bookEnve_XMLDoc.XmlResolver = Nothing
            elec_bookEnve_XMLDoc.Load(strTransferEnveFilePath)
            Dim elec_nodelist As XmlNodeList = Nothing
            Dim D_SignTimeHeadValue As String = ""
            Dim D_MediaObjHeadValue As String = ""
            Dim signature2 As String = ""

            '(3) 計算加簽時間電子簽章值的<加簽時間>標籤文件雜湊值。
            If elec_bookEnve_XMLDoc.DocumentElement.SelectSingleNode("//加簽時間") IsNot Nothing Then
                Dim xml_I_CFR As String = u.GetCanonicalXML(elec_bookEnve_XMLDoc.DocumentElement.SelectSingleNode("//加簽時間").OuterXml)
                D_SignTimeHeadValue = u.GetStrHash(xml_I_CFR, IIf(isSha1, Me.D_Algorithm, Me.D_256_Algorithm))
            End If

            '(4) 計算媒體編號節點(即Object)的文件雜湊值 (<Object Id="MediaObjId">)
            elec_nodelist = elec_bookEnve_XMLDoc.GetElementsByTagName("Object")
            If Not elec_nodelist Is Nothing Then
                For ii As Integer = 0 To elec_nodelist.Count - 1
                    If elec_nodelist(ii).Attributes("Id") Is Nothing Then
                        Continue For
                    End If
                    If elec_nodelist(ii).Attributes("Id").Value.ToString.ToUpper = "MEDIAOBJID" Then
                        ' Hashes the canonical Object element whose Id matches MEDIAOBJID in any
                        ' letter case.
                        Dim xml_I_CFR As String = u.GetCanonicalXML(elec_nodelist(ii).OuterXml)
                        D_MediaObjHeadValue = u.GetStrHash(xml_I_CFR, IIf(isSha1, Me.D_Algorithm, Me.D_256_Algorithm))
                    End If
                Next
            End If

            '(5)將前2步驟所得雜湊值之結果填入移轉封裝檔之簽章範圍節點內相對應節點內

            elec_nodelist = elec_bookEnve_XMLDoc.GetElementsByTagName("Reference")
            If Not elec_nodelist Is Nothing Then
                For ii As Integer = 0 To elec_nodelist.Count - 1
                    If elec_nodelist(ii).Attributes("URI") Is Nothing Then
                        Continue For
                    End If
                    If elec_nodelist(ii).Attributes("URI").Value.ToString.ToUpper = "#MEDIAOBJID" Then
                        Dim xml_dt_k_CFR As Xml.XmlElement = CType(elec_nodelist(ii), Xml.XmlElement)
                        For jj As Integer = 0 To xml_dt_k_CFR.ChildNodes.Count - 1
                            Dim xmlNode As Xml.XmlNode = xml_dt_k_CFR.ChildNodes.Item(jj)
                            If xmlNode.Name.ToUpper = "DIGESTVALUE" Then
                                xmlNode.InnerText = D_MediaObjHeadValue
                            End If
                        Next
                    End If

                    If elec_nodelist(ii).Attributes("URI").Value.ToString.ToUpper = "#SIGNTIME" Then
                        Dim xml_dt_k_CFR As Xml.XmlElement = CType(elec_nodelist(ii), Xml.XmlElement)
                        For jj As Integer = 0 To xml_dt_k_CFR.ChildNodes.Count - 1
                            Dim xmlNode As Xml.XmlNode = xml_dt_k_CFR.ChildNodes.Item(jj)
                            If xmlNode.Name.ToUpper = "DIGESTVALUE" Then
                                xmlNode.InnerText = D_SignTimeHeadValue
                            End If
                        Next

                    End If

                Next
            End If

            elec_nodelist = elec_bookEnve_XMLDoc.GetElementsByTagName("SignedInfo") '/移轉封裝檔/
            If Not elec_nodelist Is Nothing Then
                ' Signs the first SignedInfo only after both the MediaObjId and SignTime digests
                ' have been filled.
                signature2 = GetSignatureValue(elec_nodelist(0).OuterXml)
            End If

            elec_nodelist = elec_bookEnve_XMLDoc.GetElementsByTagName("SignatureValue")
            If Not elec_nodelist Is Nothing Then
                elec_nodelist(0).InnerText = signature2
            End If
            elec_bookEnve_XMLDoc.Save(strTransferEnveFilePath)

            ' Cleared so that a later run on the same instance does not list these volumes again.
            arrMediaEnve.Clear()


            Log.AddLog("完成產生本次執行封裝的「附件六移轉封裝檔」")
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds metaFilePath\MetaData.XML: a ROWSET holding one copy of each 案卷 node in metaTable
    ''' with 計量單位 set to "卷". Under each copy it adds a 案件清單 with one 案件資訊 per document from
    ''' mediaFileList. The order of 案卷 nodes follows Hashtable enumeration, not insertion order.
    ''' </summary>
    Private Sub CreateMetaFile99(ByVal metaTable As Hashtable, ByVal metaFilePath As String)
        Dim metaFileContent As String = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & "?>" & vbCrLf
        metaFileContent = metaFileContent & "<!DOCTYPE ROWSET SYSTEM " & Chr(34) & "104_ermeta_utf8.dtd" & Chr(34) & ">" & vbCrLf
        metaFileContent = metaFileContent & "<ROWSET></ROWSET>" & vbCrLf
        '因為是一個一個案件節點串起來的，所以需要再包一層<ROWSET> <ROWSET>
        Dim metaDoc As New XmlDocument()
        metaDoc.XmlResolver = Nothing
        metaDoc.LoadXml(metaFileContent)
        Dim tmp_smallCase, smallCase As XmlNode
        Dim year_tmp, module_tmp, kind_tmp As String
        Dim archiveFileList As ArrayList
        Dim enumerator As IEnumerator = metaTable.Keys().GetEnumerator()
        While enumerator.MoveNext()
            tmp_smallCase = CType(metaTable.Item(enumerator.Current), XmlNode)
            '先匯入資料作為暫存，以免再同一個案件節點二次運用時會出現"WRONG_DOCUMENT_ERROR"問題
            smallCase = metaDoc.ImportNode(tmp_smallCase, True)
            Try
                ' A missing 計量單位 makes SelectSingleNode return Nothing; the resulting exception is
                ' swallowed and the node is kept unchanged.
                smallCase.SelectSingleNode("計量單位").InnerText = "卷"
            Catch ex As Exception
            End Try
            metaDoc.DocumentElement.AppendChild(smallCase)
            '取出年度案號欄位資訊，以便從mediaFileList的Hashtable取出正確的對應資訊
            year_tmp = GetSingleNodeValue(tmp_smallCase, "./年度號")
            module_tmp = GetSingleNodeValue(tmp_smallCase, "./分類號")
            kind_tmp = GetSingleNodeValue(tmp_smallCase, "./案次號")
            archiveFileList = CType(mediaFileList.Item(year_tmp & "=" & module_tmp & "=" & kind_tmp), ArrayList)
            '建立案件清單節點，並且掛到案件節點之下
            Dim caseList As XmlElement = metaDoc.CreateElement("案件清單")
            smallCase.AppendChild(caseList)
            For i As Integer = 0 To archiveFileList.Count - 1
                Dim af As ArchiveFileInfo = CType(archiveFileList(i), ArchiveFileInfo)
                '建立案件資訊並掛到案件清單節點之下
                Dim caseInfo As XmlElement = metaDoc.CreateElement("案件資訊")
                caseList.AppendChild(caseInfo)

                '下面建立各個案件記錄資訊
                '年度號資訊
                Dim moduleTmp As XmlElement = metaDoc.CreateElement("年度號")
                Dim moduleTextTmp As XmlText = metaDoc.CreateTextNode(af.年度號)
                moduleTmp.AppendChild(moduleTextTmp)
                caseInfo.AppendChild(moduleTmp)
                '分類號資訊
                Dim kindTmp As XmlElement = metaDoc.CreateElement("分類號")
                Dim kindTextTmp As XmlText = metaDoc.CreateTextNode(af.分類號)
                kindTmp.AppendChild(kindTextTmp)
                caseInfo.AppendChild(kindTmp)
                '案次號資訊
                Dim caseIDTmp As XmlElement = metaDoc.CreateElement("案次號")
                Dim caseIDTextTmp As XmlText = metaDoc.CreateTextNode(af.案次號)
                caseIDTmp.AppendChild(caseIDTextTmp)
                caseInfo.AppendChild(caseIDTmp)
                '卷次號資訊
                Dim folderID As XmlElement = metaDoc.CreateElement("卷次號")
                Dim folderIDTextTmp As XmlText = metaDoc.CreateTextNode(af.卷次號)
                folderID.AppendChild(folderIDTextTmp)
                caseInfo.AppendChild(folderID)
                '目次資訊
                Dim docIDTmp As XmlElement = metaDoc.CreateElement("目次號")
                Dim docIDTextTmp As XmlText = metaDoc.CreateTextNode(af.目次號)
                docIDTmp.AppendChild(docIDTextTmp)
                caseInfo.AppendChild(docIDTmp)
                '目錄路徑
                Dim pathTmp As XmlElement = metaDoc.CreateElement("檔案路徑")
                Dim pathTextTmp As XmlText = metaDoc.CreateTextNode(af.檔案路徑)
                pathTmp.AppendChild(pathTextTmp)
                caseInfo.AppendChild(pathTmp)
                '電子檔案名稱
                Dim attachmentTmp As XmlElement = metaDoc.CreateElement("電子檔案名稱")
                Dim attachmentTextTmp As XmlText = metaDoc.CreateTextNode(af.電子檔案名稱)
                attachmentTmp.AppendChild(attachmentTextTmp)
                caseInfo.AppendChild(attachmentTmp)
            Next

        End While

        ' Saved into the volume folder; CreateMediaEnve hashes it right after this call returns.
        metaDoc.Save(metaFilePath & "\" & "MetaData.XML")
    End Sub

    ''' <summary>
    ''' Writes two catalogue files into argRootPath: "...01_Folder.XML" holds the first 附件七_案卷 row
    ''' per distinct case, and "...01_File.XML" holds all 附件七_案件 rows of those cases. Both are named
    ''' from the organisation code and GetSysDateTime(0, 1). Errors are only logged and never
    ''' rethrown.
    ''' </summary>
    Private Sub CreateAtt7XMLFile(ByVal argRootPath As String)
        Dim dtDigit As DataTable = m_DataSet.Tables("附件四檢核完成")
        Dim colMgr1 As DataColumnCollection = m_DataSet.Tables("附件七_案卷").Columns
        Dim colMgr2 As DataColumnCollection = m_DataSet.Tables("附件七_案件").Columns
        '產生附件七資訊，檔案路徑：運作資料夾\EnvelopOutput\附件七Years.XML
        Dim strXMLContent As String = ""
        Dim DocListAL As ArrayList = New ArrayList()
        Dim docSC As EnumModule.DocInfo
        Dim xmlFileProcess As XMLFileProcess = New XMLFileProcess()

        Try
            Log.AddLog("開始產生「附件七檔案目錄彙送檔」")

            dtDigit.DefaultView.RowFilter = "DigitFileFlderPath <>'' "
            '1.把所有存在的電子檔案的案卷、案件取出並去除重複的項目
            For m As Integer = 0 To dtDigit.DefaultView.Count - 1
                docSC = New EnumModule.DocInfo()
                docSC.年度號 = dtDigit.DefaultView(m)("年度號")
                docSC.分類號 = dtDigit.DefaultView(m)("分類號")
                docSC.案次號 = dtDigit.DefaultView(m)("案次號")
                ' Duplicates are removed through DocInfo's Equals, keeping first-seen order, so
                ' each case appears once in both files.
                If Not DocListAL.Contains(docSC) Then
                    DocListAL.Add(docSC)
                End If
            Next
            '2.迴圈所有的項目
            strXMLContent = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & "?>" & vbCrLf
            ' The header is literal text, and the fragments returned by GenrateAtt7XML are
            ' concatenated between <ROWSET> and </ROWSET>, so each fragment must be well-formed on
            ' its own.
            strXMLContent = strXMLContent & "<!DOCTYPE ROWSET SYSTEM " & Chr(34) & "附件七.DTD" & Chr(34) & "[<!ENTITY  % 基本標籤  SYSTEM " & Chr(34) & "94_檔案基本標籤.ent" & Chr(34) & " ><!ENTITY  % 交換用標籤  SYSTEM " & Chr(34) & "94_檔案交換用標籤.ent" & Chr(34) & " >]>" & vbCrLf
            strXMLContent = strXMLContent & "<ROWSET>" & vbCrLf
            For k As Integer = 0 To DocListAL.Count - 1
                docSC = CType(DocListAL.Item(k), EnumModule.DocInfo)
                m_DataSet.Tables("附件七_案卷").DefaultView.RowFilter = "年度號='" & docSC.年度號 & "' and 分類號='" & docSC.分類號 & "'  and 案次號='" & docSC.案次號 & "'"
                If m_DataSet.Tables("附件七_案卷").DefaultView.Count > 0 Then
                    strXMLContent = strXMLContent & xmlFileProcess.GenrateAtt7XML(m_DataSet.Tables("附件七_案卷").DefaultView(0), colMgr1, "案卷")
                End If
            Next
            strXMLContent = strXMLContent & "</ROWSET>" & vbCrLf
            xmlFileProcess.SaveToXML(strXMLContent, argRootPath & "\" & m_SourceOrgno & GetSysDateTime(0, 1) & "01_Folder.XML")

            '產生附件七案件目錄彙送檔
            strXMLContent = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & "?>" & vbCrLf
            strXMLContent = strXMLContent & "<!DOCTYPE ROWSET SYSTEM " & Chr(34) & "附件七.DTD" & Chr(34) & "[<!ENTITY  % 基本標籤  SYSTEM " & Chr(34) & "94_檔案基本標籤.ent" & Chr(34) & " ><!ENTITY  % 交換用標籤  SYSTEM " & Chr(34) & "94_檔案交換用標籤.ent" & Chr(34) & " >]>" & vbCrLf
            strXMLContent = strXMLContent & "<ROWSET>" & vbCrLf
            For k As Integer = 0 To DocListAL.Count - 1
                docSC = CType(DocListAL.Item(k), EnumModule.DocInfo)
                m_DataSet.Tables("附件七_案件").DefaultView.RowFilter = "年度號='" & docSC.年度號 & "' and 分類號='" & docSC.分類號 & "'  and 案次號='" & docSC.案次號 & "'"
                For i As Integer = 0 To m_DataSet.Tables("附件七_案件").DefaultView.Count - 1
                    strXMLContent = strXMLContent & xmlFileProcess.GenrateAtt7XML(m_DataSet.Tables("附件七_案件").DefaultView(i), colMgr2, "案件")
                Next
            Next
            strXMLContent = strXMLContent & "</ROWSET>" & vbCrLf
            xmlFileProcess.SaveToXML(strXMLContent, argRootPath & "\" & m_SourceOrgno & GetSysDateTime(0, 1) & "01_File.XML")

            Log.AddLog("完成產生「附件七檔案目錄彙送檔」")
        Catch ex As Exception
            Log.AddLog("產生附件七的檔案目錄彙送檔發生錯誤：" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the inner text of the first node matching argFld relative to argNode, or an empty
    ''' string when nothing matches. Any exception, including one caused by a Nothing argNode, also
    ''' yields an empty string.
    ''' </summary>
    Private Function GetSingleNodeValue(ByVal argNode As XmlNode, ByVal argFld As String) As String
        Dim strValue As String = ""

        Try
            If argNode.SelectSingleNode(argFld) IsNot Nothing Then
                strValue = argNode.SelectSingleNode(argFld).InnerText.ToString
            End If
        Catch ex As Exception

        End Try

        Return strValue
    End Function

    ''' <summary>
    ''' In software mode, returns the base64 DER of the first CurrentUser My-store certificate whose
    ''' subject matches the fixed name. Otherwise, or when no such certificate is found, it returns
    ''' strCardCert unchanged.
    ''' </summary>
    Private Function GetX509Certificate() As String
        If AppSettings.useSoftwareCert Then
            Dim vSc As New X509Store(StoreName.My)
            vSc.Open(OpenFlags.ReadOnly)
            Dim x509col As X509Certificate2Collection = vSc.Certificates.Find(X509FindType.FindBySubjectName, "gtestca.nat.gov.tw", False)
            If x509col.Count = 0 Then
                vSc.Close()

                Return u_strCardCert
            Else

                Dim cert As X509Certificate2 = vSc.Certificates.Find(X509FindType.FindBySubjectName, "gtestca.nat.gov.tw", False)(0)
                Dim str As String = Convert.ToBase64String(cert.RawData)
                vSc.Close()

                Return str
            End If
        Else
            Return u_strCardCert
        End If

    End Function

    ''' <summary>
    ''' 透過CADS簽章來取得SignatureValue數值
    ''' </summary>
    ''' <param name="argSignedInfo">SignedInfo的標記</param>
    Private Function GetSignatureValue(ByVal argSignedInfo As String) As String
        ' Every path canonicalises SignedInfo with Util.GetCanonicalXML, signs its UTF-8 bytes
        ' with RSA using SHA1 or SHA256 according to isSha1, and returns base64. Software mode
        ' signs with the private key of the same store certificate GetX509Certificate returns;
        ' otherwise the smart-card CSP named below is opened with the PIN.
        If AppSettings.useSoftwareCert Then
            Dim u As New Util

            Dim strSignedInfo As String = u.GetCanonicalXML(argSignedInfo)
            Dim byteSignedInfo() As Byte = System.Text.Encoding.UTF8.GetBytes(strSignedInfo)

            Dim vSc As New X509Store(StoreName.My)
            vSc.Open(OpenFlags.ReadOnly)
            Dim x509col As X509Certificate2Collection = vSc.Certificates.Find(X509FindType.FindBySubjectName, "gtestca.nat.gov.tw", False)
            If x509col.Count = 0 Then
                ' If software mode finds no store certificate, signing falls back to the same
                ' smart-card CSP as card mode, so both KeyInfo (strCardCert) and the key then come
                ' from the card.
                Dim vCsp As CspParameters = New CspParameters(1, "HiCOS PKI Smart Card Cryptographic Service Provider")
                vCsp.Flags = CspProviderFlags.UseDefaultKeyContainer
                vCsp.KeyNumber = 2

                ' The PIN characters are appended one by one to a SecureString, which is supplied
                ' as KeyPassword for the card key.
                Dim vString As New Security.SecureString
                For a As Integer = 0 To u_strPinCode.ToCharArray().Length - 1
                    vString.AppendChar(u_strPinCode.ToCharArray()(a))
                Next
                vCsp.KeyPassword = vString

                Dim vProvider As New RSACryptoServiceProvider(vCsp)
                Dim SignData_Hash() As Byte = vProvider.SignData(byteSignedInfo, If(isSha1, "SHA1", "SHA256"))
                Dim strHash As String = Convert.ToBase64String(SignData_Hash)

                Return strHash
            Else

                Dim oX509Cert As X509Certificate2 = vSc.Certificates.Find(X509FindType.FindBySubjectName, "gtestca.nat.gov.tw", False)(0)
                ' PrivateKey is cast to RSACryptoServiceProvider; a certificate without a private
                ' key, or with another key type, throws here.
                Dim csp As RSACryptoServiceProvider = CType(oX509Cert.PrivateKey, RSACryptoServiceProvider)
                Dim signature As Byte() = csp.SignData(byteSignedInfo, If(isSha1, "SHA1", "SHA256"))
                Dim str As String = Convert.ToBase64String(signature)
                vSc.Close()

                Return str

            End If

        Else
            Dim u As New Util

            Dim strSignedInfo As String = u.GetCanonicalXML(argSignedInfo)
            Dim byteSignedInfo() As Byte = System.Text.Encoding.UTF8.GetBytes(strSignedInfo)

            Try
                Dim vSecureString As New Security.SecureString
                For a As Integer = 0 To u_strPinCode.ToCharArray().Length - 1
                    vSecureString.AppendChar(u_strPinCode.ToCharArray()(a))
                Next
                Dim vCsp As CspParameters = New CspParameters(1, "HiCOS PKI Smart Card Cryptographic Service Provider")
                vCsp.Flags = CspProviderFlags.UseDefaultKeyContainer
                vCsp.KeyPassword = vSecureString
                vCsp.KeyNumber = 2

                Dim vsc As New X509Store(StoreName.My)
                vsc.Open(OpenFlags.ReadOnly)
                Dim CADSCerts As X509Certificate2Collection = vsc.Certificates
                vsc.Close()
                Dim cadsCert As X509Certificate2 = Nothing
                Dim certEnum As X509Certificate2Enumerator = CADSCerts.GetEnumerator()

                ' 就驗章而言，不需要私密金約就可驗，完全依公開部份. 但是產生封裝檔必須是GCA的私約 private key.
                Dim vProvider As RSACryptoServiceProvider

                vProvider = New RSACryptoServiceProvider(vCsp)

                Dim SignByte As Byte() = vProvider.SignData(byteSignedInfo, If(isSha1, "SHA1", "SHA256"))
                Dim retSignValue As String = Convert.ToBase64String(SignByte)

                Return retSignValue
            Catch ex As Exception
                ' The error is shown here and rethrown, so ExeEnvelop then logs it and shows its
                ' own message as well.
                MessageBox.Show(ex.Message)
                Throw
            End Try

        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a RET_TSA for a signature string: the base64 SHA-1 of its UTF-8 bytes, a 12-digit
    ''' serial taken from u_nTimeStampSN, and a UTC generation time.
    ''' </summary>
    Private Function GetTSA(ByVal argSignature As String) As RET_TSA
        Dim strRetTSA As RET_TSA = New RET_TSA()
        strRetTSA.m_bSuccess = False
        Dim signature As String = argSignature
        Dim byteSignature As Byte() = System.Text.Encoding.UTF8.GetBytes(signature)

        'Create a new instance of the SHA1Managed class to hash the data.
        Dim Hasher As System.Security.Cryptography.SHA1Managed = New System.Security.Cryptography.SHA1Managed()

        'Hash the encrypted data.
        Dim HashValue As Byte() = Hasher.ComputeHash(byteSignature)
        ' The first call gives "000000000001" and the next "000000000002"; the counter lives on
        ' the instance and is never reset.
        Dim SN As String = u_nTimeStampSN.ToString.PadLeft(12, "0")
        u_nTimeStampSN += 1
        Dim dt As System.DateTime = System.DateTime.Now.ToUniversalTime
        ' UTC time as year, month, day, hour, minute and second with each part after the year
        ' zero-padded to two digits, followed by "Z"; 14:05:09 appears as "140509".
        Dim GenTime As String = dt.Year.ToString + dt.Month.ToString.PadLeft(2, "0") + dt.Day.ToString.PadLeft(2, "0") + dt.Hour.ToString.PadLeft(2, "0") + dt.Minute.ToString.PadLeft(2, "0") + dt.Second.ToString.PadLeft(2, "0") + "Z"

        '測試阻塞，先簡易處理
        strRetTSA.m_bSuccess = True
        strRetTSA.m_strTSA = "TSA.EXAMPLE"
        strRetTSA.m_strHashAlgorithm = Me.D_Algorithm   '直接複製
        strRetTSA.m_strHashedMessage = Convert.ToBase64String(HashValue, 0, HashValue.Length)
        strRetTSA.m_strVersion = "1.0"
        strRetTSA.m_strSerialNumber = SN
        strRetTSA.m_strGenTime = GenTime
        strRetTSA.m_strAccuracy = "0"

        Return strRetTSA
    End Function

    ''' <summary>
    ''' Returns the message stored by ExeEnvelop's catch, or Nothing when no run has failed on this
    ''' instance.
    ''' </summary>
    Public Function GetErrorMsg() As String
        Return m_ErrorMsg
    End Function

    ''' <summary>
    ''' 資料夾中副檔名相符(不分大小寫)的檔案，依檔名排序
    ''' </summary>
    Private Shared Function FilesWithExtension(ByVal folder As String, ByVal extension As String) As String()
        ' Sorts full paths ordinally ignoring case, which within one folder orders by name
        ' character by character, so "P10.TIF" comes before "P2.TIF". An empty folder gives an
        ' empty array, and a missing folder throws, which is why callers check Directory.Exists
        ' first.
        Return Directory.GetFiles(folder).Where(Function(f) Path.GetExtension(f).Equals(extension, StringComparison.OrdinalIgnoreCase)).OrderBy(Function(f) f, StringComparer.OrdinalIgnoreCase).ToArray()
    End Function
    ''' <summary>
    ''' Assigns value to target and returns it, letting a read loop store the byte count and test it
    ''' inside one While condition.
    ''' </summary>
    Public Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function
End Class
