' Implements the detail form's report query, verification log, and envelope-listing actions. The
' report button copies the DataMate and HistoryInfo rows for every plan number in QueryHistoryDT
' into EnvelopeDT and HistoryDT. It then calls SetPdesYearInfo, SaveEnvironment and
' btCreateReportProc, in that order. Timer1_Tick turns the per-file verification results in
' _XMLFileCollection into one XML log at logFilePath. The list button recursively scans a folder
' into XMLPathListDT, which is bound to dgvXMLPathList, and the create button writes the checked
' paths to a timestamped XML list; command-line arguments suppress dialogs and add a year/class
' filter.
Imports Viewer
Imports DrawingGraphicElements
Imports PDFView
Imports System
Imports System.IO
Imports System.Drawing.Imaging
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Threading
Imports System.Xml
Imports System.Collections
Imports com.fennono.digitalfilestoolkits.Entity

Partial Public Class frmDetailScreen
  Inherits System.Windows.Forms.Form

  Private Sub dg2_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dg2.CurrentCellChanged
  End Sub

  Private Sub dg2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dg2.Click
  End Sub

  Private Sub dg2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dg2.MouseDown
  End Sub

  ''' <summary>
  ''' Requires an output path and returns before touching any table if it is empty. EnvelopeDT is
  ''' recreated on each click, but HistoryDT is never cleared here, so it only ever gains rows.
  ''' </summary>
  Private Sub bnQueryReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bnQueryReport.Click

    If txQueryOutPath.Text = "" Then
      ShowInfoMsg("請輸入技術鑑定報告產生路徑")
      Exit Sub
    End If

    cursor = Cursors.WaitCursor

    EnvelopeDT = CreateEnvelopeDT()
    ' With no queried plans nothing is read and only the no-data message appears; the handler
    ' removal and panel hiding after the If still run.
    If QueryHistoryDT.Dt.Rows.Count > 0 Then
      '檢查資料  -- 略過無效的資料
      checkQueryHistoryDT()

      Dim dt As New DataTable
      For i = 0 To QueryHistoryDT.Dt.Rows.Count - 1
        ' Single quotes in the plan number are doubled so it stays one SQL string literal, e.g.
        ' A'1 becomes 'A''1'. ImportRow copies values by column name, so only columns that
        ' EnvelopeDT defines are kept.
        dt = DataAcess.CommonDB.ExecuteSelectQuery("Select * FROM DataMate Where PlanNo='" + QueryHistoryDT.Dt.Rows(i).Item("HistoryPlanNo").ToString.Replace("'", "''") + "'")
        For j = 0 To dt.Rows.Count - 1
          EnvelopeDT.ImportRow(dt.Rows(j))
        Next
      Next
      Dim TotalCount As Integer = EnvelopeDT.Rows.Count
      Dim MsgCount As String = "已讀取電子檔案封裝檔數量：" + TotalCount.ToString + vbNewLine
      MsgCount = MsgCount & "符合清理條件的電子檔案封裝檔數量：" + EnvelopeDT.Rows.Count.ToString
      ShowInfoMsg(MsgCount)
      Me.Cursor = Cursors.WaitCursor
      panelMessage.Visible = True
      ' The LostFocus handler is attached only inside this branch and removed after the If block,
      ' so repeated clicks do not stack handlers.
      AddHandler labelMessage1.LostFocus, AddressOf labelMessage_LostFocus
      labelMessage1.Text = "產生鑑定報告中"

      PbReport.Visible = True
      ' The bar spans 1 to 10 with step 1 and starts at the minimum; panelMessage.Update forces a
      ' repaint because the queries keep the UI thread busy.
      PbReport.Maximum = 10
      PbReport.Minimum = 1
      '設定進度加1 
      PbReport.Step = 1
      PbReport.Value = 1
      panelMessage.Update()

      'Load HistoryDT
      For i = 0 To QueryHistoryDT.Dt.Rows.Count - 1
        ' The HistoryInfo columns are imported into HistoryDT by name, so HistoryDT must define
        ' matching column names to receive the values.
        dt = DataAcess.CommonDB.ExecuteSelectQuery("Select HistoryItem,HistoryDate,HistoryRangeS,HistoryRangeE,HistoryOnLineAmount,HistoryPaperAmount,HistoryPlanNo " & _
                                    "From HistoryInfo where HistoryPlanNo='" & QueryHistoryDT.Dt.Rows(i).Item("HistoryPlanNo").ToString.Replace("'", "''") & "'")
        For j = 0 To dt.Rows.Count - 1
          HistoryDT.Dt.ImportRow(dt.Rows(j))
        Next
      Next

      ' Year information is set only after both tables are filled, and the environment is saved
      ' before the report is generated.
      SetPdesYearInfo()

      SaveEnvironment()

      ' Only a True result marks RunningState as Finished and shows the completion message; on
      ' False no message is shown and the panel is hidden below.
      If btCreateReportProc(txQueryOutPath.Text) Then
        panelMessage.Visible = False
        ShowInfoMsg("產生鑑定報告完成!")
        RunningState = Entity.EnumModule.VerifyState.Finished
      End If
    Else
      ShowInfoMsg("無查詢資料")
    End If
    RemoveHandler labelMessage1.LostFocus, AddressOf labelMessage_LostFocus
    panelMessage.Visible = False
    Me.Cursor = Cursors.Default
  End Sub

  Private Sub bnQueryOutPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bnQueryOutPath.Click
    If oFolderBrowser.ShowDialog() = DialogResult.OK Then
      txQueryOutPath.Text = oFolderBrowser.SelectedPath
    End If
  End Sub

  Private Sub pnlSubMenu3_1Content_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlSubMenu3_1Content.Paint
  End Sub

  ''' <summary>
  ''' Writes one 檔案 element per entry of _XMLFileCollection, each carrying its file name. The timer
  ''' is disposed on the first tick, so the log is built once. xMLFile驗證結果 is a flag set: each check
  ''' masks one flag with And and compares the result to that flag.
  ''' </summary>
  Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
    Try
      Timer1.Dispose()
      Dim strXML As String = "<檢測結果></檢測結果>"
      Dim xdc As New XmlDocument()
      ' With no resolver, loading cannot fetch external DTDs or entities; the source here is a
      ' fixed literal root.
      xdc.XmlResolver = Nothing
      xdc.LoadXml(strXML)

      For i As Integer = 0 To _XMLFileCollection.Count - 1
        Dim fileElement As Xml.XmlElement = xdc.CreateElement("檔案")
        fileElement.SetAttribute("檔名", _XMLFileCollection.Item(i).fileName)

        ' The not-XML and not-envelope flags take precedence. Such a file gets only that single
        ' error and none of the seven check sections below.
        If (_XMLFileCollection(i).xMLFile驗證結果 And EnumModule.XMLVerifyItems.不是XML檔) = EnumModule.XMLVerifyItems.不是XML檔 Then
          Dim errElement As Xml.XmlElement = xdc.CreateElement("檢測錯誤")
          errElement.InnerText = "檔案不是合法的XML"
          fileElement.AppendChild(errElement)
        ElseIf (_XMLFileCollection(i).xMLFile驗證結果 And EnumModule.XMLVerifyItems.不是數位封裝檔XML檔) = EnumModule.XMLVerifyItems.不是數位封裝檔XML檔 Then
          Dim errElement As Xml.XmlElement = xdc.CreateElement("檢測錯誤")
          errElement.InnerText = "檔案不是數位封裝檔XML"
          fileElement.AppendChild(errElement)
        Else
          '格式檢測
          Dim formateCheckElement As Xml.XmlElement = xdc.CreateElement("格式檢測")

          ' A missing document type replaces the detailed format errors; the format error list is
          ' only emitted when this flag is clear.
          If (_XMLFileCollection(i).xMLFile驗證結果 And EnumModule.XMLVerifyItems.文件型別未設定) = EnumModule.XMLVerifyItems.文件型別未設定 Then
            Dim errElement As Xml.XmlElement = xdc.CreateElement("檢測錯誤")
            errElement.InnerText = "文件型別未指定,請於XML中加入DocumentType宣告"
            formateCheckElement.AppendChild(errElement)
          Else
            Dim _msgs As New ArrayList
            If (_XMLFileCollection(i).xMLFile驗證結果 And EnumModule.XMLVerifyItems.格式錯誤) = EnumModule.XMLVerifyItems.格式錯誤 Then
              For j As Integer = 0 To _XMLFileCollection(i).格式錯誤項目.Length - 1
                ' _msgs drops duplicate messages by their full text before the
                ' validation-exception prefix is stripped, so repeated errors yield one element.
                If Not _msgs.Contains(_XMLFileCollection(i).格式錯誤項目(j).ToString) Then
                  Dim errElement As Xml.XmlElement = xdc.CreateElement("檢測錯誤")
                  errElement.InnerText = _XMLFileCollection(i).格式錯誤項目(j).ToString.Replace("System.Xml.Schema.XmlSchemaValidationException:", "")
                  formateCheckElement.AppendChild(errElement)
                  _msgs.Add(_XMLFileCollection(i).格式錯誤項目(j).ToString)
                End If
              Next
            Else
              Dim errElement As Xml.XmlElement = xdc.CreateElement("檢測正確")
              errElement.InnerText = "格式檢測正確"
              formateCheckElement.AppendChild(errElement)
            End If
          End If

          '資料檢測
          Dim dataCheckElement = xdc.CreateElement("資料檢測")
          ' When this flag is set, three lists go under the data section: violated rules, missing
          ' fields (with a 'not entered' suffix) and missing attributes (with a prefix). If all
          ' three are empty, the section stays empty rather than being marked correct.
          If (_XMLFileCollection(i).xMLFile驗證結果 And EnumModule.XMLVerifyItems.違反保存原則) = EnumModule.XMLVerifyItems.違反保存原則 Then
            For j As Integer = 0 To _XMLFileCollection(i).違反原則集合.Count - 1
              Dim errElement As Xml.XmlElement = xdc.CreateElement("檢測錯誤")
              errElement.InnerText = _XMLFileCollection(i).違反原則集合.Item(j).ToString
              dataCheckElement.AppendChild(errElement)
            Next
            For j As Integer = 0 To _XMLFileCollection(i).必要欄位未輸入集合.Count - 1
              Dim errElement As Xml.XmlElement = xdc.CreateElement("檢測錯誤")
              errElement.InnerText = _XMLFileCollection(i).必要欄位未輸入集合.Item(j).ToString & " 欄位未輸入"
              dataCheckElement.AppendChild(errElement)
            Next
            For j As Integer = 0 To _XMLFileCollection(i).必要屬性未輸入集合.Count - 1
              Dim errElement As Xml.XmlElement = xdc.CreateElement("檢測錯誤")
              errElement.InnerText = "屬性未輸入：" & _XMLFileCollection(i).必要屬性未輸入集合.Item(j).ToString
              dataCheckElement.AppendChild(errElement)
            Next
          Else
            Dim errElement As Xml.XmlElement = xdc.CreateElement("檢測正確")
            errElement.InnerText = "資料檢測正確"
            dataCheckElement.AppendChild(errElement)
          End If

          '外部檔案雜湊值檢測
          Dim externalFileCheckElement As Xml.XmlElement = xdc.CreateElement("外部檔案雜湊值檢測")
          ' Each external file whose hash failed becomes its own error element; with the flag
          ' clear, a single correct element is written instead.
          If (_XMLFileCollection(i).xMLFile驗證結果 And EnumModule.XMLVerifyItems.檔案雜湊錯誤) = EnumModule.XMLVerifyItems.檔案雜湊錯誤 Then
            For j As Integer = 0 To _XMLFileCollection(i).雜湊錯誤外部檔案集合.Count - 1
              Dim errElement As Xml.XmlElement = xdc.CreateElement("檢測錯誤")
              errElement.InnerText = _XMLFileCollection(i).雜湊錯誤外部檔案集合.Item(j).ToString
              externalFileCheckElement.AppendChild(errElement)
            Next
          Else
            Dim errElement As Xml.XmlElement = xdc.CreateElement("檢測正確")
            errElement.InnerText = "外部檔案雜湊值檢測正確"
            externalFileCheckElement.AppendChild(errElement)
          End If

          '檢查是否有遺失外部檔案
          Dim lostFileCheckElement As Xml.XmlElement = xdc.CreateElement("遺失外部檔案檢測")
          ' Missing external files are listed one per element, in the order of 遺失外部檔案集合.
          If (_XMLFileCollection(i).xMLFile驗證結果 And EnumModule.XMLVerifyItems.遺失外部檔案) = EnumModule.XMLVerifyItems.遺失外部檔案 Then
            For j As Integer = 0 To _XMLFileCollection(i).遺失外部檔案集合.Count - 1
              Dim errElement As Xml.XmlElement = xdc.CreateElement("檢測錯誤")
              errElement.InnerText = _XMLFileCollection(i).遺失外部檔案集合.Item(j).ToString
              lostFileCheckElement.AppendChild(errElement)
            Next
          Else
            Dim errElement As Xml.XmlElement = xdc.CreateElement("檢測正確")
            errElement.InnerText = "遺失外部檔案檢測正確"
            lostFileCheckElement.AppendChild(errElement)
          End If

          '檢查是否有外部檔案不符規定檔案 
          Dim unlawfulFileCheckElement As Xml.XmlElement = xdc.CreateElement("外部檔案不符規定檢測")
          ' Nonconforming external files are listed the same way; a clear flag yields the 'all
          ' conform' element.
          If (_XMLFileCollection(i).xMLFile驗證結果 And EnumModule.XMLVerifyItems.檔案格式不符) = EnumModule.XMLVerifyItems.檔案格式不符 Then
            For j As Integer = 0 To _XMLFileCollection(i).不符規定外部檔案集合.Count - 1
              Dim errElement As Xml.XmlElement = xdc.CreateElement("檢測錯誤")
              errElement.InnerText = _XMLFileCollection(i).不符規定外部檔案集合.Item(j).ToString
              unlawfulFileCheckElement.AppendChild(errElement)
            Next
          Else
            Dim errElement As Xml.XmlElement = xdc.CreateElement("檢測正確")
            errElement.InnerText = "外部檔案皆符合規定"
            unlawfulFileCheckElement.AppendChild(errElement)
          End If

          '憑證資訊
          Dim certInfoElement As Xml.XmlElement = xdc.CreateElement("憑證資訊")
          ' For a null certificate, the validity append below throws and is swallowed, so that
          ' entry reads only as a wrong certificate. With no certificates, the section is still
          ' appended, but empty.
          Dim certDet As String = ""
          If _XMLFileCollection(i).憑證陣列.Count > 0 Then
            For j As Integer = 0 To _XMLFileCollection(i).憑證陣列.Count - 1
              If _XMLFileCollection(i).憑證陣列(j).X509Certificate Is Nothing Then
                certDet = "錯誤的憑證"
              Else
                Try
                  certDet = String.Format("發行者 : {0} , 發給 : {1} , 狀態 : {2}", _XMLFileCollection(i).憑證陣列(j).X509Certificate.Issuer, _XMLFileCollection(i).憑證陣列(j).X509Certificate.Subject, _XMLFileCollection(i).憑證陣列(j).憑證狀態.ToString)
                Catch ex As Exception
                  certDet = "錯誤的憑證"
                End Try
              End If
              Try
                ' The validity dates and signing time are appended to whatever text the first step
                ' set; if any part of this throws, the text from the first step is kept.
                certDet = certDet & " ; 憑證有效期間自" & _XMLFileCollection(i).憑證陣列(j).X509Certificate.NotBefore.ToShortDateString + " 至:" + _XMLFileCollection(i).憑證陣列(j).X509Certificate.NotAfter.ToShortDateString + "  簽章時間:" & _
                _XMLFileCollection(i).憑證陣列(j).signTime.ToShortDateString
              Catch ex As Exception
              End Try
              Dim certElement As Xml.XmlElement = xdc.CreateElement("憑證")
              certElement.InnerText = certDet
              certInfoElement.AppendChild(certElement)
            Next
          Else
          End If

          '簽章檢測
          Dim signatureCheckElement As Xml.XmlElement = xdc.CreateElement("簽章檢測")
          ' For each invalid signature node, its node-level message is read once per reference,
          ' and msgs keeps only the first copy. Messages ending in 驗簽成功 are skipped, and a node
          ' with no references adds nothing.
          If (_XMLFileCollection(i).xMLFile驗證結果 And EnumModule.XMLVerifyItems.簽章錯誤) = EnumModule.XMLVerifyItems.簽章錯誤 Then
            Dim msgs As New ArrayList
            For j As Integer = 0 To _XMLFileCollection(i).xmlSignatureNodeCollection.Count - 1
              Try
                If Not _XMLFileCollection(i).xmlSignatureNodeCollection.Item(j).isValid Then
                  For m As Integer = 0 To _XMLFileCollection(i).xmlSignatureNodeCollection(j).xmlSignatureReferenceCollection.Count - 1
                    Try
                      Dim chkMsg As String
                      chkMsg = _XMLFileCollection(i).xmlSignatureNodeCollection.Item(j).Message.ToString
                      If Not msgs.Contains(chkMsg) And Not chkMsg.EndsWith("驗簽成功") Then
                        Dim errElement As Xml.XmlElement = xdc.CreateElement("檢測錯誤")
                        errElement.InnerText = _XMLFileCollection(i).xmlSignatureNodeCollection.Item(j).Message.ToString
                        signatureCheckElement.AppendChild(errElement)
                        msgs.Add(chkMsg)
                      End If
                    Catch ex As Exception

                    End Try
                  Next
                End If
              Catch ex As Exception
              End Try
            Next
          ElseIf (_XMLFileCollection(i).xMLFile驗證結果 And EnumModule.XMLVerifyItems.驗簽前解密失敗) = EnumModule.XMLVerifyItems.驗簽前解密失敗 Then
            ' The decryption-failure message applies only when the signature-error flag is clear;
            ' otherwise the signature messages above are used.
            Dim errElement As Xml.XmlElement = xdc.CreateElement("檢測錯誤")
            errElement.InnerText = "外部檔案解密失敗,無法驗簽"
            signatureCheckElement.AppendChild(errElement)
          Else
            Dim errElement As Xml.XmlElement = xdc.CreateElement("檢測正確")
            errElement.InnerText = "簽章檢測正確"
            signatureCheckElement.AppendChild(errElement)
          End If

          ' The sections are appended in a fixed order: format, data, hash, missing files,
          ' nonconforming files, certificates, signatures.
          fileElement.AppendChild(formateCheckElement)
          fileElement.AppendChild(dataCheckElement)
          fileElement.AppendChild(externalFileCheckElement)
          fileElement.AppendChild(lostFileCheckElement)
          fileElement.AppendChild(unlawfulFileCheckElement)
          fileElement.AppendChild(certInfoElement)
          fileElement.AppendChild(signatureCheckElement)
        End If

        xdc.DocumentElement.AppendChild(fileElement)
      Next

      ' Any exception before this point skips the save, sets exit code 1, and shows the message
      ' only when the fourth argument is not "Y".
      xdc.Save(logFilePath)
    Catch ex As Exception
      Environment.ExitCode = 1
      If My.Application.CommandLineArgs.Item(3).ToUpper <> "Y" Then ShowWarnMsg(ex.Message)
    End Try

    ' Runs even when building the log failed; the failure is then reported by the exit code. When the
    ' fourth command-line argument is "Y", the form closes once the log step ends, so a scripted
    ' run exits without user input.
    If My.Application.CommandLineArgs.Item(3).ToUpper = "Y" Then Me.Close()

  End Sub

  Private Sub pnlSubMenu2_1Content_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlSubMenu2_1Content.Paint

  End Sub

  Private Sub btnCertPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCertPath.Click
    ' The filter is reset each time because the same file dialog is shared with the XML picker,
    ' which sets its own filter.
    oFileBrowser.Filter = "CER files (*.cer)|*.cer"
    If oFileBrowser.ShowDialog() = DialogResult.OK Then
      txtCert.Text = oFileBrowser.FileName
    End If
  End Sub

  Private Sub lbGCALink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lbGCALink.LinkClicked
    ' Starts the browser executable with a fixed query address; Process.Start throws if that
    ' executable cannot be started.
    System.Diagnostics.Process.Start("IExplore.exe", "https://gca.nat.gov.tw/GCP/views/PEXE_Query/Query.CEXE")
  End Sub

  Private Sub Panel14_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel14.Paint

  End Sub

  Private Sub GrpBox系統參數_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GrpBox系統參數.Enter

  End Sub

  Private Sub btInXMLPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btInXMLPath.Click

    oFileBrowser.Filter = "XML files (*.XML)|*.XML"
    If oFileBrowser.ShowDialog() = DialogResult.OK Then
      txInXMLPath.Text = oFileBrowser.FileName
    End If

  End Sub

  ''' <summary>
  ''' Makes the 2_0 content panel the only one visible among these five panels.
  ''' </summary>
  Private Sub lblSubMenu2_0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblSubMenu2_0.Click
    pnlSubMenu1_1Content.Visible = False
    pnlSubMenu2_0Content.Visible = True
    pnlSubMenu2_1Content.Visible = False
    pnlSubMenu2_3Content.Visible = False
    pnlSubMenu2_6Content.Visible = False

  End Sub

  Private Sub bnXMLPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bnXMLPath.Click
    If oFolderBrowser.ShowDialog() = DialogResult.OK Then
      txXMLPath.Text = oFolderBrowser.SelectedPath
    End If
  End Sub

  Private Sub bnXMLPathList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bnXMLPathList.Click
    If oFolderBrowser.ShowDialog() = DialogResult.OK Then
      txXMLPathList.Text = oFolderBrowser.SelectedPath
    End If
  End Sub

  Private Sub bnlist_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bnlist.Click
    '其實列出還是查詢   從全部資料當中 把要出的資料檢查出來
    envelopeList()
  End Sub

  ''' <summary>
  ''' Clears the grid binding first, so an empty source path leaves the grid empty. The table is
  ''' recreated, filled by the recursive scan and only then rebound. _break is reset afterwards. On
  ''' failure, runs with arguments set exit code 1 instead of showing a dialog.
  ''' </summary>
  Private Sub envelopeList()

    dgvXMLPathList.DataSource = Nothing
    If txXMLPath.Text.Equals("") Then Exit Sub

    Try
      XMLPathListDT = CreateXMLPathListDT()   ' 清除資料
      panelMessage.Visible = True
      AddHandler labelMessage1.LostFocus, AddressOf labelMessage_LostFocus
      buttonBreak.Visible = False
      Dim bValid As Boolean = checkXMLPathListDirectory(txXMLPath.Text)

      Dim xggDataGridTableStyle As New DataGridTableStyle
      ' The table style is named after the table and passed to the column setup, which builds
      ' DataGridView columns.
      xggDataGridTableStyle.MappingName = XMLPathListDT.TableName
      SetXMLPathListColume(dgvXMLPathList, XMLPathListDT, xggDataGridTableStyle)
      dgvXMLPathList.DataSource = XMLPathListDT
      _break = False
      RemoveHandler labelMessage1.LostFocus, AddressOf labelMessage_LostFocus
      panelMessage.Visible = False
    Catch ex As Exception
      RemoveHandler labelMessage1.LostFocus, AddressOf labelMessage_LostFocus
      panelMessage.Visible = False
      If My.Application.CommandLineArgs.Count = 0 Then ShowWarnMsg(ex.Message) Else Environment.ExitCode = 1
    End Try
  End Sub

  ''' <summary>
  ''' Scans depth-first: subfolders come before this folder's own files, so rows appear in that
  ''' order. Returns True if a file in this folder was added; otherwise it returns the result of the
  ''' last subfolder scanned. _break stops both loops.
  ''' </summary>
  Private Function checkXMLPathListDirectory(ByVal path As String) As Boolean

    labelMessage1.Text = "處理目錄" & path
    panelMessage.Update()

    Dim result As Boolean = False
    Dim aDirectory As New DirectoryInfo(path)
    Dim DICollection() As DirectoryInfo
    Dim FICollection() As FileInfo

    ' 先查森底下的目錄
    DICollection = aDirectory.GetDirectories()
    For index As Integer = 0 To DICollection.Length - 1
      result = checkXMLPathListDirectory(DICollection(index).FullName)
      If _break Then Exit For
    Next

    '檢查資料
    FICollection = aDirectory.GetFiles().Where(Function(f) f.Extension.ToLower = ".xml").ToArray()
    For index As Integer = 0 To FICollection.Length - 1
      ' DoEvents lets the form repaint and handle input between files, which is how _break can
      ' change during a scan.
      Application.DoEvents()
      labelMessage1.Text = String.Format("處理檔案{0}", FICollection(index).FullName)
      labelMessage2.Text = ""
      panelMessage.Update()
      If Entity.Util.是否為附件三封裝檔(FICollection(index).FullName) Then
        '判斷是否為驗放年度
        Dim _YesItZxYear As Boolean = True
        ' Filtering applies only with exactly four arguments and a non-empty second argument. Its
        ' parts, split on '=', are compared in order with the file's year and class. For example,
        ' 105=3 keeps a file whose year is 105 and class is 3, while 105 alone checks only the
        ' year.
        If My.Application.CommandLineArgs.Count = 4 Then
          If Not My.Application.CommandLineArgs.Item(1).Equals("") Then
            _YesItZxYear = False
            Dim splFilter() As String = My.Application.CommandLineArgs.Item(1).Split("=")
            Dim cData() As String = {Entity.Util.GetYear(FICollection(index).FullName), Entity.Util.GetClass(FICollection(index).FullName)}
            For _i As Integer = 0 To splFilter.Length - 1
              If splFilter(_i).Equals(cData(_i)) Then
                _YesItZxYear = True
              Else
                _YesItZxYear = False
                Exit For
              End If
            Next
          End If
        End If
        ' Kept files are added with CHECK preset to True, so they are selected by default in the
        ' grid.
        If _YesItZxYear Then
          Dim newRow As DataRow = XMLPathListDT.NewRow
          newRow.Item("CHECK") = True
          newRow.Item("DocNo") = Entity.Util.GetDocNo(FICollection(index).FullName)
          newRow.Item("FileNo") = Entity.Util.GetFileNo(FICollection(index).FullName)
          newRow.Item("DocName") = Entity.Util.GetDocName(FICollection(index).FullName)
          newRow.Item("FilePath") = FICollection(index).FullName
          XMLPathListDT.Rows.Add(newRow)
          result = True
        End If
      End If
      If _break Then Exit For
    Next
    Return result
  End Function

  Private Sub SetXMLPathListColume(ByVal dg As DataGridView, ByVal dt As DataTable, ByVal ts As DataGridTableStyle)
    Dim dgvWidth = dg.Width
    Dim oDataColumnStyle As New DataGridViewCheckBoxColumn
    oDataColumnStyle.HeaderText = "選取"
    oDataColumnStyle.DataPropertyName = "CHECK"
    oDataColumnStyle.TrueValue = True
    oDataColumnStyle.FalseValue = False
    oDataColumnStyle.ReadOnly = False

    dgvWidth -= oDataColumnStyle.Width
    dgvXMLPathList.Columns.Insert(0, oDataColumnStyle)

    Dim oDataColumnStyle_703 As New DataGridViewTextBoxColumn
    oDataColumnStyle_703.HeaderText = "文號"
    oDataColumnStyle_703.DataPropertyName = "DocNo"
    oDataColumnStyle_703.ReadOnly = False
    dgvWidth -= oDataColumnStyle_703.Width
    dgvXMLPathList.Columns.Insert(1, oDataColumnStyle_703)

    Dim oDataColumnStyle_704 As New DataGridViewTextBoxColumn
    oDataColumnStyle_704.HeaderText = "檔號"
    oDataColumnStyle_704.DataPropertyName = "FileNo"
    oDataColumnStyle_704.ReadOnly = False
    dgvWidth -= oDataColumnStyle_704.Width
    dgvXMLPathList.Columns.Insert(2, oDataColumnStyle_704)

    Dim oDataColumnStyle_705 As New DataGridViewTextBoxColumn
    oDataColumnStyle_705.HeaderText = "案名"
    oDataColumnStyle_705.DataPropertyName = "DocName"
    oDataColumnStyle_705.ReadOnly = False
    dgvWidth -= oDataColumnStyle_705.Width
    dgvXMLPathList.Columns.Insert(3, oDataColumnStyle_705)

    Dim oDataColumnStyle_706 As New DataGridViewTextBoxColumn
    oDataColumnStyle_706.HeaderText = "電子檔案路徑"
    oDataColumnStyle_706.DataPropertyName = "FilePath"
    oDataColumnStyle_706.ReadOnly = False
    ' Only the path column sizes itself to the cells on screen; the others keep their default
    ' width.
    oDataColumnStyle_706.AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
    dgvWidth -= oDataColumnStyle_706.Width
    dgvXMLPathList.Columns.Insert(4, oDataColumnStyle_706)

  End Sub

  Private Sub btnCreateXMLPathList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCreateXMLPathList.Click
    '檢查待鑑定電子封裝檔路徑 清冊名稱及存放路徑
    If CheckBeforeeXMLPathListShow() Then
      '檢查是否需填入檔案路徑
      createXMLPathList()
    End If

  End Sub

  Private Sub createXMLPathList()
    ' Trailing backslashes are trimmed before one is added, so C:\out and C:\out\ both give
    ' C:\out\ followed by the fixed name, the GetNowDateTime(2) stamp and .xml.
    Dim xmlPathListFileName As String = txXMLPathList.Text.TrimEnd("\"c) + "\" + "待鑑定電子檔案封裝檔路徑清冊" + GetNowDateTime(2) + ".xml"
    If My.Application.CommandLineArgs.Count > 0 Then
      ' A first argument of 2AB copies the list file name into txInXMLPath, where the input-path
      ' box holds it.
      If My.Application.CommandLineArgs.Item(0) = "2AB" Then
        txInXMLPath.Text = xmlPathListFileName
      End If

    End If
    If dgvXMLPathList.Rows.Count > 0 Then
      Try


        Dim strXML As String = "<ROWSET></ROWSET>"
        Dim xmlDoc As New XmlDocument()
        xmlDoc.LoadXml(strXML)

        Dim rowset As XmlElement = xmlDoc.DocumentElement  '抓XML最上層的Tag 

        For index As Integer = 0 To dgvXMLPathList.Rows.Count - 1
          ' A row is written only if its checkbox cell holds a value that converts to True. The
          ' path is read from the fifth column of the bound row, by position.
          If dgvXMLPathList.Rows(index).Cells(0).Value IsNot Nothing And CBool(dgvXMLPathList.Rows(index).Cells(0).Value) Then
            Dim crow As XmlNode = xmlDoc.CreateElement("電子檔案封裝檔路徑")
            crow.InnerText = dgvXMLPathList.Rows(index).DataBoundItem.Row.ItemArray(4)
            rowset.AppendChild(crow)
            If My.Application.CommandLineArgs.Count = 0 Then
              ' In interactive runs, the first path that is too long stops the method before
              ' anything is saved.
              If Entity.Util.是否檔案路徑太長(crow.InnerText) Then
                ShowWarnMsg("電子檔案封裝檔路徑過長")
                Exit Sub
              End If
            End If

          End If

        Next
        xmlDoc.Save(xmlPathListFileName)
        ' The completion box appears only when the program was started without arguments.
        If My.Application.CommandLineArgs.Count = 0 Then MessageBox.Show(xmlPathListFileName & "已完成")

      Catch ex As Exception
        MessageBox.Show(ex.Message)
      End Try
    End If
  End Sub
  ''' <summary>
  ''' Checks the source path first, then the list folder, warns about the first empty one, and
  ''' returns False.
  ''' </summary>
  Private Function CheckBeforeeXMLPathListShow() As Boolean
    Dim bCheck As Boolean = True
    If txXMLPath.Text = "" Then
      ShowWarnMsg("待鑑定電子封裝檔路徑不可為空白")
      bCheck = False
      Return bCheck
    ElseIf txXMLPathList.Text = "" Then
      ShowWarnMsg("待鑑定電子檔案路徑清冊不可為空白")
      bCheck = False
      Return bCheck
    Else : Return bCheck
    End If

  End Function

  Private Sub PictureBox32_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox32.Click

  End Sub

End Class
