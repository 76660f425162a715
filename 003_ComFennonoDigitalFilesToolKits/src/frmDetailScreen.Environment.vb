' Loads and saves screen settings kept in INI files beside the executable, and holds the helpers
' and event handlers for the detail screen's menus and dialogs. Each INI reader follows the same
' path: if the file is missing it calls a Create routine, then opens the file, walks the keys of
' the Startup section, and routes each key by name into a control or a history row; keys with
' other names are ignored. SaveEnvironment writes back the same key-to-control mapping that
' GetEnvironment reads, so the two lists must change together. The menu handlers swap which
' content panel is visible, and some of them preset field text when a panel opens. Exceptions in
' the INI routines end in a message box rather than reaching the caller.
Imports System.Xml
Imports Com.Fennono.DigitalFilesToolKits.Common
Imports Com.Fennono.DigitalFilesToolKits.Common.Common
Imports System.Collections
Imports System.IO
Imports System.Data.OleDb
Imports System.Web
Imports IniFile
Imports DigitalFilesToolKits.WinForm.Common
Imports System.Xml.XPath

Partial Public Class frmDetailScreen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Gives a Word table one uniform look: 12 pt text in the named font, cell contents centred
    ''' both ways, and single 0.5 pt borders in automatic colour on the four outer edges and on the
    ''' inner horizontal and vertical lines.
    ''' </summary>
    Private Sub SetTableFormat(ByVal dt As Microsoft.Office.Interop.Word.Table)
        dt.Range.Font.Size = 12
        dt.Range.Font.Name = "標楷體"
        dt.Range.ParagraphFormat.Alignment = Microsoft.Office.Interop.Word.WdParagraphAlignment.wdAlignParagraphCenter
        dt.Range.Cells.VerticalAlignment = Microsoft.Office.Interop.Word.WdCellVerticalAlignment.wdCellAlignVerticalCenter
        '控制表格，實線為1，虛線為两个1那种
        dt.Borders.Item(Microsoft.Office.Interop.Word.WdBorderType.wdBorderLeft).LineStyle = Microsoft.Office.Interop.Word.WdLineStyle.wdLineStyleSingle
        dt.Borders.Item(Microsoft.Office.Interop.Word.WdBorderType.wdBorderLeft).LineWidth = Microsoft.Office.Interop.Word.WdLineWidth.wdLineWidth050pt
        dt.Borders.Item(Microsoft.Office.Interop.Word.WdBorderType.wdBorderLeft).Color = Microsoft.Office.Interop.Word.WdColor.wdColorAutomatic

        dt.Borders.Item(Microsoft.Office.Interop.Word.WdBorderType.wdBorderTop).LineStyle = Microsoft.Office.Interop.Word.WdLineStyle.wdLineStyleSingle
        dt.Borders.Item(Microsoft.Office.Interop.Word.WdBorderType.wdBorderTop).LineWidth = Microsoft.Office.Interop.Word.WdLineWidth.wdLineWidth050pt
        dt.Borders.Item(Microsoft.Office.Interop.Word.WdBorderType.wdBorderTop).Color = Microsoft.Office.Interop.Word.WdColor.wdColorAutomatic

        dt.Borders.Item(Microsoft.Office.Interop.Word.WdBorderType.wdBorderBottom).LineStyle = Microsoft.Office.Interop.Word.WdLineStyle.wdLineStyleSingle
        dt.Borders.Item(Microsoft.Office.Interop.Word.WdBorderType.wdBorderBottom).LineWidth = Microsoft.Office.Interop.Word.WdLineWidth.wdLineWidth050pt
        dt.Borders.Item(Microsoft.Office.Interop.Word.WdBorderType.wdBorderBottom).Color = Microsoft.Office.Interop.Word.WdColor.wdColorAutomatic

        dt.Borders.Item(Microsoft.Office.Interop.Word.WdBorderType.wdBorderHorizontal).LineStyle = Microsoft.Office.Interop.Word.WdLineStyle.wdLineStyleSingle
        dt.Borders.Item(Microsoft.Office.Interop.Word.WdBorderType.wdBorderHorizontal).LineWidth = Microsoft.Office.Interop.Word.WdLineWidth.wdLineWidth050pt
        dt.Borders.Item(Microsoft.Office.Interop.Word.WdBorderType.wdBorderHorizontal).Color = Microsoft.Office.Interop.Word.WdColor.wdColorAutomatic

        dt.Borders.Item(Microsoft.Office.Interop.Word.WdBorderType.wdBorderVertical).LineStyle = Microsoft.Office.Interop.Word.WdLineStyle.wdLineStyleSingle
        dt.Borders.Item(Microsoft.Office.Interop.Word.WdBorderType.wdBorderVertical).LineWidth = Microsoft.Office.Interop.Word.WdLineWidth.wdLineWidth050pt
        dt.Borders.Item(Microsoft.Office.Interop.Word.WdBorderType.wdBorderVertical).Color = Microsoft.Office.Interop.Word.WdColor.wdColorAutomatic

        dt.Borders.Item(Microsoft.Office.Interop.Word.WdBorderType.wdBorderRight).LineStyle = Microsoft.Office.Interop.Word.WdLineStyle.wdLineStyleSingle
        dt.Borders.Item(Microsoft.Office.Interop.Word.WdBorderType.wdBorderRight).LineWidth = Microsoft.Office.Interop.Word.WdLineWidth.wdLineWidth050pt
        dt.Borders.Item(Microsoft.Office.Interop.Word.WdBorderType.wdBorderRight).Color = Microsoft.Office.Interop.Word.WdColor.wdColorAutomatic
    End Sub
    ''' <summary>
    ''' Returns an empty string when nothing is selected (SelectedIndex -1); otherwise returns the
    ''' box's Text.
    ''' </summary>
    Private Function GetDdlSelected(ByVal cbx As ComboBox) As String
        If cbx.SelectedIndex = -1 Then
            Return ""
        Else
            Return cbx.Text.ToString
        End If
    End Function
    ''' <summary>
    ''' Searches the whole document for elements with the given name and returns the inner text of
    ''' the first one whose Name attribute exactly matches AttValue. The match is case-sensitive. If
    ''' nothing matches, the result is an empty string.
    ''' </summary>
    Private Function GetElementValueByAttribute(ByVal EleName As String, ByVal AttValue As String, ByVal doc As XmlDocument) As String
        ' EleName goes into the XPath unescaped, so it must be a valid element name or SelectNodes
        ' throws. For example, "Field" becomes "descendant::Field", which matches Field elements
        ' at any depth.
        Dim xPath As String = "descendant::" + EleName
        Dim nodes As XmlNodeList = doc.SelectNodes(xPath)
        For Each node As XmlNode In nodes
            ' Elements without a Name attribute are skipped instead of raising an error.
            If node.Attributes("Name") IsNot Nothing AndAlso node.Attributes("Name").InnerText = AttValue Then
                Return node.InnerText
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Adds exactly one row to the table in HistoryDT.DT on each call, filled from the Startup keys
    ''' of History.ini. Calling it twice adds two rows.
    ''' </summary>
    Public Sub GetCommandlineHistory()
        Const SEC_NAME As String = "Startup"
        Dim FileName As String = "History.ini"
        Dim ini As IniFile.IniFile
        Dim ListKeys As ArrayList = New ArrayList

        Try
            If System.IO.File.Exists(Application.StartupPath & "\" & FileName) = False Then
                CreateCommandlineHistory(Application.StartupPath)
            End If

            ini = New IniFile.IniFile(Application.StartupPath & "\" & FileName, False)
            ' The row is created from the table itself, so it carries that table's columns. NUM
            ' defaults to "1" and keeps that value if the file has no NUM key.
            Dim di As DataRow = DirectCast(HistoryDT.DT, DataTable).NewRow
            di("NUM") = "1"
            ListKeys = ini.GetKeys(SEC_NAME)
            Dim CurrentKey As Key
            For Each CurrentKey In ListKeys
                Select Case CurrentKey.Name
                    Case "NUM"
                        di("NUM") = CurrentKey.Value
                    Case "HistoryItem"
                        di("HistoryItem") = CurrentKey.Value
                    Case "HistoryPlanNo"
                        di("HistoryPlanNo") = CurrentKey.Value
                    Case "HistoryDate"
                        di("HistoryDate") = CurrentKey.Value
                    Case "HistoryRangeS"
                        di("HistoryRangeS") = CurrentKey.Value
                    Case "HistoryRangeE"
                        di("HistoryRangeE") = CurrentKey.Value
                    Case "HistoryOnLineAmount"
                        ' If assigning this value to the column throws, the key is skipped and the
                        ' column keeps its default. The row is still added.
                        Try
                            di("HistoryOnLineAmount") = CurrentKey.Value
                        Catch ex As Exception
                        End Try
                    Case "HistoryPaperAmount"
                        Try
                            di("HistoryPaperAmount") = CurrentKey.Value
                        Catch ex As Exception
                        End Try

                End Select
            Next
            ' The row is added only after every key has been applied. An exception earlier in the
            ' method means no row is added.
            DirectCast(HistoryDT.DT, DataTable).Rows.Add(di)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the sampling options from sample.ini into the form controls. Some cases read
    ''' controls set by earlier keys, so the order of keys in the file affects the result.
    ''' </summary>
    Public Sub GetCommandlineSample()
        Const SEC_NAME As String = "Startup"
        Dim FileName As String = "sample.ini"
        Dim ini As IniFile.IniFile
        Dim ListKeys As ArrayList = New ArrayList

        Try
            If System.IO.File.Exists(Application.StartupPath & "\" & FileName) = False Then
                CreateGetCommandlineSample(Application.StartupPath)
            End If

            ini = New IniFile.IniFile(Application.StartupPath & "\" & FileName, False)
            ListKeys = ini.GetKeys(SEC_NAME)
            Dim CurrentKey As Key
            For Each CurrentKey In ListKeys
                Select Case CurrentKey.Name
                    Case "txYearS1"
                        txYearS1.Text = CurrentKey.Value
                    Case "txYearE1"
                        txYearE1.Text = CurrentKey.Value
                    Case "sampleAll"
                        ' The comparison is case-insensitive, so "True" and "TRUE" count. Any
                        ' other value, including an empty one, selects rbGroup1.
                        If CurrentKey.Value.ToLower.Equals("true") Then
                            rbAll1.Checked = True
                        Else
                            rbGroup1.Checked = True
                        End If
                    Case "sampleYear"
                        If CurrentKey.Value.ToLower.Equals("true") Then
                            rbGroup1.Checked = True
                        End If
                        ' These fallbacks only see what earlier keys have set. If sampleYear comes
                        ' before txYearS1 or txYearE1 in the file, the year boxes may still be
                        ' empty here, and rbAll1 gets checked.
                        If rbAll1.Checked = False And rbGroup1.Checked = False Then
                            rbAll1.Checked = True
                        End If
                        If txYearS1.Text = "" Or txYearE1.Text = "" Then
                            rbAll1.Checked = True
                        End If
                    Case "EnveElecFile"
                        If CurrentKey.Value.ToLower.Equals("true") Then
                            rbType11.Checked = True
                        End If
                    Case "EnveElecPhoto"
                        If CurrentKey.Value.ToLower.Equals("true") Then
                            rbType22.Checked = True
                        End If
                    Case "EnveElecAll"
                        If CurrentKey.Value.ToLower.Equals("true") Then
                            rbType33.Checked = True
                        End If
                    Case "sampleAmountType"
                        If CurrentKey.Value.ToLower.Equals("true") Then
                            rbRtype11.Checked = True
                        End If
                    Case "sampleAmount"
                        txNum1.Text = CurrentKey.Value
                        ' An empty sampleAmount value falls back to 5.
                        If txNum1.Text = "" Then
                            txNum1.Text = "5"
                        End If

                    Case "samplePercentageType"
                        If CurrentKey.Value.ToLower.Equals("true") Then
                            rbRtype22.Checked = True
                        End If
                        ' This is a fallback only if the sampleAmountType key came earlier. When
                        ' neither amount-type button is checked by this point, rbRtype11 becomes
                        ' the choice.
                        If rbRtype22.Checked = False And rbRtype11.Checked = False Then
                            rbRtype11.Checked = True
                        End If
                    Case "samplePercentage"
                        txPercent1.Text = CurrentKey.Value
                        ' An empty samplePercentage value falls back to 10.
                        If txPercent1.Text = "" Then
                            txPercent1.Text = "10"
                        End If
                End Select

            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the application-server, database-server and storage fields from Environment.ini.
    ''' App1–App10, DB1–DB9 and Store1–Store3 each map to one control. A key that is absent leaves
    ''' its control unchanged.
    ''' </summary>
    Public Sub GetEnvironment()
        Const SEC_NAME As String = "Startup"
        Dim FileName As String = "Environment.ini"
        Dim ini As IniFile.IniFile
        Dim ListKeys As ArrayList = New ArrayList
        Try
            If System.IO.File.Exists(Application.StartupPath & "\" & FileName) = False Then
                CreateEnvironmentFile(Application.StartupPath)
            End If

            ini = New IniFile.IniFile(Application.StartupPath & "\" & FileName, False)

            ListKeys = ini.GetKeys(SEC_NAME)
            Dim CurrentKey As Key
            For Each CurrentKey In ListKeys
                Select Case CurrentKey.Name
                    Case "App1"
                        ddlAppOs.Text = CurrentKey.Value
                    Case "App2"
                        ddlAppIis.Text = CurrentKey.Value
                    Case "App3"
                        ddlAppNet.Text = CurrentKey.Value
                    Case "App4"
                        txAppCpu.Text = CurrentKey.Value
                    Case "App5"
                        txAppRam.Text = CurrentKey.Value
                    Case "App6"
                        txAppHd.Text = CurrentKey.Value
                    Case "App7"
                        txAppHdTotal.Text = CurrentKey.Value
                    Case "App8"
                        txAppHdUsed.Text = CurrentKey.Value
                    Case "App9"
                        txAppHdAvg.Text = CurrentKey.Value
                    Case "App10"
                        txAppHdWarn.Text = CurrentKey.Value
                    Case "DB1"
                        ddlDbOs.Text = CurrentKey.Value
                    Case "DB2"
                        ddlDbDataBase.Text = CurrentKey.Value
                    Case "DB3"
                        txDbCpu.Text = CurrentKey.Value
                    Case "DB4"
                        txDbRam.Text = CurrentKey.Value
                    Case "DB5"
                        txDbHd.Text = CurrentKey.Value
                    Case "DB6"
                        txDbHdTotal.Text = CurrentKey.Value
                    Case "DB7"
                        txDbHdUsed.Text = CurrentKey.Value
                    Case "DB8"
                        txDbHdAvg.Text = CurrentKey.Value
                    Case "DB9"
                        txDbHdWarn.Text = CurrentKey.Value
                    Case "Store1"
                        txTypeFormat.Text = CurrentKey.Value
                    Case "Store2"
                        txCdromFormat.Text = CurrentKey.Value
                    Case "Store3"
                        txDiskFormat.Text = CurrentKey.Value

                End Select
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every environment field back under the same key names GetEnvironment reads, then
    ''' saves the file to the same path. Text boxes are trimmed before writing; the combo box text
    ''' is written as is.
    ''' </summary>
    Public Sub SaveEnvironment()
        Const SEC_NAME As String = "Startup"
        Dim FileName As String = "Environment.ini"
        Dim ini As IniFile.IniFile
        Try
            If System.IO.File.Exists(Application.StartupPath & "\" & FileName) = False Then
                CreateEnvironmentFile(Application.StartupPath)
            End If
            ' The file is created first if missing, so ChangeValue always works against a file
            ' that exists at this path.
            ini = New IniFile.IniFile(Application.StartupPath & "\" & FileName, False)
            ini.ChangeValue("App1", SEC_NAME, ddlAppOs.Text)
            ini.ChangeValue("App2", SEC_NAME, ddlAppIis.Text)
            ini.ChangeValue("App3", SEC_NAME, ddlAppNet.Text)
            ini.ChangeValue("App4", SEC_NAME, txAppCpu.Text.Trim)
            ini.ChangeValue("App5", SEC_NAME, txAppRam.Text.Trim)
            ini.ChangeValue("App6", SEC_NAME, txAppHd.Text.Trim)
            ini.ChangeValue("App7", SEC_NAME, txAppHdTotal.Text.Trim)
            ini.ChangeValue("App8", SEC_NAME, txAppHdUsed.Text.Trim)
            ini.ChangeValue("App9", SEC_NAME, txAppHdAvg.Text.Trim)
            ini.ChangeValue("App10", SEC_NAME, txAppHdWarn.Text.Trim)
            ini.ChangeValue("DB1", SEC_NAME, ddlDbOs.Text)
            ini.ChangeValue("DB2", SEC_NAME, ddlDbDataBase.Text)
            ini.ChangeValue("DB3", SEC_NAME, txDbCpu.Text.Trim)
            ini.ChangeValue("DB4", SEC_NAME, txDbRam.Text.Trim)
            ini.ChangeValue("DB5", SEC_NAME, txDbHd.Text.Trim)
            ini.ChangeValue("DB6", SEC_NAME, txDbHdTotal.Text.Trim)
            ini.ChangeValue("DB7", SEC_NAME, txDbHdUsed.Text.Trim)
            ini.ChangeValue("DB8", SEC_NAME, txDbHdAvg.Text.Trim)
            ini.ChangeValue("DB9", SEC_NAME, txDbHdWarn.Text.Trim)
            ini.ChangeValue("Store1", SEC_NAME, txTypeFormat.Text.Trim)
            ini.ChangeValue("Store2", SEC_NAME, txCdromFormat.Text.Trim)
            ini.ChangeValue("Store3", SEC_NAME, txDiskFormat.Text.Trim)

            ' Nothing is written to disk until this call. An exception in any ChangeValue above
            ' means none of the edits are saved.
            ini.Save(Application.StartupPath & "\" & FileName)
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & "Trace:" & ex.StackTrace)
        End Try
    End Sub

    Private Sub PictureBox35_Click(sender As Object, e As EventArgs) Handles PictureBox35.Click
    End Sub

    ''' <summary>
    ''' Shows the notes panel and hides its siblings. It also hides pnlSubMenu1_3Content, which
    ''' lblSubMenu3_6 reuses.
    ''' </summary>
    Private Sub lblSubMenu3_2_Click(sender As Object, e As EventArgs) Handles lblSubMenu3_2.Click
        pnlSubMenu3_1Content.Visible = False
        pnlSubMenu3_2Content.Visible = True
        pnlSubMenu3_3Content.Visible = False
        pnlSubMenu3_4Content.Visible = False
        pnlSubMenu1_3Content.Visible = False

        ' A new empty two-column table is built on every click and bound to the grid. Any rows
        ' entered before are dropped from view.
        notes = New DataTable()
        notes.Columns.Add("類別")
        notes.Columns.Add("內容")
        dgvNotes.DataSource = notes

        CboNoteType.Text = "檔案徵集註"


    End Sub

    ''' <summary>
    ''' Shows the panel for this menu and hides the others. It presets the text of CboCatFix each
    ''' time the panel is opened.
    ''' </summary>
    Private Sub lblSubMenu3_3_Click(sender As Object, e As EventArgs) Handles lblSubMenu3_3.Click
        pnlSubMenu3_1Content.Visible = False
        pnlSubMenu3_2Content.Visible = False
        pnlSubMenu3_3Content.Visible = True
        pnlSubMenu3_4Content.Visible = False
        pnlSubMenu1_3Content.Visible = False

        CboCatFix.Text = "原分類號前"
    End Sub

    Private Sub lblSubMenu3_4_Click(sender As Object, e As EventArgs) Handles lblSubMenu3_4.Click
        pnlSubMenu3_1Content.Visible = False
        pnlSubMenu3_2Content.Visible = False
        pnlSubMenu3_3Content.Visible = False
        pnlSubMenu3_4Content.Visible = True
        pnlSubMenu1_3Content.Visible = False

        ' Hides the completion label each time the panel opens, so a result from an earlier check
        ' does not show.
        lblEnveCheckDone.Visible = False
    End Sub

    Private Sub pnlTopBanner_Paint(sender As Object, e As PaintEventArgs) Handles pnlTopBanner.Paint
        Console.WriteLine("Dexter Maybe Something Wrong")
    End Sub

    ''' <summary>
    ''' Only sets the shared _break field. Stopping depends on whatever code reads that field.
    ''' </summary>
    Private Sub buttonBreak_Click(sender As Object, e As EventArgs) Handles buttonBreak.Click
        _break = True
    End Sub

    Private Sub buttonBreak1_Click(sender As Object, e As EventArgs) Handles buttonBreak1.Click
        _break = True
    End Sub

    ''' <summary>
    ''' Opens the operation manual PDF from the startup folder. If the file is missing it shows a
    ''' message and returns before trying to open anything.
    ''' </summary>
    Private Sub lblManual_Click(sender As Object, e As EventArgs) Handles lblManual.Click


        If File.Exists(Application.StartupPath & "\" & "電子封裝檔工具箱安裝及操作手冊V4_8_9.pdf") = False Then
            MessageBox.Show("使用說明書不存在，無法檢視")
            Return
        End If


        Try

            ' Any exception raised while opening the document is caught here, so no error reaches
            ' the user.
            Entity.OpenDocument(Application.StartupPath & "\" & "電子封裝檔工具箱安裝及操作手冊V4_8_9.pdf")
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Switches to the second panel of menu 1 and hides CboDateSwitchDI.
    ''' </summary>
    Private Sub lblSubMenu1_2_Click(sender As Object, e As EventArgs) Handles lblSubMenu1_2.Click
        pnlSubMenu1_1Content.Visible = False
        pnlSubMenu1_2Content.Visible = True
        pnlSubMenu1_3Content.Visible = False

        CboDateSwitchDI.Visible = False
    End Sub


    ''' <summary>
    ''' ShowDialog blocks until the settings form closes. InitDdl therefore runs afterwards and sees
    ''' whatever the dialog left behind.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Dim frmSet As New SetForm
        frmSet.ShowDialog()
        InitDdl()
    End Sub

    Private Sub LinkLabel2_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        Dim frmSet As New SetForm
        frmSet.ShowDialog()
        InitDdl()
    End Sub


    ''' <summary>
    ''' First runs the menu 1 handler, then overrides panel visibility. The order matters: the lines
    ''' after the call decide the final state. The reused panel also gets the signing-method group
    ''' and a light blue background.
    ''' </summary>
    Private Sub lblSubMenu3_6_Click(sender As Object, e As EventArgs) Handles lblSubMenu3_6.Click
        lblSubMenu1_6_Click(sender, e)
        pnlSubMenu3_1Content.Visible = False
        pnlSubMenu3_2Content.Visible = False
        pnlSubMenu3_3Content.Visible = False
        pnlSubMenu3_4Content.Visible = False
        pnlSubMenu1_3Content.Visible = True

        gbSignMethod.Visible = True
        pnlSubMenu1_3Content.BackColor = Color.FromArgb(197, 229, 244)
    End Sub

    ''' <summary>
    ''' Sets the file filter from the selected radio button. If neither button is checked, the
    ''' filter left from the last use stays. The chosen path is copied into txtCheckDIPath only when
    ''' the dialog returns OK.
    ''' </summary>
    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click

        If RadioDI.Checked = True Then
            oFileBrowser.Filter = "文書本文檔|*.DI"
        ElseIf RadioDM_CO.Checked = True Then
            oFileBrowser.Filter = "文書訊息檔(*.DM)|*.DM|跨機關陳核會稿交換表單檔(*.CO)|*.CO"
        End If

        If oFileBrowser.ShowDialog() = DialogResult.OK Then
            txtCheckDIPath.Text = oFileBrowser.FileName
        End If
    End Sub
End Class
