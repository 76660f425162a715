' Fills a Windows Forms tree node with the folders, files, pages and signing comments of one sign
' point, read from the signing XML held by XMLFile. The sign points in _簽核點定義清單 are walked in
' order, up to and including the target's own. Each relevant descendant element becomes a typed
' tree node: ImageTreeNode for folders, DiTreeNode for main documents, FileTreeNode for
' attachments and PageTreeNode for pages. Three hashtables carry parent nodes between loop steps
' so that later elements can hang under earlier ones. Every file name passes through PathInFolder,
' which rejects names that resolve outside filePath.
Imports System.Xml
Partial Public Class XMLFile
    ''' <summary>
    ''' Rebuilds ftn.Nodes from scratch for the sign point in ftn.signNode; when that sign point is
    ''' reached, a CommentTreeNode with every comment row gathered so far is added last and the walk
    ''' stops.
    ''' </summary>
    Public Sub proccessTo(ByVal ftn As FlowNodeTreeNode)

        '紀錄暫存用的文件夾識別碼，再強制基層非文書業務角色情形
        Dim fidCach As New Hashtable
        ' Keyed by the XmlNode element itself (電子來文, 紙本來文, 文稿, 子文簽核文件夾), so children reach their
        ' parent through ParentNode or ParentNode.ParentNode.
        Dim fodCach As New Hashtable
        ' Keyed by 文件夾識別碼 so that each folder id yields at most one "文稿" node, even when several
        ' sign points carry it.
        Dim folderCach As New Hashtable
        Dim sign As SignNode = ftn.signNode

        ' Clearing first means a repeated call replaces the tree instead of appending a second
        ' copy.
        ftn.Nodes.Clear()

        '組轉資料表，用於顯示簽核意見
        Dim dtLovedOne As New DataTable
        Dim ac As DataColumn
        Dim ar As DataRow
        Dim fid As String = ""

        '==== 創建表格 ====
        ac = New DataColumn
        ac.DataType = System.Type.GetType("System.String")
        ac.ColumnName = "機關"
        dtLovedOne.Columns.Add(ac)

        ac = New DataColumn
        ac.DataType = System.Type.GetType("System.String")
        ac.ColumnName = "單位"
        dtLovedOne.Columns.Add(ac)

        ac = New DataColumn
        ac.DataType = System.Type.GetType("System.String")
        ac.ColumnName = "職稱"
        dtLovedOne.Columns.Add(ac)

        ac = New DataColumn
        ac.DataType = System.Type.GetType("System.String")
        ac.ColumnName = "姓名"
        dtLovedOne.Columns.Add(ac)

        ac = New DataColumn
        ac.DataType = System.Type.GetType("System.String")
        ac.ColumnName = "簽章時間"
        dtLovedOne.Columns.Add(ac)

        ac = New DataColumn
        ac.DataType = System.Type.GetType("System.String")
        ac.ColumnName = "簽核意見"
        dtLovedOne.Columns.Add(ac)

        ac = New DataColumn
        ac.DataType = System.Type.GetType("System.String")
        ac.ColumnName = "對應文稿檔案名稱"
        dtLovedOne.Columns.Add(ac)

        Dim commentDrName As String = ""
        Dim attachmentName As String = ""
        Dim al_atta As New ArrayList
        Dim al_atta2 As New ArrayList
        Dim commentDrContent As String = ""
        Dim attaLen As Integer = 0
        Dim simpLen As Integer = 0

        ' The loop leaves through Exit For once the target's own sign point is done; if that sign
        ' point is not in the list, all entries are walked and no comment node is added.
        For i As Integer = 0 To _簽核點定義清單.Count - 1
            Dim sn As SignNode = _簽核點定義清單(i)

            'step1.Nodes在產生文稿與簽核文件夾時是要判斷簽核點文稿文件夾的!!!!!
            Dim nl As XmlNodeList = sn.xmlNode.SelectNodes(".//文稿 | .//簽核文稿 | .//附件參照 | .//來文內容 | .//附件 | .//異動資訊 | .//電子來文 | .//紙本來文 | .//紙本來文/頁面  | .//子文簽核文件夾")
            ' Comments are read from each 異動資訊 as it is reached, and they are indexed by ii
            ' below.
            Dim commentNoli As XmlNodeList = Nothing
            ' Holds every 文稿 of this sign point, used to tell whether a comment's URI points at
            ' one of them.
            Dim simpNoli As XmlNodeList = sn.xmlNode.SelectNodes(".//文稿")
            For j As Integer = 0 To nl.Count - 1
                Select Case nl(j).Name
                    '===================================================產生 簽核意見===============================================================
                    Case "異動資訊"

                        ' al_atta gets exactly one entry per comment, the URI or "null", so
                        ' al_atta(ii) stays aligned with commentNoli(ii).
                        al_atta.Clear()

                        commentNoli = nl(j).SelectNodes("簽核意見")
                        attaLen = commentNoli.Count
                        ' With comments present, one row is written per comment; with none, the
                        ' Else branch still writes one row holding the signer and time.
                        If attaLen > 0 Then
                            For ii As Integer = 0 To attaLen - 1

                                If commentNoli(ii).Attributes("URI") IsNot Nothing Then

                                    al_atta.Add(commentNoli(ii).Attributes("URI").Value)
                                    simpLen = simpNoli.Count
                                    al_atta2.Clear()
                                    For jj As Integer = 0 To simpLen - 1
                                        al_atta2.Add(simpNoli(jj).Attributes("原始檔序號").Value)
                                    Next
                                    ' The URI counts as a draft link only when it equals some 文稿's
                                    ' 原始檔序號; e.g. URI "3" with drafts "1" and "3" gives a match,
                                    ' and the file name is read from the 電子檔案資訊 with 原始檔序號 3.
                                    If al_atta2.IndexOf(al_atta(ii)) > -1 Then
                                        attachmentName = sn.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號='" + al_atta(ii) + "']").SelectSingleNode("檔案名稱").InnerText
                                    Else
                                        attachmentName = ""
                                    End If

                                Else
                                    ' The placeholder only keeps the index aligned; the row's file
                                    ' name column stays empty.
                                    al_atta.Add("null")
                                    attachmentName = ""
                                End If


                                ar = dtLovedOne.NewRow

                                commentDrContent = ""

                                ' Each field has its own Try because SelectSingleNode returns
                                ' Nothing for a missing element and .InnerText then throws; the
                                ' caught error leaves just that column unset and the row is still
                                ' added.
                                Try
                                    ar.Item("機關") = nl(j).SelectSingleNode("簽核人員/機關/全銜").InnerText
                                    commentDrContent += "機關：" + ar.Item("機關") + vbTab
                                Catch ex As Exception
                                End Try
                                Try
                                    ar.Item("單位") = nl(j).SelectSingleNode("簽核人員/單位").InnerText
                                    commentDrContent += "單位：" + ar.Item("單位") + vbTab
                                Catch ex As Exception
                                End Try
                                Try
                                    ar.Item("職稱") = nl(j).SelectSingleNode("簽核人員/職稱").InnerText
                                    commentDrContent += "職稱：" + ar.Item("職稱") + vbTab
                                Catch ex As Exception
                                End Try
                                Try
                                    ar.Item("姓名") = nl(j).SelectSingleNode("簽核人員/姓名").InnerText
                                    commentDrContent += "姓名：" + ar.Item("姓名") + vbTab
                                Catch ex As Exception
                                End Try
                                Try
                                    ar.Item("簽章時間") = nl(j).SelectSingleNode("簽章時間").InnerText
                                    commentDrContent += "簽章時間：" + ar.Item("簽章時間") + vbTab
                                Catch ex As Exception
                                End Try
                                Try
                                    ar.Item("簽核意見") = commentNoli(ii).InnerText
                                    commentDrContent += "簽核意見：" + ar.Item("簽核意見") + vbTab
                                Catch ex As Exception
                                End Try
                                Try
                                    ar.Item("對應文稿檔案名稱") = attachmentName
                                    commentDrContent += "對應文稿檔案名稱：" + ar.Item("對應文稿檔案名稱") + vbTab
                                Catch ex As Exception
                                End Try

                                dtLovedOne.Rows.Add(ar)
                                commentDrContent &= vbCrLf
                            Next
                        Else
                            ' Built the same way as a per-comment row, with the file name column
                            ' always set to an empty string.
                            ar = dtLovedOne.NewRow

                            attachmentName = ""
                            commentDrContent = ""

                            Try
                                ar.Item("機關") = nl(j).SelectSingleNode("簽核人員/機關/全銜").InnerText
                                commentDrContent += "機關：" + ar.Item("機關") + vbTab
                            Catch ex As Exception
                            End Try
                            Try
                                ar.Item("單位") = nl(j).SelectSingleNode("簽核人員/單位").InnerText
                                commentDrContent += "單位：" + ar.Item("單位") + vbTab
                            Catch ex As Exception
                            End Try
                            Try
                                ar.Item("職稱") = nl(j).SelectSingleNode("簽核人員/職稱").InnerText
                                commentDrContent += "職稱：" + ar.Item("職稱") + vbTab
                            Catch ex As Exception
                            End Try
                            Try
                                ar.Item("姓名") = nl(j).SelectSingleNode("簽核人員/姓名").InnerText
                                commentDrContent += "姓名：" + ar.Item("姓名") + vbTab
                            Catch ex As Exception
                            End Try
                            Try
                                ar.Item("簽章時間") = nl(j).SelectSingleNode("簽章時間").InnerText
                                commentDrContent += "簽章時間：" + ar.Item("簽章時間") + vbTab
                            Catch ex As Exception
                            End Try
                            Try
                                ' There are no 簽核意見 children in this branch, so this lookup finds
                                ' nothing and the comment column stays unset.
                                ar.Item("簽核意見") = nl(j).SelectSingleNode("簽核意見").InnerText
                                commentDrContent += "簽核意見：" + ar.Item("簽核意見") + vbTab
                            Catch ex As Exception
                            End Try
                            Try
                                ar.Item("對應文稿檔案名稱") = attachmentName
                                commentDrContent += "對應文稿檔案名稱：" + ar.Item("對應文稿檔案名稱") + vbTab
                            Catch ex As Exception
                            End Try
                            dtLovedOne.Rows.Add(ar)
                            commentDrContent &= vbCrLf
                        End If

                    Case "簽核文稿"
                        ' A missing 文件夾識別碼 gives an empty fid rather than an error.
                        If nl(j).Attributes("文件夾識別碼") Is Nothing Then fid = "" Else fid = nl(j).Attributes("文件夾識別碼").Value

                        ' The last argument checks the element name; here it is "簽核文稿", so it is
                        ' False.
                        Dim cacheTN As System.Windows.Forms.TreeNode = New ImageTreeNode("", Me, fid, sign, nl(j).Name.Equals("附件參照") Or nl(j).Name.Equals("附件"))
                        cacheTN.Text = "簽核文稿"
                        ' Searches the whole document for any element with the same folder id that
                        ' has a 頁面清單/頁面 child; if there is none, the label gets the data-error
                        ' suffix but the node is still added.
                        If Me._xmlDocument.SelectSingleNode("//*[@文件夾識別碼=""" & TryCast(cacheTN, ImageTreeNode).fid & """]/頁面清單/頁面") Is Nothing Then
                            cacheTN.Text &= "(資料錯誤，無法呈現)"
                        End If
                        ftn.Nodes.Add(cacheTN)

                        ' A repeated 文稿序號 maps to the latest node, so a 附件參照 goes under the
                        ' 簽核文稿 of its own sign point.
                        fidCach(nl(j).Attributes("文稿序號").Value) = cacheTN
                    Case "附件參照"
                        If nl(j).Attributes("文件夾識別碼") Is Nothing Then fid = "" Else fid = nl(j).Attributes("文件夾識別碼").Value

                        Dim cacheTN As System.Windows.Forms.TreeNode = New ImageTreeNode("", Me, fid, sign, nl(j).Name.Equals("附件參照") Or nl(j).Name.Equals("附件"))
                        cacheTN.Text = "附件參照"
                        Try
                            ' An unknown 文稿序號 makes TryCast yield Nothing, the .Nodes access
                            ' throws and is caught, so the 附件參照 is left out of the tree.
                            TryCast(fidCach.Item(nl(j).Attributes("文稿序號").Value), ImageTreeNode).Nodes.Add(cacheTN)
                        Catch ex As Exception
                        End Try

                    Case "來文內容"

                        If nl(j).Attributes("文件夾識別碼") Is Nothing Then fid = "" Else fid = nl(j).Attributes("文件夾識別碼").Value

                        Dim cacheTN As System.Windows.Forms.TreeNode = New ImageTreeNode("", Me, fid, sign, nl(j).Name.Equals("附件參照") Or nl(j).Name.Equals("附件"))
                        cacheTN.Text = "來文內容"
                        ftn.Nodes.Add(cacheTN)
                        Try
                            ' Hashtable.Add throws on a duplicate key, so for a repeated 文稿序號 the
                            ' first 來文內容 stays cached (unlike 簽核文稿, which overwrites).
                            fidCach.Add(nl(j).SelectSingleNode("文稿序號").InnerText, cacheTN)
                        Catch ex As Exception
                        End Try

                    Case "電子來文"
                        Try
                            '再強制基層非文書業務角色情形，還是要顯示來文本文，但資料夾的身分要改由承辦人提供之
                            If ftn.signNode.Equals(sn) Then
                                ' Only the target's own sign point builds this node; any failed
                                ' lookup or a path outside the folder is caught below and the
                                ' element is skipped.
                                Dim cacheTN As System.Windows.Forms.TreeNode = New DiTreeNode("", PathInFolder(sign.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" & nl(j).Attributes("原始檔序號").Value & """]").SelectSingleNode("檔案名稱").InnerText))
                                cacheTN.Text = "文書本文檔-電子來文"
                                ftn.Nodes.Add(cacheTN)
                                Try
                                    ' Cached under the element so that its children can find this
                                    ' node through ParentNode.
                                    fodCach.Add(nl(j), cacheTN)
                                Catch ex As Exception
                                End Try

                            Else
                                Continue For
                            End If

                        Catch ex As Exception
                            Continue For
                        End Try
                    Case "紙本來文"
                        ' Paper documents get a plain TreeNode with no file behind it; their 頁面
                        ' children are attached under it by the 頁面 case.
                        If ftn.signNode.Equals(sn) Then
                            Dim cacheTN As New System.Windows.Forms.TreeNode
                            cacheTN.Text = "紙本來文"
                            cacheTN.SelectedImageIndex = 5
                            cacheTN.ImageIndex = 5
                            ftn.Nodes.Add(cacheTN)
                            Try
                                ' Other sign points never add their 紙本來文 to fodCach, so their
                                ' pages find no parent and are dropped.
                                fodCach.Add(nl(j), cacheTN)
                            Catch ex As Exception
                            End Try

                        Else
                            Continue For
                        End If
                    Case "子文簽核文件夾"
                        '再強制基層非文書業務角色情形，還是要顯示來文本文，但資料夾的身分要改由承辦人提供之
                        ftn.Nodes.Clear()
                        ' Uses the i-th 簽核資訊 in the whole document, which matches the current sign
                        ' point only when _簽核點定義清單 follows the document's order; this case has no
                        ' Try, so a missing 子文簽核文件夾 or 檔案清單 raises out of the method.
                        Dim sign1 As XmlNode = sign.xmlNode.SelectNodes("//簽核資訊").Item(i)
                        Dim filename As String = ""
                        Dim counter2 As Integer = 0
                        Dim sub1 As XmlNode = sign1.SelectSingleNode("子文簽核文件夾")
                        Dim mother As XmlNode = sub1.SelectSingleNode("母文")
                        Dim fileList As XmlNode = sub1.SelectSingleNode("檔案清單")
                        If mother Is Nothing Then
                            ' The 檔案數 attribute text is converted to Integer implicitly; a
                            ' non-numeric value throws.
                            counter2 = fileList.Attributes("檔案數").Value
                        Else
                            counter2 = fileList.Attributes("檔案數").Value
                        End If
                        ' The files are looked up by 序號 from 0 to count − 1; e.g. 檔案數 "3" reads 序號
                        ' 0, 1 and 2.
                        For n = 0 To counter2 - 1
                            If mother Is Nothing Then
                                filename = fileList.SelectSingleNode(".//電子檔案資訊[@序號=""" & n & """]").SelectSingleNode("檔案名稱").InnerText
                            Else
                                filename = fileList.SelectSingleNode(".//電子檔案資訊[@序號=""" & n & """]").SelectSingleNode("檔案名稱").InnerText
                            End If
                            ' Only the exact spellings ".di" and ".DI" count as main documents; a
                            ' mixed-case ".Di" falls through to the file branch.
                            If filename.Contains(".di") Or filename.Contains(".DI") Then
                                Dim node1 As System.Windows.Forms.TreeNode = New DiTreeNode("", PathInFolder(filename))
                                node1.Text = filename
                                ftn.Nodes.Add(node1)
                                Try
                                    ' The first .di file takes the cache key for this element; Add
                                    ' throws for later ones and they are only listed.
                                    fodCach.Add(nl(j), node1)
                                Catch ex As Exception

                                End Try
                            Else
                                ' sub1 was read from this same path, so the check holds whenever
                                ' the code gets here, and the FileTreeNode branch runs.
                                If sign1.SelectSingleNode("子文簽核文件夾") IsNot Nothing Then
                                    Dim cacheTN As System.Windows.Forms.TreeNode = New FileTreeNode("", PathInFolder(filename))
                                    cacheTN.Text = filename
                                    ftn.Nodes.Add(cacheTN)
                                    Try
                                        TryCast(fodCach(nl(j).ParentNode), System.Windows.Forms.TreeNode).Nodes.Add(cacheTN)
                                    Catch ex As Exception
                                    End Try
                                Else
                                    Dim cacheTN As System.Windows.Forms.TreeNode = New PageTreeNode("", PathInFolder(filename))
                                    cacheTN.Text = filename
                                    ftn.Nodes.Add(cacheTN)
                                    Try
                                        TryCast(fodCach(nl(j).ParentNode), System.Windows.Forms.TreeNode).Nodes.Add(cacheTN)
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                        Next
                    Case "頁面"
                        Dim filename As String = ""
                        Try
                            ' The leading "//" searches the whole document, not just the sign
                            ' point, for the page's file record.
                            filename = sign.xmlNode.SelectSingleNode("//電子檔案資訊[@原始檔序號=""" & nl(j).Attributes("原始檔序號").Value & """]").SelectSingleNode("檔案名稱").InnerText
                            Dim cacheTN As System.Windows.Forms.TreeNode = New PageTreeNode("", PathInFolder(filename))
                            cacheTN.Text = "頁面"
                            ' Hangs the page under its cached 紙本來文; without that parent the call
                            ' throws and the page is dropped.
                            TryCast(fodCach(nl(j).ParentNode), System.Windows.Forms.TreeNode).Nodes.Add(cacheTN)
                        Catch ex As Exception
                        End Try

                    Case "文稿"

                        '文書業務角色處理模式

                        '再強制基層非文書業務角色情形，還是要顯示來文本文，但卷證身分要改由承辦人提供之
                        If nl(j).Attributes("文件夾識別碼") IsNot Nothing And nl(j).SelectSingleNode(".//頁面") IsNot Nothing Then

                            Dim isFileFolder As Boolean = True

                            Try

                                ' The 文稿 node is added only the first time a folder id is seen, no
                                ' matter how many sign points repeat it.
                                If folderCach(nl(j).Attributes("文件夾識別碼").Value) Is Nothing Then
                                    ' When the sign point has file records keyed by 原始檔序號, the
                                    ' folder node is built only for a 文稿 that belongs to the
                                    ' target's own sign point; otherwise it is built for a 文稿 of
                                    ' any sign point.
                                    If sign.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號]") IsNot Nothing Then
                                        ' Compares by node identity, so only the very same element
                                        ' from the current list matches.
                                        For ii As Integer = 0 To sign.xmlNode.SelectNodes("descendant::文稿").Count - 1
                                            If sign.xmlNode.SelectNodes("descendant::文稿").Item(ii).Equals(nl(j)) Then
                                                Dim cacheTN As System.Windows.Forms.TreeNode = New ImageTreeNode("", Me, nl(j).Attributes("文件夾識別碼").Value, sign, False)
                                                cacheTN.Text = "文稿"
                                                ftn.Nodes.Add(cacheTN)
                                                Try
                                                    folderCach.Add(nl(j).Attributes("文件夾識別碼").Value, cacheTN)
                                                Catch ex As Exception
                                                End Try
                                            End If
                                        Next
                                    Else
                                        Dim cacheTN As System.Windows.Forms.TreeNode = New ImageTreeNode("", Me, nl(j).Attributes("文件夾識別碼").Value, sign, False)
                                        cacheTN.Text = "文稿"
                                        ftn.Nodes.Add(cacheTN)
                                        Try
                                            folderCach.Add(nl(j).Attributes("文件夾識別碼").Value, cacheTN)
                                        Catch ex As Exception
                                        End Try
                                    End If

                                End If

                                isFileFolder = False

                                '再強制基層非文書業務角色情形，還是要顯示來文本文，但資料夾的身分要改由承辦人提供之
                                If ftn.signNode.Equals(sn) Then
                                    Dim filename As String = ""
                                    Dim returnText As String = ""
                                    Try
                                        ' Sign points with 原始檔序號 records are read as the office's
                                        ' own document and labelled 文書本文檔(DI); without them the
                                        ' 文稿's 原始檔序號 is matched against 序號 instead and labelled
                                        ' 來文(DI).
                                        If sign.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號]") IsNot Nothing Then

                                            Dim originalSerial As String = nl(j).Attributes("原始檔序號").Value.ToString
                                            Dim fileInfoNode As XmlNode = sign.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" & nl(j).Attributes("原始檔序號").Value & """]")
                                            filename = sign.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" & nl(j).Attributes("原始檔序號").Value & """]").SelectSingleNode("檔案名稱").InnerText

                                            returnText = "文書本文檔(DI)"
                                        Else
                                            filename = sign.xmlNode.SelectSingleNode(".//電子檔案資訊[@序號=""" & nl(j).Attributes("原始檔序號").Value & """]").SelectSingleNode("檔案名稱").InnerText

                                            returnText = "來文(DI)"
                                        End If
                                        Dim cacheTN As System.Windows.Forms.TreeNode = New DiTreeNode("", PathInFolder(filename))
                                        cacheTN.Text = returnText
                                        ftn.Nodes.Add(cacheTN)
                                        Try
                                            ' Caching the 文稿 element lets its 附件 children find
                                            ' this DiTreeNode two levels up.
                                            fodCach.Add(nl(j), cacheTN)
                                        Catch ex As Exception
                                        End Try
                                    Catch ex As Exception
                                    End Try

                                End If

                            Catch ex As Exception
                            End Try

                        Else

                            'step2.處理非承辦人角色，因為頁面檔轉化問題導致無法顯示非承辦人角色的目錄樹，必須要強制顯示在承辦人角色上(這樣其它角色要不要可以複寫)
                            Try
                                '再強制基層非文書業務角色情形，還是要顯示來文本文，但資料夾的身分要改由承辦人提供之
                                If ftn.signNode.Equals(sn) Then
                                    Dim filename As String = ""
                                    Dim returnText As String = ""
                                    Try
                                        If sign.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號]") IsNot Nothing Then
                                            filename = sign.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" & nl(j).Attributes("原始檔序號").Value & """]").SelectSingleNode("檔案名稱").InnerText
                                            returnText = "文書本文檔(DI)"
                                        Else
                                            filename = sign.xmlNode.SelectSingleNode(".//電子檔案資訊[@序號=""" & nl(j).Attributes("原始檔序號").Value & """]").SelectSingleNode("檔案名稱").InnerText
                                            returnText = "來文(DI)"
                                        End If
                                        Dim cacheTN As System.Windows.Forms.TreeNode = New DiTreeNode("", PathInFolder(filename))
                                        cacheTN.Text = returnText
                                        ftn.Nodes.Add(cacheTN)
                                        Try
                                            fodCach.Add(nl(j), cacheTN)
                                        Catch epg As Exception
                                        End Try
                                    Catch epp As Exception
                                    End Try


                                    ' Pages of a 文稿 without a folder id or 頁面 are listed flat at
                                    ' the top level of ftn, each one on its own so that a bad page
                                    ' skips only itself.
                                    Dim nodo As XmlNodeList = nl(j).SelectNodes("文稿頁面檔/文稿頁面清單/頁面")
                                    For nk As Integer = 0 To nodo.Count - 1
                                        Try
                                            filename = sign.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" & nodo(nk).Attributes("原始檔序號").Value & """]").SelectSingleNode("檔案名稱").InnerText

                                            returnText = "文稿頁面檔"
                                            Dim cacheTN As System.Windows.Forms.TreeNode = New PageTreeNode("", PathInFolder(filename))
                                            cacheTN.Text = returnText
                                            ftn.Nodes.Add(cacheTN)
                                        Catch ep As Exception
                                        End Try

                                    Next

                                End If
                            Catch exx As Exception
                            End Try

                        End If

                    Case "附件"
                        Dim haveWrong As Boolean = False
                        Dim caxx As String = ""
                        Dim cax As String = ""
                        Dim acax As String = ""
                        ' A 附件 without 電子檔格式附件 has both flags empty and fails the first attempt
                        ' below, which moves on to the fallbacks.
                        If nl(j).SelectSingleNode("電子檔格式附件") Is Nothing Then
                            caxx = ""
                            cax = ""
                        Else
                            If nl(j).SelectSingleNode("電子檔格式附件").Attributes("參考附件") Is Nothing Then caxx = "" Else caxx = nl(j).SelectSingleNode("電子檔格式附件").Attributes("參考附件").Value
                            If nl(j).SelectSingleNode("電子檔格式附件").Attributes("會辦附件") Is Nothing Then cax = "" Else cax = nl(j).SelectSingleNode("電子檔格式附件").Attributes("會辦附件").Value
                        End If
                        Try
                            ' First attempt: the attachment file comes from 電子檔格式附件's 原始檔序號, and
                            ' the node goes under the cached element two levels up.
                            Dim cacheTN As System.Windows.Forms.TreeNode = New FileTreeNode("", PathInFolder(sign.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" & nl(j).SelectSingleNode("電子檔格式附件").Attributes("原始檔序號").Value & """]").SelectSingleNode("檔案名稱").InnerText))
                            acax = "附件(" & sign.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" & nl(j).SelectSingleNode("電子檔格式附件").Attributes("原始檔序號").Value & """]").SelectSingleNode("檔案名稱").InnerText & ")"
                            ' 參考附件 takes precedence; e.g. file "a.pdf" with both flags "Y" is
                            ' labelled "附件(a.pdf)【參考附件】" only.
                            If caxx = "Y" Then
                                cacheTN.Text = acax + "【參考附件】"
                            ElseIf cax = "Y" Then
                                cacheTN.Text = acax + "【會辦附件】"
                            Else
                                cacheTN.Text = acax
                            End If
                            ' Any failure here, a missing element, a missing file record or an
                            ' uncached grandparent, sets haveWrong and triggers the fallbacks.
                            TryCast(fodCach(nl(j).ParentNode.ParentNode), System.Windows.Forms.TreeNode).Nodes.Add(cacheTN)
                        Catch ex As Exception
                            haveWrong = True
                        End Try
                        If haveWrong Then
                            Dim haveWrong2 As Boolean = False
                            Try
                                ' Second attempt: the file comes from 文稿頁面檔格式附件 instead, with the
                                ' same parent lookup.
                                Dim cacheTN As System.Windows.Forms.TreeNode = New FileTreeNode("", PathInFolder(sign.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" & nl(j).SelectSingleNode("文稿頁面檔格式附件").Attributes("原始檔序號").Value & """]").SelectSingleNode("檔案名稱").InnerText))
                                cacheTN.Text = "附件(" & sign.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" & nl(j).SelectSingleNode("文稿頁面檔格式附件").Attributes("原始檔序號").Value & """]").SelectSingleNode("檔案名稱").InnerText & ")"
                                TryCast(fodCach(nl(j).ParentNode.ParentNode), System.Windows.Forms.TreeNode).Nodes.Add(cacheTN)
                            Catch ex As Exception
                                haveWrong2 = True
                            End Try
                            If haveWrong2 Then
                                ' Last attempt: an image folder node flagged as an attachment,
                                ' which is built even when no file record is found.
                                If nl(j).Attributes("文件夾識別碼") Is Nothing Then fid = "" Else fid = nl(j).Attributes("文件夾識別碼").Value
                                Dim cacheTN As System.Windows.Forms.TreeNode = New ImageTreeNode("", Me, fid, sign, True)
                                Try
                                    ' The label names the first descendant 頁面's file; if any step
                                    ' of that lookup fails, it is just "附件".
                                    cacheTN.Text = "附件(" & sign.xmlNode.SelectSingleNode(".//電子檔案資訊[@原始檔序號=""" & nl(j).SelectSingleNode(".//頁面").Attributes("原始檔序號").Value & """]").SelectSingleNode("檔案名稱").InnerText & ")"
                                Catch ex As Exception
                                    cacheTN.Text = "附件"
                                End Try
                                Try
                                    ' Tries the entry cached under the 物件識別碼 value first; a
                                    ' missing attribute throws and the Catch goes on to the
                                    ' grandparent.
                                    If fodCach(nl(j).Attributes("物件識別碼").Value) IsNot Nothing Then
                                        TryCast(fodCach(nl(j).Attributes("物件識別碼").Value), System.Windows.Forms.TreeNode).Nodes.Add(cacheTN)
                                    Else
                                        TryCast(fodCach(nl(j).ParentNode.ParentNode), System.Windows.Forms.TreeNode).Nodes.Add(cacheTN)
                                    End If
                                Catch ex As Exception
                                    Try
                                        ' If this parent is not cached either, the node is not
                                        ' added anywhere.
                                        TryCast(fodCach(nl(j).ParentNode.ParentNode), System.Windows.Forms.TreeNode).Nodes.Add(cacheTN)
                                    Catch ep As Exception
                                    End Try
                                End Try
                            End If
                        End If
                End Select
            Next
            ' Only at the target's own sign point does the comment node go in, last among ftn's
            ' children, so it holds rows from this and all earlier sign points.
            If sn.Equals(sign) Then
                Dim cacheTNN As System.Windows.Forms.TreeNode = New CommentTreeNode("簽核意見", dtLovedOne)
                ftn.Nodes.Add(cacheTNN)

                Exit For    '已經處理完文件夾了，離開回圈

            End If
        Next

    End Sub

    ''' <summary>
    ''' Builds filePath &amp; "\" &amp; name and throws an IOException when the resolved path lies
    ''' outside filePath; callers inside a Try then drop the node for that file.
    ''' </summary>
    Private Function PathInFolder(ByVal name As String) As String
        Dim combined As String = filePath & "\" & name
        ' Resolving filePath with a trailing separator gives the base that the full path must
        ' start with.
        Dim baseDir As String = System.IO.Path.GetFullPath(filePath & "\")
        ' The trailing separator keeps a sibling folder from passing; e.g. base "C:\docs\" does
        ' not prefix "C:\docs2\a", which the name "..\docs2\a" resolves to.
        If Not baseDir.EndsWith(System.IO.Path.DirectorySeparatorChar) Then baseDir &= System.IO.Path.DirectorySeparatorChar
        Dim fullPath As String = System.IO.Path.GetFullPath(combined)
        ' The prefix test ignores case; e.g. with filePath "C:\docs", the name "sub\a.di" resolves
        ' to "C:\docs\sub\a.di" and passes, while "..\x.txt" resolves to "C:\x.txt" and throws.
        If Not fullPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) Then
            Throw New System.IO.IOException("檔案名稱不在文件夾內：" & name)
        End If
        ' Returns the combined string as built, not the resolved full path, so the ".." segments
        ' in a passing name stay in the result.
        Return combined
    End Function
End Class
