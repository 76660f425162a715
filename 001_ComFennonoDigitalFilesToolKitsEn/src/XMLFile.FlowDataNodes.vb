' Builds the child data nodes of one flow node by walking the signing points in _簽核點定義清單, in
' order, up to and including the node's own point. Each selected XML element becomes an
' ImageDataNode, DiDataNode, PageDataNode or FileDataNode according to its name. Each point's 異動資訊
' opinions go into one table. Three hashtables carry state across the whole walk, so an element
' met later in document order can find the node built for an earlier one. 電子來文, 紙本來文 and the DI
' file of a 文稿 are built only while walking the target point, while 簽核文稿 and 來文內容 nodes come from
' every point walked. The opinion table is attached last as a CommentDataNode, and the walk then
' stops.
Imports System.Xml


Partial Public Class XMLFile

    '以下新寫
    '新增實體節點的方法3.轉換程序proccessTo();
    '參數fdn：傳入要轉到的資料節點
    Public Sub proccessTo(ByVal fdn As FlowNodeDataNode)
        '記錄簽核資訊

        Dim ht As New Hashtable
        Dim htFid As New Hashtable
        ' ht maps 文稿序號 to image nodes for 簽核文稿 and 來文內容, and htFid maps 文件夾識別碼 to
        ' image nodes for 文稿. htDi maps XmlNode references to DI and paper nodes, so pages and
        ' attachments find their tree parent through ParentNode.
        Dim htDi As New Hashtable

        ' sn is the target point. Each walked point n is compared with it to decide which elements
        ' are built only for the target, and most file lookups below search sn's XML rather than
        ' n's.
        Dim sn As SignNode = fdn.signNode
        ' Clearing first makes each call rebuild the children from scratch, so calling it twice on
        ' the same node does not duplicate entries.
        fdn.DataNodes.Clear()

        '記錄簽核資訊
        Dim dt As New DataTable
        ' dt collects one row per opinion from every point walked, with every column typed as
        ' string, and is handed to the CommentDataNode at the end.
        Dim cols As DataColumn
        Dim rows As DataRow
        ' tempFid is reset to "" whenever the 文件夾識別碼 attribute is absent, so a folder id from an
        ' earlier element is never reused.
        Dim tempFid As String = ""
        ''加入各欄位名稱
        cols = New DataColumn
        cols.DataType = System.Type.GetType("System.String")
        cols.ColumnName = "機關"
        dt.Columns.Add(cols)

        cols = New DataColumn
        cols.DataType = System.Type.GetType("System.String")
        cols.ColumnName = "單位"
        dt.Columns.Add(cols)

        cols = New DataColumn
        cols.DataType = System.Type.GetType("System.String")
        cols.ColumnName = "職稱"
        dt.Columns.Add(cols)

        cols = New DataColumn
        cols.DataType = System.Type.GetType("System.String")
        cols.ColumnName = "姓名"
        dt.Columns.Add(cols)

        cols = New DataColumn
        cols.DataType = System.Type.GetType("System.String")
        cols.ColumnName = "簽章時間"
        dt.Columns.Add(cols)

        cols = New DataColumn
        cols.DataType = System.Type.GetType("System.String")
        cols.ColumnName = "簽核意見"
        dt.Columns.Add(cols)

        cols = New DataColumn
        cols.DataType = System.Type.GetType("System.String")
        ' The last column holds the file name of the document an opinion refers to, or an empty
        ' string when the opinion has no URI or its URI matches no 文稿.
        cols.ColumnName = "對應文稿檔案名稱"
        dt.Columns.Add(cols)


        Dim 對應文稿檔案名稱 As String = ""
        ' Holds the same table as plain text: each row appends "label：value" pairs, each followed
        ' by a tab, and ends with CR LF. For example, a row whose 姓名 element is missing simply has
        ' no 姓名 pair, while 對應文稿檔案名稱 always appears because 顯示項目 is always a string.
        Dim 對應文稿檔案名稱_totol As String = ""
        ' Holds one entry per 簽核意見 of the current 異動資訊, either its URI or the text "null", so its
        ' index stays aligned with incount.
        Dim 異動意見URIList As New ArrayList
        ' Holds the 原始檔序號 values of the current point's 文稿 elements and is used to test whether an
        ' opinion's URI points at one of them.
        Dim 原始檔序號List As New ArrayList
        Dim 顯示項目 As String = ""
        Dim count As Integer = 0
        Dim 原始檔序號List_count As Integer = 0
        ' s is also used to pick the 簽核資訊 element at the same position for a 子文簽核文件夾, so this list
        ' and those elements are expected to line up by index. Points after the target are never
        ' reached because of the Exit For at the end.
        For s As Integer = 0 To Me._簽核點定義清單.Count - 1
            Dim n As SignNode = Me._簽核點定義清單(s)
            Dim xmlNodeList As XmlNodeList
            ' The union returns matches in document order, so a 文稿, 電子來文 or 紙本來文 is handled before
            ' its own 頁面 or 附件, and a 簽核文稿 before a later 附件參照. The lookups through ht and htDi
            ' depend on that order. 頁面 is selected only directly under 紙本來文; pages of a 文稿 are
            ' read inside the 文稿 case.
            xmlNodeList = n.xmlNode.SelectNodes(".//文稿 | .//簽核文稿 | .//附件參照 | .//來文內容 | .//附件 | .//異動資訊 | .//電子來文 | .//紙本來文 | .//紙本來文/頁面  | .//子文簽核文件夾")
            ' Opinions are read from each 異動資訊 as it is reached.
            Dim 異動XmlNodeList As XmlNodeList = Nothing
            ' Holds the point's 文稿 elements and is used only to match opinion URIs to file names.
            Dim 文稿節點清單 As XmlNodeList = n.xmlNode.SelectNodes(".//文稿")

            For i As Integer = 0 To xmlNodeList.Count - 1
                Dim dn As DataNode
                ' Each of the ten names in the XPath union has its own case below.
                Select Case xmlNodeList(i).Name
                    Case "異動資訊"
                        異動意見URIList.Clear()

                        異動XmlNodeList = xmlNodeList(i).SelectNodes("簽核意見")
                        ' When there are no opinions, the Else branch still adds one row for the
                        ' signer with the opinion column left unassigned, so every 異動資訊 yields at
                        ' least one row.
                        count = 異動XmlNodeList.Count
                        If count > 0 Then
                            For incount As Integer = 0 To count - 1
                                ' For an opinion with a URI, the 原始檔序號 list is rebuilt and
                                ' checked. For example, URI "3" with 文稿 values "1" and "3" takes
                                ' the 檔案名稱 of the 電子檔案資訊 whose 原始檔序號 is "3", while URI "5" leaves
                                ' the display name empty.
                                If 異動XmlNodeList(incount).Attributes("URI") IsNot Nothing Then
                                    異動意見URIList.Add(異動XmlNodeList(incount).Attributes("URI").Value)
                                    原始檔序號List_count = 文稿節點清單.Count
                                    原始檔序號List.Clear()
                                    For 原始檔序號List_incount As Integer = 0 To 原始檔序號List_count - 1
                                        原始檔序號List.Add(文稿節點清單(原始檔序號List_incount).Attributes("原始檔序號").Value) '原始檔序號儲存於該筆資料所參照的檔案(文稿)
                                    Next

                                    ' ArrayList.IndexOf compares with Equals, so matching is by
                                    ' string content, not by reference.
                                    If 原始檔序號List.IndexOf(異動意見URIList(incount)) > -1 Then
                                        顯示項目 = n.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號='" + 異動意見URIList(incount) + "']").SelectSingleNode("檔案名稱").InnerText
                                    Else
                                        顯示項目 = ""
                                    End If
                                Else
                                    異動意見URIList.Add("null")
                                    顯示項目 = ""
                                End If
                                ' Each field is read in its own Try. A missing element makes
                                ' SelectSingleNode return Nothing and the InnerText access throw,
                                ' so only that column stays unset and its label is left out of the
                                ' text, while the row is still added.
                                rows = dt.NewRow()
                                Try
                                    rows("機關") = xmlNodeList(i).SelectSingleNode("簽核人員/機關/全銜").InnerText
                                    對應文稿檔案名稱_totol += "機關：" + rows("機關") + vbTab
                                Catch ex As Exception

                                End Try
                                Try

                                    rows("單位") = xmlNodeList(i).SelectSingleNode("簽核人員/單位").InnerText
                                    對應文稿檔案名稱_totol += "單位：" + rows("單位") + vbTab
                                Catch ex As Exception

                                End Try

                                Try

                                    rows("職稱") = xmlNodeList(i).SelectSingleNode("簽核人員/職稱").InnerText
                                    對應文稿檔案名稱_totol += "職稱：" + rows("職稱") + vbTab
                                Catch ex As Exception

                                End Try

                                Try

                                    rows("姓名") = xmlNodeList(i).SelectSingleNode("簽核人員/姓名").InnerText
                                    對應文稿檔案名稱_totol += "姓名：" + rows("姓名") + vbTab
                                Catch ex As Exception

                                End Try

                                Try

                                    rows("簽章時間") = xmlNodeList(i).SelectSingleNode("簽章時間").InnerText
                                    對應文稿檔案名稱_totol += "簽章時間：" + rows("簽章時間") + vbTab
                                Catch ex As Exception

                                End Try

                                Try

                                    ' The opinion text is the 簽核意見 element's own text, whether or
                                    ' not it carried a URI.
                                    rows("簽核意見") = 異動XmlNodeList(incount).InnerText
                                    對應文稿檔案名稱_totol += "簽核意見：" + rows("簽核意見") + vbTab
                                Catch ex As Exception

                                End Try

                                Try
                                    rows("對應文稿檔案名稱") = 顯示項目
                                    對應文稿檔案名稱_totol += "對應文稿檔案名稱：" + rows("對應文稿檔案名稱") + vbTab
                                Catch ex As Exception

                                End Try

                                ' A signer with several opinions produces several rows that repeat
                                ' the same signer fields.
                                dt.Rows.Add(rows)
                                對應文稿檔案名稱_totol += vbCrLf
                            Next
                        Else
                            ' This single row stands for a 異動資訊 with no 簽核意見 children; 顯示項目 is
                            ' cleared so no file name from an earlier opinion carries over.
                            rows = dt.NewRow()
                            顯示項目 = ""
                            Try

                                rows("機關") = xmlNodeList(i).SelectSingleNode("簽核人員/機關/全銜").InnerText
                                對應文稿檔案名稱_totol += "機關：" + rows("機關") + vbTab
                            Catch ex As Exception

                            End Try
                            Try

                                rows("單位") = xmlNodeList(i).SelectSingleNode("簽核人員/單位").InnerText
                                對應文稿檔案名稱_totol += "單位：" + rows("單位") + vbTab
                            Catch ex As Exception

                            End Try

                            Try

                                rows("職稱") = xmlNodeList(i).SelectSingleNode("簽核人員/職稱").InnerText
                                對應文稿檔案名稱_totol += "職稱：" + rows("職稱") + vbTab
                            Catch ex As Exception

                            End Try

                            Try

                                rows("姓名") = xmlNodeList(i).SelectSingleNode("簽核人員/姓名").InnerText
                                對應文稿檔案名稱_totol += "姓名：" + rows("姓名") + vbTab
                            Catch ex As Exception

                            End Try

                            Try

                                rows("簽章時間") = xmlNodeList(i).SelectSingleNode("簽章時間").InnerText
                                對應文稿檔案名稱_totol += "簽章時間：" + rows("簽章時間") + vbTab
                            Catch ex As Exception

                            End Try

                            Try

                                對應文稿檔案名稱_totol += "簽核意見：" + rows("簽核意見") + vbTab
                            Catch ex As Exception

                            End Try

                            Try
                                rows("對應文稿檔案名稱") = 顯示項目
                                對應文稿檔案名稱_totol += "對應文稿檔案名稱：" + rows("對應文稿檔案名稱") + vbTab
                            Catch ex As Exception

                            End Try
                            dt.Rows.Add(rows)
                            對應文稿檔案名稱_totol += vbCrLf
                        End If
                    ' 簽核文稿 nodes are built for every walked point, not only the target. The last
                    ' ImageDataNode argument is False here, because the name test is True only for
                    ' 附件參照 and 附件.
                    Case "簽核文稿"
                        If xmlNodeList(i).Attributes("文件夾識別碼") Is Nothing Then
                            tempFid = ""
                        Else
                            tempFid = xmlNodeList(i).Attributes("文件夾識別碼").Value
                        End If
                        dn = New ImageDataNode("", Me, tempFid, sn, xmlNodeList(i).Name.Equals("附件參照") Or xmlNodeList(i).Name.Equals("附件"))
                        dn.Text = "簽核文稿"
                        ' The empty Then branch keeps the label when some element anywhere in the
                        ' document has this folder id and a 頁面清單/頁面 child. Otherwise the label
                        ' gets the data-error suffix, but the node is still listed.
                        If Not Me._xmlDocument.SelectSingleNode("//*[@文件夾識別碼=""" + TryCast(dn, ImageDataNode).fid + """]/頁面清單/頁面") Is Nothing Then
                        Else
                            dn.Text += "(資料錯誤，無法呈現)"
                        End If
                        fdn.DataNodes.Add(dn)
                        ' A 文稿序號 already in ht, from this or an earlier point, is mapped to the
                        ' latest node.
                        ht(xmlNodeList(i).Attributes("文稿序號").Value) = dn


                    ' A 附件參照 is never added to fdn directly. It goes under the node stored in ht
                    ' for the same 文稿序號; if none is stored, TryCast yields Nothing, the Add throws
                    ' and is caught, and the reference is dropped.
                    Case "附件參照"
                        If xmlNodeList(i).Attributes("文件夾識別碼") Is Nothing Then
                            tempFid = ""
                        Else
                            tempFid = xmlNodeList(i).Attributes("文件夾識別碼").Value
                        End If
                        dn = New ImageDataNode("", Me, tempFid, sn, xmlNodeList(i).Name.Equals("附件參照") Or xmlNodeList(i).Name.Equals("附件"))
                        dn.Text = "附件參照"
                        Try
                            TryCast(ht(xmlNodeList(i).Attributes("文稿序號").Value), ImageDataNode).DataNodes.Add(dn)
                        Catch ex As Exception

                        End Try

                    ' 來文內容 is keyed by its 文稿序號 child element rather than an attribute. ht.Add
                    ' throws on an existing key, so the first node for a number is kept, unlike
                    ' 簽核文稿, which overwrites. The node stays in fdn even when the key cannot be
                    ' stored.
                    Case "來文內容"
                        If xmlNodeList(i).Attributes("文件夾識別碼") Is Nothing Then
                            tempFid = ""
                        Else
                            tempFid = xmlNodeList(i).Attributes("文件夾識別碼").Value
                        End If
                        dn = New ImageDataNode("", Me, tempFid, sn, xmlNodeList(i).Name.Equals("附件參照") Or xmlNodeList(i).Name.Equals("附件"))
                        dn.Text = "來文內容"
                        fdn.DataNodes.Add(dn)
                        Try
                            ht.Add(xmlNodeList(i).SelectSingleNode("文稿序號").InnerText, dn)
                        Catch ex As Exception

                        End Try

                    ' Built only while walking the target point. The file is the 電子檔案資訊 whose
                    ' 原始檔序號 equals this element's, joined to filePath with a backslash; a missing
                    ' attribute or file entry throws, and nothing is added.
                    Case "電子來文"
                        Try
                            If fdn.signNode.Equals(n) Then
                                dn = New DiDataNode("", filePath + "\" + sn.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" + xmlNodeList(i).Attributes("原始檔序號").Value + """]").SelectSingleNode("檔案名稱").InnerText, Me)
                                dn.Text = "文書本文檔-電子來文"
                                fdn.DataNodes.Add(dn)
                                Try
                                    ' Keying by the XmlNode itself lets 附件 elements two levels
                                    ' below find this node through ParentNode.ParentNode.
                                    htDi.Add(xmlNodeList(i), dn)
                                Catch ex As Exception

                                End Try
                            End If
                        Catch ex As Exception

                        End Try
                    ' A paper incoming document has no file of its own. An empty DataNode acts as
                    ' a grouping node, so its 頁面 children can attach under it through htDi.
                    Case "紙本來文"

                        If fdn.signNode.Equals(n) Then
                            dn = New DataNode(Nothing, Nothing)
                            dn.Text = "紙本來文"
                            fdn.DataNodes.Add(dn)
                            Try
                                htDi.Add(xmlNodeList(i), dn)
                            Catch ex As Exception

                            End Try
                        End If
                    Case "子文簽核文件夾"
                        ' Clears every child added so far, including nodes from earlier points,
                        ' while ht, htFid and htDi keep their entries. The sub-folder's files then
                        ' fill the list.
                        fdn.DataNodes.Clear()
                        Dim 異動資訊 As XmlNode
                        異動資訊 = sn.xmlNode.SelectNodes("//簽核資訊").Item(s)
                        Dim StartFileName As String = ""
                        Dim fileCount As Integer = 0
                        Dim sdn As Xml.XmlNode = 異動資訊.SelectSingleNode("子文簽核文件夾")
                        Dim mdn As Xml.XmlNode = sdn.SelectSingleNode("母文")
                        Dim flns As XmlNode = sdn.SelectSingleNode("檔案清單")
                        If mdn Is Nothing Then
                            ' Both branches read the same 檔案數 value from 檔案清單, whether or not a 母文
                            ' exists.
                            fileCount = CInt(flns.Attributes("檔案數").Value)
                        Else
                            fileCount = CInt(flns.Attributes("檔案數").Value)
                        End If


                        ' Files are looked up by 序號 from 0 to count − 1. A count of 3 reads the
                        ' entries whose 序號 is "0", "1" and "2".
                        For fc As Integer = 0 To fileCount - 1

                            If mdn Is Nothing Then
                                StartFileName = flns.SelectSingleNode(".//電子檔案資訊[@序號=""" + CStr(fc) + """]").SelectSingleNode("檔案名稱").InnerText
                            Else
                                StartFileName = flns.SelectSingleNode(".//電子檔案資訊[@序號=""" + CStr(fc) + """]").SelectSingleNode("檔案名稱").InnerText
                            End If

                            ' The test is a substring check in all-lower or all-upper case only.
                            ' "a.di" and "B.DI" become DI nodes, while a name containing ".Di"
                            ' does not.
                            If StartFileName.Contains(".di") Or StartFileName.Contains(".DI") Then
                                dn = New DiDataNode("", filePath + "\" + StartFileName, Me)
                                dn.Text = StartFileName
                                fdn.DataNodes.Add(dn)
                                Try
                                    ' htDi keys on the 子文簽核文件夾 element. A second DI file in the
                                    ' same folder makes Add throw on the duplicate key, which is
                                    ' caught, so the first DI stays registered.
                                    htDi.Add(xmlNodeList(i), dn)
                                Catch ex As Exception

                                End Try
                            ElseIf Not 異動資訊.SelectSingleNode("子文簽核文件夾") Is Nothing Then
                                dn = New FileDataNode("", filePath + "\" + StartFileName, Me)
                                dn.Text = StartFileName
                                fdn.DataNodes.Add(dn)
                                Try
                                    ' This extra Add takes effect only if the folder's parent
                                    ' element was registered in htDi. Otherwise the caught
                                    ' exception leaves the file only in fdn.
                                    TryCast(htDi(xmlNodeList(i).ParentNode), DataNode).DataNodes.Add(dn)
                                Catch ex As Exception

                                End Try
                            Else
                                dn = New PageDataNode("", filePath + "\" + StartFileName, Me)
                                dn.Text = StartFileName
                                fdn.DataNodes.Add(dn)
                                Try
                                    TryCast(htDi(xmlNodeList(i).ParentNode), DataNode).DataNodes.Add(dn)
                                Catch ex As Exception

                                End Try
                            End If


                        Next

                    ' Pages reach this case only under 紙本來文. The file lookup uses an absolute
                    ' path, so it searches the whole document. The page goes under the node
                    ' registered for its 紙本來文 parent; when the point is not the target, that
                    ' parent was never registered, and the page is dropped.
                    Case "頁面"
                        Dim StartFileNamePage As String = ""
                        Try
                            StartFileNamePage = sn.xmlNode.SelectSingleNode("//電子檔案資訊[@原始檔序號=""" + xmlNodeList(i).Attributes("原始檔序號").Value + """]").SelectSingleNode("檔案名稱").InnerText
                            dn = New PageDataNode("", filePath + "\" + StartFileNamePage, Me)
                            dn.Text = "頁面"
                            TryCast(htDi(xmlNodeList(i).ParentNode), DataNode).DataNodes.Add(dn)
                        Catch ex As Exception

                        End Try

                    Case "文稿"
                        ' A 文稿 with a folder id and at least one 頁面 descendant gets an image node
                        ' plus a DI node. Otherwise the Else branch treats it as a DI file with
                        ' optional page files.
                        If Not xmlNodeList(i).Attributes("文件夾識別碼") Is Nothing And Not xmlNodeList(i).SelectSingleNode(".//頁面") Is Nothing Then
                            Dim newDn As Boolean = True
                            Try
                                ' The folder id must parse as an Integer. If it does not, CType
                                ' throws, the outer Catch skips the whole element, and neither the
                                ' image node nor the DI node is built.
                                Dim fid As Integer = CType(xmlNodeList(i).Attributes("文件夾識別碼").Value, Integer)
                                ' A folder already in htFid from an earlier point is not listed
                                ' again.
                                If htFid(xmlNodeList(i).Attributes("文件夾識別碼").Value) Is Nothing Then
                                    ' When the target's XML has any file entry keyed by 原始檔序號, the
                                    ' image node is made only if this 文稿 is one of the target's
                                    ' own descendants, matched by reference. Otherwise it is made
                                    ' for a 文稿 of any walked point.
                                    If Not sn.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號]") Is Nothing Then
                                        Dim m As Integer = 0
                                        ' SelectNodes is evaluated again on every pass, while the
                                        ' loop bound is fixed when the loop starts.
                                        For m = 0 To sn.xmlNode.SelectNodes("descendant::文稿").Count - 1
                                            If sn.xmlNode.SelectNodes("descendant::文稿").Item(m).Equals(xmlNodeList(i)) Then
                                                dn = New ImageDataNode("", Me, xmlNodeList(i).Attributes("文件夾識別碼").Value, sn, False)
                                                dn.Text = "文稿"
                                                fdn.DataNodes.Add(dn)
                                                Try
                                                    htFid.Add(xmlNodeList(i).Attributes("文件夾識別碼").Value, dn)
                                                Catch ex As Exception

                                                End Try
                                            End If
                                        Next
                                    Else
                                        dn = New ImageDataNode("", Me, xmlNodeList(i).Attributes("文件夾識別碼").Value, sn, False)
                                        dn.Text = "文稿"
                                        fdn.DataNodes.Add(dn)
                                        Try
                                            htFid.Add(xmlNodeList(i).Attributes("文件夾識別碼").Value, dn)
                                        Catch ex As Exception

                                        End Try
                                    End If
                                End If
                                '文稿或有頁面之來文
                                newDn = False

                                ' The DI file is built only for the target point. If any file
                                ' entry carries 原始檔序號, the match is on that attribute and the
                                ' label is 文書本文檔(DI). Otherwise the 文稿's 原始檔序號 value is matched
                                ' against 序號 and the label is 來文(DI).
                                If fdn.signNode.Equals(n) Then
                                    Dim FileName As String = ""
                                    Dim NodeName As String = ""
                                    Try
                                        If Not sn.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號]") Is Nothing Then
                                            Dim t As String = xmlNodeList(i).Attributes("原始檔序號").Value.ToString
                                            Dim fileSeq As XmlNode = sn.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" + xmlNodeList(i).Attributes("原始檔序號").Value + """]")
                                            FileName = sn.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" + xmlNodeList(i).Attributes("原始檔序號").Value + """]").SelectSingleNode("檔案名稱").InnerText
                                            NodeName = "文書本文檔(DI)"
                                        Else
                                            FileName = sn.xmlNode.SelectSingleNode(".//電子檔案資訊[@序號=""" + xmlNodeList(i).Attributes("原始檔序號").Value + """]").SelectSingleNode("檔案名稱").InnerText
                                            NodeName = "來文(DI)"
                                        End If
                                        dn = New DiDataNode("", filePath + "\" + FileName, Me)
                                        dn.Text = NodeName
                                        fdn.DataNodes.Add(dn)
                                        Try
                                            ' Registering the 文稿 element lets its 附件 grandchildren
                                            ' attach under this DI node.
                                            htDi.Add(xmlNodeList(i), dn)
                                        Catch ex As Exception

                                        End Try
                                    Catch ex As Exception

                                    End Try
                                End If
                            Catch ex As Exception

                            End Try
                        Else
                            ' A 文稿 without a folder id or pages runs the same DI lookup, followed
                            ' by its page files.
                            Try
                                If fdn.signNode.Equals(n) Then
                                    Dim FileName As String = ""
                                    Dim NodeName As String = ""
                                    Try
                                        If Not sn.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號]") Is Nothing Then
                                            FileName = sn.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" + xmlNodeList(i).Attributes("原始檔序號").Value + """]").SelectSingleNode("檔案名稱").InnerText
                                            NodeName = "文書本文檔(DI)"
                                        Else
                                            FileName = sn.xmlNode.SelectSingleNode(".//電子檔案資訊[@序號=""" + xmlNodeList(i).Attributes("原始檔序號").Value + """]").SelectSingleNode("檔案名稱").InnerText
                                            NodeName = "來文(DI)"
                                        End If
                                        dn = New DiDataNode("", filePath + "\" + FileName, Me)
                                        dn.Text = NodeName
                                        fdn.DataNodes.Add(dn)
                                        Try
                                            htDi.Add(xmlNodeList(i), dn)
                                        Catch ex As Exception

                                        End Try
                                    Catch ex As Exception

                                    End Try

                                    ' Pages under 文稿頁面檔/文稿頁面清單 are added straight to fdn as
                                    ' siblings of the DI node, not under it. A page whose file
                                    ' entry is missing is skipped on its own.
                                    Dim pages As XmlNodeList = xmlNodeList(i).SelectNodes("文稿頁面檔/文稿頁面清單/頁面")
                                    For page As Integer = 0 To pages.Count - 1
                                        Try

                                            FileName = sn.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" + pages(page).Attributes("原始檔序號").Value + """]").SelectSingleNode("檔案名稱").InnerText
                                            NodeName = "文稿頁面檔"
                                            Dim pageDn As DataNode = New PageDataNode("", filePath + "\" + FileName, Me)
                                            pageDn.Text = NodeName
                                            fdn.DataNodes.Add(pageDn)
                                        Catch ex As Exception

                                        End Try
                                    Next

                                End If
                            Catch ex As Exception

                            End Try
                        End If


                    ' An attachment is tried three ways, each reached only when the previous one
                    ' throws: an electronic-format file, then a page-file-format file, then an
                    ' image node built from the folder id.
                    Case "附件"
                        Dim anotherGetFile As Boolean = False
                        Dim refAttachment As String = ""
                        Dim jbAttachment As String = ""
                        Dim FileName As String = ""
                        ' Without 電子檔格式附件 both flags stay empty, and the first attempt below
                        ' throws on the missing element, which sends control to the fallback.
                        If xmlNodeList(i).SelectSingleNode("電子檔格式附件") Is Nothing Then
                            refAttachment = ""
                            jbAttachment = ""
                        Else
                            If xmlNodeList(i).SelectSingleNode("電子檔格式附件").Attributes("參考附件") Is Nothing Then
                                refAttachment = ""
                            Else
                                refAttachment = xmlNodeList(i).SelectSingleNode("電子檔格式附件").Attributes("參考附件").Value
                            End If
                            If xmlNodeList(i).SelectSingleNode("電子檔格式附件").Attributes("會辦附件") Is Nothing Then
                                jbAttachment = ""
                            Else
                                jbAttachment = xmlNodeList(i).SelectSingleNode("電子檔格式附件").Attributes("會辦附件").Value
                            End If
                        End If
                        Try
                            dn = New FileDataNode("", filePath + "\" + sn.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" + xmlNodeList(i).SelectSingleNode("電子檔格式附件").Attributes("原始檔序號").Value + """]").SelectSingleNode("檔案名稱").InnerText, Me)
                            FileName = "附件(" + sn.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" + xmlNodeList(i).SelectSingleNode("電子檔格式附件").Attributes("原始檔序號").Value + """]").SelectSingleNode("檔案名稱").InnerText + ")"
                            ' Only the exact value "Y" counts, and 參考附件 wins when both flags are
                            ' "Y".
                            If refAttachment = "Y" Then
                                dn.Text = FileName + "【參考附件】"
                            ElseIf jbAttachment = "Y" Then
                                dn.Text = FileName + "【會辦附件】"
                            Else
                                dn.Text = FileName
                            End If
                            ' The node goes under the one registered for the 附件's grandparent. If
                            ' that grandparent was not registered, for instance when the point is
                            ' not the target, the Add throws and the fallback runs, even though
                            ' this node was already built.
                            TryCast(htDi(xmlNodeList(i).ParentNode.ParentNode), DataNode).DataNodes.Add(dn)
                        Catch ex As Exception
                            anotherGetFile = True
                        End Try

                        If anotherGetFile Then

                            Dim secondTryAttachment As Boolean = False

                            Try

                                ' The second attempt reads 原始檔序號 from 文稿頁面檔格式附件 instead, and has
                                ' the same grandparent requirement.
                                dn = New FileDataNode("", filePath + "\" + sn.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" + xmlNodeList(i).SelectSingleNode("文稿頁面檔格式附件").Attributes("原始檔序號").Value + """]").SelectSingleNode("檔案名稱").InnerText, Me)
                                dn.Text = "附件(" + sn.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" + xmlNodeList(i).SelectSingleNode("文稿頁面檔格式附件").Attributes("原始檔序號").Value + """]").SelectSingleNode("檔案名稱").InnerText + ")"
                                TryCast(htDi(xmlNodeList(i).ParentNode.ParentNode), DataNode).DataNodes.Add(dn)
                            Catch ex As Exception
                                secondTryAttachment = True
                            End Try

                            If secondTryAttachment Then
                                If xmlNodeList(i).Attributes("文件夾識別碼") Is Nothing Then
                                    tempFid = ""
                                Else
                                    tempFid = xmlNodeList(i).Attributes("文件夾識別碼").Value
                                End If
                                ' The last attempt passes True as the final argument. Its label
                                ' comes from the first descendant 頁面's file name, or is plain 附件
                                ' when that lookup fails.
                                dn = New ImageDataNode("", Me, tempFid, sn, True)

                                Try

                                    dn.Text = "附件(" + sn.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" + xmlNodeList(i).SelectSingleNode(".//頁面").Attributes("原始檔序號").Value + """]").SelectSingleNode("檔案名稱").InnerText + ")"
                                Catch ex As Exception
                                    dn.Text = "附件"
                                End Try

                                Try
                                    ' A missing 物件識別碼 attribute throws here, and the Catch retries
                                    ' under the grandparent. An attachment with no registered
                                    ' parent at all is dropped.
                                    If htDi(xmlNodeList(i).Attributes("物件識別碼").Value) IsNot Nothing Then
                                        TryCast(htDi(xmlNodeList(i).Attributes("物件識別碼").Value), DataNode).DataNodes.Add(dn)
                                    Else
                                        TryCast(htDi(xmlNodeList(i).ParentNode.ParentNode), DataNode).DataNodes.Add(dn)
                                    End If
                                Catch ex As Exception
                                    Try
                                        TryCast(htDi(xmlNodeList(i).ParentNode.ParentNode), DataNode).DataNodes.Add(dn)
                                    Catch ex1 As Exception

                                    End Try

                                End Try

                            End If

                        End If
                End Select
            Next

            ' Once the target point's elements are handled, the table of opinions from it and
            ' every earlier point is attached as the last child, and the walk stops. If the target
            ' is not in the list, no opinion node is added.
            If n.Equals(sn) Then
                Dim an As DataNode = New CommentDataNode("簽核意見", dt, Me, 對應文稿檔案名稱_totol)
                fdn.DataNodes.Add(an)
                Exit For
            End If


        Next

    End Sub
End Class
