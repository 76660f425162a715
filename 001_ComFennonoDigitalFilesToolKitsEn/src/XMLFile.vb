Option Strict Off
Imports System.Xml
Imports System.IO
Imports System.Security.Cryptography
Imports System.Xml.Schema


Partial Public Class XMLFile

#Region " Constructors "
    ''' <summary>
    ''' Builds one package file's validation state in a single pass. A resolver-free load classifies
    ''' the root element and sets the si, ex and meta flags. The file is then reloaded with DTD
    ''' validation, optionally checked against a schema, and retried against a custom DTD folder.
    ''' Each embedded X509Certificate is then checked for signing time and whitelist membership, and
    ''' finally the stream provider and the later check methods run. checkocsp__1 and checksign only
    ''' decide whether checkOCSP and checkSignature are called.
    ''' </summary>
    Public Sub New(ByVal fileName As String, ByVal checkocsp__1 As Boolean, ByVal checksign As Boolean, Optional ByVal planNo As String = "")
        ' Every result collection is created fresh before any check runs. Later Add calls, and the
        ' Count read near the end, therefore never meet Nothing, even when loading fails and the
        ' constructor returns early.
        _不符規定外部檔案集合 = New stringCollection
        _雜湊錯誤外部檔案集合 = New stringCollection
        _遺失外部檔案集合 = New stringCollection
        _違反原則集合 = New stringCollection
        _必要欄位未輸入集合 = New stringCollection
        _必要欄位輸入錯誤集合 = New stringCollection
        _必要欄位未輸入集合暫存 = New stringCollection
        _必要屬性未輸入集合 = New stringCollection
        _簽章錯誤元素ID集合 = New stringCollection
        _檔名錯誤集合 = New stringCollection
        _DI錯誤集合 = New Dictionary(Of String, DIChecker.DICheckResult)

        ' Both flags start False. They are set True only in the branch where
        ' BaseStreamProvider.Create returns Nothing.
        _ocspChecked = False
        _signChecked = False
        ' This value is replaced by 無錯誤 a few lines below, and from then on each failure is merged
        ' in with Or, so the field works as a set of bit flags. A later equality test against 無錯誤
        ' therefore means no flag was added at all.
        _xMLFile驗證結果 = EnumModule.XMLFile驗證結果.尚未驗證
        _exs = New ArrayList
        _ruleExs = New ArrayList
        _xMLFileTreeNode = Nothing
        _XmlSignatureNodeCollection = New XmlSignatureNodeCollection
        _簽核點定義清單 = New SignNodeCollection
        _tmpWorkingDirectory = Path.GetTempPath()
        _viewable = False
        _viewPrompt = ""
        _fileName = ""
        _useCustomDTD = False
        _檔案解密集合 = New stringCollection

        ' The extension list holds only uppercase entries, and List.Contains compares
        ' case-sensitively, so any lookup against it needs an uppercased extension.
        _imageLimitList = New List(Of String)
        DTD = ""
        DTDYear = 0

        si = False
        檔名有問題 = False
        containsIllegalSymbol = False
        _lastDiFileName = New stringCollection

        ' ex starts True and is cleared only when a listed file name has no matching signature
        ' Reference. meta starts False and must be set by one of the root branches below, or the
        ' file later gets 資料錯誤 plus the missing-metadata message. si also starts False and depends
        ' on the root-specific branch.
        ex = True
        meta = False
        _imageLimitList.Add("TIF")
        _imageLimitList.Add("TIFF")
        _imageLimitList.Add("PDF")
        _imageLimitList.Add("JPG")
        _imageLimitList.Add("JPEG")
        _imageLimitList.Add("PNG")
        _imageLimitList.Add("WDL")
        _xMLFile驗證結果 = EnumModule.XMLFile驗證結果.無錯誤
        _fileName = fileName

        Dim 必要欄位未輸入 As Boolean = False
        Dim 必要欄位輸入錯誤 As Boolean = False
        Dim 影音檔未附加 As Boolean = False


        '先檢查XmlType及si
        Try
            ' This throwaway document has XmlResolver set to Nothing, so the file loads without
            ' fetching its DTD and the root name can be read even when the DTD is unreachable. Any
            ' exception in this whole block lands in the outer Catch and is classified there by
            ' its message.
            Dim xs As New XmlDocument
            xs.XmlResolver = Nothing
            xs.Load(fileName)
            ' The dispatch uses the uppercased root name. Uppercasing only affects ROWSET, because
            ' the other case labels contain no Latin letters.
            Dim RootName = xs.DocumentElement.Name.ToUpper
            Select Case RootName
                ' ROWSET roots get all three flags set at once, so no signature-reference checks
                ' apply to them.
                Case "ROWSET"
                    si = True
                    ex = True
                    meta = True
                    XMLType = xs.DocumentElement.Name.ToUpper
                Case "媒體封裝檔"
                    XMLType = xs.DocumentElement.Name.ToUpper
                    ' Each signed Reference URI is turned into a backslash path. A URI containing
                    ' "metadata" satisfies meta. Any other .xml reference is checked either as a
                    ' short path or as a path whose first segment must start with a known
                    ' organisation code. Non-.xml references are ignored.
                    For Each nd As XmlNode In xs.DocumentElement.SelectNodes("//Signature/SignedInfo/Reference")
                        Dim uristr As String = nd.Attributes("URI").Value
                        Dim fileNameStr As String = uristr.Replace("/", "\")
                        If (fileNameStr.ToLower.Contains("metadata")) Then
                            meta = True
                        ElseIf (fileNameStr.ToLower.EndsWith(".xml")) Then
                            '先檢查機關代碼
                            If (fileNameStr.EndsWith("\")) Then
                                fileNameStr = Left(fileNameStr, fileNameStr.Length - 1)
                            End If
                            ' The segment count chooses the branch. Fewer than three segments
                            ' means the referenced file is inspected directly; three or more means
                            ' the organisation-code and "=" pattern checks below.
                            Dim Params() As String = fileNameStr.Split("\")
                            '線上簽核_機關代碼_年度號_分類號_案次號_卷次號_目次號_文件類別_文件序號_版次序號_階層順序碼_層級類型碼_層序碼.xml
                            If (Params.Length < 3) Then

                                '不要檢查流水號及檔名長度等雜項
                                Dim fi As New FileInfo(fileName)
                                ' The referenced file is loaded from the package's own folder. An
                                ' "ermeta" DOCTYPE system id makes it count as metadata. A load
                                ' failure, or a missing DOCTYPE (which throws on SystemId), skips
                                ' it silently. If the file is absent, or loads with some other
                                ' DOCTYPE, the name goes into _檔名錯誤集合 and 檔名有問題 is set.
                                Dim xd As New XmlDocument
                                xd.XmlResolver = Nothing
                                If (IO.File.Exists(fi.DirectoryName & "\" & fileNameStr) = True) Then
                                    Try
                                        xd.Load(fi.DirectoryName & "\" & fileNameStr)
                                        If (xd.DocumentType.SystemId.ToLower.Contains("ermeta")) Then
                                            meta = True
                                            Continue For
                                        End If
                                    Catch ex As Exception
                                        Continue For
                                    End Try
                                End If
                                檔名有問題 = True
                                _檔名錯誤集合.Add(fileNameStr)
                            Else
                                ' Only the first segment triggers the organisation lookup, and the
                                ' Orgs table is read afresh for every reference that reaches this
                                ' point.
                                For i As Integer = 0 To Params.Count - 1
                                    If (i = 0) Then
                                        ' The database file Datas\log2.mdb is opened from the
                                        ' application base directory. If Open or the query throws,
                                        ' the exception reaches the outer Catch, and the whole
                                        ' file is flagged by that handler's message test.
                                        Dim ConnectionString = "Provider=microsoft.jet.oledb.4.0;Data Source=" + System.AppDomain.CurrentDomain.BaseDirectory + "\Datas\log2.mdb"
                                        Dim connection = DataAcess.CommonDB.CreateConnection(ConnectionString)
                                        connection.Open()
                                        Dim COMMAND = connection.CreateCommand() : COMMAND.CommandText = "SELECT * FROM Orgs"
                                        Dim READER = COMMAND.ExecuteReader
                                        Dim 機關代碼array As New stringCollection
                                        While READER.Read
                                            Try
                                                ' Each row sits in its own Try, so a row whose
                                                ' OrgCode cannot be handled as text is skipped
                                                ' rather than ending the read. Codes shorter than
                                                ' ten characters are dropped and the rest are cut to
                                                ' ten, so matching compares ten-character prefixes.
                                                If IsDBNull(READER.Item("OrgCode")) Then
                                                Else
                                                    If (READER.Item("OrgCode").Length < 10) Then
                                                    Else
                                                        機關代碼array.Add(READER.Item("OrgCode").Substring(0, 10))
                                                    End If

                                                End If
                                            Catch ex As Exception
                                            End Try

                                        End While
                                        READER.Close()
                                        connection.Close()

                                        Dim 機關 As String

                                        ' 機關 is assigned only when the first segment has at least
                                        ' ten characters. Example: a first segment "1234567890ABC"
                                        ' is matched by its prefix "1234567890". A failed match
                                        ' records the name with a suffix message and leaves the
                                        ' segment loop, without setting 檔名有問題.
                                        If (Params(0).Length >= 10) Then
                                            機關 = Params(0).Substring(0, 10)
                                        End If

                                        If (Params(0).Length < 10 Or Not 機關代碼array.Contains(機關)) Then
                                            '不在機關代碼集中
                                            _檔名錯誤集合.Add(fileNameStr & " 機關代碼非現存機關代碼")
                                            Exit For
                                        End If

                                    End If
                                    ' A segment containing "=" is checked against a case-number
                                    ' pattern. If it splits into three parts and the next segment
                                    ' splits into five, the reference is accepted. Example:
                                    ' "A=B=C\D=E=F=G=H.xml" passes. Otherwise the referenced file
                                    ' is inspected for an ermeta DOCTYPE, as in the short-path
                                    ' branch, and the loop ends either way. Segments without "="
                                    ' are passed over.
                                    If (Params(i).Contains("=")) Then
                                        Dim no1() As String = Params(i).Split("=")
                                        ' The guard keeps the index inside the array. For the last
                                        ' segment an empty string is split instead, which yields
                                        ' one part and so never matches the five-part pattern.
                                        Dim no2() As String = If(i + 1 < Params.Length, Params(i + 1), "").Split("=")
                                        If (no1.Length = 3 And no2.Length = 5) Then
                                            Exit For
                                        End If
                                        Dim fi As New FileInfo(fileName)
                                        Dim xd As New XmlDocument
                                        xd.XmlResolver = Nothing
                                        If (IO.File.Exists(fi.DirectoryName & "\" & fileNameStr) = True) Then
                                            Try
                                                xd.Load(fi.DirectoryName & "\" & fileNameStr)
                                                If (xd.DocumentType.SystemId.ToLower.Contains("ermeta")) Then
                                                    meta = True
                                                    Exit For
                                                End If
                                            Catch ex As Exception
                                                Exit For
                                            End Try
                                        End If
                                        檔名有問題 = True
                                        _檔名錯誤集合.Add(fileNameStr)

                                        Exit For
                                    End If


                                Next
                            End If


                        End If
                    Next
                    ' After all references have been examined, si and ex are set unconditionally
                    ' for this root, so only meta and the file-name collections depend on the
                    ' loop.
                    si = True
                    ex = True
                Case "線上簽核"

                    '先檢查電子檔案與預圖
                    Try
                        ' Each listed file name must appear as a Reference URI under the first
                        ' child of the first child of its sixth ancestor. A miss clears ex and
                        ' records a message. An exception while walking those ancestors resets ex
                        ' to True, which drops any earlier miss while its message stays in the
                        ' collection.
                        For Each item As XmlNode In xs.DocumentElement.SelectNodes("//檔案清單/電子檔案資訊/檔案名稱")
                            Dim SignedInfoRef = item.ParentNode.ParentNode.ParentNode.ParentNode.ParentNode.ParentNode.ChildNodes(0).ChildNodes(0).SelectSingleNode("Reference[@URI='" & item.InnerText & "']")
                            If Not IsNothing(SignedInfoRef) Then
                            Else
                                ex = False
                                _必要欄位輸入錯誤集合.Add("簽章資訊內未包含參照之<參照檔案，" & item.InnerText & ">的電子(影音)檔案資訊元素所紀錄之檔案雜湊值")
                            End If
                        Next
                    Catch ex1 As Exception
                        ex = True
                    End Try

                    Dim XmlPics As XmlNodeList = Nothing
                    ' Util.是否為附件三封裝檔 decides which XPath locates the page files. The other queries
                    ' below use fixed paths.
                    If Util.是否為附件三封裝檔(fileName) Then
                        XmlPics = xs.DocumentElement.SelectNodes("//電子檔案/線上簽核資訊/簽核點定義/Object/簽核資訊/簽核文件夾/文稿簽核頁面")
                    Else
                        XmlPics = xs.DocumentElement.SelectNodes("//線上簽核/線上簽核資訊/簽核點定義/Object/簽核資訊/簽核文件夾/簽核文稿清單/文稿/文稿頁面檔")
                    End If
                    Dim XmlPicNo = xs.DocumentElement.SelectNodes("//詮釋資料/案件/併案/母文")
                    Dim XmlPicSign1 = xs.DocumentElement.SelectNodes("//線上簽核/線上簽核資訊/簽核點定義/Object/簽核資訊/子文簽核文件夾")
                    Dim XmlPicSign2 = xs.DocumentElement.SelectNodes("//線上簽核/線上簽核資訊/簽核點定義/Object/簽核資訊/簽核文件夾/簽核文稿清單/文稿")
                    If Not IsNothing(XmlPics) Then
                        ' Comparing Count with Nothing compares it with zero. The missing-page
                        ' message is added only when the page, 母文 and 子文簽核文件夾 lists are all empty.
                        If XmlPics.Count = Nothing And XmlPicNo.Count = Nothing And XmlPics.Count = Nothing And XmlPicSign1.Count = Nothing Then
                            _必要欄位輸入錯誤集合.Add("缺少文稿頁面檔")
                            必要欄位未輸入 = True
                        End If
                    End If

                    If Not IsNothing(XmlPicSign2) Then
                        ' When there are no 文稿 entries, the missing-main-text message is added.
                        ' Otherwise the 原始檔序號 of the last 文稿 in document order selects its 電子檔案資訊,
                        ' whose 檔案格式 must read DI in any letter case. A missing attribute or
                        ' format node throws into the outer Catch.
                        If XmlPicSign2.Count = 0 Then
                            _必要欄位輸入錯誤集合.Add("缺少文書本文檔")
                            必要欄位輸入錯誤 = True
                        Else

                            '檢查最後一版本的file format是不是di
                            Dim lastId = XmlPicSign2(XmlPicSign2.Count - 1).Attributes("原始檔序號").Value
                            Dim fileFormatNode = xs.DocumentElement.SelectSingleNode("//電子檔案資訊[@原始檔序號='" & lastId & "']/檔案格式")
                            Dim typeName = fileFormatNode.InnerText.ToUpper
                            If Not typeName = "DI" Then
                                _必要欄位輸入錯誤集合.Add("應有最後一版文書本文檔(di)")
                                必要欄位輸入錯誤 = True
                            End If

                        End If

                    End If
                    XMLType = xs.DocumentElement.Name.ToUpper
                    ' This root always gets si and meta. ex keeps whatever the reference check
                    ' above left.
                    si = True
                    meta = True
                ' Both of these roots are accepted with all three flags set and no content checks.
                Case "移轉封裝檔", "檔案分類"
                    XMLType = xs.DocumentElement.Name.ToUpper
                    si = True
                    ex = True
                    meta = True
                Case "電子封裝檔"
                    meta = True
                    ' The text of 封裝檔資訊 selects the reference check. 電子檔案 uses the same
                    ' six-ancestor walk as 線上簽核. 電子影音檔案 is checked only when a 封裝檔電子簽章 exists, and
                    ' it looks one level deeper. Any other value leaves ex True. If the node is
                    ' missing, InnerText throws and the Catch sets ex True.
                    Dim celement = xs.DocumentElement.SelectSingleNode("//封裝檔內容/封裝檔資訊")


                    Try


                        If celement.InnerText = "電子檔案" Then

                            For Each item As XmlNode In xs.DocumentElement.SelectNodes("//檔案清單/電子檔案資訊/檔案名稱")
                                Dim SignedInfoRef = item.ParentNode.ParentNode.ParentNode.ParentNode.ParentNode.ParentNode.ChildNodes(0).ChildNodes(0).SelectSingleNode("Reference[@URI='" & item.InnerText & "']")
                                If Not IsNothing(SignedInfoRef) Then
                                Else
                                    ex = False
                                    _必要欄位輸入錯誤集合.Add("簽章資訊內未包含參照之<參照檔案，" & item.InnerText & ">的電子(影音)檔案資訊元素所紀錄之檔案雜湊值")
                                End If
                            Next
                        ElseIf (celement.InnerText = "電子影音檔案" And Not xs.DocumentElement.SelectSingleNode("//封裝檔電子簽章") Is Nothing) Then
                            '簽章資訊會列出之影音檔案才須壓到檔案清單中
                            For Each item As XmlNode In xs.DocumentElement.SelectNodes("//電子影音檔案資訊/檔案名稱")
                                Dim SignedInfoRef = item.ParentNode.ParentNode.ParentNode.ParentNode.ParentNode.ParentNode.ChildNodes(0).ChildNodes(0).ChildNodes(0).SelectSingleNode("Reference[@URI='" & item.InnerText & "']")
                                If Not IsNothing(SignedInfoRef) Then
                                Else
                                    ex = False
                                    _必要欄位輸入錯誤集合.Add("簽章資訊內未包含參照之<參照檔案，" & item.InnerText & ">的電子(影音)檔案資訊元素所紀錄之檔案雜湊值")
                                End If
                            Next

                        Else
                            ex = True
                        End If


                    Catch ex1 As Exception
                        ex = True
                    End Try


                    XMLType = xs.DocumentElement.Name.ToUpper

                    ' The DOCTYPE system id is split on "_", and a numeric first part becomes
                    ' DTDYear. Example: "104_x.dtd" gives 104. From 104 onwards, when a 檔案管理單位點收簽章
                    ' exists, si needs one of its Reference URIs to end in ".si"; otherwise si is
                    ' set directly. Without a DOCTYPE this whole block is skipped and si stays
                    ' False.
                    If xs.DocumentType IsNot Nothing Then
                        DTD = xs.DocumentType.SystemId
                        Dim Year As String = DTD.Split("_")(0)
                        If IsNumeric(Year) Then
                            DTDYear = CInt(Year)
                            If DTDYear >= 104 And xs.DocumentElement.SelectNodes("//檔案管理單位點收簽章").Count > 0 Then
                                For Each item As XmlNode In xs.DocumentElement.SelectNodes("//檔案管理單位點收簽章/Signature/SignedInfo/Reference")
                                    If (item.Attributes.Count <> 0) Then
                                        If (item.Attributes("URI") IsNot Nothing) Then
                                            If (item.Attributes("URI").Value.ToLower.EndsWith(".si")) Then
                                                si = True
                                                Exit For
                                            End If
                                        End If
                                    End If
                                Next
                            Else
                                si = True
                            End If
                        Else
                            si = True
                        End If
                        ' The union expression covers both page layouts, the 文稿頁面檔 list and the
                        ' 文稿簽核頁面 folder, in a single query.
                        Dim XmlPics As XmlNodeList = xs.DocumentElement.SelectNodes("//封裝檔內容/電子檔案/線上簽核/線上簽核資訊/簽核點定義/Object/簽核資訊/簽核文件夾/簽核文稿清單/文稿/文稿頁面檔 | //電子封裝檔/封裝檔內容/電子檔案/線上簽核資訊/簽核點定義/Object/簽核資訊/簽核文件夾/文稿簽核頁面")
                        Dim XmlPicNo = xs.DocumentElement.SelectNodes("//封裝檔內容/詮釋資料/案件/併案/母文")
                        Dim XmlPicSign1 = xs.DocumentElement.SelectNodes("//封裝檔內容/電子檔案/線上簽核/線上簽核資訊/簽核點定義/Object/簽核資訊/子文簽核文件夾")
                        Dim XmlPicSign2 = xs.DocumentElement.SelectNodes("//封裝檔內容/電子檔案/線上簽核/線上簽核資訊/簽核點定義/Object/簽核資訊/簽核文件夾/簽核文稿清單/文稿")

                        Dim XmlImgs = xs.DocumentElement.SelectNodes("//電子影音檔案資訊")
                        ' The page, main-text and audio-video checks apply only when the content
                        ' of 封裝檔資訊 is exactly the matching label. The di check on the last 文稿
                        ' repeats the 線上簽核 rule with the package's own paths.
                        If Not IsNothing(XmlPics) And celement.InnerXml = "電子檔案" Then
                            If XmlPics.Count = Nothing And XmlPicNo.Count = Nothing And XmlPicSign1.Count = Nothing Then
                                _必要欄位輸入錯誤集合.Add("缺少文稿頁面檔")
                                必要欄位未輸入 = True
                            End If
                        End If

                        If Not IsNothing(XmlPicSign2) And celement.InnerXml = "電子檔案" Then
                            If XmlPicSign2.Count = 0 Then
                                _必要欄位輸入錯誤集合.Add("缺少文書本文檔")
                                必要欄位輸入錯誤 = True
                            Else


                                '檢查最後一版本的file format是不是di
                                Dim lastId = XmlPicSign2(XmlPicSign2.Count - 1).Attributes("原始檔序號").Value
                                Dim fileFormatNode = xs.DocumentElement.SelectSingleNode("//電子檔案資訊[@原始檔序號='" & lastId & "']/檔案格式")
                                Dim typeName = fileFormatNode.InnerText.ToUpper
                                If Not typeName = "DI" Then
                                    _必要欄位輸入錯誤集合.Add("應有最後一版文書本文檔(di)")
                                    必要欄位輸入錯誤 = True
                                End If

                            End If

                        End If
                        If Not IsNothing(XmlImgs) And celement.InnerXml = "電子影音檔案" Then
                            If XmlImgs.Count = Nothing Then
                                _必要欄位輸入錯誤集合.Add("缺少電子影音檔案")
                                影音檔未附加 = True
                            End If

                        End If
                        ' For any package other than 電子檔案, si is forced True here, so only 電子檔案
                        ' packages keep the ".si" reference requirement decided above.
                        If IsNothing(celement) Or Not celement.InnerXml = "電子檔案" Then
                            si = True
                        End If
                    End If


                ' Any other root gets 不是封裝檔. Because that makes the result differ from 無錯誤, all
                ' later validation is skipped.
                Case Else
                    _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.不是封裝檔

            End Select

        Catch ex As Exception
            ' Load failures are sorted by the start of the exception message. Three known prefixes
            ' mean 編碼錯誤, and everything else becomes 不合法的XML.
            Dim ms As String = ex.Message
            If ms.StartsWith("指定編碼中有無效字元") Or ms.StartsWith("'?' 字元、十六進位值 0x3F，無法包含在名稱中") Or ms.StartsWith("必須是外部 ID、'[' 或 '>'") Then
                _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.編碼錯誤
            Else
                _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.不合法的XML
            End If

        End Try
        ' If any flag has been set by this point, processing ends here. Only the tree node is
        ' built, with image index 1, and _xmlDocument, the certificates and the external files are
        ' never examined.
        If Not (_xMLFile驗證結果 = EnumModule.XMLFile驗證結果.無錯誤) Then
            _xMLFileTreeNode = New XMLFileTreeNode(Me)
            _xMLFileTreeNode.SelectedImageIndex = InlineAssignHelper(_xMLFileTreeNode.ImageIndex, 1)
        Else
            ' 必要欄位輸入錯誤 leaves the result unchanged below, so those cases contribute only their
            ' messages.
            If (必要欄位未輸入 Or 影音檔未附加) Then
                _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.資料錯誤
            End If
            If 必要欄位輸入錯誤 Then
                '先不處理---只給文件型別警告
                _xMLFile驗證結果 = _xMLFile驗證結果
            End If

            _filePath = Path.GetDirectoryName(fileName)
            ' _origXmlDocument keeps whitespace and resolves nothing. It is the copy that becomes
            ' _xmlDocument for every later check.
            _origXmlDocument = New XmlDocument
            _origXmlDocument.PreserveWhitespace = True
            _origXmlDocument.XmlResolver = Nothing


            _origXmlDocument.Load(fileName)
            If _origXmlDocument.DocumentType Is Nothing Then
                _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.文件型別未指定
            End If
            ' Because a ValidationEventHandler is attached, DTD and schema problems are reported
            ' to xrs_ValidationEventHandler instead of being thrown. Only an XmlException from
            ' Load sets 其他錯誤 directly.
            Dim xrs As New XmlReaderSettings
            AddHandler xrs.ValidationEventHandler, AddressOf Me.xrs_ValidationEventHandler

            _xmlDocument = New XmlDocument
            _xmlDocument.PreserveWhitespace = True
            xrs.XmlResolver = _xmlResolver
            xrs.IgnoreWhitespace = True
            xrs.ValidationType = ValidationType.DTD
            ' DTD processing must be allowed, or the reader would throw as soon as it met the
            ' DOCTYPE.
            xrs.ProhibitDtd = False

            Dim xr As XmlReader = XmlReader.Create(fileName, xrs)

            Try
                _xmlDocument.Load(xr)
            Catch ex As XmlException
                _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.其他錯誤
            Finally
                xr.Close()
            End Try

            ' If a .xsd named after the DTD file exists in the xsd folder beside the assembly, the
            ' file is validated again against that schema with the same settings and handler.
            ' Example: system id "104_x.dtd" looks for xsd\104_x.xsd. An XmlException on this pass
            ' adds no flag.
            If _xmlDocument.DocumentType IsNot Nothing Then
                Dim dtd_url = _xmlDocument.DocumentType.SystemId
                Dim xsd_file = Path.GetFileNameWithoutExtension(dtd_url) & ".xsd"
                Dim xsd_path = System.IO.Path.GetDirectoryName(Me.GetType().Assembly.Location) + "\xsd\" + xsd_file
                If (IO.File.Exists(xsd_path)) Then

                    _xmlDocument = New XmlDocument
                    _xmlDocument.PreserveWhitespace = True
                    xrs.ValidationType = ValidationType.Schema
                    xrs.Schemas.Add(Nothing, xsd_path)
                    xrs.ValidationFlags = xrs.ValidationFlags Or XmlSchemaValidationFlags.ProcessInlineSchema
                    xrs.ValidationFlags = xrs.ValidationFlags Or XmlSchemaValidationFlags.ReportValidationWarnings

                    xrs.ProhibitDtd = False
                    xr = XmlReader.Create(fileName, xrs)
                    Try
                        _xmlDocument.Load(xr)
                    Catch ex As XmlException
                        Dim msg As String = ex.Message
                    Finally
                        xr.Close()
                    End Try
                End If
            End If


            If Not si Then
                _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.資料錯誤
                _必要欄位輸入錯誤集合.Add("電子封裝檔未包含SI雜湊值")
            End If
            If Not ex Then
                _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.資料錯誤
            End If
            If Not meta Then
                _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.資料錯誤
                _必要欄位輸入錯誤集合.Add("簽章資訊(元素名:SignedInfo)未包含(引用ermeta dtd)詮釋資料雜湊值")
            End If

            ' This retry runs only when 格式錯誤 or 其他錯誤 is set and a custom DTD folder, different
            ' from AppSettings.DTDPath, contains the named DTD file. Both flags are cleared, _exs
            ' is emptied, and the file is revalidated through myXmlResolver against that folder,
            ' so these two flags then reflect the custom DTD alone.
            If _origXmlDocument.DocumentType IsNot Nothing And ((_xMLFile驗證結果 And EnumModule.XMLFile驗證結果.格式錯誤) = EnumModule.XMLFile驗證結果.格式錯誤 Or (_xMLFile驗證結果 And EnumModule.XMLFile驗證結果.其他錯誤) = EnumModule.XMLFile驗證結果.其他錯誤) Then

                Dim dtdurl = _origXmlDocument.DocumentType.SystemId
                If AppSettings.CustomDTDPath = "" Then
                Else
                    If AppSettings.CustomDTDPath <> AppSettings.DTDPath And IO.File.Exists(AppSettings.CustomDTDPath & "\" & dtdurl) Then
                        _exs.Clear()
                        ' Each flag is tested before the Xor, because applying Xor to an unset
                        ' flag would set it instead of clearing it.
                        If (_xMLFile驗證結果 And EnumModule.XMLFile驗證結果.格式錯誤) = EnumModule.XMLFile驗證結果.格式錯誤 Then
                            _xMLFile驗證結果 = _xMLFile驗證結果 Xor EnumModule.XMLFile驗證結果.格式錯誤
                        End If
                        If (_xMLFile驗證結果 And EnumModule.XMLFile驗證結果.其他錯誤) = EnumModule.XMLFile驗證結果.其他錯誤 Then
                            _xMLFile驗證結果 = _xMLFile驗證結果 Xor EnumModule.XMLFile驗證結果.其他錯誤
                        End If
                        '用自訂一樣有可能錯
                        _useCustomDTD = True
                        xrs.XmlResolver = New myXmlResolver(AppSettings.CustomDTDPath)
                        _xmlDocument = New XmlDocument
                        _xmlDocument.PreserveWhitespace = True

                        xr = XmlReader.Create(fileName, xrs)

                        Try
                            _xmlDocument.Load(xr)
                        Catch ex As System.IO.FileNotFoundException
                            _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.其他錯誤
                        Catch ex As XmlException
                            _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.其他錯誤
                        Finally
                            xr.Close()
                        End Try
                    End If

                End If

            End If
            ' Whichever document was validated, the unvalidated original replaces it. The checks
            ' that follow therefore run on the whitespace-preserving copy loaded without a
            ' resolver.
            _xmlDocument = _origXmlDocument

            ' One Cert is built per X509Certificate in document order, and its SignNode is the
            ' fourth ancestor. With no certificates, Count - 1 is -1, which gives an empty array
            ' and an empty loop.
            Dim X509Certificates As XmlNodeList = _xmlDocument.SelectNodes("//X509Certificate")
            _crs = New Cert(X509Certificates.Count - 1) {}
            For i As Integer = 0 To X509Certificates.Count - 1
                _crs(i) = New Cert(Cert.CertificateType.Base64, X509Certificates(i).InnerText)
                _crs(i).SignNode = X509Certificates(i).ParentNode.ParentNode.ParentNode.ParentNode


                ' 1900/1/1 stands for "no usable signing time". The first source is the 簽章時間 or
                ' 加簽時間 text. A blank value, or one longer than 11 characters, records a message
                ' built from the case-number fields and adds 資料錯誤. If the node is absent, or
                ' building that message throws, the 產生時間 attribute one level higher is used
                ' instead.
                Dim verifiedDate As DateTime = DateTime.Parse("1900/1/1")
                Try
                    Dim sdk As String
                    Dim NotModify = False
                    Try
                        sdk = X509Certificates(i).ParentNode.ParentNode.ParentNode.ParentNode.SelectSingleNode("Object/異動資訊/簽章時間 | 加簽時間").InnerText
                        '簽章時間或加簽時間驗證 部份 #119 #120處理
                        If Trim(sdk) = "" Then  'if empty
                            _必要欄位未輸入集合.Add("案件(" + X509Certificates(i).OwnerDocument.DocumentElement.SelectSingleNode("封裝檔內容/詮釋資料/案件/年度號").InnerXml + "=" + X509Certificates(i).OwnerDocument.DocumentElement.SelectSingleNode("封裝檔內容/詮釋資料/案件/分類號").InnerXml + "=" + X509Certificates(i).OwnerDocument.DocumentElement.SelectSingleNode("封裝檔內容/詮釋資料/案件/案次號").InnerXml + "=" + X509Certificates(i).OwnerDocument.DocumentElement.SelectSingleNode("封裝檔內容/詮釋資料/案件/卷次號").InnerXml + "=" + X509Certificates(i).OwnerDocument.DocumentElement.SelectSingleNode("封裝檔內容/詮釋資料/案件/目次號").InnerXml + ") 加簽時間 的值 在 " + X509Certificates(i).ParentNode.ParentNode.ParentNode.ParentNode.SelectSingleNode("Object/異動資訊/簽章時間 | 加簽時間").OuterXml)
                            _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.資料錯誤
                        ElseIf Trim(sdk).Length > 11 Then 'Max Length 11
                            _必要欄位輸入錯誤集合.Add("案件(" + X509Certificates(i).OwnerDocument.DocumentElement.SelectSingleNode("封裝檔內容/詮釋資料/案件/年度號").InnerXml + "=" + X509Certificates(i).OwnerDocument.DocumentElement.SelectSingleNode("封裝檔內容/詮釋資料/案件/分類號").InnerXml + "=" + X509Certificates(i).OwnerDocument.DocumentElement.SelectSingleNode("封裝檔內容/詮釋資料/案件/案次號").InnerXml + "=" + X509Certificates(i).OwnerDocument.DocumentElement.SelectSingleNode("封裝檔內容/詮釋資料/案件/卷次號").InnerXml + "=" + X509Certificates(i).OwnerDocument.DocumentElement.SelectSingleNode("封裝檔內容/詮釋資料/案件/目次號").InnerXml + ") 加簽時間 的值 長度錯誤 在 " + X509Certificates(i).ParentNode.ParentNode.ParentNode.ParentNode.SelectSingleNode("Object/異動資訊/簽章時間 | 加簽時間").OuterXml)
                            _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.資料錯誤
                        End If

                    Catch ex As Exception
                        NotModify = True
                    End Try

                    If NotModify Then
                        sdk = X509Certificates(i).ParentNode.ParentNode.ParentNode.ParentNode.ParentNode.Attributes("產生時間").Value
                    End If
                    ' The text is read positionally: a three-digit year, to which 1911 is added,
                    ' then two digits each for month, day, hour and minute. Example: "10405061230"
                    ' becomes 2015/05/06 12:30. A blank or short value makes Substring throw, and
                    ' the sentinel stays.
                    Dim yy As Integer = (Integer.Parse(sdk.Substring(0, 3)))

                    yy += 1911
                    verifiedDate = DateTime.Parse(yy.ToString & "/" & sdk.Substring(3, 2) & "/" & sdk.Substring(5, 2) & " " & sdk.Substring(7, 2) & ":" & sdk.Substring(9, 2))

                Catch ex As Exception
                End Try

                ' With Option Strict Off, the string is converted to a Date for this comparison.
                ' The fallback reads 簽章時戳/GenTime as yyyyMMddHHmmss. Example: "20150506123000"
                ' becomes 2015/05/06 12:30:00.
                If verifiedDate = "1900/1/1" Then
                    Try
                        Dim sdk As String
                        sdk = X509Certificates(i).ParentNode.ParentNode.ParentNode.ParentNode.SelectSingleNode("簽章時戳/GenTime").InnerText
                        verifiedDate = DateTime.Parse(sdk.Substring(0, 4) & "/" & sdk.Substring(4, 2) & "/" & sdk.Substring(6, 2) & " " & sdk.Substring(8, 2) & ":" & sdk.Substring(10, 2) & ":" & sdk.Substring(12, 2))
                    Catch ex As Exception
                    End Try
                End If

                _crs(i).signTime = verifiedDate
                ' The validity window is compared as fixed-width yyyyMMddHHmm strings, which sort
                ' the same way as the dates, to the minute. Example: a NotAfter of 201612312359
                ' against a signing time of 201701010000 adds 時戳錯誤. A certificate that cannot be
                ' read adds 憑證錯誤 instead.
                If _crs(i).signTime.Date <> New Date(1900, 1, 1) Then
                    Try
                        If _crs(i).X509Certificate.NotAfter.ToString("yyyyMMddHHmm") < _crs(i).signTime.ToString("yyyyMMddHHmm") Or _crs(i).X509Certificate.NotBefore.ToString("yyyyMMddHHmm") > _crs(i).signTime.ToString("yyyyMMddHHmm") Then
                            _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.時戳錯誤
                            _簽章錯誤元素ID集合.Add("簽章時間不在憑證有效期限內")
                        End If
                    Catch ex As Exception
                        _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.憑證錯誤
                    End Try
                End If
                ' For the receipt signature, when the issuer lacks the first listed name and
                ' CheckCert is not empty, each comma-separated token is uppercased and tested in
                ' turn against the issuer text. An unknown token leaves the previous result
                ' unchanged, and the first match ends the loop.
                If _crs(i).SignNode.Name = "檔案管理單位點收簽章" Then
                    If Not _crs(i).X509Certificate.Issuer.Contains("內政部憑證管理中心") And AppSettings.CheckCert <> "" Then
                        Dim TrustOrganization As Boolean = False
                        For index As Integer = 0 To AppSettings.CheckCert.Split(",").Count - 1
                            Select Case AppSettings.CheckCert.Split(",")(index).ToUpper
                                Case "GCA" '政府憑證管理中心
                                    TrustOrganization = _crs(i).X509Certificate.Issuer.Contains("政府憑證管理中心")
                                Case "XCA" '組織及團體憑證
                                    TrustOrganization = _crs(i).X509Certificate.Issuer.Contains("組織及團體憑證管理中心")
                                Case "TESTGCA" '測試用政府憑證
                                    TrustOrganization = _crs(i).X509Certificate.Issuer.Contains("(測試用) 政府測試憑證管理中心")
                                Case "MOICA" '內政部
                                    TrustOrganization = _crs(i).X509Certificate.Issuer.Contains("內政部憑證管理中心")
                                Case "MOEACA" '工商
                                    TrustOrganization = _crs(i).X509Certificate.Issuer.Contains("工商憑證管理中心")
                                Case Else

                            End Select

                            If TrustOrganization Then
                                Exit For
                            End If
                        Next

                        If Not TrustOrganization Then

                            _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.憑證錯誤
                            _簽章錯誤元素ID集合.Add("此點收簽章之機關憑證非信任的機關憑證")
                            _crs(i).Message = "此點收簽章之機關憑證非信任的機關憑證"
                        End If
                    End If
                End If

                'Step 1: Check Hash with HashCode of CA. SHA1 or SHA256 are the 2 choices.
                Dim HashMethod = "SHA1"
                ' The whitelist's integrity is checked by taking the SHA1 of CAWhiteList.xml as
                ' uppercase hex and comparing it exactly with the full text of CA_Hash.txt. Any
                ' extra character in that file, such as a trailing newline or lowercase hex,
                ' counts as a change, and so does a missing file.
                Dim xmlFilePath = System.AppDomain.CurrentDomain.BaseDirectory + "\Datas\CAWhiteList.xml"
                Dim txtFilePath = System.AppDomain.CurrentDomain.BaseDirectory + "\Datas\CA_Hash.txt"
                If Not System.IO.File.Exists(xmlFilePath) Or Not System.IO.File.Exists(txtFilePath) Then
                    _簽章錯誤元素ID集合.Add("憑證CA信任白名單已被異動，無法檢測")
                    _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.憑證錯誤
                    _crs(i).Message = "憑證CA信任白名單已被異動，無法檢測"
                Else
                    Dim CA_Hash As String = My.Computer.FileSystem.ReadAllText(System.AppDomain.CurrentDomain.BaseDirectory + "\Datas\CA_Hash.txt")
                    Using h As HashAlgorithm = HashAlgorithm.Create(HashMethod)
                        Using whiteListStream As Stream = New FileStream(xmlFilePath, FileMode.Open, FileAccess.Read)
                            Dim hash As Byte() = h.ComputeHash(whiteListStream)
                            Dim str As New System.Text.StringBuilder(hash.Length)
                            For Each b As Byte In hash
                                str.AppendFormat("{0:X2}", b)
                            Next
                            If CA_Hash = str.ToString() Then
                            Else
                                _簽章錯誤元素ID集合.Add("憑證CA信任白名單已被異動，無法檢測")
                                _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.憑證錯誤
                                _crs(i).Message = "憑證CA信任白名單已被異動，無法檢測"
                            End If
                        End Using
                    End Using
                End If

                ' The skip relies on the exact message text set above. A certificate that fails
                ' the integrity check never reaches the whitelist lookup.
                If _crs(i).Message = "憑證CA信任白名單已被異動，無法檢測" Then
                    Continue For
                End If

                ' Both whitelist files are parsed again for every certificate. Every thumbprint
                ' element is collected, and the custom list stays empty when
                ' Custom_CAWhiteList.xml is absent.
                Dim whiteListDocument As XDocument = XDocument.Load(System.AppDomain.CurrentDomain.BaseDirectory + "\Datas\CAWhiteList.xml")

                Dim allThumbprintNodes As List(Of XElement) = whiteListDocument.Descendants("thumbprint").ToList
                Dim thumbprintArray As List(Of String) = New List(Of String)


                For Each item As XElement In allThumbprintNodes
                    thumbprintArray.Add(item.Value)
                Next

                Dim customThumbprintArray As List(Of String) = New List(Of String)

                If System.IO.File.Exists(System.AppDomain.CurrentDomain.BaseDirectory + "\Datas\Custom_CAWhiteList.xml") Then

                    Dim xDoc As XDocument = XDocument.Load(System.AppDomain.CurrentDomain.BaseDirectory + "\Datas\Custom_CAWhiteList.xml")
                    Dim allCustomThumbprintNodes As List(Of XElement) = xDoc.Descendants("thumbprint").ToList

                    For Each item As XElement In allCustomThumbprintNodes
                        customThumbprintArray.Add(item.Value)
                    Next

                Else

                End If

                ' A certificate in the main whitelist passes silently. Otherwise the custom list
                ' can accept it with a note. Failing both, 補簽人員 certificates linked to this
                ' signature decide the result. If none is linked, customFlag stays False and the
                ' untrusted-CA error applies.
                If Not Util.IsCAinWhiteList(_crs(i).X509Certificate, thumbprintArray) Then

                    Dim customFlag As Boolean = False
                    If Util.IsCAinWhiteList(_crs(i).X509Certificate, customThumbprintArray) Then
                        _crs(i).Message = "憑證CA在自訂信任白名單中"
                        customFlag = True

                    Else

                        ' _crsa is rebuilt for each certificate that reaches this point, so
                        ' afterwards it holds the supplementary certificates from the last such
                        ' pass. The loop stops as soon as the current signature has no URI
                        ' attribute.
                        Dim X509Certificates_a As XmlNodeList = _xmlDocument.SelectNodes("//補簽人員//X509Certificate")
                        _crsa = New Cert(X509Certificates_a.Count - 1) {}
                        For index As Integer = 0 To X509Certificates_a.Count - 1
                            _crsa(index) = New Cert(Cert.CertificateType.Base64, X509Certificates_a(index).InnerText)
                            _crsa(index).SignNode = X509Certificates_a(index).ParentNode.ParentNode.ParentNode.ParentNode.ParentNode

                            Dim _CertId As String = _crsa(index).SignNode.Attributes("URI").Value
                            If _crs(i).SignNode.Attributes("URI") Is Nothing Then
                                Exit For
                            End If
                            Dim _CoSignId As String = _crs(i).SignNode.Attributes("URI").Value
                            ' When Id is missing, ?. yields Nothing and the concatenation gives
                            ' just "#", which can match only a URI of exactly "#".
                            Dim _CoSignIdB As String = "#" & _crs(i).SignNode.Attributes("Id")?.Value

                            ' Each matching supplementary certificate sets Message and customFlag.
                            ' Its own whitelist status picks the outcome: custom-listed, untrusted
                            ' (which also adds 憑證錯誤), or accepted. A later match overwrites an
                            ' earlier Message.
                            If _CoSignId = _CertId Or _CoSignIdB = _CertId Then
                                '相同的URI或是Id代表是相關的臨時憑證補簽記錄
                                If Not Util.IsCAinWhiteList(_crsa(index).X509Certificate, thumbprintArray) And Util.IsCAinWhiteList(_crsa(index).X509Certificate, customThumbprintArray) Then

                                    _crs(i).Message = "此臨時憑證之補簽憑證CA在自訂信任白名單中"
                                    customFlag = True

                                ElseIf Not Util.IsCAinWhiteList(_crsa(index).X509Certificate, thumbprintArray) And Not Util.IsCAinWhiteList(_crsa(index).X509Certificate, customThumbprintArray) Then
                                    _簽章錯誤元素ID集合.Add("此臨時憑證之補簽憑證CA不在信任名單中")
                                    _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.憑證錯誤
                                    _crs(i).Message = "此臨時憑證之補簽憑證CA不在信任名單中"
                                    customFlag = True
                                Else
                                    _crs(i).Message = "此臨時憑證已補簽"
                                    customFlag = True
                                End If

                            End If

                        Next
                    End If

                    If customFlag = False Then

                        _簽章錯誤元素ID集合.Add("憑證CA不在信任名單中")
                        _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.憑證錯誤
                        _crs(i).Message = "憑證CA不在信任名單中"
                    End If
                End If

            Next

            ' From here on, every check reads the shared _xmlDocument and reports into the same
            ' collections and result flags. The stream provider built from this object and pincode
            ' must exist before the ordered checks below run.
            checkRequestRowValues(_xmlDocument)
            _ReferenceNods = _xmlDocument.SelectNodes("//Reference[@URI]")
            _xMLFileTreeNode = New XMLFileTreeNode(Me)
            _sp = BaseStreamProvider.Create(Me, pincode)
            If _sp IsNot Nothing Then
                checkLastDI()
                If checkocsp__1 Then
                    checkOCSP()
                End If
                checkRules()
                If checksign Then
                    checkSignature()
                End If
                checkTSA()
                checkExternalFiles()
                ' Image index 0 is shown only when the result is exactly 無錯誤 or exactly 外部檔案不符規定.
                ' Any other combination shows 1.
                _xMLFileTreeNode.SelectedImageIndex = InlineAssignHelper(_xMLFileTreeNode.ImageIndex, If((_xMLFile驗證結果 = EnumModule.XMLFile驗證結果.無錯誤) Or (_xMLFile驗證結果 = EnumModule.XMLFile驗證結果.外部檔案不符規定), 0, 1))
                ' Viewing depends on the DOCTYPE. With none, only a 電子封裝檔 root with no lost
                ' external files becomes viewable, together with a warning prompt. With a DOCTYPE,
                ' its name must be 電子封裝檔 or 線上簽核.
                If _xmlDocument.DocumentType Is Nothing Then
                    If _xmlDocument.DocumentElement.Name.Equals("電子封裝檔") Then
                        Dim cnt As Integer = _遺失外部檔案集合.Count
                        If cnt.Equals(0) Then
                            _viewable = True
                            _viewPrompt = "檔案格式包含可忽略的錯誤,但檢視結果可能不正確"
                        Else
                            _viewPrompt = "檔案格式包含無法忽略的錯誤(外部檔案遺失),無法檢視"
                        End If

                    Else
                        _viewPrompt = "只有電子封裝檔才能檢視"
                    End If

                Else
                    If _xmlDocument.DocumentType.Name.Equals("電子封裝檔") Then
                        _viewable = True
                    ElseIf _xmlDocument.DocumentType.Name.Equals("線上簽核") Then
                        _viewable = True
                    Else
                        _viewPrompt = "只有電子封裝檔或線上簽核檔才能檢視"
                    End If

                End If
            Else
                ' Without a stream provider, both checks are marked done and the result is
                ' overwritten with a fixed combination of flags. This discards whatever was set
                ' earlier, and viewing is refused with the read-failure prompt.
                _xMLFileTreeNode.SelectedImageIndex = InlineAssignHelper(_xMLFileTreeNode.ImageIndex, 1)
                _ocspChecked = True
                _signChecked = True
                _xMLFile驗證結果 = EnumModule.XMLFile驗證結果.簽章錯誤 Or EnumModule.XMLFile驗證結果.憑證錯誤 Or EnumModule.XMLFile驗證結果.外部檔案雜湊值錯誤 Or EnumModule.XMLFile驗證結果.外部檔案遺失 Or EnumModule.XMLFile驗證結果.外部檔案不符規定 Or EnumModule.XMLFile驗證結果.尚未驗證 Or EnumModule.XMLFile驗證結果.無法驗證
                _viewable = False
                _viewPrompt = "無法讀取資料流,最有可能的原因是金鑰解密錯誤或金鑰信封遺失X509Certificate節點"
            End If

        End If
    End Sub
#End Region
End Class
