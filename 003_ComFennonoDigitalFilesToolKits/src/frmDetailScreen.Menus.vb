' Menu and button handlers for the detail form: each top-level menu label highlights itself, shows
' its own sub-menu panel and hides the content panels of the other menus. The appraisal steps
' (import list, validity check, sampling, report) share the RunningState field. A step resets or
' runs without asking only when RunningState holds the state the previous step left; otherwise the
' user must confirm a redo. Each redo also disables the labels of the later steps, so they have to
' be run again in order. StartEnvelop drives packaging: it builds a MetaDataProcess, loads
' metadata, lets the user fix errors, writes the XML files, then hands the dataset to
' EnvelopProcess, with every stage written to the shared log.
Imports System.IO
Imports Viewer
Imports Newtonsoft.Json
Imports System.Configuration
Imports Com.Fennono.DigitalFilesToolKits.Entity
Imports System.Xml

Partial Public Class frmDetailScreen
    Inherits Form

    ''' <summary>
    ''' Switches to the appraisal menu. The history buttons are enabled and GetHistory reloads
    ''' history every time, whether or not the user later agrees to restart the appraisal.
    ''' </summary>
    Private Sub lblMenu2_Click(sender As Object, e As EventArgs) Handles lblMenu2.Click
        lblMenu2.BorderStyle = BorderStyle.FixedSingle
        lblMenu1.BorderStyle = BorderStyle.None
        lblMenu3.BorderStyle = BorderStyle.None
        pnlSubMenu1.Visible = False
        pnlSubMenu2.Visible = True
        pnlSubMenu3.Visible = False
        pnlSubMenu4.Visible = False
        pnlSubMenu1_1Content.Visible = False
        pnlSubMenu1_2Content.Visible = False
        pnlSubMenu1_3Content.Visible = False
        pnlSubMenu2_1Content.Visible = True
        pnlSubMenu2_3Content.Visible = False
        pnlSubMenu3_1Content.Visible = False
        pnlSubMenu3_2Content.Visible = False
        pnlSubMenu3_3Content.Visible = False
        pnlSubMenu3_4Content.Visible = False
        btnHistoryAdd.Enabled = True
        btnHistoryDelete.Enabled = True
        btnHistorySave.Enabled = True
        GetHistory()
        PictureBox1.Image = My.Resources.Resources.banner_02
        ' OrElse short-circuits, so the restart question is only asked when a run is already in
        ' progress (RunningState is not None). Answering No keeps the current run's data, but the
        ' panels above have already been switched.
        If Me.RunningState = EnumModule.VerifyState.None OrElse (MsgBox("是否重新進行技術鑑定作業？", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes) Then
            Me.InitDdl()
            Call SetPdesYearInfo()
            Me.GetEnvironment()
            ' Disabling the later step labels forces validity check, sampling and report to be
            ' redone in order after a restart.
            lblSubMenu2_2.Enabled = False
            lblSubMenu2_3.Enabled = False
            lblSubMenu2_4.Enabled = False
            txPlanNo.Text = ""
            txInPath.Text = ""
            txOutPath.Text = ""
            ' Clearing these collections keeps file lists and type selections from the previous
            ' run out of the new one.
            u_arrType2.Clear()
            u_arrType3.Clear()
            arrFileInfo.Clear()
            arrFileInfoList.Clear()
        End If
    End Sub

    '點選封裝作業功能表
    Private Sub lblMenu3_Click(sender As Object, e As EventArgs) Handles lblMenu3.Click
        ' Switches to the packaging menu and shows the first packaging content panel.
        lblMenu3.BorderStyle = BorderStyle.FixedSingle
        lblMenu1.BorderStyle = BorderStyle.None
        lblMenu2.BorderStyle = BorderStyle.None

        pnlSubMenu1.Visible = False
        pnlSubMenu2.Visible = False
        pnlSubMenu3.Visible = True
        pnlSubMenu4.Visible = False

        pnlSubMenu1_1Content.Visible = False
        pnlSubMenu1_2Content.Visible = False
        pnlSubMenu1_3Content.Visible = False
        pnlSubMenu2_0Content.Visible = False
        pnlSubMenu2_1Content.Visible = False
        pnlSubMenu2_3Content.Visible = False
        pnlSubMenu3_1Content.Visible = True
        pnlSubMenu3_2Content.Visible = False
        pnlSubMenu3_3Content.Visible = False
        pnlSubMenu3_4Content.Visible = False
        pnlSubMenu2_6Content.Visible = False

        ' Each visit resets the DTD layout choice to the separate case/document option.
        rbtAtt7_Separate.Checked = True
        PictureBox1.Image = My.Resources.Resources.banner_03
    End Sub

    ''' <summary>
    ''' Shows the fourth sub-menu and hides every content panel listed here. Unlike menus 2 and 3,
    ''' it leaves the banner image unchanged.
    ''' </summary>
    Private Sub lblMenu4_Click(sender As Object, e As EventArgs) Handles lblMenu4.Click
        lblMenu4.BorderStyle = BorderStyle.FixedSingle
        lblMenu1.BorderStyle = BorderStyle.None
        lblMenu2.BorderStyle = BorderStyle.None
        lblMenu3.BorderStyle = BorderStyle.None

        pnlSubMenu1.Visible = False
        pnlSubMenu2.Visible = False
        pnlSubMenu3.Visible = False
        pnlSubMenu4.Visible = True

        pnlSubMenu1_1Content.Visible = False
        pnlSubMenu1_2Content.Visible = False
        pnlSubMenu1_3Content.Visible = False
        pnlSubMenu2_0Content.Visible = False
        pnlSubMenu2_1Content.Visible = False
        pnlSubMenu2_3Content.Visible = False
        pnlSubMenu3_1Content.Visible = False
        pnlSubMenu3_2Content.Visible = False
        pnlSubMenu3_3Content.Visible = False
        pnlSubMenu3_4Content.Visible = False
        pnlSubMenu2_6Content.Visible = False
    End Sub

    ''' <summary>
    ''' Shows only the first content panel of menu 1.
    ''' </summary>
    Private Sub lblSubMenu1_1_Click(sender As Object, e As EventArgs) Handles lblSubMenu1_1.Click
        pnlSubMenu1_1Content.Visible = True
        pnlSubMenu1_2Content.Visible = False
        pnlSubMenu1_3Content.Visible = False
    End Sub

    Private Sub lblSubMenu1_3_Click(sender As Object, e As EventArgs) Handles lblSubMenu1_3.Click
        ' The report dialog receives the form's _XMLFileCollection. ShowDialog blocks until the
        ' user closes it.
        Dim report As New Report(_XMLFileCollection)
        report.ShowDialog()
    End Sub

    Private Sub lblSubMenu1_4_Click(sender As Object, e As EventArgs) Handles lblSubMenu1_4.Click
        Dim frmLogs As New Logs
        frmLogs.ShowDialog()
    End Sub

    Private Sub lblSubMenu1_5_Click(sender As Object, e As EventArgs) Handles lblSubMenu1_5.Click
        Dim frmQuery As New Query
        frmQuery.ShowDialog()
    End Sub

    ''' <summary>
    ''' Shows the settings panel with the signing method group hidden and paints it a light pink.
    ''' </summary>
    Private Sub lblSubMenu1_6_Click(sender As Object, e As EventArgs) Handles lblSubMenu1_6.Click
        pnlSubMenu1_1Content.Visible = False
        pnlSubMenu1_2Content.Visible = False
        pnlSubMenu1_3Content.Visible = True
        gbSignMethod.Visible = False
        pnlSubMenu1_3Content.BackColor = Color.FromArgb(255, 220, 226)

        ' Reads the application's exe config directly. Both dtdPath and javaPath must exist in
        ' appSettings, because Settings(key) gives Nothing for a missing key before .Value is
        ' read.
        Dim _configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        txtDTDPath.Text = _configuration.AppSettings.Settings("dtdPath").Value
        txtJAVAPath.Text = _configuration.AppSettings.Settings("javaPath").Value
    End Sub

    '1-1匯入清冊檔
    Private Sub lblSubMenu2_1_Click(sender As Object, e As EventArgs) Handles lblSubMenu2_1.Click
        pnlSubMenu1_1Content.Visible = False
        ' Same restart rule as the appraisal menu. Beyond clearing the run data, it also restores
        ' the sampling defaults (type 33, all, rtype 11, sample count 5).
        If Me.RunningState = EnumModule.VerifyState.None OrElse (MsgBox("是否重新進行技術鑑定作業？", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes) Then
            Me.InitDdl()
            Me.GetEnvironment()
            Call SetPdesYearInfo()
            lblSubMenu2_2.Enabled = False
            lblSubMenu2_3.Enabled = False
            lblSubMenu2_4.Enabled = False
            txPlanNo.Text = ""
            txInPath.Text = ""
            txOutPath.Text = ""
            u_arrType2.Clear()
            u_arrType3.Clear()
            arrFileInfo.Clear()
            arrFileInfoList.Clear()
            rbType33.Checked = True
            rbAll1.Checked = True
            rbRtype11.Checked = True
            txNum1.Text = "5"
            ' Rows are cleared before the reference is dropped, so any control still bound to the
            ' old table shows it empty.
            If Not IsNothing(SamplingDT) Then
                SamplingDT.Rows.Clear()
            End If
            SamplingDT = Nothing
        End If
        ' The import panel is shown whether or not the restart was confirmed.
        pnlSubMenu2_0Content.Visible = False
        pnlSubMenu2_1Content.Visible = True
        pnlSubMenu2_3Content.Visible = False
        pnlSubMenu2_6Content.Visible = False
    End Sub

    '1-3有效性檢查
    Private Sub lblSubMenu2_2_Click(sender As Object, e As EventArgs) Handles lblSubMenu2_2.Click
        pnlSubMenu1_1Content.Visible = False
        Dim verifyLib As New VerifyEnveLib()
        ' Runs without asking only when import has just finished (Step1). The sampling label is
        ' disabled first, so a failed or declined check leaves sampling locked.
        If Me.RunningState = EnumModule.VerifyState.Step1 OrElse (MsgBox("是否重新進行電子檔案封裝檔有效性檢查？", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes) Then
            lblSubMenu2_3.Enabled = False
            Call SetPdesYearInfo()
            ' Only a successful check re-enables sampling and advances RunningState to Step2. On
            ' failure the state stays where it was.
            If VerifyDocValidation(EnvelopeDT, verifyLib) = True Then
                lblSubMenu2_3.Enabled = True
                ShowInfoMsg("有效性檢查完成，可進行「清查抽樣作業」")
                Me.RunningState = EnumModule.VerifyState.Step2
            End If
        End If

    End Sub

    '1-4清查抽樣作業
    Private Sub lblSubMenu2_3_Click(sender As Object, e As EventArgs) Handles lblSubMenu2_3.Click
        ' The sampling panel is shown before the question, so it appears even when the user
        ' declines to reset.
        pnlSubMenu1_1Content.Visible = False
        pnlSubMenu2_1Content.Visible = False
        pnlSubMenu2_3Content.Visible = True
        ' The reset runs without asking only in Step2. It restores the same defaults as the import
        ' step and locks report generation until sampling is redone.
        If Me.RunningState = EnumModule.VerifyState.Step2 OrElse (MsgBox("是否重新進行清查抽樣作業？", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes) Then
            Me.rbType33.Checked = True
            Me.rbAll1.Checked = True
            Me.rbRtype11.Checked = True
            Me.txNum1.Text = "5"
            lblSubMenu2_4.Enabled = False
            If Not IsNothing(SamplingDT) Then
                SamplingDT.Rows.Clear()
            End If
            ' Dropping the grid's simple bindings and the table keeps the previous sample from
            ' staying visible or being reused.
            dgSample.DataBindings.Clear()
            SamplingDT = Nothing
            btnViewDigitContent.Enabled = False
        End If
        Return
    End Sub

    '1-5產生鑑定報告
    Private Sub lblSubMenu2_4_Click(sender As Object, e As EventArgs) Handles lblSubMenu2_4.Click
        pnlSubMenu1_1Content.Visible = False
        ' Runs without asking only in Step3. CheckBeforeShow must also pass before anything is
        ' written.
        If Me.RunningState = EnumModule.VerifyState.Step3 OrElse (MsgBox("是否重新產生鑑定報告？", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes) Then
            If CheckBeforeShow() = True Then
                Me.Cursor = Cursors.WaitCursor
                ' The history table is saved as HistoryDT.xml in the application folder before the
                ' report is built. The environment is saved as well, so both persist even if
                ' report creation then fails.
                CType(HistoryDT.DT, DataTable).WriteXml(Application.StartupPath & "\HistoryDT.xml")
                SetPdesYearInfo()
                SaveEnvironment()

                ' Only a successful report moves RunningState to Finished. The cursor is restored
                ' whether or not it succeeded.
                If btCreateReportProc(txOutPath.Text) = True Then
                    ShowInfoMsg("產生鑑定報告完成!")
                    Me.RunningState = EnumModule.VerifyState.Finished
                End If
                Me.Cursor = Cursors.Default
            End If
        End If
    End Sub

    '系統組態設定
    Private Sub lblSubMenu2_5_Click(sender As Object, e As EventArgs) Handles lblSubMenu2_5.Click
        pnlSubMenu1_1Content.Visible = False
        Dim frmSet As New SetForm()
        frmSet.ShowDialog()
        ' Dropdowns are rebuilt after the settings dialog closes, so changed configuration shows
        ' at once.
        Me.InitDdl()
    End Sub

    ''' <summary>
    ''' Shows the first packaging content panel, hides the other packaging panels and the settings
    ''' panel, and resets the DTD layout choice.
    ''' </summary>
    Private Sub lblSubMenu3_1_Click(sender As Object, e As EventArgs) Handles lblSubMenu3_1.Click
        pnlSubMenu3_1Content.Visible = True
        pnlSubMenu3_2Content.Visible = False
        pnlSubMenu3_3Content.Visible = False
        pnlSubMenu3_4Content.Visible = False
        pnlSubMenu1_3Content.Visible = False
        rbtAtt7_Separate.Checked = True
    End Sub

    Private Sub lblSubMenu3_5_Click(sender As Object, e As EventArgs) Handles lblSubMenu3_5.Click
        ' AndAlso short-circuits, so LogFileName is only read when log exists and the file is only
        ' probed when a name is set.
        If Not log Is Nothing AndAlso log.LogFileName <> "" AndAlso File.Exists(log.LogFileName) Then
            OpenDocument(log.LogFileName)
        Else
            MessageBox.Show("目前無紀錄檔可檢視，請先執行封裝再檢視紀錄檔")
        End If
    End Sub

    ''' <summary>
    ''' Closing this form returns to the caller.
    ''' </summary>
    Private Sub lblReturnHome_Click(sender As Object, e As EventArgs) Handles lblReturnHome.Click
        Me.Close()
    End Sub

    '格式設定
    Private Sub txtVolumeSize_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txtVolumeSize.KeyPress
        ' Accepts only ASCII 48–57 (digits), 46 ('.') and backspace. For example '7' (55) passes,
        ' while 'a' (97) is above 57 and is marked handled, so it never reaches the text box.
        If (Asc(e.KeyChar) > 57 Or Asc(e.KeyChar) < 48) And Asc(e.KeyChar) <> 46 And e.KeyChar <> vbBack Then e.Handled = True
    End Sub

    Private Sub btnLogPath_Click(sender As Object, e As EventArgs) Handles btnLogPath.Click
        ' The shared folder browser fills the log path only when the user confirms with OK.
        If oFolderBrowser.ShowDialog() = Windows.Forms.DialogResult.OK Then txtLogPath.Text = oFolderBrowser.SelectedPath
    End Sub

    Private Sub btnMetaDataCasePath_Click(sender As Object, e As EventArgs) Handles btnMetaDataCasePath.Click
        ' The shared file dialog's filter is reset on every click, because the metadata format may
        ' have changed since the last browse.
        oFileBrowser.Filter = IIf(rbtXML.Checked = True, "XML files (*.XML)|*.XML", "CSV files (*.CSV)|*.CSV")
        If oFileBrowser.ShowDialog() = Windows.Forms.DialogResult.OK Then txtMetaDataCasePath.Text = oFileBrowser.FileName
    End Sub

    Private Sub btnMetaDataDocPath_Click(sender As Object, e As EventArgs) Handles btnMetaDataDocPath.Click
        oFileBrowser.Filter = IIf(rbtXML.Checked = True, "XML files (*.XML)|*.XML", "CSV files (*.CSV)|*.CSV")
        If oFileBrowser.ShowDialog() = Windows.Forms.DialogResult.OK Then txtMetaDataDocPath.Text = oFileBrowser.FileName

    End Sub

    Private Sub BtnMetaDataAllinOnePath_Click(sender As Object, e As EventArgs) Handles BtnMetaDataAllinOnePath.Click
        oFileBrowser.Filter = IIf(rbtXML.Checked = True, "XML files (*.XML)|*.XML", "CSV files (*.CSV)|*.CSV")
        If oFileBrowser.ShowDialog() = Windows.Forms.DialogResult.OK Then txtMetaDataAllinOnePath.Text = oFileBrowser.FileName

    End Sub

    Private Sub btnDigitFilePath_Click(sender As Object, e As EventArgs) Handles btnDigitFilePath.Click
        If oFolderBrowser.ShowDialog() = Windows.Forms.DialogResult.OK Then txtDigitFilePath.Text = oFolderBrowser.SelectedPath
    End Sub

    Private Sub btnEnvelopOutputPath_Click(sender As Object, e As EventArgs) Handles btnEnvelopOutputPath.Click
        If oFolderBrowser.ShowDialog() = Windows.Forms.DialogResult.OK Then txtEnvelopOutputPath.Text = oFolderBrowser.SelectedPath
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler, and a switch fires it once for the unchecked button
    ''' and once for the checked one. Both calls agree; for example, choosing CSV gives rbtXML
    ''' unchecked → CSV and rbtCSV checked → CSV. A sender with an empty name falls back to XML.
    ''' </summary>
    Private Sub rbtXMl_CheckedChanged(sender As Object, e As EventArgs) Handles rbtCSV.CheckedChanged, rbtXML.CheckedChanged
        If CType(sender, RadioButton).Name = "" Then
            MetaDataFileType = EnumModule.MetaDataFileFormat.XML
        ElseIf CType(sender, RadioButton).Name = "rbtXML" Then
            MetaDataFileType = IIf(CType(sender, RadioButton).Checked, EnumModule.MetaDataFileFormat.XML, EnumModule.MetaDataFileFormat.CSV)
        Else
            MetaDataFileType = IIf(CType(sender, RadioButton).Checked, EnumModule.MetaDataFileFormat.CSV, EnumModule.MetaDataFileFormat.XML)
        End If
    End Sub

    ''' <summary>
    ''' Button entry point; all packaging work is in StartEnvelop.
    ''' </summary>
    Private Sub btnStartEnvelop_Click(sender As Object, e As EventArgs) Handles btnStartEnvelop.Click
        StartEnvelop()
    End Sub

    Private Sub StartEnvelop()

        ' Nothing happens unless CheckBeforeEnvelop passes. Progress is shown on panelMessage,
        ' whose label gets a LostFocus handler for the duration of the run.
        If CheckBeforeEnvelop() Then
            Me.Cursor = Cursors.WaitCursor
            panelMessage.Visible = True
            AddHandler labelMessage1.LostFocus, New EventHandler(AddressOf labelMessage_LostFocus)

            '開始進行詮釋資料讀取與修正
            Dim MetaDataProcess As New MetaDataProcess(txtOrgNo.Text.Trim, txtOrgName.Text.Trim, txtDefaultStartDate.Text.Trim, MetaDataFileType, DTDType, MappingRule, txtDigitFilePath.Text.Trim,
                                                       IIf(rbPaperFile.Checked, "1", "2"), txtDOrgNo.Text.Trim, txtDOrgName.Text.Trim)
            ' The processor writes to the form's own log, so its entries interleave with the stage
            ' markers written here. Its constructor took "1" for paper files and "2" otherwise.
            MetaDataProcess.Log = log
            ' A user-defined folder mapping is only passed when the mapping rule asks for it.
            If MappingRule = EnumModule.DigitFileFolderMappingRule.FollowUserDefined Then MetaDataProcess.MappingResult = Me.UserDefined_MappingResult

            ' The schema file name comes from My.Settings and is looked up in the application
            ' folder. The same setting is read by property here and by indexer below. CreateDtdDS
            ' builds the metadata tables from it, and packaging stops if the file is missing or
            ' building fails.
            If File.Exists(Application.StartupPath & "\" & My.Settings.DTDSchemaFile_99) Then
                ' DoEvents lets pending window messages run, so the progress text repaints before
                ' each long stage.
                Application.DoEvents()
                labelMessage1.Text = "建立電子檔案詮釋資料與檔案目錄的資料表"
                labelMessage2.Text = ""
                panelMessage.Update()
                log.WriteLog("====================================================================================================")
                log.AddLog("建立電子檔案詮釋資料與檔案目錄的資料表")
                If MetaDataProcess.CreateDtdDS(Application.StartupPath & "\" & My.Settings("DTDSchemaFile_99")) = True Then
                    log.AddLog("建立電子檔案詮釋資料與檔案目錄的資料表完成")
                Else
                    log.AddLog("建立電子檔案詮釋資料與檔案目錄的資料表發生錯誤：" & MetaDataProcess.GetErrorMsg)
                    ShowInfoMsg("建立電子檔案詮釋資料與檔案目錄的資料表發生錯誤：" & MetaDataProcess.GetErrorMsg)
                    Return
                End If
            Else
                Me.Cursor = Cursors.Default
                ShowInfoMsg(My.Settings.DTDSchemaFile_99 & "檔案不存在，無法進行封裝！")
                Return
            End If

            Application.DoEvents()
            labelMessage1.Text = "讀取詮釋資料開始"
            labelMessage2.Text = ""
            panelMessage.Update()
            log.WriteLog("====================================================================================================")
            log.AddLog("讀取詮釋資料開始")
            ' Att4, Att7_in_1 and Att3 read one all-in-one file, while Att7_Separate reads
            ' separate case and document files. Only the XML all-in-one read also takes the
            ' default start date. A DTD type matching no Case reads nothing and carries on.
            Select Case MetaDataFileType
                Case EnumModule.MetaDataFileFormat.XML
                    Select Case DTDType
                        Case EnumModule.MetaDataDTDFormat.Att4, EnumModule.MetaDataDTDFormat.Att7_in_1, EnumModule.MetaDataDTDFormat.Att3
                            If MetaDataProcess.ReadXmlMetaDataToDS1(txtMetaDataAllinOnePath.Text.Trim, strDefaultStartDate) = False Then
                                log.AddLog("讀取詮釋資料(" & txtMetaDataAllinOnePath.Text.Trim & ")發生錯誤：" & MetaDataProcess.GetErrorMsg)
                                Me.Cursor = Cursors.Default
                                ShowInfoMsg("讀取詮釋資料(" & txtMetaDataAllinOnePath.Text.Trim & ")發生錯誤：" & MetaDataProcess.GetErrorMsg)
                                Return
                            End If
                        Case EnumModule.MetaDataDTDFormat.Att7_Separate
                            If MetaDataProcess.ReadXmlMetaDataToDS(txtMetaDataCasePath.Text.Trim, txtMetaDataDocPath.Text.Trim) = False Then
                                log.AddLog("讀取詮釋資料(" & txtMetaDataCasePath.Text.Trim & "," & txtMetaDataDocPath.Text.Trim & ")發生錯誤：" & MetaDataProcess.GetErrorMsg)
                                Me.Cursor = Cursors.Default
                                ShowInfoMsg("讀取詮釋資料(" & txtMetaDataCasePath.Text.Trim & "," & txtMetaDataDocPath.Text.Trim & ")發生錯誤：" & MetaDataProcess.GetErrorMsg)
                                Return
                            End If
                    End Select
                Case EnumModule.MetaDataFileFormat.CSV
                    Select Case DTDType
                        Case EnumModule.MetaDataDTDFormat.Att4, EnumModule.MetaDataDTDFormat.Att7_in_1, EnumModule.MetaDataDTDFormat.Att3
                            If MetaDataProcess.ReadCsvMetaDataToDS(txtMetaDataAllinOnePath.Text.Trim) = False Then
                                log.AddLog("讀取詮釋資料(" & txtMetaDataAllinOnePath.Text.Trim & ")發生錯誤：" & MetaDataProcess.GetErrorMsg)
                                Me.Cursor = Cursors.Default
                                ShowInfoMsg("讀取詮釋資料(" & txtMetaDataAllinOnePath.Text.Trim & ")發生錯誤：" & MetaDataProcess.GetErrorMsg)
                                Return
                            End If
                        Case EnumModule.MetaDataDTDFormat.Att7_Separate
                            If MetaDataProcess.ReadCsvMetaDataToDS(txtMetaDataCasePath.Text.Trim, txtMetaDataDocPath.Text.Trim) = False Then
                                log.AddLog("讀取詮釋資料(" & txtMetaDataCasePath.Text.Trim & "," & txtMetaDataDocPath.Text.Trim & ")發生錯誤：" & MetaDataProcess.GetErrorMsg)
                                Me.Cursor = Cursors.Default
                                ShowInfoMsg("讀取詮釋資料(" & txtMetaDataCasePath.Text.Trim & "," & txtMetaDataDocPath.Text.Trim & ")發生錯誤：" & MetaDataProcess.GetErrorMsg)
                                Return
                            End If
                    End Select
            End Select
            log.AddLog("讀取詮釋資料結束")
            Dim dsMetaData As DataSet = MetaDataProcess.GetMetaDataDS
            ' Each error table must exist in the dataset, since Or evaluates both sides. Rows in
            ' either table open the fix dialog, with the progress panel hidden and its handler
            ' detached while the modal dialog is up.
            If dsMetaData.Tables("附件七_案卷_錯誤").Rows.Count > 0 Or dsMetaData.Tables("附件七_案件_錯誤").Rows.Count > 0 Then '有錯誤資料，啟動修改視窗
                log.WriteLog("====================================================================================================")
                log.AddLog("使用者修正詮釋資料開始")
                Me.Cursor = Cursors.Default
                Dim f As New frmFixMustColValues
                f.dsMetaData = dsMetaData
                RemoveHandler labelMessage1.LostFocus, New EventHandler(AddressOf labelMessage_LostFocus)
                panelMessage.Visible = False
                ' Any result other than Cancel merges the user's corrections back. After Cancel
                ' the run still continues with the uncorrected data.
                If f.ShowDialog() <> Windows.Forms.DialogResult.Cancel Then
                    MetaDataProcess.MergeErrorDT(dsMetaData)
                    log.AddLog("處理使用者修正後的詮釋資料")
                Else
                    log.AddLog("使用者放棄詮釋資料的修正")
                End If
                log.AddLog("使用者修正詮釋資料結束")
                panelMessage.Visible = True
                AddHandler labelMessage1.LostFocus, New EventHandler(AddressOf labelMessage_LostFocus)
            End If

            log.WriteLog("====================================================================================================")
            Me.Cursor = Cursors.WaitCursor

            Application.DoEvents()
            labelMessage1.Text = "開始移轉檔案目錄的資料到電子檔案詮釋資料的資料表中"
            labelMessage2.Text = ""
            panelMessage.Update()
            log.AddLog("開始移轉檔案目錄的資料到電子檔案詮釋資料的資料表中")
            ' Folder-list data is copied into the metadata tables, with the configured default
            ' volume number used as the fill value.
            MetaDataProcess.TransferDataFromAtt7ToAtt4(My.Settings.預設卷次號內容)
            log.AddLog("結束移轉檔案目錄的資料到電子檔案詮釋資料的資料表中")


            ''若使用者勾選「處理附件十詮釋資料檔案筆數與電子檔筆數不一致的情形」則跳過此段，註冊表示一律忽略附件十的電子檔案
            If chkProcessFileCountInconsistent.Checked = False Then MetaDataProcess.RemoveInconsistentDigitFileRecord(dsMetaData)

            Application.DoEvents()
            labelMessage1.Text = "複製電子檔案詮釋資料DTD檔案開始"
            labelMessage2.Text = ""
            panelMessage.Update()
            ' The DTD files are copied according to the loaded dataset, before the metadata XML is
            ' generated.
            CopyDTDFile(dsMetaData)

            ''產生待封裝電子檔案詮釋資料檔案開始
            Application.DoEvents()
            labelMessage1.Text = "產生待封裝電子檔案詮釋資料檔案開始"
            labelMessage2.Text = ""
            panelMessage.Update()
            log.WriteLog("====================================================================================================")
            log.AddLog("產生待封裝電子檔案詮釋資料檔案開始")
            ' The metadata XML to be packaged is written from the same dataset that EnvelopProcess
            ' receives next.
            MetaDataProcess.GenrateAtt4XMLFile(dsMetaData)
            log.AddLog("產生待封裝電子檔案詮釋資料檔案結束")

            ''執行封裝開始()
            Dim EnvelopProcess As New EnvelopProcess(strOrgNo, strEnvelopOutputPath, strDigitFilePath, dsMetaData, Integer.Parse(strVolumeSize), IIf(rbSha1.Checked, True, False), IIf(rbDesYes.Checked, True, False), txtCert.Text)
            ' EnvelopProcess was built from the str* fields rather than the text boxes. The volume
            ' size must parse as an Integer, or Integer.Parse throws. The SHA-1 and DES radio
            ' buttons became its two flags, and the algorithm names come from My.Settings.
            EnvelopProcess.Log = log
            EnvelopProcess.C_Algorithm = My.Settings.C_Algorithm
            EnvelopProcess.D_Algorithm = My.Settings.D_Algorithm
            EnvelopProcess.E_Algorithm = My.Settings.E_Algorithm
            EnvelopProcess.S_Algorithm = My.Settings.S_Algorithm
            EnvelopProcess.D_256_Algorithm = My.Settings.D_256_Algorithm
            EnvelopProcess.S_256_Algorithm = My.Settings.S_256_Algorithm
            ' The card certificate, PIN and card object are handed over for the signing steps.
            EnvelopProcess.strCardCert = u_strCardCert
            EnvelopProcess.strPinCode = u_strPinCode
            EnvelopProcess.Cerd = card



            Application.DoEvents()
            labelMessage1.Text = "開始「執行封裝」"
            labelMessage2.Text = ""
            panelMessage.Update()
            log.WriteLog("====================================================================================================")
            log.AddLog("開始「執行封裝」")
            ' The processor receives panelMessage so it can report its own progress. Afterwards
            ' _break is cleared and the progress panel and its handler are removed.
            EnvelopProcess.ExeEnvelop(panelMessage)
            Me.Cursor = Cursors.Default
            _break = False
            RemoveHandler labelMessage1.LostFocus, New EventHandler(AddressOf labelMessage_LostFocus)
            panelMessage.Visible = False
            ' When started with command-line arguments, no dialogs are shown. Otherwise completion
            ' and result summaries appear only when EnvelopProcess reports no error message, and
            ' on error nothing is shown here.
            If My.Application.CommandLineArgs.Count > 0 Then
            Else
                If EnvelopProcess.GetErrorMsg = "" Then
                    ShowInfoMsg("「執行封裝」完成")
                    log.WriteLog("「執行封裝」完成")
                    ShowInfoMsg(MetaDataProcess.GetResultInfo() & vbCrLf & EnvelopProcess.GetResultInfo)
                    log.WriteLog(MetaDataProcess.GetResultInfo() & vbCrLf & EnvelopProcess.GetResultInfo)
                End If
            End If
            log.WriteLog("====================================================================================================")
        End If
    End Sub

End Class
