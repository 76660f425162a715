' Checks an XML envelope file loaded at construction. It confirms the root element, validates the
' document against a DTD chosen by the envelope status, checks that signing points carry
' signatures, and inspects the Reference, Signature and EncryptedKey elements. Failures are not
' thrown; they are appended as item/description pairs to arrNotPassItems and arrNotPassDescs, and
' the Util helper is handed the same lists for its own checks. The validation functions return
' True only when those lists are empty, and nothing here clears them, so results build up across
' calls on one instance.
Imports System.Xml.Schema
Imports System.Xml

Public Class EnvelopeClass

    Dim m_Util As Entity.Util = Nothing
    ''' <summary>
    ''' Stays Nothing unless the constructor found an existing file, and most members below read it
    ''' without checking.
    ''' </summary>
    Dim m_EnveDoc As Xml.XmlDocument = Nothing
    Public m_strEnveFilePath As String
    Public m_strExceptionMsg As String = ""
    Dim m_enumStatus As Entity.EnumModule.EnumEnveStatus
    ''' <summary>
    ''' Parallel lists: entry i of arrNotPassItems is a short failure label and entry i of
    ''' arrNotPassDescs is its detail.
    ''' </summary>
    Public arrNotPassItems As New ArrayList
    Public arrNotPassDescs As New ArrayList

    Public Sub New(ByVal argEnvePath As String, ByVal argStatus As Entity.EnumModule.EnumEnveStatus)
        m_strEnveFilePath = argEnvePath
        m_enumStatus = argStatus
        ' A blank or missing path still builds the object, but only with the status and the Util
        ' helper set.
        If argEnvePath.Trim <> "" AndAlso IO.File.Exists(argEnvePath) Then
            m_EnveDoc = New Xml.XmlDocument()
            ' With no resolver, loading does not fetch any external DTD or entity the file refers
            ' to.
            m_EnveDoc.XmlResolver = Nothing
            m_EnveDoc.Load(argEnvePath)
        End If
        m_Util = New Entity.Util
        ' Util is given this instance's result lists so that any failures it records reach the
        ' caller through the same two lists.
        m_Util.arrNotPassDescs = Me.arrNotPassDescs
        m_Util.arrNotPassItems = Me.arrNotPassItems
    End Sub

    Public Function GetFileReference() As String()
        Dim list As XmlNodeList = m_EnveDoc.GetElementsByTagName("Reference")
        Dim arrList As New ArrayList
        For i As Integer = 0 To list.Count - 1
            Dim curNode As XmlNode = list.Item(i)
            ' Every Reference element must carry a URI attribute. A value such as "#obj1" points
            ' inside the document and is skipped, while "a.pdf" is kept as an external file
            ' reference.
            Dim uri As String = curNode.Attributes("URI").Value.ToString
            If uri.StartsWith("#") = False Then
                arrList.Add(curNode.OuterXml)
            End If
        Next
        ' When nothing was collected the bound is -1, which gives an empty array rather than
        ' Nothing.
        Dim arrRef(arrList.Count - 1) As String
        For i As Integer = 0 To arrList.Count - 1
            arrRef(i) = arrList(i)
        Next
        Return arrRef
    End Function

    Public Function IsEnveFile(ByVal argEnvePath As String) As Boolean
        Dim status As Boolean = True
        ' The extension test ignores case, so "a.xml" and "A.XML" both pass on to the content
        ' check.
        If argEnvePath.ToUpper.EndsWith(".XML") = False Then
            Return False
        End If
        Dim xmlDoc As New Xml.XmlDocument
        xmlDoc.XmlResolver = Nothing
        Try
            xmlDoc.Load(argEnvePath)
            If xmlDoc.DocumentElement.Name = "電子封裝檔" Then
                status = True
            Else
                status = False
            End If
        Catch ex As Exception
            ' A file that cannot be parsed shows a message box and then counts as not being an
            ' envelope.
            MsgBox("function IsEnveFile occur exception:" & ex.Message)
            status = False
        End Try
        Return status
    End Function

    Private Function GetConfig(ByVal argKey As String) As String
        ' A key that is absent from appSettings comes back as an empty string, which the callers
        ' treat as "not configured".
        Dim tmp = System.Configuration.ConfigurationSettings.AppSettings.Item(argKey)
        If tmp Is Nothing Then
            Return ""
        Else
            Return tmp.ToString
        End If
    End Function

    Private Function IsValidSchema() As Boolean

        Dim dtdFolder As String = Application.StartupPath & "\DTDS"
        Dim enveWait_Add As String = GetConfig("ENVE_WAITADD")
        Dim enveWait_Sign As String = GetConfig("ENVE_WAITSIGN")
        Dim enve_full As String = GetConfig("ENVE_FULL")
        Dim notSignList As String = GetConfig("ENVE_NOT_SIGN_TXNAME_LIST")
        Dim cfgErr As String = ""
        ' Each empty setting adds its key name to cfgErr, so with ENVE_FULL and ENVE_WAITSIGN both
        ' missing, a single exception names both keys.
        If dtdFolder = "" Then cfgErr &= " DTDPath"
        If enveWait_Add = "" Then cfgErr &= " ENVE_WAITADD"
        If enveWait_Sign = "" Then cfgErr &= " ENVE_WAITSIGN"
        If enve_full = "" Then cfgErr &= " ENVE_FULL"
        If notSignList = "" Then cfgErr &= " ENVE_NOT_SIGN_TXNAME_LIST"

        If cfgErr <> "" Then
            Throw New Exception("Config " & cfgErr & "未正確設定")
        End If

        Dim DTDPath As String = dtdFolder
        If DTDPath.EndsWith("\") = False Then
            DTDPath &= "\"
        End If
        ' The status picks the DTD file name. A status outside these three leaves DTDPath as the
        ' bare DTDS folder.
        If m_enumStatus = Entity.EnumModule.EnumEnveStatus.ENVE_WAITADD Then
            DTDPath &= enveWait_Add
        End If
        If m_enumStatus = Entity.EnumModule.EnumEnveStatus.ENVE_WAITSIGN Then
            DTDPath &= enveWait_Sign
        End If
        If m_enumStatus = Entity.EnumModule.EnumEnveStatus.ENVE_FULL Then
            DTDPath &= enve_full
        End If

        Dim docTp As Xml.XmlDocumentType = m_EnveDoc.CreateDocumentType("電子封裝檔", Nothing, DTDPath, Nothing)

        ' The substring keeps the leading backslash. For C:\in\a.xml this gives
        ' <startup>\TEMP\\a.xml.XML, and a path with no backslash makes Substring(-1) throw.
        Dim strTempDoc As String = Application.StartupPath & "\TEMP\" & m_strEnveFilePath.Substring(m_strEnveFilePath.LastIndexOf("\")) & ".XML"
        ' Any existing DOCTYPE is swapped for the chosen DTD. This change stays in m_EnveDoc after
        ' the method returns.
        If Not m_EnveDoc.DocumentType Is Nothing Then
            m_EnveDoc.RemoveChild(m_EnveDoc.DocumentType)
        End If
        m_EnveDoc.InsertBefore(docTp, m_EnveDoc.DocumentElement)
        ' The document is written to disk so that the validating reader parses it together with
        ' the inserted DOCTYPE.
        m_EnveDoc.Save(strTempDoc)

        Dim tr As Xml.XmlTextReader = New Xml.XmlTextReader(strTempDoc)
        Dim vr As Xml.XmlValidatingReader = New Xml.XmlValidatingReader(tr)
        vr.ValidationType = ValidationType.DTD
        ' With a handler attached, validation errors raise events instead of exceptions, so
        ' reading continues and every error is collected.
        AddHandler vr.ValidationEventHandler, AddressOf ValidationHandler

        Try
            ' Reading through to the end is what drives DTD validation of each node.
            Do While vr.Read
                '該accept空白，但在validation中會判定不合法的部分例外處理
                '<項目不可以含有文字或空白字元。內容模型為空白。>  -- 原本不允許String卻有換行字元
                '不寫在此
            Loop
        Finally
            ' The readers are closed first because the temp file cannot be deleted while they
            ' still hold it open.
            vr.Close()
            tr.Close()
            IO.File.Delete(strTempDoc)
        End Try
        ' 決定要檢驗哪一些節點是否有數位簽章
        If Me.GetEnveFileType = Entity.EnumModule.EnumEnveFileType.EnveElecFile Then
            Dim nodeListObject As Xml.XmlNodeList = m_EnveDoc.GetElementsByTagName("簽核點定義")
            For i As Integer = 0 To nodeListObject.Count - 1
                '// Object 節點下的子節點
                Dim objectNode As Xml.XmlNode = Nothing
                ' If several children are named OBJECT in any case, the last one wins. If none is
                ' found, objectNode stays Nothing.
                For j As Integer = 0 To nodeListObject(i).ChildNodes.Count - 1
                    If nodeListObject(i).ChildNodes(j).Name.ToUpper = "OBJECT" Then
                        objectNode = nodeListObject(i).ChildNodes(j)
                    End If
                Next
                ' --- 節點下的"異動別"，沒有簽章則順次往下檢查，下一個簽核點
                ' --- 決定要檢驗哪一些節點是否有數位簽章
                Dim modifidType As String = m_Util.GetSubNodeWithName(m_Util.GetSubNodeWithName(objectNode, "異動資訊"), "異動別").InnerText
                Dim signNode As Xml.XmlNode = m_Util.GetSubNodeWithName(nodeListObject(i), "Signature")
                Dim timeNode As Xml.XmlNode = m_Util.GetSubNodeWithName(nodeListObject(i), "簽章時戳")

                If signNode Is Nothing Then
                    arrNotPassItems.Add("簽章資訊不足")
                    arrNotPassDescs.Add("Signature節點不存在")
                ElseIf (m_Util.GetSubNodeWithName(signNode, "SignatureValue") Is Nothing) Then
                    arrNotPassItems.Add("簽章資訊不足")
                    arrNotPassDescs.Add("Signature節點下未有SignatureValue")
                End If

            Next
        End If

        ' The count includes failures from the DTD handler, from these signature checks and from
        ' any earlier call.
        If arrNotPassItems.Count = 0 Then
            Return True
        Else
            Return False
        End If


    End Function

    Private Sub ValidationHandler(ByVal sender As Object, ByVal args As Xml.Schema.ValidationEventArgs)
        ' Whitespace in an empty content model is reported in Chinese or English depending on the
        ' runtime language, so both wordings are ignored, as is an undeclared xmlns attribute.
        If args.Message.StartsWith("項目不可以含有文字或空白字元。內容模型為空白。") Or args.Message.StartsWith("項目不可以包含空白。內容模型為空白。") Then
            Exit Sub
        ElseIf args.Message.StartsWith("The element cannot contain text or white space.") Then
            Exit Sub
        ElseIf args.Message.StartsWith("'xmlns' 屬性未宣告") Then
            Exit Sub
        Else
            ' Any other validation message is recorded as a format error, with the reader's
            ' message as its description.
            arrNotPassItems.Add("封裝檔格式有誤")
            arrNotPassDescs.Add(args.Message)
        End If
    End Sub

    Private Function GetEnveFileType() As Entity.EnumModule.EnumEnveFileType
        If m_EnveDoc Is Nothing Then
            Throw New Exception("尚未指定封裝檔路徑")
        End If
        ' Only the first 封裝檔資訊 element is read. A document without one throws, naming the file
        ' path.
        Dim list As XmlNodeList = m_EnveDoc.GetElementsByTagName("封裝檔資訊")
        If list.Count = 0 Then
            Throw New Exception("封裝檔[" & m_strEnveFilePath & "]格式有誤")
        End If
        If list(0).InnerText = "電子檔案" Then
            Return Entity.EnumModule.EnumEnveFileType.EnveElecFile
        ElseIf list(0).InnerText = "電子影音檔案" Then
            ' Only the two image/audio-video values map to EnveElecPhoto, and any other text falls
            ' through to EnveElecFile.
            Return Entity.EnumModule.EnumEnveFileType.EnveElecPhoto
        ElseIf list(0).InnerText = "正版電子檔" Then
            Return Entity.EnumModule.EnumEnveFileType.EnveElecFile
        ElseIf list(0).InnerText = "正版影像檔" Then
            Return Entity.EnumModule.EnumEnveFileType.EnveElecPhoto
        End If
        '其餘封裝檔內容一律視為電子檔案，故將其設為內定值
        Return Entity.EnumModule.EnumEnveFileType.EnveElecFile
    End Function

    Private Function IsValidElecFile() As Boolean
        Dim list As XmlNodeList = m_EnveDoc.GetElementsByTagName("Reference")
        For i As Integer = 0 To list.Count - 1
            ' ValidRef returns Nothing for a reference that passes, or a pair of file name and
            ' reason. The pair becomes an "外部檔案[name]" item.
            Dim arrStr() As String = m_Util.ValidRef(list(i), m_strEnveFilePath)
            If arrStr Is Nothing = False Then
                arrNotPassItems.Add("外部檔案[" & arrStr(0) & "]")
                arrNotPassDescs.Add(arrStr(1))
            End If
        Next

        '檢查Signature
        Dim signList As Xml.XmlNodeList = m_EnveDoc.GetElementsByTagName("Signature")
        For i As Integer = 0 To signList.Count - 1
            ' Any return value of ValidSig is not read here. The outcome below depends only on
            ' what ends up in the shared lists.
            m_Util.ValidSig(signList.Item(i))
        Next

        If arrNotPassItems.Count <> 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Function IsValidElecPhoto() As Boolean
        Dim list As XmlNodeList = m_EnveDoc.GetElementsByTagName("Reference")
        For i As Integer = 0 To list.Count - 1
            ' Same reference and signature checks as IsValidElecFile, with the result again
            ' decided only by the shared lists.
            Dim arrStr() As String = m_Util.ValidRef(list(i), m_strEnveFilePath)
            If arrStr Is Nothing = False Then
                arrNotPassItems.Add("外部檔案[" & arrStr(0) & "]")
                arrNotPassDescs.Add(arrStr(1))
            End If
        Next

        '檢查Signature
        Dim signList As Xml.XmlNodeList = m_EnveDoc.GetElementsByTagName("Signature")
        For i As Integer = 0 To signList.Count - 1
            m_Util.ValidSig(signList.Item(i))
        Next

        If arrNotPassItems.Count <> 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function IsEncrypted() As Boolean
        ' A single EncryptedKey element anywhere in the document is enough to report the envelope
        ' as encrypted.
        Dim xNodeEncrypted As Xml.XmlNodeList = m_EnveDoc.GetElementsByTagName("EncryptedKey")
        If xNodeEncrypted.Count <> 0 Then
            Return True
        Else
            Return False
        End If

    End Function



End Class
