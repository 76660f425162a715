' Edits the drop-down settings file ddlSet.xml in the program folder. On load the file is read
' into doc, and the combo box is filled with "category-Name" entries for four element tags,
' followed by a trailing "新增..." entry. Choosing an entry shows the matching element's text, and
' leaving the text box writes it back into doc in memory. Only the confirm button saves doc to
' disk before closing the form. Choosing the last entry opens AddList on the same doc and then
' rebuilds the list.
Imports System.Xml

Public Class SetForm

    Dim doc As System.Xml.XmlDocument = Nothing

    Private Sub SetForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        doc = New System.Xml.XmlDocument()
        ' When the file is missing, doc stays an empty document and the combo box is left
        ' unfilled.
        If System.IO.File.Exists(Application.StartupPath & "\ddlSet.xml") = False Then
            ShowWarnMsg("無法取得下拉選單資料-請確認設定檔是否存在" & vbCrLf & Application.StartupPath & "\ddlSet.xml")
            Exit Sub
        End If
        doc.Load(Application.StartupPath & "\ddlSet.xml")
        InitDdl()
    End Sub

    ''' <summary>
    ''' 確認按鈕
    ''' </summary>
    Private Sub btSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btSave.Click
        ' The guard skips saving when nothing was loaded, so a missing settings file is not
        ' replaced by an empty one.
        If doc.DocumentElement IsNot Nothing Then doc.Save(Application.StartupPath & "\ddlSet.xml")
        Me.Close()
    End Sub

    Private Sub ddlSystemList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddlSystemList.SelectedIndexChanged
        Dim cbx As ComboBox = sender
        If cbx.SelectedIndex = -1 Then Exit Sub
        ' The last item is always the "新增..." entry added by InitDdl, so any other index is an
        ' existing setting.
        If cbx.SelectedIndex <> cbx.Items.Count - 1 Then
            Dim strKey As String = cbx.Items(cbx.SelectedIndex).ToString()
            ' "作業系統-Windows" splits into category "作業系統" and name "Windows". A name that contains
            ' "-" is cut at its first dash.
            Dim arrKeys As String() = strKey.Split("-")

            If arrKeys.Length > 1 Then
                txContent.Text = GetElementValueByAttribute(arrKeys(0), arrKeys(1))
            End If
        Else
            '選擇最後一項-新增選項
            Dim fm As New AddList(doc)
            fm.ShowDialog()
            If fm.isSaved Then
                ' Items are cleared before InitDdl because InitDdl only appends, and skipping this
                ' would list every entry twice.
                cbx.Items.Clear()
                InitDdl()
                ' Setting SelectedIndex inside SetDdl raises this handler again, which loads the
                ' new item's text into txContent.
                SetDdl(cbx, fm.GetAddItem)
            End If
        End If
    End Sub

    ''' <summary>
    ''' 離開焦點時儲存目前內容
    ''' </summary>
    Private Sub txContent_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txContent.Leave
        If ddlSystemList.SelectedIndex = -1 Then Exit Sub
        ' Nothing is written when no setting is selected or when the selection is the "新增..."
        ' entry.
        If ddlSystemList.SelectedIndex = ddlSystemList.Items.Count - 1 Then Exit Sub
        Dim strKey As String = ddlSystemList.Items(ddlSystemList.SelectedIndex).ToString()
        Dim arrKeys As String() = strKey.Split("-")

        If arrKeys.Length > 1 Then
            ' This only updates doc in memory. The file changes when btSave is clicked.
            SaveElementValueByAttribute(arrKeys(0), arrKeys(1))
        End If
    End Sub

    ''' <summary>
    ''' 初始化下拉選單
    ''' </summary>
    Private Sub InitDdl()

        Dim list As Xml.XmlNodeList = Nothing
        list = doc.GetElementsByTagName("作業系統")
        If list.Count > 0 Then
            For Each key As XmlNode In list
                ' Elements without a Name attribute are left out, since their entries could not be
                ' matched back to a node later.
                If IsNothing(key.Attributes("Name")) = False Then
                    ddlSystemList.Items.Add("作業系統" & "-" & key.Attributes("Name").InnerText)
                End If
            Next
        End If

        list = doc.GetElementsByTagName("IIS版本")
        If list.Count > 0 Then
            For Each key As XmlNode In list
                If IsNothing(key.Attributes("Name")) = False Then
                    ddlSystemList.Items.Add("IIS版本" & "-" & key.Attributes("Name").InnerText)
                End If
            Next
        End If

        list = doc.GetElementsByTagName("NET版本")
        If list.Count > 0 Then
            For Each key As XmlNode In list
                If IsNothing(key.Attributes("Name")) = False Then
                    ddlSystemList.Items.Add("NET版本" & "-" & key.Attributes("Name").InnerText)
                End If
            Next
        End If

        list = doc.GetElementsByTagName("資料庫")
        If list.Count > 0 Then
            For Each key As XmlNode In list
                If IsNothing(key.Attributes("Name")) = False Then
                    ddlSystemList.Items.Add("資料庫" & "-" & key.Attributes("Name").InnerText)
                End If
            Next
        End If

        ' This must stay the last item, because both handlers use the final index to recognise it.
        ddlSystemList.Items.Add("新增...")

    End Sub

    ''' <summary>
    ''' 設定下拉選單
    ''' </summary>
    Private Sub SetDdl(ByVal cbx As ComboBox, ByVal argValue As String)
        If cbx.Items.Count > 0 Then
            For i As Integer = 0 To cbx.Items.Count - 1
                ' Matching is on the exact "category-Name" text. When no item matches, the current
                ' selection is kept.
                If cbx.Items(i).ToString = argValue Then
                    cbx.SelectedIndex = i
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' 取得元素內容
    ''' </summary>
    Private Function GetElementValueByAttribute(ByVal EleName As String, ByVal AttValue As String) As String
        ' "descendant::" is evaluated from the document node, so matching elements at any depth
        ' are searched. The first one whose Name matches supplies the text, and no match returns
        ' "".
        Dim str As String = "descendant::" & EleName
        Dim nodes As XmlNodeList = doc.SelectNodes(str)

        For Each node As XmlNode In nodes
            If IsNothing(node.Attributes("Name")) = False Then
                If node.Attributes("Name").InnerText = AttValue Then
                    Return node.InnerText
                End If
            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' 寫入元素內容
    ''' </summary>
    Private Function SaveElementValueByAttribute(ByVal EleName As String, ByVal AttValue As String) As Boolean
        Dim SaveSuccess As Boolean = False
        Dim str As String = "descendant::" & EleName
        Dim nodes As XmlNodeList = doc.SelectNodes(str)

        ' Every element with a matching Name receives the text, not only the first. The result is
        ' True if at least one was updated.
        For Each node As XmlNode In nodes
            If IsNothing(node.Attributes("Name")) = False Then
                If node.Attributes("Name").InnerText = AttValue Then
                    node.InnerText = txContent.Text
                    SaveSuccess = True
                End If
            End If
        Next

        Return SaveSuccess
    End Function

    ''' <summary>
    ''' 顯示警告訊息
    ''' </summary>
    Private Sub ShowWarnMsg(ByVal Msg As String)
        MessageBox.Show(Msg, "警告", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    ''' <summary>
    ''' 顯示錯誤訊息
    ''' </summary>
    Private Sub ShowErrMsg(ByVal Msg As String)
        MessageBox.Show(Msg, "錯誤", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' 顯示提示訊息
    ''' </summary>
    Private Sub ShowInfoMsg(ByVal Msg As String)
        MessageBox.Show(Msg, "訊息", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub


End Class
