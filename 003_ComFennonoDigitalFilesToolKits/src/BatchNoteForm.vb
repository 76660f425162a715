' Lets the user queue note entries in a grid, then stamps them as 附註 elements into every 案卷
' subject of a chosen XML file and saves the result to a second path. The notes DataTable, built
' in the constructor and bound to dgvNotes, is the shared state: BtnAddNote fills it and
' BtnStartAddNote reads it. BtnStartAddNote checks both paths, a non-empty table and that the
' source exists before loading.
Imports System.IO
Imports System.Xml

Public Class BatchNoteForm

    ''' <summary>
    ''' Holds one row per queued note with 類別 and 內容 columns; created in New, so it always exists
    ''' when the buttons fire.
    ''' </summary>
    Private notes As DataTable

    Private Sub btnNoteMetaDataCasePath_Click(sender As Object, e As EventArgs) Handles btnNoteMetaDataCasePath.Click
        OpenFileDialog1.Filter = "XML files (*.XML)|*.XML"

        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtAtt7SourcePath.Text = OpenFileDialog1.FileName
        End If
    End Sub

    Private Sub BtnAtt7SavePath_Click(sender As Object, e As EventArgs) Handles BtnAtt7SavePath.Click
        SaveFileDialog1.Filter = "XML files (*.XML)|*.XML"
        SaveFileDialog1.FileName = "new.XML"
        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtAtt7SavePath.Text = SaveFileDialog1.FileName
        End If

    End Sub


    Private Sub BtnStartAddNote_Click(sender As Object, e As EventArgs) Handles BtnStartAddNote.Click

        If txtAtt7SourcePath.Text.Equals(String.Empty) Then
            MessageBox.Show("請輸入檔案來源路徑")
            Return
        End If

        If txtAtt7SavePath.Text.Equals(String.Empty) Then
            MessageBox.Show("請輸入修改後檔案存檔路徑")
            Return
        End If

        If notes.Rows.Count = 0 Then
            MessageBox.Show("請輸入附註項內容")
            Return
        End If

        If Not File.Exists(txtAtt7SourcePath.Text) Then
            MessageBox.Show("來源檔案不存在")
            Return
        End If

        '建立對sgml.dtd的connection
        Dim myXmlResolver As New Entity.myXmlResolver(Entity.AppSettings.DTDPath)

        '讀取檔案，並由myXmlResolve輔助connection
        Dim doc As XmlDocument = New XmlDocument
        ' The resolver locates the DTD the document references at the configured DTDPath while
        ' Load parses it.
        doc.XmlResolver = myXmlResolver '驗證用
        doc.Load(txtAtt7SourcePath.Text)

        Dim nodeList As XmlNodeList
        Dim newNode As XmlNode

        ' Matches each 主題 that is a direct child of a 案卷 anywhere in the document.
        nodeList = doc.SelectNodes("//案卷/主題")
        If nodeList.Count = 0 Then
            MessageBox.Show("找不到案卷主題項，請確定附件七內包含案卷資料")
            Return
        End If

        '新增附註項
        '從最後一個案卷開始新增(否則會循環疊加)，並依加入的相反順序插入
        '此為加入2個附註項時的插入循序
        '1.案卷徵集註 2.案卷典藏歷史註
        '
        '主題
        '附註││││
        '附註G徵集註2
        '附註G徵集註1
        '附註F典藏歷史註2
        '附註F典藏歷史註1
        '案卷名

        For p As Integer = 0 To nodeList.Count - 1
            ' Reverse order keeps table order in the output: for rows A then B, B goes in after 主題
            ' first, then A, giving 主題, A, B.
            For q As Integer = notes.Rows.Count - 1 To 0 Step -1
                newNode = doc.CreateElement("附註") '建立新節點

                Dim typeTrim As String = ""

                ' Any other category leaves the prefix empty, so the text becomes "_" plus the
                ' content.
                If notes.Rows(q).Item("類別").ToString.Trim(" ") = "典藏歷史註" Then typeTrim = "F"
                If notes.Rows(q).Item("類別").ToString.Trim(" ") = "檔案徵集註" Then typeTrim = "G"


                newNode.AppendChild(doc.CreateTextNode(typeTrim + "_" + notes.Rows(q).Item("內容").Trim(" "))) '利用creeateTextNode為節點加入文字資料
                ' Each insert lands directly after 主題, pushing earlier inserts further down.
                nodeList.Item(p).ParentNode.InsertAfter(newNode, nodeList.Item(p))
            Next


        Next

        ' Only the save path is written; the source is just read unless both paths are the same.
        doc.Save(txtAtt7SavePath.Text)

        MessageBox.Show("批次加入附註項完成")

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Public Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()
        notes = New DataTable()

        notes.Columns.Add("類別")
        notes.Columns.Add("內容")

        dgvNotes.DataSource = notes
        CboNoteType.Text = "檔案徵集註"
        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。

    End Sub

    Private Sub BtnAddNote_Click(sender As Object, e As EventArgs) Handles BtnAddNote.Click

        If txtNoteContent.Text.Equals(String.Empty) Then
            MessageBox.Show("請輸入附註項內容")
            Return
        End If

        Dim row As DataRow = notes.NewRow()
        ' The combo's Text is stored as typed, so a value outside the two known categories gets no
        ' prefix.
        row.Item("類別") = CboNoteType.Text
        row.Item("內容") = txtNoteContent.Text
        notes.Rows.Add(row)

    End Sub

    Private Sub CboNoteType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboNoteType.SelectedIndexChanged
        txtNoteContent.Text = ""
    End Sub
End Class
