' Checks a loaded archive XML document and exposes the findings through read-only properties. Each
' check ORs a flag into the shared _xMLFile驗證結果 bit set and appends human-readable entries to the
' string collections the properties return; nothing here clears either of them, so results build
' up across checks. The schema handler collects format errors, and checkRequestRowValues and
' checkAttributesValues collect empty or over-long fields. removeXML then turns the collected
' missing-field entries into a data-error flag, so it belongs after those checks.
' checkExternalFiles compares referenced files against their recorded digests, checkRules runs
' rule objects, and certStatus caches certificate status lookups.
Imports System.Xml
Imports System.Xml.Schema
Imports System.Security.Cryptography
Imports System.IO
Imports Com.Fennono.Utilities.XmlSignatureUtil
Imports Com.Fennono.DigitalFilesToolKits.Entity.Noun
Imports Com.Fennono.DigitalFilesToolKits.Entity.CertUtil
Imports Com.Fennono.DigitalFilesToolKits.Entity.ComputerAndServerUtil
Imports Com.Fennono.DigitalFilesToolKits.Entity.EnumModule

Partial Public Class XMLFile
    Public ReadOnly Property fileName As String
        Get
            Return _fileName
        End Get
    End Property

    ''' <summary>
    ''' 先用XMLfs.xsd驗證The format of XMLFile.	        				"項目 '媒體封裝檔' 的內容不完整。可能項目清單必須是: '加簽時間'。"
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub xrs_ValidationEventHandler(sender As Object, e As System.Xml.Schema.ValidationEventArgs)
        ' Matching is on the exact localized message text, in both the 項目 and 元素 wordings, for a
        ' missing 加簽時間 under either root element. These messages are dropped only before a fixed
        ' cutoff date. After it they fall through to the Else branch and are recorded like any
        ' other schema event.
        If (e.Exception.Message.Equals("項目 '媒體封裝檔' 的內容不完整。可能項目清單必須是: '加簽時間'。") Or
            e.Exception.Message.Equals("項目 '移轉封裝檔' 的內容不完整。可能項目清單必須是: '加簽時間'。") Or
            e.Exception.Message.Equals("元素 '媒體封裝檔' 的內容不完整。可能元素清單必須是: '加簽時間'。") Or
            e.Exception.Message.Equals("元素 '移轉封裝檔' 的內容不完整。可能元素清單必須是: '加簽時間'。")) And Date.Compare(Date.Now, New Date(2023, 1, 1)) < 0 Then
            ' 20210929 遵照檔案總管電子檔案源起單位撰寫原則第8條第1項，配合Data Entity The format of XMLFile.V1.xsd驗證，產生的格式不正確訊息移除。
        Else
            ' A 加簽時間 that is reported as undeclared is ignored whatever the date.
            If e.Exception.Message.Equals("'加簽時間' 項目未宣告。") Or e.Exception.Message.Equals("'加簽時間' 元素未宣告。") Then
                '未宣告加簽時間的警告訊息移除。
            Else
                ' Every other event is recorded whatever its severity, since e.Severity is not
                ' checked, so warnings also set 格式錯誤. _exs keeps the exception for 格式錯誤項目 to
                ' convert later.
                _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.格式錯誤
                _exs.Add(e.Exception)
            End If
        End If

    End Sub

    ''' <summary>
    ''' 驗證第一個簽章是否有TSA值
    ''' </summary>
    ''' 
    Private Sub checkTSA()

    End Sub
    ''' <summary>
    ''' 驗證日期欄位是否為正常日期格式
    ''' </summary>
    ''' <param name="xd"></param>
    Private Sub checkRequestRowValues(xd As XmlDocument)

        ' checkXml.xml beside the executable drives this whole method; if it is absent, the End If
        ' at the bottom skips every check.
        Dim xmlConfig As String = Application.StartupPath + "\checkXml.xml"

        Dim ReservedName As New List(Of String)

        If File.Exists(xmlConfig) Then

            Dim xmldoc As XmlDocument = New XmlDocument()
            ' With no resolver, DTDs or external entities named in the config file are not fetched
            ' while it loads.
            xmldoc.XmlResolver = Nothing

            xmldoc.Load(xmlConfig)

            ' The config root needs at least two child nodes: the first lists the element names
            ' checked under each 案卷, the second those checked under each 案件. A comment node counts
            ' as a child and would shift them. With fewer than two, the loops below throw outside
            ' any Try.
            Dim xn As XmlNodeList = xmldoc.DocumentElement.ChildNodes

            Dim pks As New List(Of String)
            Dim filePks As New List(Of String)

            For i As Integer = 0 To xn(0).ChildNodes.Count - 1
                pks.Add(xn(0).ChildNodes(i).InnerText) '案卷主鍵
            Next

            For i As Integer = 0 To xn(1).ChildNodes.Count - 1
                filePks.Add(xn(1).ChildNodes(i).InnerText) '案卷下非主鍵
            Next

            '案卷
            Dim files As XmlNodeList
            ' This first pass starts from every 案卷 in the document, at any depth.
            files = xd.SelectNodes("//案卷")

            '*********************************2020.05.15 修改加入逐筆檢查日期格是否正確  START*********************************
            '案件
            Try
                Dim year As String, classNo As String, caseNo As String, volumeNo As String, directoryNo As String, hierarchyCode As String
                Dim xn2 As XmlNodeList
                Dim lastError As Exception

                '案卷
                For i As Integer = 0 To files.Count - 1
                    ' hierarchyCode keys the volume as 年度號=分類號=案次號, for example "110=0101=3". If a
                    ' volume lacks one of these, the exception is caught by the outer Try,
                    ' which ends the volume pass for all remaining volumes.
                    year = files(i).SelectSingleNode(".//年度號").InnerText
                    classNo = files(i).SelectSingleNode(".//分類號").InnerText
                    caseNo = files(i).SelectSingleNode(".//案次號").InnerText
                    hierarchyCode = year & "=" & classNo & "=" & caseNo


                    ' Each configured name is looked up with .// as its first descendant, which
                    ' can sit inside a nested 案件. If it is absent, xnNode is Nothing, the
                    ' NullReferenceException is caught below, and nothing is reported for that
                    ' name.
                    For k As Integer = 0 To pks.Count - 1 '案卷節點內屬性檢核
                        Dim xnNode As XmlNode = files(i).SelectSingleNode(".//" & pks(k))
                        Try

                            ' For 密等 only the first attribute counts, for example <密等
                            ' 代碼="">普通</密等>. That produces the 「代碼」值 entry, and an element with no
                            ' attributes at all produces the 「代碼」屬性 entry.
                            If xnNode.Name = "密等" Then
                                If xnNode.Attributes.Count = 0 Then
                                    _必要欄位未輸入集合.Add("案卷(" & hierarchyCode & ") " & xnNode.Name & "的「代碼」屬性")
                                    _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                Else
                                    ' Only the exact strings "" and " " count as empty, so a value
                                    ' of two spaces passes.
                                    If xnNode.Attributes(0).Value = "" Or xnNode.Attributes(0).Value = " " Then
                                        _必要欄位未輸入集合.Add("案卷(" & hierarchyCode & ") " & xnNode.Name & "的「代碼」值")
                                        _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                    End If
                                End If
                            Else
                                ' An element holding text has one #text child, so this branch only
                                ' sees a fully empty element such as <案名/>. InnerText is then ""
                                ' and gets reported.
                                If xnNode.ChildNodes.Count = 0 Then
                                    Dim str6 As String = xnNode.InnerText
                                    If str6 = "" Or str6 = " " Then
                                        _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                        _必要欄位未輸入集合.Add("案卷(" & hierarchyCode & ") " & xnNode.Name)
                                    End If
                                Else
                                    ' Each child is checked on its own, including the single #text
                                    ' node of a plain text element. The entry shows the child's
                                    ' name, which is "#text" for text.
                                    For j = 0 To xnNode.ChildNodes.Count - 1
                                        Dim str7 As String = xnNode.ChildNodes(j).InnerText
                                        If str7 = "" Or str7 = " " Then
                                            _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                            _必要欄位未輸入集合.Add("案卷(" & hierarchyCode & ") " & xnNode.Name & "(" & xnNode.ChildNodes(j).Name & ")")
                                        End If
                                    Next
                                End If
                            End If


                        Catch ex As Exception
                            lastError = ex
                        Finally

                        End Try
                    Next k


                    ' Both 案件資訊 and 案件 descendants of the volume are checked against the second
                    ' config list.
                    xn2 = files(i).SelectNodes(".//案件資訊 | .//案件")
                    For j As Integer = 0 To xn2.Count - 1

                        ' A missing 卷次號 or 目次號 throws out of this Try, which ends the first pass
                        ' for every remaining case and volume.
                        volumeNo = files(i).SelectSingleNode(".//卷次號").InnerText
                        directoryNo = xn2(j).SelectSingleNode(".//目次號").InnerText
                        ' For example, year 110, class 0101, case 3, volume 1 and directory 005
                        ' give "110=0101=3=1=005".
                        hierarchyCode = year & "=" & classNo & "=" & caseNo & "=" & volumeNo & "=" & directoryNo

                        For k = 0 To filePks.Count - 1
                            Dim xn3 As XmlNode = xn2(j).SelectSingleNode(".//" & filePks(k))
                            Try
                                ' Here the whole InnerText is compared, not each child. The read
                                ' sits inside the Try, so a configured name that is missing from
                                ' this case is skipped silently.
                                Dim str As String = xn3.InnerText
                                If xn3.Name = "密等" Then
                                    If xn3.Attributes.Count = 0 Then
                                        _必要欄位未輸入集合.Add("案件(" & hierarchyCode & ") " & xn3.Name & "的「代碼」屬性")
                                        _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                    Else
                                        If xn3.Attributes(0).Value = "" Or xn3.Attributes(0).Value = " " Then
                                            _必要欄位未輸入集合.Add("案件(" & hierarchyCode & ") " & xn3.Name & "的「代碼」值")
                                            _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                        End If
                                    End If
                                ElseIf xn3.Name = "檔案類別" Then
                                    If xn3.Attributes.Count = 0 Then
                                        _必要欄位未輸入集合.Add("案件(" & hierarchyCode & ") " & xn3.Name & "的「代碼」屬性")
                                        _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                    Else
                                        If xn3.Attributes(0).Value = "" Or xn3.Attributes(0).Value = " " Then
                                            _必要欄位未輸入集合.Add("案件(" & hierarchyCode & ") " & xn3.Name & "的「代碼」值")
                                            _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                        End If
                                    End If
                                Else
                                    ' None of the collections removes duplicates. A 案件 inside a 案卷
                                    ' is visited by this pass and by the next, so one empty field
                                    ' can appear twice with different labels.
                                    If str = "" Or str = " " Then
                                        _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                        _必要欄位未輸入集合.Add("案件(" & hierarchyCode & ") " & xn3.Name)
                                    End If
                                End If
                            Catch exception_ As Exception
                            End Try
                        Next
                    Next
                Next
            Catch ex As Exception

            End Try


            '案件
            Try
                ' The second pass visits every 案件 in the document, and here year, class and case
                ' number come from the case's own descendants. If any of them is missing, the
                ' exception ends this pass for all later cases.
                Dim year As String, classNo As String, caseNo As String, volumeNo As String, directoryNo As String, hierarchyCode As String
                Dim caseNodes As XmlNodeList
                Dim errorText As String

                caseNodes = xd.SelectNodes("//案件")
                For i As Integer = 0 To caseNodes.Count - 1

                    year = caseNodes(i).SelectSingleNode(".//年度號").InnerText
                    classNo = caseNodes(i).SelectSingleNode(".//分類號").InnerText
                    caseNo = caseNodes(i).SelectSingleNode(".//案次號").InnerText
                    ' The case's own 卷次號, else that of the 案卷 around it, else the document's first.
                    volumeNo = If(If(caseNodes(i).SelectSingleNode(".//卷次號"), caseNodes(i).SelectSingleNode("ancestor::*[卷次號][1]/卷次號")), caseNodes(i).SelectSingleNode("//卷次號")).InnerText
                    directoryNo = caseNodes(i).SelectSingleNode(".//目次號").InnerText
                    hierarchyCode = year & "=" & classNo & "=" & caseNo & "=" & volumeNo & "=" & directoryNo


                    ' The same second config list drives the per-field rules below, and each field
                    ' is looked up as the first descendant of that name under the case.
                    For k = 0 To filePks.Count - 1
                        Dim xnNode As XmlNode = caseNodes(i).SelectSingleNode(".//" & filePks(k))
                        Try

                            Dim str As String = xnNode.InnerText

                            ' The Trim-based branches report an empty value in 必要欄位未輸入集合 and a
                            ' too-long value in 必要欄位輸入錯誤集合. Both set 資料錯誤.
                            If xnNode.Name = "密等" Then
                                If xnNode.Attributes.Count = 0 Then
                                    _必要欄位未輸入集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & "的「代碼」屬性")
                                    _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                Else
                                    If xnNode.Attributes(0).Value = "" Or xnNode.Attributes(0).Value = " " Then
                                        _必要欄位未輸入集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & "的「代碼」值")
                                        _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                    End If
                                End If
                            ElseIf xnNode.Name = "檔案類別" Then
                                If xnNode.Attributes.Count = 0 Then
                                    _必要欄位未輸入集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & "的「代碼」屬性")
                                    _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                Else
                                    If xnNode.Attributes(0).Value = "" Or xnNode.Attributes(0).Value = " " Then
                                        _必要欄位未輸入集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & "的「代碼」值")
                                        _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                    End If
                                End If
                            ElseIf xnNode.Name = "案由" Then
                                ' Trim makes whitespace-only values empty here, unlike the exact
                                ' ""/" " test used elsewhere, so "   " is reported.
                                If xnNode.InnerText.Trim.Length = 0 Then
                                    _必要欄位未輸入集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & "的 值")
                                    _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                Else
                                    ' The limit is on trimmed length: a 案由 of 301 characters is
                                    ' reported, while 300 characters plus surrounding spaces
                                    ' passes.
                                    If xnNode.InnerText.Trim.Length > 300 Then
                                        _必要欄位輸入錯誤集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & "的值 長度錯誤")
                                        _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                    End If
                                End If
                            ElseIf xnNode.Name = "年度號" Then
                                If xnNode.InnerText.Trim.Length = 0 Then
                                    _必要欄位未輸入集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & "的 值")
                                    _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                Else
                                    ' "2021 " trims to four characters and passes, while "20210"
                                    ' has five and is reported.
                                    If xnNode.InnerText.Trim.Length > 4 Then
                                        _必要欄位輸入錯誤集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & "的值 長度錯誤")
                                        _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                    End If
                                End If
                            ElseIf xnNode.Name = "分類號" Then
                                If xnNode.InnerText.Trim.Length = 0 Then
                                    _必要欄位未輸入集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & "的 值")
                                    _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                Else
                                    If xnNode.InnerText.Trim.Length > 20 Then
                                        _必要欄位輸入錯誤集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & "的值 長度錯誤")
                                        _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤


                                    ElseIf InStr(xnNode.InnerText.Trim, "/") <> 0 Or InStr(xnNode.InnerText.Trim, "?") <> 0 Then
                                        containsIllegalSymbol = True
                                    End If
                                End If
                            ElseIf xnNode.Name = "案次號" Then
                                If xnNode.InnerText.Trim.Length = 0 Then
                                    _必要欄位未輸入集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & "的 值")
                                    _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                Else
                                    If xnNode.InnerText.Trim.Length > 300 Then
                                        _必要欄位輸入錯誤集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & "的值 長度錯誤")
                                        _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤


                                    End If
                                End If
                            ElseIf xnNode.Name = "卷次號" Then
                                If xnNode.InnerText.Trim.Length = 0 Then
                                    _必要欄位未輸入集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & "的 值")
                                    _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                Else
                                    If xnNode.InnerText.Trim.Length > 4 Then
                                        _必要欄位輸入錯誤集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & "的值 長度錯誤")
                                        _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                    End If
                                End If
                            ElseIf xnNode.Name = "目次號" Then
                                If xnNode.InnerText.Trim.Length = 0 Then
                                    _必要欄位未輸入集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & "的 值")
                                    _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                Else
                                    ' 目次號 allows up to three trimmed characters: "005" passes and
                                    ' "0005" is reported.
                                    If xnNode.InnerText.Trim.Length > 3 Then
                                        _必要欄位輸入錯誤集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & "的值 長度錯誤")
                                        _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤

                                    End If
                                End If
                            ElseIf xnNode.Name = "機關代碼" Then
                                If xnNode.InnerText.Trim.Length = 0 Then
                                    _必要欄位未輸入集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & "的 值")
                                    _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                Else
                                    ' 機關代碼 allows up to ten trimmed characters.
                                    If xnNode.InnerText.Trim.Length > 10 Then
                                        _必要欄位輸入錯誤集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & "的值 長度錯誤")
                                        _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤

                                    End If
                                End If
                            ElseIf xnNode.Name = "文件產生日期" Then
                                If xnNode.InnerText.Trim.Length = 0 Then
                                    _必要欄位未輸入集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & "的 值")
                                    _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                End If
                                ' The slash test runs even after an empty value was reported. A
                                ' date written with slashes sets 資料錯誤 and lands in 違反原則集合 rather
                                ' than in the missing-field list.
                                If Not str.IndexOfAny("/") = -1 Then
                                    _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                    _違反原則集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & " 日期不應包含'/'符號")
                                End If
                            ElseIf xnNode.Name = "電子檔案名稱" Then

                                ' 電子檔案名稱 is checked for emptiness only; no length or character
                                ' rule applies.
                                If xnNode.InnerText.Trim.Length = 0 Then
                                    _必要欄位未輸入集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & "的 值")
                                    _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                End If
                            ElseIf xnNode.Name = "電子檔案確認日期" Then
                                If xnNode.InnerText.Trim.Length = 0 Then
                                    _必要欄位未輸入集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & "的 值")
                                    _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                End If

                                If Not str.IndexOfAny("/") = -1 Then
                                    _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                    _違反原則集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & " 日期不應包含'/'符號")
                                End If
                            Else
                                ' Any other configured name is checked only for the exact strings
                                ' "" or " ".
                                If str = "" Or str = " " Then
                                    _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                    _必要欄位未輸入集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name)
                                ElseIf Not str.IndexOfAny("/") = -1 Then
                                    If xnNode.Name = "電子檔案確認日期" Or xnNode.Name = "文件產生日期" Then
                                        _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                                        _違反原則集合.Add("案件(" & hierarchyCode & ") " & xnNode.Name & " 日期不應包含'/'符號")
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            ' The exception text is kept only in a local variable, so a failing
                            ' field adds no entry and the loop moves on to the next name.
                            errorText = ex.ToString
                        End Try
                    Next
                Next
            Catch ex As Exception
            End Try

        End If
        '***************************************************2020.05.15 修改加入逐筆檢查日期格是否正確  END***************************************************
    End Sub

    Private Sub removeXML()
        ' removeXML.xml beside the executable lists entry texts to drop; without that file the
        ' staged entries are never copied over.
        Dim xmlConfig As String = Application.StartupPath + "\removeXML.xml"

        Dim removeNames As New List(Of String)

        If File.Exists(xmlConfig) Then
            If _必要欄位未輸入集合暫存.Count > 0 Then
                Dim xmldoc As XmlDocument = New XmlDocument()
                xmldoc.XmlResolver = Nothing

                xmldoc.Load(xmlConfig)

                Dim xn As XmlNodeList = xmldoc.DocumentElement.ChildNodes

                ' Every child node's InnerText becomes one entry to drop, so the file is a flat
                ' list under its root.
                For i As Integer = 0 To xn.Count - 1
                    removeNames.Add(xn(i).InnerText)
                Next

                For i As Integer = 0 To _必要欄位未輸入集合暫存.Count - 1
                    ' List.Contains compares the whole entry string exactly and case-sensitively.
                    ' An entry such as "案件(110=0101=3=1=005) 案由" is dropped only if that precise
                    ' text is listed.
                    If Not removeNames.Contains(_必要欄位未輸入集合暫存(i)) Then
                        _必要欄位未輸入集合.Add(_必要欄位未輸入集合暫存(i))
                    End If
                Next
            End If
        End If

        ' This flags 資料錯誤 for entries added by any check, not just the ones merged above. That is
        ' why it needs to run after those checks.
        If _必要欄位未輸入集合.Count > 0 Or _必要屬性未輸入集合.Count > 0 Then
            _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
        End If
    End Sub

    ''' <summary>
    ''' The property returns the array field itself, so changes a caller makes to its elements show
    ''' in later reads.
    ''' </summary>
    Public ReadOnly Property 憑證陣列 As Cert()
        Get
            Return _crs
        End Get
    End Property


    ''' <summary>
    ''' This and the collection properties below return the live collections, which keep growing as
    ''' checks run.
    ''' </summary>
    Public ReadOnly Property 不符規定外部檔案集合 As stringCollection
        Get
            Return _不符規定外部檔案集合
        End Get
    End Property

    Public ReadOnly Property 雜湊錯誤外部檔案集合 As stringCollection
        Get
            Return _雜湊錯誤外部檔案集合
        End Get
    End Property

    Public ReadOnly Property 遺失外部檔案集合 As stringCollection
        Get
            Return _遺失外部檔案集合
        End Get
    End Property

    Public ReadOnly Property 違反原則集合 As stringCollection
        Get
            Return _違反原則集合
        End Get
    End Property

    ''' <summary>
    ''' 必要欄位未輸入集合，也不符合XMLFile格式規範，是用來儲存XML中取值的節點為必要時，其值如果trim後沒有東西
    ''' </summary>
    Public ReadOnly Property 必要欄位未輸入集合 As stringCollection
        Get
            Return _必要欄位未輸入集合
        End Get
    End Property
    Public ReadOnly Property 必要欄位輸入錯誤集合 As stringCollection
        Get
            Return _必要欄位輸入錯誤集合
        End Get
    End Property

    ''' <summary>
    ''' XML中的元素之屬性為必要時，屬性未填寫於此收集。
    ''' ex: <密等 代碼="">(書) </密等> 屬性代碼未輸入。
    ''' </summary>
    Public ReadOnly Property 必要屬性未輸入集合 As stringCollection
        Get
            Return _必要屬性未輸入集合
        End Get
    End Property

    ''' <summary>
    ''' 解密的檔案
    ''' </summary>

    Public ReadOnly Property 檔案解密集合 As stringCollection
        Get
            Return _檔案解密集合
        End Get
    End Property

    Public ReadOnly Property 簽章錯誤元素ID集合 As stringCollection
        Get
            Return _簽章錯誤元素ID集合
        End Get
    End Property
    Public ReadOnly Property 檔名錯誤集合 As stringCollection
        Get
            Return _檔名錯誤集合
        End Get
    End Property
    Public ReadOnly Property ocspChecked As Boolean

        Get
            Return _ocspChecked
        End Get

    End Property

    Public ReadOnly Property signChecked As Boolean

        Get
            Return _signChecked
        End Get

    End Property
    Public ReadOnly Property xMLFile驗證結果 As XMLFile驗證結果
        Get
            Return _xMLFile驗證結果
        End Get
    End Property

    ''' <summary>
    ''' Enum.Format with "g" gives comma-separated member names for a combined value only if
    ''' XMLFile驗證結果 has FlagsAttribute; otherwise an unmatched combination prints as a number.
    ''' </summary>
    Public ReadOnly Property 驗證結果訊息 As String
        Get
            Return System.Enum.Format(GetType(XMLFile驗證結果), _xMLFile驗證結果, "g")
        End Get
    End Property

    Public ReadOnly Property viewPrompt As String
        Get
            Return _viewPrompt
        End Get
    End Property

    Public ReadOnly Property viewable As Boolean
        Get
            Return _viewable
        End Get
    End Property

    Public ReadOnly Property xmlDocument As XmlDocument
        Get
            Return _xmlDocument
        End Get
    End Property

    Public ReadOnly Property origXmlDocument As XmlDocument
        Get
            Return _origXmlDocument
        End Get
    End Property
    Public ReadOnly Property xmlSignatureNodeCollection As XmlSignatureNodeCollection
        Get
            Return _XmlSignatureNodeCollection
        End Get
    End Property

    Public ReadOnly Property xMLFileTreeNode As XMLFileTreeNode
        Get
            Return _xMLFileTreeNode
        End Get
    End Property

    ''' <summary>
    ''' The array is built once on first read and cached in _sexs. Exceptions added to _exs after
    ''' that first read do not appear in it.
    ''' </summary>
    Public ReadOnly Property 格式錯誤項目 As XmlSchemaException()
        Get
            If _sexs Is Nothing Then
                Dim al As New ArrayList
                For i = 0 To _exs.Count - 1
                    Try
                        ' An entry that is not an XmlSchemaException makes CType throw
                        ' InvalidCastException, which is swallowed, so such entries are left out.
                        al.Add(CType(_exs(i), XmlSchemaException))
                    Catch ex As Exception
                    End Try
                Next

                If al.Count > 0 Then
                    ReDim _sexs(al.Count - 1)
                    For i = 0 To al.Count - 1
                        _sexs(i) = al(i)
                    Next

                Else
                    ' ReDim with an upper bound of -1 gives a zero-length array, so callers get
                    ' Length 0 rather than Nothing when there are no schema errors.
                    ReDim _sexs(-1)
                End If
            End If
            Return _sexs
        End Get
    End Property

    Public ReadOnly Property filePath As String
        Get
            Return _filePath
        End Get
    End Property


    Public ReadOnly Property useCustomDTD As Boolean
        Get
            Return _useCustomDTD
        End Get
    End Property

    Public ReadOnly Property DI錯誤集合 As Dictionary(Of String, DIChecker.DICheckResult)
        Get
            Return _DI錯誤集合
        End Get
    End Property

    Public ReadOnly Property lastDiFileName As stringCollection
        Get
            Return _lastDiFileName
        End Get
    End Property

    ''' <summary>
    ''' 檢查XML的屬性值(原則上無值的情況不應發生)
    ''' </summary>
    ''' <remarks>由於XML1規範上無值的屬性沒有意義，所以如果有會進入訊息?</remarks>
    Private Sub checkAttributesValues(xd As XmlNode)
        ' The walk is depth-first: children are checked before the node's own attributes. The
        ' attributes of the node passed in are never checked, only those of its descendants.
        For i = 0 To xd.ChildNodes.Count - 1
            Dim xn As XmlNode = xd.ChildNodes(i)
            If xn.ChildNodes.Count >= 1 Then
                checkAttributesValues(xn)
            End If
            Try
                ' Text and comment nodes have Nothing for Attributes, which throws inside the Try
                ' and skips them.
                If xn.Attributes.Count > 0 Then
                    For c = 0 To xn.Attributes.Count - 1
                        ' Only "" and " " count as empty, so a value of two spaces passes. A hit
                        ' is listed as element:attribute, for example "密等:代碼".
                        If xn.Attributes(c).Value = "" Or xn.Attributes(c).Value = " " Or xn.Attributes(c).Value.Length = 0 Then
                            _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                            _必要屬性未輸入集合.Add(xn.Name & ":" & xn.Attributes(c).Name)

                        End If
                    Next
                End If
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' 驗證外部檔案的情況，設定到是否存在、雜湊值，已經是否機密文件的狀況 _外部檔案集合
    ''' </summary>
    Private Sub checkExternalFiles()
        ' _ReferenceNods supplies the reference nodes to check. A node without a URI attribute is
        ' flagged as non-compliant, and the file it points to is not checked further.
        For Each p As XmlNode In _ReferenceNods
            If p.Attributes("URI") Is Nothing Then
                _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.外部檔案不符規定
                _不符規定外部檔案集合.Add("URI屬性遺失")
                Continue For
            End If

            ' A URI starting with "#" points inside the XML itself, so there is no file to hash.
            If p.Attributes("URI").Value.StartsWith("#") Then
                '是XML內部參照
                Continue For
            Else
                ' The base folder is the directory of the document's BaseURI, so relative URIs
                ' resolve against the folder the XML was loaded from.
                Dim baseDir As String = Path.GetFullPath(Path.GetDirectoryName(New Uri(xmlDocument.BaseURI).LocalPath))
                Dim fullPath As String = Path.GetFullPath(baseDir & "\" & p.Attributes("URI").Value)
                ' GetFullPath collapses "..", so a URI that leaves the base folder fails this
                ' prefix test. For example, base C:\pkg with URI ..\x.pdf becomes C:\x.pdf, which
                ' does not start with "C:\pkg\". It is listed as non-compliant and neither hashed
                ' nor checked for existence.
                If Not fullPath.StartsWith(baseDir.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then
                    _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.外部檔案不符規定
                    _不符規定外部檔案集合.Add(p.Attributes("URI").Value)
                    Continue For
                End If
                Dim s As Stream = Nothing
                Dim fi As New FileInfo(fullPath)
                If File.Exists(fullPath) Then
                    ' The extension is compared without its dot and in upper case, so a.pdf is
                    ' looked up as "PDF". A file that fails this is flagged but is still hashed
                    ' below.
                    If Not settings.Contains(Path.GetExtension(fullPath).Replace(".", "").ToUpper) Then
                        _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.外部檔案不符規定
                        _不符規定外部檔案集合.Add(Path.GetFileName(fullPath))
                    End If
                    '建立檔案的資料流，雜湊值用
                    If fi.Length > (1024 * 1024 * 100) Then
                        '太大的檔案用一般方法。
                        s = New FileStream(fullPath, FileMode.Open, FileAccess.Read, FileShare.Read, 1024 * 64)
                    Else
                        ' Only files of 104,857,600 bytes or less go through _sp, so a Nothing
                        ' stream can only come from _sp.
                        s = _sp.getStream(fullPath)
                    End If
                    If s IsNot Nothing Then
                        Try
                            Dim tn As XmlNode = p.SelectSingleNode("DigestValue")
                            ' A reference without a DigestValue child is reported with a generic
                            ' text rather than the file name.
                            If tn Is Nothing Then
                                _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.外部檔案雜湊值錯誤
                                _雜湊錯誤外部檔案集合.Add("缺少DigestValue節點")
                            Else
                                Dim shaStr As String
                                ' A 20-byte digest is 28 Base64 characters and a 32-byte digest is
                                ' 44. A stored value longer than 28 is therefore recomputed with
                                ' sha2CSP, and 28 or shorter with sha1CSP. The comparison is an
                                ' exact string match.
                                If tn.InnerText.Length > 28 Then
                                    shaStr = Convert.ToBase64String(sha2CSP.ComputeHash(s))
                                Else
                                    shaStr = Convert.ToBase64String(sha1CSP.ComputeHash(s))
                                End If
                                If shaStr <> tn.InnerText Then
                                    _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.外部檔案雜湊值錯誤
                                    _雜湊錯誤外部檔案集合.Add(Path.GetFileName(fullPath))
                                End If

                                ' A note is added whenever _sp.IsDecrypt is True at this point,
                                ' after the digest comparison.
                                If _sp.IsDecrypt Then
                                    _檔案解密集合.Add(Path.GetFileName(fullPath) & "檔案已解密")
                                End If
                            End If
                        Finally
                            ' Closing in Finally releases the file even if hashing throws. That
                            ' exception is not caught in this method, so it stops the loop for all
                            ' remaining references.
                            s.Close()
                        End Try
                    Else
                        _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.外部檔案雜湊值錯誤
                        ' GetType.Equals is an exact type match, so only an
                        ' EncryptedStreamProvider itself, not a subclass, gets the message naming
                        ' its certificate serial number.
                        If _sp.GetType.Equals(GetType(EncryptedStreamProvider)) Then
                            _雜湊錯誤外部檔案集合.Add(String.Format("{0}取得資料流失敗,未使用憑證序號({1})之私密金鑰進行解密。請插入機關憑證進行解密，如無法解密，請進行憑證註冊並至GCA網站下載及安裝最新版本HICOS卡片管理工具。如為移轉(交)封裝檔，請洽移交機關重新下載憑證，重製移轉(交)封裝檔。請參閱操作手冊。", fullPath, CType(_sp, EncryptedStreamProvider).SerialNumber))

                        Else
                            _雜湊錯誤外部檔案集合.Add(String.Format("{0}取得資料流失敗", fullPath))
                        End If

                    End If
                Else
                    ' A file that does not exist is recorded by name only, without its folder.
                    _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.外部檔案遺失
                    _遺失外部檔案集合.Add(Path.GetFileName(fullPath))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' 逐一驗證原則，設定到 _不符合的原則之集合
    ''' </summary>
    ''' 
    Private Sub checkRules()
        ' With no rules set, this check adds nothing.
        If rules Is Nothing Then Return
        For i = 0 To rules.Count - 1
            Try
                ' Each rule is evaluated against _xmlDocument. A rule that throws is treated as
                ' passed, because the exception is swallowed and nothing is recorded for it.
                If Not rules(i).Evaluate(_xmlDocument) Then
                    _xMLFile驗證結果 = _xMLFile驗證結果 Or XMLFile驗證結果.資料錯誤
                    _違反原則集合.Add(rules(i).原則名稱)
                End If
            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' 在certThatChecked中所存已經檢查過的憑證中搜尋是否已檢查過,否則重新檢查狀態
    ''' </summary>
    ''' <param name="t"></param>
    ''' <returns></returns>
    ''' <remarks>主要是降低檢查次數</remarks>
    Private Function certStatus(t As Cert) As CertUtil.OCSP查詢結果

        ' The cache is searched linearly by certificate hash string. On a match, the cached 憑證狀態
        ' is copied into t and returned without a new OCSP query, so three signatures made with
        ' one certificate cause a single checkOCSP call.
        For i = 0 To certThatChecked.Count - 1
            If (CType(certThatChecked(i), Cert).X509Certificate.GetCertHashString.Equals(t.X509Certificate.GetCertHashString)) Then
                t._憑證狀態 = CType(certThatChecked(i), Cert).憑證狀態
                Return t.憑證狀態
            End If
        Next
        ' t is added before checkOCSP runs, so later matches read whatever 憑證狀態 t holds once that
        ' call has returned.
        certThatChecked.Add(t)
        Return t.checkOCSP
    End Function

End Class
