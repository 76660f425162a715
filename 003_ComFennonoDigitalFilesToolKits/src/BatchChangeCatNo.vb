' Prepends or appends the entered text to every 分類號 element in two XML files, a catalogue and a
' classification table, and writes each result to its own save path. The click handler validates
' all inputs, then loads, edits and saves both documents. Both documents use one shared resolver.
' The browse buttons only fill the path boxes. The combo box and the text box together keep the
' live preview label current.
Imports System.Xml
Imports System.IO
Imports Com.Fennono.DigitalFilesToolKits.Entity
Public Class BatchChangeCatNo

    ''' <summary>
    ''' Every guard exits before any file is read, so a missing path or empty addition leaves both
    ''' outputs untouched.
    ''' </summary>
    Private Sub btnCatChangeCatNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCatChangeCatNo.Click

        If txtCatAtt7SourcePath.Text.Equals(String.Empty) = True Then
            MessageBox.Show("請輸入來源檔案目錄路徑")
            Exit Sub

        End If
        If txtCatAtt8SourcePath.Text.Equals(String.Empty) = True Then
            MessageBox.Show("請輸入來源分類表路徑")
            Exit Sub

        End If
        If txtCatAtt7SavePath.Text.Equals(String.Empty) = True Then
            MessageBox.Show("請輸入修改後檔案目錄存檔路徑")
            Exit Sub
        End If
        If txtCatAtt8SavePath.Text.Equals(String.Empty) = True Then
            MessageBox.Show("請輸入修改後分類表存檔路徑")
            Exit Sub

        End If
        ' Whitespace-only input is rejected, but the untrimmed text is what gets added, so
        ' surrounding spaces end up in the element.
        If TxtCatNoToAdd.Text.Trim = "" Then
            MessageBox.Show("請輸入附加分類號內容")
            Exit Sub
        End If
        ' Only the catalogue source is checked for existence here; a bad table path is caught
        ' later by the Try around its load.
        If System.IO.File.Exists(txtCatAtt7SourcePath.Text) = False Then
            MessageBox.Show("來源檔案不存在")
            Exit Sub
        End If

        ' Built from AppSettings.DTDPath and reused for the table document below, so both files
        ' resolve external references the same way.
        Dim myResolver As New myXmlResolver(AppSettings.DTDPath)
        Dim XmlDoc As New XmlDocument
        XmlDoc.XmlResolver = myResolver
        XmlDoc.Load(txtCatAtt7SourcePath.Text)

        Dim Node As XmlNodeList = XmlDoc.SelectNodes("//分類號")
        If Node.Count = 0 Then
            MessageBox.Show("分類號節點，請確定輸入的XML是正確的檔案目錄")
            Exit Sub
        End If

        ' For example, with "A1" in the box and element text "123", the prefix option gives
        ' "A1123" and the suffix option gives "123A1". If the combo text matches neither option,
        ' nothing changes but the file is still saved.
        For i As Integer = 0 To Node.Count - 1

            If CboCatFix.Text = "原分類號前" Then
                Node(i).InnerText = TxtCatNoToAdd.Text + Node(i).InnerText

            End If
            If CboCatFix.Text = "原分類號後" Then
                Node(i).InnerText = Node(i).InnerText + TxtCatNoToAdd.Text

            End If

        Next

        ' A separate document, so the already edited catalogue stays in memory while the table is
        ' read.
        Dim XmlDoc1 As New XmlDocument
        XmlDoc1.XmlResolver = myResolver
        Try
            XmlDoc1.Load(txtCatAtt8SourcePath.Text)
        Catch ex As Exception
            MessageBox.Show("來源分類表無法讀取：" + ex.Message)
            Exit Sub
        End Try

        Dim Node1 As XmlNodeList = XmlDoc1.SelectNodes("//分類號")
        If Node1.Count = 0 Then
            MessageBox.Show("分類號節點，請確定輸入的XML是正確的分類表")
            Exit Sub
        End If

        For i As Integer = 0 To Node1.Count - 1

            If CboCatFix.Text = "原分類號前" Then
                Node1(i).InnerText = TxtCatNoToAdd.Text + Node1(i).InnerText

            End If
            If CboCatFix.Text = "原分類號後" Then
                Node1(i).InnerText = Node1(i).InnerText + TxtCatNoToAdd.Text

            End If

        Next

        ' The catalogue is written only after the table has loaded and been changed.
        XmlDoc.Save(txtCatAtt7SavePath.Text)
        ' The catalogue is saved first, so if this save throws, the catalogue output already
        ' exists on disk.
        XmlDoc1.Save(txtCatAtt8SavePath.Text)

        MessageBox.Show("批次加入分類號完成")

    End Sub

    Private Sub btnCatMetaDataCasePath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCatMetaDataCasePath.Click
        OpenFileDialog1.Filter = "XML files (*.XML)|*.XML"
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtCatAtt7SourcePath.Text = OpenFileDialog1.FileName

        End If

    End Sub

    ''' <summary>
    ''' Suggests "new.XML" as the output name; the user may keep or change it.
    ''' </summary>
    Private Sub btnCatAtt7SavePath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCatAtt7SavePath.Click
        SaveFileDialog1.Filter = "XML files (*.XML)|*.XML"
        SaveFileDialog1.FileName = "new.XML"
        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtCatAtt7SavePath.Text = SaveFileDialog1.FileName

        End If

    End Sub

    ''' <summary>
    ''' The combo text is set after InitializeComponent, because the control does not exist before
    ''' that call. Prefixing is the default mode.
    ''' </summary>
    Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        CboCatFix.Text = "原分類號前"

    End Sub

    ''' <summary>
    ''' Uses the same preview logic as TxtCatNoToAdd_TextChanged, so a change to one handler must be
    ''' made in the other.
    ''' </summary>
    Private Sub CboCatFix_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CboCatFix.SelectedIndexChanged

        If CboCatFix.Text = "原分類號前" Then
            LblExample.Text = TxtCatNoToAdd.Text + "原分類號"

        End If

        If CboCatFix.Text = "原分類號後" Then
            LblExample.Text = "原分類號" + TxtCatNoToAdd.Text

        End If

    End Sub

    Private Sub TxtCatNoToAdd_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtCatNoToAdd.TextChanged
        If CboCatFix.Text = "原分類號前" Then
            LblExample.Text = TxtCatNoToAdd.Text + "原分類號"

        End If
        If CboCatFix.Text = "原分類號後" Then
            LblExample.Text = "原分類號" + TxtCatNoToAdd.Text

        End If

    End Sub

    ''' <summary>
    ''' Closes the form without saving.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()

    End Sub

    Private Sub btnCatAtt8SourcePath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCatAtt8SourcePath.Click
        OpenFileDialog1.Filter = "XML files (*.XML)|*.XML"
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtCatAtt8SourcePath.Text = OpenFileDialog1.FileName

        End If

    End Sub

    ''' <summary>
    ''' Works like the catalogue save button but fills the table's save path.
    ''' </summary>
    Private Sub btnCatAtt8SavePath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCatAtt8SavePath.Click
        SaveFileDialog1.Filter = "XML files (*.XML)|*.XML"
        SaveFileDialog1.FileName = "new.XML"
        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtCatAtt8SavePath.Text = SaveFileDialog1.FileName

        End If

    End Sub

End Class
