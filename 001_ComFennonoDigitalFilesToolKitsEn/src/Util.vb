Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Xml
Imports System.Text
Imports System.Security.Cryptography.X509Certificates
Imports System.IO
Imports System.Security.Cryptography.Pkcs

Public Class Util
    ''' <summary>
    ''' ValidSig fills this list and arrNotPassDescs together, one entry each per failure, so index
    ''' i in both lists describes the same failure. Neither list is cleared by this class, so
    ''' entries pile up across calls on the same instance.
    ''' </summary>
    Public arrNotPassItems As New ArrayList '存檢驗不通過的項目
    ''' <summary>
    ''' Holds the message that belongs to the item at the same index in arrNotPassItems.
    ''' </summary>
    Public arrNotPassDescs As New ArrayList '存檢驗不通過的說明

    ''' <summary>
    ''' Parses the string and runs the XmlDsigC14NTransform over it to get the canonical text.
    ''' ValidRef hashes this text with GetStrHash. A parse or transform error returns "", and
    ''' hashing "" then gives a digest mismatch in ValidRef.
    ''' </summary>
    Public Function GetCanonicalXML(ByVal argXML As String) As String
        Dim strOutput As String
        Try
            Dim xmlDoc As New XmlDocument
            ' With no resolver, Load does not fetch external DTDs or entities while parsing.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(argXML)
            Dim xmlDsigC14NTrans As XmlDsigC14NTransform = New XmlDsigC14NTransform
            xmlDsigC14NTrans.LoadInput(xmlDoc)
            Dim outputStream As Stream = DirectCast(xmlDsigC14NTrans.GetOutput(GetType(Stream)), Stream)
            Dim reader As StreamReader = New StreamReader(outputStream)
            strOutput = reader.ReadToEnd()
            ' The canonical form writes a carriage return in text as the reference &#xD;. Every
            ' such reference is removed before returning, so the caller's hash covers the text
            ' without them. The IndexOf test looks for the prefix without the semicolon, while
            ' Replace removes the full reference.
            If strOutput.IndexOf("&#xD") <> -1 Then
                strOutput = strOutput.Replace("&#xD;", "")
            End If
            Return strOutput
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' argAlgo is compared case-insensitively, through ToUpper, against the SHA-1 and SHA-256
    ''' XMLDSIG URIs. The raw file bytes are hashed and the digest is returned as base64, the same
    ''' form as a DigestValue element's text. An unknown URI, a missing file or a read error returns
    ''' "".
    ''' </summary>
    Public Function GetFileHash(ByVal argFilePath As String, ByVal argAlgo As String) As String
        If argAlgo.ToUpper = "HTTP://WWW.W3.ORG/2000/09/XMLDSIG#SHA1" Then
            Try
                Dim sha As New SHA1CryptoServiceProvider
                ' FileShare.ReadWrite lets the file be read even while another process holds it
                ' open for writing.
                Dim fs As New FileStream(argFilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Dim arr As Byte() = sha.ComputeHash(fs)
                fs.Close()
                Return Convert.ToBase64String(arr)
            Catch
                Return ""
            End Try
        ElseIf argAlgo.ToUpper = "HTTP://WWW.W3.ORG/2001/04/XMLDSIG-MORE#SHA256" Then
            Try
                Dim sha As New SHA256CryptoServiceProvider
                Dim fs As New FileStream(argFilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Dim arr As Byte() = sha.ComputeHash(fs)
                fs.Close()
                Return Convert.ToBase64String(arr)
            Catch
                Return ""
            End Try
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Uses the same URI choice as GetFileHash but hashes the UTF-8 bytes of the string. For
    ''' example, any input under the SHA-1 URI gives a 20-byte digest, which is a 28-character
    ''' base64 string; under SHA-256 it gives 32 bytes, which is 44 characters. An unknown URI
    ''' returns "".
    ''' </summary>
    Public Function GetStrHash(ByVal argString As String, ByVal argAlgo As String) As String
        Dim Bytes As Byte()
        If argAlgo.ToUpper = "HTTP://WWW.W3.ORG/2000/09/XMLDSIG#SHA1" Then
            Dim SHA As New SHA1CryptoServiceProvider
            Try
                Dim arr As Byte() = System.Text.Encoding.UTF8.GetBytes(argString)
                Bytes = SHA.ComputeHash(arr)
                Return Convert.ToBase64String(Bytes)
            Catch
                Return ""
            End Try
        ElseIf argAlgo.ToUpper = "HTTP://WWW.W3.ORG/2001/04/XMLDSIG-MORE#SHA256" Then
            Try
                Dim SHA As New SHA256CryptoServiceProvider
                Dim arr As Byte() = System.Text.Encoding.UTF8.GetBytes(argString)
                Bytes = SHA.ComputeHash(arr)
                Return Convert.ToBase64String(Bytes)
            Catch
                Return ""
            End Try
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Returns -1 for more than 200 characters and 0 otherwise, so exactly 200 gives 0. A Nothing
    ''' argument throws on .Length.
    ''' </summary>
    Public Shared Function 是否檔案路徑太長(ByVal argString As String) As Int32
        If argString.Length > 200 Then
            Return -1
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' 是否為封裝檔
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function 是否為封裝檔(ByVal fileName As String) As 封裝檔類型
        '事實上,文件格式存在著XSD文件型來定義內部的細部元素,
        '可是這些元素只需要是在客體端作輸入時,要作輸入檢核時,
        '對於本平台來講,只需要能判斷是哪一種文件時,就可進行
        '上傳的動作了,至於其內部文件型態是不是符合XSD定義的為件
        '就交由接受端作後續的處理了.故不用再利用XSD來檢查文件型式
        '的正確性了.只需作XML文件的附檔檢查就好了.
        是否為封裝檔 = 封裝檔類型.不是封裝檔
        ' The result depends only on the root element's name. Any root that matches no case keeps
        ' the default 不是封裝檔 set above. ToUpper changes only Latin letters, so a root named
        ' "rowset" also matches ROWSET, while the Chinese names must match exactly.
        Try
            Dim doc As New XmlDocument
            doc.XmlResolver = Nothing
            Dim sr As New StreamReader(fileName, True)
            ' Peek makes the reader read the first bytes, so CurrentEncoding shows any detected
            ' byte order mark. The reader is closed before doc.Load opens the same file again.
            sr.Peek()
            Dim encodingName As String = sr.CurrentEncoding.HeaderName
            sr.Close()
            doc.Load(fileName)
            Select Case doc.DocumentElement.Name.ToUpper()
                Case "電子封裝檔", "線上簽核"
                    是否為封裝檔 = 封裝檔類型.電子檔案封裝檔
                Case "媒體封裝檔"
                    是否為封裝檔 = 封裝檔類型.電子媒體封裝檔格式
                Case "移轉封裝檔"
                    是否為封裝檔 = 封裝檔類型.移轉交電子媒體封裝檔格式
                ' The three assignments run in order, and the last one is what gets returned. A
                ' ROWSET root therefore yields 封裝檔類型.檔案目錄彙送格式.
                Case "ROWSET"
                    是否為封裝檔 = 封裝檔類型.公文檔案管理傳輸格式   'ROWSET 判斷為公文傳輸檔 切檔檢查
                    是否為封裝檔 = 封裝檔類型.電子檔案詮釋資料格式  'ROWSET 判斷為電子檔案詮釋資料傳 切檔檢查
                    是否為封裝檔 = 封裝檔類型.檔案目錄彙送格式  'ROWSET 判斷為檔案目錄彙送格式 切檔檢查
                Case "檔案分類"
                    是否為封裝檔 = 封裝檔類型.分類表彙送格式
                Case Else
            End Select
        Catch ex As Exception
            ' Only errors whose message text matches one of these strings set 無法判斷; any other
            ' exception leaves 不是封裝檔. Because the test is on message text, it works only when the
            ' runtime produces its messages in this language.
            If ex.Message.StartsWith("指定編碼中有無效字元") Or ex.Message.StartsWith("'?' 字元、十六進位值 0x3F，無法包含在名稱中") Or ex.Message.StartsWith("必須是外部 ID、'[' 或 '>'") Or ex.Message.Contains("是無效的字元") Then
                是否為封裝檔 = 封裝檔類型.無法判斷
                Console.WriteLine(ex.Message)
            End If
        End Try
        ' Runs after the XML check and takes priority over it. A non-Nothing entry for this path
        ' in XMLFile.mediaEnveFiles forces 電子檔案封裝檔, even when the file could not be parsed.
        If XMLFile.mediaEnveFiles IsNot Nothing AndAlso XMLFile.mediaEnveFiles(fileName) IsNot Nothing Then
            是否為封裝檔 = 封裝檔類型.電子檔案封裝檔
        End If
    End Function
    ''' <summary>
    ''' 是否為附件三封裝檔
    ''' </summary>
    ''' <param name="fileName">檔案路徑名稱</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function 是否為附件三封裝檔(ByVal fileName As String) As Boolean
        ' Returns True only for a root named 電子封裝檔. Unlike 是否為封裝檔, a 線上簽核 root gives False here.
        ' Exit Try skips the False assignment below it, and any load error gives False.
        Try
            Dim doc As New XmlDocument
            doc.XmlResolver = Nothing
            doc.Load(fileName)
            Select Case doc.DocumentElement.Name.ToUpper()
                Case "電子封裝檔"
                    是否為附件三封裝檔 = True
                    Exit Try
            End Select
            是否為附件三封裝檔 = False
        Catch ex As Exception
            是否為附件三封裝檔 = False
        End Try
    End Function

    ''' <summary>
    ''' 由檔案路徑取得收發文號
    ''' </summary>
    ''' <param name="fileName">檔案路徑和名稱</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetDocNo(ByVal fileName As String) As String
        ' Searches the whole document at any depth and takes the first 收文字號 element. If that
        ' element is missing or its text is empty, the first 發文字號 is used instead. If both are
        ' missing, or the load fails, the result is "".
        Try
            Dim mDoc As New XmlDocument
            mDoc.XmlResolver = Nothing
            mDoc.Load(fileName)
            Dim xmlNodeList = mDoc.GetElementsByTagName("收文字號")
            If xmlNodeList.Count > 0 Then
                GetDocNo = xmlNodeList.Item(0).InnerText
            Else
                GetDocNo = ""
            End If
            If GetDocNo = "" Then
                xmlNodeList = mDoc.GetElementsByTagName("發文字號")
                If xmlNodeList.Count > 0 Then
                    GetDocNo = xmlNodeList.Item(0).InnerText
                Else
                    GetDocNo = ""
                End If
            End If
        Catch ex As Exception
            GetDocNo = ""
        End Try
    End Function

    ''' <summary>
    ''' 由檔案路徑取得文件產生日期
    ''' </summary>
    ''' <param name="fileName">檔案路徑和名稱</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetCreateDate(ByVal fileName As String) As String
        Try
            Dim mDoc As New XmlDocument
            mDoc.XmlResolver = Nothing
            mDoc.Load(fileName)
            Dim xmlNodeList As XmlNodeList
            If mDoc.DocumentType IsNot Nothing AndAlso mDoc.DocumentType.Name = "電子封裝檔" Then
                xmlNodeList = mDoc.GetElementsByTagName("文件產生日期")
            Else
                xmlNodeList = mDoc.GetElementsByTagName("文件產生日期")
            End If
            If xmlNodeList.Count > 0 Then
                Dim strDateStr As String = xmlNodeList.Item(0).InnerText
                ' Values of up to 7 characters are left-padded with zeros to 7. For example,
                ' "980101" becomes "0980101", and an empty element becomes "0000000" rather than
                ' 其他. Longer values return only a 3-digit year, not the full 7-character form.
                If strDateStr.Length <= 7 Then
                    Return strDateStr.PadLeft(7, "0"c)
                Else
                    '如果像西元日期一樣攜帶年月日時分秒，就先轉為西元，才年度運算，最後再轉為民國三碼年度。
                    Try
                        ' Example: "2009-03-15 14:30" gives CE year 2009, and 2009 − 1911 = 98,
                        ' which is returned as "098". If DateTime.Parse fails (it follows the
                        ' current culture), nothing is assigned and the return value stays
                        ' Nothing. The test at the end treats Nothing as equal to "", so it turns
                        ' that into 其他.
                        Dim ceYear As Integer = DateTime.Parse(strDateStr).Year
                        Dim minguoeYear As Integer = ceYear - 1911
                        Return minguoeYear.ToString.PadLeft(3, "0"c)
                    Catch ex As Exception
                    End Try
                End If

            Else
                ' A document without any 文件產生日期 element gives 其他, the same as a load error.
                GetCreateDate = "其他"
            End If
        Catch ex As Exception
            GetCreateDate = "其他"
        End Try
        If GetCreateDate = "" Then
            GetCreateDate = "其他"
        End If
    End Function

    ''' <summary>
    ''' 由檔案路徑取得保存年限
    ''' </summary>
    ''' <param name="fileName">檔案路徑和名稱</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetKeepYear(ByVal fileName As String) As String
        ' 調整後之保存年限 takes priority over 保存年限. The text goes through CInt and is formatted with at
        ' least two digits: "5" gives "05" and "100" stays "100". When neither element exists the
        ' result is 其他. Non-numeric text makes CInt throw, so the result is "", not 其他.
        Try
            Dim mDoc As New XmlDocument
            mDoc.XmlResolver = Nothing
            mDoc.Load(fileName)
            Dim xmlNodeList = mDoc.GetElementsByTagName("調整後之保存年限")
            If xmlNodeList.Count > 0 Then
                GetKeepYear = CInt(xmlNodeList.Item(0).InnerText).ToString("00")
            Else
                xmlNodeList = mDoc.GetElementsByTagName("保存年限")
                If xmlNodeList.Count > 0 Then
                    GetKeepYear = CInt(xmlNodeList.Item(0).InnerText).ToString("00")
                Else
                    GetKeepYear = "其他"
                End If
            End If

        Catch ex As Exception
            GetKeepYear = ""
        End Try
    End Function

    ''' <summary>
    ''' 由檔案路徑取得案由
    ''' </summary>
    ''' <param name="fileName">檔案路徑和名稱</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetTitle(ByVal fileName As String) As String
        ' Each of these single-field readers loads and parses the whole file again. Reading
        ' several fields from one file parses it once per call. Each returns "" when the element
        ' is missing or the load fails.
        Try
            Dim mDoc As New XmlDocument
            mDoc.XmlResolver = Nothing
            mDoc.Load(fileName)
            Dim xmlNodeList = mDoc.GetElementsByTagName("案由")
            If xmlNodeList.Count > 0 Then
                GetTitle = xmlNodeList.Item(0).InnerText
            Else
                GetTitle = ""
            End If
        Catch ex As Exception
            GetTitle = ""
        End Try
    End Function

    ''' <summary>
    ''' 由檔案路徑取得案名
    ''' </summary>
    ''' <param name="fileName">檔案路徑和名稱</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetDocName(ByVal fileName As String) As String
        ' Returns the text of the first 案名 element anywhere in the document.
        Try
            Dim mDoc As New XmlDocument
            mDoc.XmlResolver = Nothing
            mDoc.Load(fileName)
            Dim xmlNodeList = mDoc.GetElementsByTagName("案名")
            If xmlNodeList.Count > 0 Then
                GetDocName = xmlNodeList.Item(0).InnerText
            Else
                GetDocName = ""
            End If
        Catch ex As Exception
            GetDocName = ""
        End Try
    End Function

    ''' <summary>
    ''' 由檔案路徑取得年度號
    ''' </summary>
    ''' <param name="fileName">檔案路徑和名稱</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetYear(ByVal fileName As String) As String
        ' Returns the first 年度號 element's text as written, with no padding or numeric conversion.
        Try
            Dim mDoc As New XmlDocument
            mDoc.XmlResolver = Nothing
            mDoc.Load(fileName)
            Dim xmlNodeList = mDoc.GetElementsByTagName("年度號")
            If xmlNodeList.Count > 0 Then
                GetYear = xmlNodeList.Item(0).InnerText
            Else
                GetYear = ""
            End If
        Catch ex As Exception
            GetYear = ""
        End Try
    End Function

    ''' <summary>
    ''' 由檔案路徑取得分類號
    ''' </summary>
    ''' <param name="fileName">檔案路徑和名稱</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetClass(ByVal fileName As String) As String
        ' Returns the first 分類號 element's text as written.
        Try
            Dim mDoc As New XmlDocument
            mDoc.XmlResolver = Nothing
            mDoc.Load(fileName)
            Dim xmlNodeList = mDoc.GetElementsByTagName("分類號")
            If xmlNodeList.Count > 0 Then
                GetClass = xmlNodeList.Item(0).InnerText
            Else
                GetClass = ""
            End If
        Catch ex As Exception
            GetClass = ""
        End Try
    End Function

    ''' <summary>
    ''' 由檔案路徑取得卷次
    ''' </summary>
    ''' <param name="fileName">檔案路徑和名稱</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFileNo(ByVal fileName As String) As String
        ' Joins 年度號, 分類號, 案次號, 卷次號 and 目次號 with "-". A missing part leaves its slot empty but
        ' keeps its separator, so a loaded file always yields four dashes. For example, 098, 0101,
        ' no 案次號, 1 and 3 give "098-0101--1-3", and a file with none of them gives "----". A load
        ' error gives "".
        Try
            Dim mDoc As New XmlDocument
            mDoc.XmlResolver = Nothing
            mDoc.Load(fileName)
            Dim xmlNodeList = mDoc.GetElementsByTagName("年度號")
            If xmlNodeList.Count > 0 Then
                GetFileNo = xmlNodeList.Item(0).InnerText
            Else
                GetFileNo = ""
            End If
            xmlNodeList = mDoc.GetElementsByTagName("分類號")
            If xmlNodeList.Count > 0 Then
                GetFileNo = GetFileNo & "-" & xmlNodeList.Item(0).InnerText
            Else
                GetFileNo = GetFileNo & "-"
            End If
            xmlNodeList = mDoc.GetElementsByTagName("案次號")
            If xmlNodeList.Count > 0 Then
                GetFileNo = GetFileNo & "-" & xmlNodeList.Item(0).InnerText
            Else
                GetFileNo = GetFileNo & "-"
            End If
            xmlNodeList = mDoc.GetElementsByTagName("卷次號")
            If xmlNodeList.Count > 0 Then
                GetFileNo = GetFileNo & "-" & xmlNodeList.Item(0).InnerText
            Else
                GetFileNo = GetFileNo & "-"
            End If
            xmlNodeList = mDoc.GetElementsByTagName("目次號")
            If xmlNodeList.Count > 0 Then
                GetFileNo = GetFileNo & "-" & xmlNodeList.Item(0).InnerText
            Else
                GetFileNo = GetFileNo & "-"
            End If
        Catch ex As Exception
            GetFileNo = ""
        End Try
    End Function
    ''' <summary>
    ''' The checks run in this order. First, the first 封裝檔資訊 text being exactly 電子檔案 gives
    ''' EnveElecFile. Next, the first 檔案類別 element's 代碼 attribute: "2" gives EnveElecFile and "1"
    ''' gives EnveElecPhoto. Last, the 封裝檔資訊 text: 正版電子檔 or any other text gives EnveElecFile, and
    ''' 正版影像檔 gives EnveElecPhoto. So a 代碼 of 2 wins over a later 正版影像檔.
    ''' </summary>
    Public Shared Function GetEnveFileType(ByVal fileName As String) As EnumModule.EnumEnveFileType
        Try
            Dim doc As New XmlDocument
            doc.XmlResolver = Nothing
            doc.Load(fileName)
            Dim xmlNodeList As XmlNodeList = doc.GetElementsByTagName("封裝檔資訊")      '封裝檔資訊
            If xmlNodeList.Count > 0 Then
                If xmlNodeList.Item(0).InnerText.Equals("電子檔案") Then
                    GetEnveFileType = EnumModule.EnumEnveFileType.EnveElecFile          '電子檔案
                    Exit Try
                End If
            End If
            xmlNodeList = doc.GetElementsByTagName("檔案類別")              '電子檔案類型
            If xmlNodeList.Count > 0 Then
                ' A 檔案類別 element without a 代碼 attribute throws NullReferenceException here. The
                ' Catch turns that into EnveElecFile.
                If xmlNodeList(0).Attributes("代碼").Value = "2" Then
                    GetEnveFileType = EnumModule.EnumEnveFileType.EnveElecFile '電子檔案
                    Exit Try
                ElseIf xmlNodeList(0).Attributes("代碼").Value = "1" Then
                    GetEnveFileType = EnumModule.EnumEnveFileType.EnveElecPhoto '電子檔案影像檔
                    Exit Try
                End If
            End If
            xmlNodeList = doc.GetElementsByTagName("封裝檔資訊")      '封裝檔資訊
            ' This exception is caught by the method's own Catch, so the caller gets EnveElecFile
            ' and never sees the message.
            If xmlNodeList.Count = 0 Then Throw New Exception("封裝檔[" + fileName + "]格式有誤")
            If xmlNodeList(0).InnerText = "正版電子檔" Then
                GetEnveFileType = EnumModule.EnumEnveFileType.EnveElecFile '電子檔案
                Exit Try
            ElseIf xmlNodeList(0).InnerText = "正版影像檔" Then
                GetEnveFileType = EnumModule.EnumEnveFileType.EnveElecPhoto '電子檔案影像檔
                Exit Try
            Else
                GetEnveFileType = EnumModule.EnumEnveFileType.EnveElecFile '電子檔案
            End If
        Catch ex As Exception
            GetEnveFileType = EnumModule.EnumEnveFileType.EnveElecFile '電子檔案
        End Try
    End Function

    ''' <summary>
    ''' The text 電子檔案 gives EnveElecFile, and any other 封裝檔資訊 text gives EnveElecPhoto. When no
    ''' 封裝檔資訊 element exists, nothing is assigned and the enum's default value is returned.
    ''' </summary>
    Public Shared Function GetEnveFormatType(ByVal fileName As String) As EnumModule.EnumEnveFormatType
        Try
            Dim doc As New XmlDocument
            doc.XmlResolver = Nothing
            doc.Load(fileName)
            Dim xmlNodeList As XmlNodeList = doc.GetElementsByTagName("封裝檔資訊")      '封裝檔資訊
            If xmlNodeList.Count > 0 Then
                If xmlNodeList.Item(0).InnerText.Equals("電子檔案") Then
                    GetEnveFormatType = EnumModule.EnumEnveFormatType.EnveElecFile          '電子檔案
                Else
                    GetEnveFormatType = EnumModule.EnumEnveFormatType.EnveElecPhoto '電子檔案影像檔
                End If
            End If
        Catch ex As Exception
            GetEnveFormatType = EnumModule.EnumEnveFormatType.EnveElecFile '電子檔案
        End Try
    End Function


    ''' <summary>
    ''' Expects a string of at least 11 characters: a 3-digit year offset by 1911, then month, day,
    ''' hour and minute, 2 digits each. For example, "09803151430" becomes "2009/03/15 14:30".
    ''' Characters after the eleventh are ignored. A shorter string throws
    ''' ArgumentOutOfRangeException, and a non-numeric year throws FormatException.
    ''' </summary>
    Public Shared Function 解析時間(ByVal s As String) As DateTime
        Dim dateText As String = String.Format("{0}/{1}/{2} {3}:{4}", _
                                               Integer.Parse(s.Substring(0, 3)) + 1911, _
                                               s.Substring(3, 2), _
                                               s.Substring(5, 2), _
                                               s.Substring(7, 2), _
                                               s.Substring(9, 2))
        Return DateTime.Parse(dateText)
    End Function


    ''' <summary>
    ''' Builds text of the form "角色 姓名 於 &lt;date&gt;&lt;time&gt;".
    ''' </summary>
    Public Shared Function getTrackInformation(ByVal 簽核物件節點 As System.Xml.XmlNode) As String
        Dim result As String = ""
        '加上簽核人員資訊
        Try

            ' Role and name come from 異動資訊/簽核人員 under an ancestor element named Object. If any of
            ' these nodes is missing, the exception is swallowed and result stays "", so the text
            ' begins with " 於 ".
            result = 簽核物件節點.SelectSingleNode("ancestor::Object").SelectSingleNode("異動資訊/簽核人員/角色").InnerText + " " + 簽核物件節點.SelectSingleNode("ancestor::Object").SelectSingleNode("異動資訊/簽核人員/姓名").InnerText
        Catch ex As Exception

        End Try
        result = result + " 於 "
        '加上簽核點資訊
        Dim strDate As String = ""
        Try
            ' A missing 產生時間 attribute throws on .Value, which leaves strDate empty and leads to
            ' 時間遺失.
            strDate = 簽核物件節點.SelectSingleNode("./@產生時間").Value
        Catch ex As Exception
        End Try
        If strDate <> "" Then
            ' An attribute that is present but malformed makes 解析時間 throw, and nothing here
            ' catches it. ToShortDateString and ToShortTimeString follow the current culture and
            ' are joined with no separator.
            Dim dt As DateTime = 解析時間(strDate)
            strDate = dt.ToShortDateString + dt.ToShortTimeString
        Else
            strDate = "時間遺失"
        End If
        result = result + strDate
        Return result
    End Function

    '驗簽署,將會傳入XmlNode對象,為簽署資訊節點,
    '必須為Signature型態的Node
    Public Function ValidSig(ByVal argNode As XmlNode) As Boolean
        ' ChildNodes counts every child node, not only elements. Fewer than three logs a failure
        ' and returns False without parsing anything.
        If argNode.ChildNodes.Count < 3 Then
            arrNotPassItems.Add("簽核點簽章")
            arrNotPassDescs.Add("驗章未通過")
            Return False
        End If
        ' Nodes are found with GetSubNodeWithName, which matches the first direct child only. A
        ' missing SignedInfo, KeyInfo, X509Data or Algorithm attribute raises
        ' NullReferenceException, which reaches the caller through the Catch below. The two
        ' algorithm checks only add list entries; the Boolean returned is the RSA verification
        ' result alone.
        Try
            '解析NODE
            Dim srcNode As XmlNode = GetSubNodeWithName(argNode, "SignedInfo")
            Dim srcCNode As XmlNode = GetSubNodeWithName(srcNode, "CanonicalizationMethod")
            Dim srcSNode As XmlNode = GetSubNodeWithName(srcNode, "SignatureMethod")
            Dim keyNode As XmlNode = GetSubNodeWithName(argNode, "KeyInfo")
            Dim certNode As XmlNode = GetSubNodeWithName(keyNode, "X509Data")
            Dim certContNode As XmlNode = GetSubNodeWithName(certNode, "X509Certificate")

            'SignedInfo
            Dim osrc As String = srcNode.OuterXml
            '指定的Canonical演算法
            Dim sCang As String = srcCNode.Attributes("Algorithm").Value.ToString()
            Dim sSig As String = GetSubNodeWithName(argNode, "SignatureValue").InnerText
            Dim sCert As String = certContNode.InnerText
            Dim sSan As String = srcSNode.Attributes("Algorithm").Value.ToString()

            '檢查canonical演算法與加簽演算法
            If sCang.ToUpper <> "HTTP://WWW.W3.ORG/TR/2001/REC-XML-C14N-20010315" Then
                arrNotPassItems.Add("簽核點簽章")
                arrNotPassDescs.Add("驗章未通過-封裝檔指定之正規化演算法為不正確")
            End If
            If sSan.ToUpper <> "HTTP://WWW.W3.ORG/2000/09/XMLDSIG#RSA-SHA1" Then
                arrNotPassItems.Add("簽核點簽章")
                arrNotPassDescs.Add("驗章未通過-封裝檔指定之加簽演算法不正確")
            End If

            ' The SignedInfo OuterXml is parsed again as its own document and canonicalized. The
            ' signed hash is then taken over that canonical text, not over the raw string.
            Dim doc As New XmlDocument
            doc.XmlResolver = Nothing
            doc.LoadXml(osrc)
            Dim xmlDsigC14NTrans As XmlDsigC14NTransform = New XmlDsigC14NTransform
            xmlDsigC14NTrans.LoadInput(doc)

            Dim outputStream As Stream = DirectCast(xmlDsigC14NTrans.GetOutput(GetType(Stream)), Stream)
            Dim reader As StreamReader = New StreamReader(outputStream)
            Dim OriginalContent As String = reader.ReadToEnd()
            osrc = OriginalContent

            ' The SHA-1 digest of the UTF-8 canonical SignedInfo is what VerifyHash checks against
            ' the base64-decoded SignatureValue, using the certificate's RSA public key.
            Dim SHA As New SHA1Managed
            '取出憑證
            Dim rawCert As Byte() = Convert.FromBase64CharArray(sCert.ToCharArray, 0, sCert.Length)
            '取出signature
            Dim rawSig As Byte() = Convert.FromBase64String(sSig)
            '取出original
            Dim rawOrig As Byte() = System.Text.Encoding.UTF8.GetBytes(osrc)
            '算出original的雜湊值
            Dim algOrig As Byte() = SHA.ComputeHash(rawOrig)
            ' The certificate comes from the X509Certificate element's base64 text in the same
            ' Signature. Decoding errors and malformed certificates throw and reach the caller.
            Dim cert1 As New X509Certificate2(rawCert)

            ' This is a process-wide static setting. It affects every RSACryptoServiceProvider
            ' created afterwards, not just this one.
            System.Security.Cryptography.RSACryptoServiceProvider.UseMachineKeyStore = True
            ' A certificate whose public key is not RSA makes this cast throw
            ' InvalidCastException.
            Dim RSACsp As RSACryptoServiceProvider = CType(cert1.PublicKey.Key, RSACryptoServiceProvider)
            '驗章
            Dim sigResult As Boolean = RSACsp.VerifyHash(algOrig, CryptoConfig.MapNameToOID("SHA1"), rawSig)

            ' A failed check adds "驗章未通過" a second time if the <3-child check did not already
            ' return; the lists can hold several entries for one signature.
            If sigResult = False Then
                arrNotPassItems.Add("簽核點簽章")
                arrNotPassDescs.Add("驗章未通過")
            End If

            '檢查下一個節點是否為時戳節點
            Dim sigTimeStampNode As XmlNode = argNode.NextSibling
            If Not sigTimeStampNode Is Nothing AndAlso sigTimeStampNode.Name = "簽章時戳" Then
            End If
            Return sigResult

        Catch ex As Exception
            ' Any exception from parsing, decoding or verification goes to the caller and is not
            ' recorded in arrNotPassItems.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Compares Name case-insensitively. Name includes any namespace prefix, so "ds:SignedInfo"
    ''' does not match "SignedInfo". Only direct children are searched, the first match is returned,
    ''' and no match returns Nothing.
    ''' </summary>
    Public Function GetSubNodeWithName(ByVal argNode As XmlNode, ByVal argName As String) As XmlNode
        Dim sName As String = argName.ToUpper
        Dim i As Integer = 0

        For i = 0 To argNode.ChildNodes.Count - 1
            If argNode.ChildNodes(i).Name.ToUpper = sName Then
                Return argNode.ChildNodes(i)
            End If
        Next
        Return Nothing
    End Function
    '外部參照驗證
    '如果驗證沒有問題就傳回空值
    Public Function ValidRef(ByVal argNode As XmlNode, ByVal m_strEnveFilePath As String) As String()

        '得到子節點DIGEST METHOD
        '得到指定外部檔案雜湊值演算法
        '比對指定Hash是否與MIS雜湊值函數所運算的Hash結果是否相同
        'if ture 傳回null
        'if false 傳回 string(){URI名稱, 說明}
        Dim strUri As String = argNode.Attributes("URI").Value.ToString
        '實體檔案
        If strUri.StartsWith("#") = False Then
            ' A failed check returns a two-element array: the URI first, then the message. The
            ' file path is the text before the last backslash of the envelope path, plus "\" and
            ' the URI. For example, "C:\env\a.xml" with URI "doc\1.pdf" gives "C:\env\doc\1.pdf".
            ' An envelope path with no backslash makes Substring(0, -1) throw, and this branch has
            ' no Try.
            Dim iLast As Integer = m_strEnveFilePath.LastIndexOf("\")
            Dim strEnveFolderPath As String = m_strEnveFilePath.Substring(0, iLast)
            If strEnveFolderPath.EndsWith("\") = False Then
                strEnveFolderPath = strEnveFolderPath & "\"
            End If
            Dim argFilePath As String = strEnveFolderPath & strUri
            '檢查檔案存在
            If File.Exists(argFilePath) = False Then
                Return New String() {strUri, "檔案已不存在"}
            End If

            '檢查hash值是否相同
            '得到子節點DIGEST METHOD
            '得到指定外部檔案雜湊值演算法
            '比對指定Hash是否與MIS雜湊值函數所運算的Hash結果是否相同
            Dim DigestMethodNode As XmlNode = GetSubNodeWithName(argNode, "DigestMethod")
            ' A missing DigestMethod or DigestValue child throws NullReferenceException out of
            ' this method.
            Dim DigestValueNode As XmlNode = GetSubNodeWithName(argNode, "DigestValue")
            Dim sAlgo As String = DigestMethodNode.Attributes("Algorithm").Value.ToString
            Dim sHash As String = DigestValueNode.InnerText
            ' Only the SHA-1 URI is accepted, so GetFileHash is only ever asked for SHA-1 from
            ' here.
            If sAlgo.ToUpper <> "HTTP://WWW.W3.ORG/2000/09/XMLDSIG#SHA1" Then
                Return New String() {strUri, "封裝檔中指定外部檔案雜湊演算法不正確"}
            End If
            Dim hash As String = GetFileHash(argFilePath, sAlgo)

            ' The base64 strings are compared exactly and case-sensitively. Whitespace around the
            ' DigestValue text counts as a mismatch, and so does "" from an unreadable file.
            If hash <> sHash Then
                Return New String() {strUri, "檔案遭竄改,原始雜湊值[" + sHash + "],目前雜湊值[" + hash + "]"}
            End If

            Return Nothing
        Else
            '外部參照檔案在XML內容節點之中
            Try
                strUri = strUri.Substring(1)
                Dim cmdStr = "//*[@Id='" + strUri + "']"
                Dim nl As XmlNodeList = argNode.OwnerDocument.SelectNodes(cmdStr)
                If nl.Count = 1 Then

                    Dim strXML As String = nl(0).OuterXml
                    '得到子節點DIGEST METHOD
                    '得到指定外部檔案雜湊值演算法
                    '比對指定Hash是否與MIS雜湊值函數所運算的Hash結果是否相同
                    Dim DigestMethodNode As XmlNode = GetSubNodeWithName(argNode, "DigestMethod")
                    Dim DigestValueNode As XmlNode = GetSubNodeWithName(argNode, "DigestValue")
                    Dim sAlgo As String = DigestMethodNode.Attributes("Algorithm").Value.ToString
                    If sAlgo.ToUpper <> "HTTP://WWW.W3.ORG/2000/09/XMLDSIG#SHA1" Then
                        Return New String() {strUri, "封裝檔中指定雜湊演算法不正確"}
                    End If
                    ' The referenced element's OuterXml is canonicalized on its own and then
                    ' hashed as UTF-8 text, mirroring how ValidSig handles SignedInfo.
                    strXML = GetCanonicalXML(strXML)
                    Dim hash As String = GetStrHash(strXML, sAlgo)
                    Dim sHash As String = DigestValueNode.InnerText
                    If hash <> sHash Then
                        Dim arr(1) As String
                        Dim strMsgDesc As String = "封裝檔XML內容遭竄改,原始雜湊值[" + sHash + "],目前雜湊值[" + hash + "]"
                        arr(0) = strUri
                        arr(1) = strMsgDesc
                        Return arr
                    End If
                Else
                    Return New String() {strUri, "封裝檔XML內容參照節點不存在或不唯一"}
                End If
                Return Nothing
            Catch ex As Exception
                ' MsgBox shows a modal dialog, so the error array is only returned after the user
                ' dismisses it.
                MsgBox("EnvelopeClass::ValidRef ex:" + ex.Message)
                Return New String() {strUri, "封裝檔XML內容參照驗證發生錯誤:" + ex.Message}
            End Try
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Uses the same path building and existence check as ValidRef but checks no hash. A "#"
    ''' fragment URI always returns Nothing, and a path without a backslash throws the same way.
    ''' </summary>
    Public Function ValidFileRef(ByVal argNode As XmlNode, ByVal m_strEnveFilePath As String) As String()
        Dim strUri As String = argNode.Attributes("URI").Value.ToString
        '實體檔案
        If strUri.StartsWith("#") = False Then
            Dim iLast As Integer = m_strEnveFilePath.LastIndexOf("\")
            Dim strEnveFolderPath As String = m_strEnveFilePath.Substring(0, iLast)
            If strEnveFolderPath.EndsWith("\") = False Then
                strEnveFolderPath = strEnveFolderPath & "\"
            End If
            Dim argFilePath As String = strEnveFolderPath & strUri
            '檢查檔案存在
            If File.Exists(argFilePath) = False Then
                Return New String() {strUri, "檔案已不存在"}
            End If

            Return Nothing
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The caller owns the returned stream and must close it. FileShare.ReadWrite lets writers keep
    ''' the file open.
    ''' </summary>
    Private Shared Function GetFileStream(ByVal pathName As String) As FileStream
        Return New FileStream(pathName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
    End Function

    ''' <summary>
    ''' Returns the text before the last backslash. For example, "C:\a\b.xml" gives "C:\a" and "C:\"
    ''' gives "C:". A path with no backslash, including one using forward slashes, comes back
    ''' unchanged.
    ''' </summary>
    Public Function GetFolderPath(ByVal argFullPath As String) As String '抽取出所在資料夾路徑
        Dim iPos As Integer = argFullPath.LastIndexOf("\")
        If iPos = -1 Then Return argFullPath
        Return argFullPath.Substring(0, iPos)
    End Function
    ''' <summary>
    ''' Returns the text after the last backslash. For example, "C:\a\b.xml" gives "b.xml", and a
    ''' trailing backslash gives "".
    ''' </summary>
    Public Function GetRelativeName(ByVal argFullPath As String) As String  '抽取出相對名稱檔案
        Dim iPos As Integer = argFullPath.LastIndexOf("\")
        If iPos = -1 Then Return argFullPath
        Return argFullPath.Substring(iPos + 1, argFullPath.Length - iPos - 1)
    End Function

    ''' <summary>
    ''' Joins the parts with one backslash at each joint. A leading "\" on a part is dropped when
    ''' the result already ends with one. For example, ("C:\a\", "\b", "c") gives "C:\a\b", then
    ''' "C:\a\b\c". An accumulated result that is blank or whitespace is replaced by the next part.
    ''' An empty part still adds a separator: "C:\a" and "" give "C:\a\". No arguments throws at
    ''' argArr(0).
    ''' </summary>
    Public Function ConcatePath(ByVal ParamArray argArr() As String) As String
        Dim sResultString As String = ""
        sResultString = argArr(0)
        For i = 1 To argArr.Length - 1
            If sResultString.Trim = "" Then
                sResultString = argArr(i)
            ElseIf sResultString.EndsWith("\") = True Then
                If argArr(i).StartsWith("\") Then
                    sResultString = sResultString & argArr(i).Substring(1)
                Else
                    sResultString = sResultString & argArr(i)
                End If
            Else
                If argArr(i).StartsWith("\") Then
                    sResultString = sResultString & argArr(i)
                Else
                    sResultString = sResultString & "\" & argArr(i)
                End If
            End If
        Next
        Return sResultString
    End Function


    ''' <summary>
    ''' Builds the chain with online revocation checks for every element. The whitelist test then
    ''' uses only element 1, the direct issuer of cert; the chain's own status is not part of the
    ''' result.
    ''' </summary>
    Public Shared Function IsCAinWhiteList(ByVal cert As X509Certificate2, ByVal whiteList As List(Of String)) As Boolean
        Try
            Dim chain As New X509Chain
            chain.ChainPolicy.RevocationFlag = X509RevocationFlag.EntireChain
            chain.ChainPolicy.RevocationMode = X509RevocationMode.Online
            chain.ChainPolicy.VerificationFlags = X509VerificationFlags.NoFlag
            chain.Build(cert)

            Dim ca As X509Certificate2
            ' Element 0 is the certificate itself. A self-signed certificate, or one whose issuer
            ' cannot be found, gives a one-element chain and returns False. Thumbprint is hex,
            ' lowercased here, and List.Contains is an exact match, so whitelist entries must be
            ' lowercase hex with no spaces. Any exception, such as a Nothing certificate, returns
            ' False.
            If chain.ChainElements.Count > 1 Then
                ca = chain.ChainElements(1).Certificate
                Return whiteList.Contains(ca.Thumbprint.ToLower)
            Else
                Return False
            End If
        Catch ex As System.Exception
            Return False
        End Try
    End Function
End Class
