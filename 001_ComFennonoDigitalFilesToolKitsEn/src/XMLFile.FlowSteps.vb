' Validates a signed archive XML document and builds the tree of its signing flow, as part of the
' XMLFile class. checkLastDI collects the DI file names used by the incoming letter and by draft
' attachments. It then runs DIChecker on every other .di Reference in the last signature group and
' stores any failures in DI錯誤集合. makeFlowSteps turns sign-point definitions into flow nodes or,
' when there are none, turns scanned page groups and audio-visual groups into nodes. checkOCSP and
' checkSignature each run once per instance and OR error bits into the shared result field.
Imports System.IO
Imports System.Net
Imports System.Xml
Imports DataAccess
Imports Com.Fennono.DigitalFilesToolKits.BusinessLogic

Partial Public Class XMLFile
    ''' <summary>
    ''' Set to True at the end of the matching check so later calls return at once; nothing shown
    ''' resets them.
    ''' </summary>
    Private _ocspChecked As Boolean
    Private _signChecked As Boolean
    ''' <summary>
    ''' Bit flags combined with Or, so each check adds its error kinds without clearing those
    ''' already recorded.
    ''' </summary>
    Private _xMLFile驗證結果 As EnumModule.XMLFile驗證結果
    Private _crs() As Cert
    Private _xmlDocument As XmlDocument
    Private _XmlSignatureNodeCollection As XmlSignatureNodeCollection
    Private _簽核點定義清單 As SignNodeCollection

    '暫存串流
    Private _sp As BaseStreamProvider

    ''' <summary>
    ''' Receives the URI of each .di Reference in the last group that is not a letter or draft
    ''' attachment, even when the file is later skipped.
    ''' </summary>
    Private _lastDiFileName As stringCollection


    '檢查最後的一個DI
    Private Sub checkLastDI()
        '才能處理簽核文稿違反的規則AA02，AA07，AB03
        If _xmlDocument.SelectSingleNode("//檔案管理單位點收簽章") IsNot Nothing Then
            Dim lastSignPoint, NodeList_DIReference As XmlNodeList
            Dim xFile As XmlNode
            ' Tests the last three characters of @URI after lowering only D and I, so "x.DI"
            ' becomes ".di" and matches, and so does "x.Di".
            lastSignPoint = _xmlDocument.SelectNodes("//Reference[translate(substring(@URI, string-length(@URI) - string-length('.di') + 1), 'DI', 'di') = '.di']")

            If lastSignPoint.Count > 0 Then
                ' Takes the last matching Reference in document order; only the .di siblings under
                ' its parent are checked.
                xFile = lastSignPoint.Item(lastSignPoint.Count - 1)
                NodeList_DIReference = xFile.ParentNode.SelectNodes("Reference[translate(substring(@URI, string-length(@URI) - string-length('.di') + 1), 'DI', 'di') = '.di']")

                ' Names in this list are excluded from DIChecker: the letter file, its DI
                ' attachments and the draft DI attachments.
                Dim FileList As New List(Of String)
                '加入來文
                If _xmlDocument.SelectNodes("//電子來文").Count <> 0 Then
                    ' Only the first 電子來文 is used. A missing 原始檔序號 attribute throws, because
                    ' .Value is read on Nothing.
                    Dim soruceFileID As String = _xmlDocument.SelectNodes("//電子來文").Item(0).Attributes("原始檔序號").Value
                    ' Maps the source-file number to a file name through the matching 電子檔案資訊
                    ' entry.
                    FileList.Add((_xmlDocument.SelectSingleNode("//電子檔案資訊[@原始檔序號='" + soruceFileID + "']/檔案名稱").InnerText))

                    '檢查來文的附件類型是否為DI

                    If _xmlDocument.SelectNodes("//電子來文/附件清單/附件").Count <> 0 Then
                        Dim NodeList_LetterAttachmentType As XmlNodeList = _xmlDocument.SelectNodes("//電子來文/附件清單/附件/附件類型")
                        For Each xAttachmentType As XmlNode In NodeList_LetterAttachmentType
                            If xAttachmentType.InnerText.ToUpper = "DI" Then
                                Dim soruceAttachmnnetFileID As String = xAttachmentType.ParentNode.SelectSingleNode(".//電子檔格式附件").Attributes("原始檔序號").Value
                                FileList.Add(_xmlDocument.SelectSingleNode("//電子檔案資訊[@原始檔序號='" + soruceAttachmnnetFileID + "']/檔案名稱").InnerText)
                            End If
                        Next
                    End If
                End If

                '添加簽核文稿的附件類型為DI的檔案
                If _xmlDocument.SelectNodes("//簽核文稿清單/文稿/附件清單/附件").Count <> 0 Then
                    Dim NodeList_LetterAttachmentType As XmlNodeList = _xmlDocument.SelectNodes("//簽核文稿清單/文稿/附件清單/附件/附件類型")
                    For Each xAttachmentType As XmlNode In NodeList_LetterAttachmentType
                        If xAttachmentType.InnerText.ToUpper = "DI" Then
                            Dim soruceAttachmnnetFileID As String = xAttachmentType.ParentNode.SelectSingleNode(".//電子檔格式附件").Attributes("原始檔序號").Value
                            FileList.Add(_xmlDocument.SelectSingleNode("//電子檔案資訊[@原始檔序號='" + soruceAttachmnnetFileID + "']/檔案名稱").InnerText)
                        End If
                    Next
                End If

                '找到已處理過的DI
                For i As Integer = 0 To NodeList_DIReference.Count - 1

                    Dim fileN As String = NodeList_DIReference.Item(i).Attributes("URI").Value

                    ' Exact, case-sensitive comparison between the Reference URI and the 檔案名稱
                    ' text.
                    If Not FileList.Contains(fileN) Then
                        _lastDiFileName.Add(fileN)
                        ' The DI path is resolved against the folder of the document's BaseURI.
                        Dim baseDir As String = System.IO.Path.GetDirectoryName(New System.Uri(xmlDocument.BaseURI).LocalPath)
                        Dim PathName As String = baseDir + "\" + fileN
                        ' When IsInsideFolder returns False, the file is skipped without being
                        ' checked.
                        If Not IsInsideFolder(baseDir, PathName) Then
                            Continue For
                        End If
                        Dim checker As New DIChecker
                        Dim diChkRst As DIChecker.DICheckResult = checker.checkDI(PathName)
                        ' An error in either list flags 文書本文檔錯誤 and keeps the full result under
                        ' the file name.
                        If (diChkRst.Errs.Count + diChkRst.SchemaErrs.Count) > 0 Then
                            _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.文書本文檔錯誤
                            DI錯誤集合.Add(fileN, diChkRst)
                        End If
                    End If
                Next

            End If
        End If
    End Sub
    Public Function makeFlowSteps() As List(Of DataNode)
        Dim retVal As New List(Of DataNode)


        ' Definitions are parsed from the XML only while the list is empty, so repeat calls reuse
        ' the cached SignNode objects.
        If _簽核點定義清單.Count.Equals(0) Then
            Dim xList As XmlNodeList = _xmlDocument.SelectNodes("//簽核點定義")
            For i As Integer = 0 To xList.Count - 1
                Dim sNode As New SignNode(Me, xList.Item(i))
                _簽核點定義清單.Add(sNode)
            Next
        End If

        Dim PersonID As String = ""
        '添加流程節點
        For i As Integer = 0 To _簽核點定義清單.Count - 1
            ' The union accepts both Object and object as the element name.
            If _簽核點定義清單(i).xmlNode.SelectSingleNode("Object/異動資訊/簽核人員/姓名 | object/異動資訊/簽核人員/姓名") Is Nothing Then
                ' A sign point without a signer name gets this placeholder label instead of
                ' failing.
                PersonID = "資料不正確"
            Else
                PersonID = _簽核點定義清單(i).xmlNode.SelectSingleNode("Object/異動資訊/簽核人員/姓名 | object/異動資訊/簽核人員/姓名").InnerText
            End If
            Dim fsNode As New FlowNodeDataNode(PersonID, Me, _簽核點定義清單(i))
            retVal.Add(fsNode)
        Next

        ' This fallback applies to non-signed documents, which have no sign-point definitions.
        If _簽核點定義清單.Count.Equals(0) Then
            '非電子簽章，不存在簽核點定義清單

            Dim NodeList_NonSignFlow As XmlNodeList = _xmlDocument.SelectNodes("//歸檔掃描影像/頁面群組")
            For j As Integer = 0 To NodeList_NonSignFlow.Count - 1
                Dim sp As String = ""
                ' A missing 群組型別 attribute throws, which is swallowed here and leaves an empty
                ' label.
                Try
                    sp = NodeList_NonSignFlow.Item(j).Attributes("群組型別").Value
                Catch ex As Exception

                End Try
                Dim tmpDataNode As New ScanPageGroupDataNode(sp, Me, New ScanPageGroupNode(Me, NodeList_NonSignFlow(j)))
                retVal.Add(tmpDataNode)
            Next

            '其它影音檔
            NodeList_NonSignFlow = _xmlDocument.SelectNodes("//其它電子影音檔/影音檔群組")
            For j As Integer = 0 To NodeList_NonSignFlow.Count - 1
                Dim spN As String = ""
                Try
                    spN = NodeList_NonSignFlow.Item(j).Attributes("群組名稱").Value
                Catch ex As Exception

                End Try
                ' The group node has no backing object. Its children are its own files first, then
                ' the files in its attachment list.
                Dim tmpDataNode As New DataNode(spN, Nothing)
                Dim flist As XmlNodeList = NodeList_NonSignFlow.Item(j).SelectNodes("電子影音檔案資訊/檔案名稱")
                For jk As Integer = 0 To flist.Count - 1
                    Dim tmp As New AttachmentDataNode(flist(jk).InnerText, Me)
                    tmpDataNode.DataNodes.Add(tmp)
                Next

                flist = NodeList_NonSignFlow.Item(j).SelectNodes("附件電子檔清單/附件電子檔/電子影音檔案資訊/檔案名稱")
                For jk As Integer = 0 To flist.Count - 1
                    Dim tmp As New AttachmentDataNode(flist(jk).InnerText, Me)
                    tmpDataNode.DataNodes.Add(tmp)
                Next

                retVal.Add(tmpDataNode)
            Next
        End If

        Return retVal
    End Function
    '建生成流程步驟的TREEVIEW
    Public Sub makeFlowSteps(tv As TreeView)
        ' The list is rebuilt on every call, and each node adds itself to tv in list order.
        Dim dns As List(Of DataNode) = makeFlowSteps()
        dns.ForEach(Sub(d As DataNode)
                        d.makeTree(tv)
                    End Sub)

    End Sub


    Public Sub checkOCSP()
        If _ocspChecked = True Then
            Return
        End If
        ' When _crs is Nothing the loop is skipped. Each certificate lacking an X509Certificate
        ' sets 憑證錯誤 and gets a message.
        If _crs IsNot Nothing Then
            For i As Integer = 0 To _crs.Length - 1
                If _crs(i).X509Certificate Is Nothing Then
                    _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.憑證錯誤
                    _crs(i).Message = "憑證不存在"
                End If

            Next
        End If

        _ocspChecked = True

    End Sub

    Public Sub checkSignature()
        If _signChecked = True Then
            Return
        End If
        ' Every Signature element is wrapped with the shared stream provider _sp. Each one is
        ' added to the collection whether valid or not, and any invalid one sets 簽章錯誤.
        Dim signatureNodes As XmlNodeList = _xmlDocument.GetElementsByTagName("Signature")
        For i As Integer = 0 To signatureNodes.Count - 1
            Dim xmlSignatureNode As New XmlSignatureNode(signatureNodes(i), _sp)
            If (xmlSignatureNode.isValid = False) Then
                _xMLFile驗證結果 = _xMLFile驗證結果 Or EnumModule.XMLFile驗證結果.簽章錯誤
            End If
            _XmlSignatureNodeCollection.Add(xmlSignatureNode)
        Next
        _signChecked = True
    End Sub


End Class
