' Renders the validation outcome of an XMLFile into this detail form. showValidationResult reads
' the bit flags in xMLFile驗證結果 and picks one view. Three whole-file failures show an error panel.
' Otherwise the tab control is filled: the DTD and external-file labels are set, showDataResult
' runs, then an optional OCSP check, showCertResult, an optional signature check,
' showSignatureResult, showDiResult and showFileNameResult, and last each tab's icon is set
' through imageTabPage. The show methods clear their panel first and then stack new controls using
' a running yy offset. generateScanImageNodes handles scan page group nodes separately, through
' the file's viewable, viewPrompt and proccessTo members.
Option Strict Off
Option Explicit On

Imports Com.Fennono.DigitalFilesToolKits.Entity


Partial Public Class frmDetailScreen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When the file is viewable, a non-empty viewPrompt is shown first as a notice and proccessTo
    ''' then fills the node. When it is not viewable, the prompt is shown even if it is empty, and
    ''' the node is left unchanged.
    ''' </summary>
    Private Sub generateScanImageNodes(ByVal tn As ScanPageGroupTreeNode)
        Dim xf As XMLFile = tn.xmlFile
        If xf.viewable Then
            If Not xf.viewPrompt.Equals(String.Empty) Then
                MessageBox.Show(xf.viewPrompt, "提示", MessageBoxButtons.OK)
            End If
            xf.proccessTo(tn)
        Else
            MessageBox.Show(xf.viewPrompt, "提示", MessageBoxButtons.OK)
        End If
    End Sub

    ''' <summary>
    ''' The three whole-file failures are tested in a fixed order: 文件非XML, then 文件非數位封裝檔XML, then
    ''' 檔問編碼錯誤. Because the tests are chained with ElseIf, a file carrying several of these flags
    ''' shows only the first one. The full tab report is built only when none of them is set.
    ''' </summary>
    Private Sub showValidationResult(ByVal tn As XMLFileTreeNode)

        ' Echoes the file's ToString to the console. It has no effect on the form.
        Console.Write(tn.xmlFile.ToString)

        Dim xf As XMLFile = tn.xmlFile
        Dim tabPageTmp As TabPage

        ' Each flag test masks with And and compares the result to the flag, so it succeeds
        ' whenever that bit is present, whatever other bits are also set.
        If (xf.xMLFile驗證結果 And ResultEnum.文件非XML) = ResultEnum.文件非XML Then
            Me.panelErrDocument.Visible = True
            Me.tabControlValidateResult.Visible = False
            Me.labelErrDocument.Text = "檔案不是合法的XML"

            ' mediaEnveFiles is read through the class, so it is shared state rather than per
            ' file. If it is Nothing, the error panel stays visible and the method stops. If it
            ' has an entry for this fileName, the error panel is swapped for the tab control with
            ' every label and panel emptied.
            If XMLFile.mediaEnveFiles Is Nothing Then
                Return
            ElseIf Not XMLFile.mediaEnveFiles(xf.fileName) Is Nothing Then
                Me.panelErrDocument.Visible = False
                Me.tabControlValidateResult.Visible = True
                ' Icon index 3 is set on every tab and Update repaints at once, before the tabs
                ' are marked.
                For Each tabPageTmp In Me.tabControlValidateResult.TabPages
                    tabPageTmp.ImageIndex = 3
                Next
                Me.tabControlValidateResult.Update()
                Me.richTextBox1.Text = ""
                Me.labelDTDErrorDetail.Text = ""
                Me.labelExtFileHashStatus.Text = ""
                Me.labelExtFileExistStatus.Text = ""
                Me.labelExtFileFormatStatus.Text = ""
                Me.labelExtFileDesStatus.Text = ""
                Me.panelSignature.Controls.Clear()
                Me.panelData.Controls.Clear()
                Me.panelCert.Controls.Clear()
                ' Every tab is passed True here. True is the same value the flag tests at the end
                ' of the method pass when a tab has a problem.
                Me.imageTabPage(Me.tabPageDTD, True)
                Me.imageTabPage(Me.tabPageData, True)
                Me.imageTabPage(Me.tabPageCert, True)
                Me.imageTabPage(Me.tabPageSignature, True)
                Me.imageTabPage(Me.tabPageExtFile, True)
                Me.imageTabPage(Me.tabPageDI, True)
                Me.imageTabPage(Me.tabPageOther, True)
                Me.imageTabPage(Me.tabPageFileName, True)
            End If
        ElseIf (xf.xMLFile驗證結果 And ResultEnum.文件非數位封裝檔XML) = ResultEnum.文件非數位封裝檔XML Then
            Me.panelErrDocument.Visible = True
            Me.tabControlValidateResult.Visible = False
            Me.labelErrDocument.Text = "檔案不是數位封裝檔"
            ' The file is loaded into the browser from its fileName. The Uri constructor throws if
            ' fileName is not a form it accepts, such as an absolute path.
            Me.webBrowser1.Url = New Uri(xf.fileName)
        ElseIf (xf.xMLFile驗證結果 And ResultEnum.檔問編碼錯誤) = ResultEnum.檔問編碼錯誤 Then
            Me.panelErrDocument.Visible = True
            Me.tabControlValidateResult.Visible = False
            Me.labelErrDocument.Text = "檔案編碼錯誤"
            ' Shows a message built around the file name instead of the unreadable content.
            Me.webBrowser1.DocumentText = "<font color='red'><b>" & _
                xf.fileName & " 檔案內容無法辨識，請檢查編碼。</b></font>"
        Else


            Me.panelErrDocument.Visible = False
            Me.tabControlValidateResult.Visible = True

            ' All tab icons are reset to index 3, and Update forces a repaint so the reset shows
            ' before the slower checks further down run.
            For Each tabPageTmp In Me.tabControlValidateResult.TabPages
                tabPageTmp.ImageIndex = 3
            Next

            Me.tabControlValidateResult.Update()

            ' The raw XML is shown in full so it can be read next to the results.
            Me.richTextBox1.Text = xf.origXmlDocument.OuterXml
            ' A missing document type takes precedence over a DTD format error. switchDTDEx(0) is
            ' called only in the format-error branch. labelDTDErrorCount is hidden only on
            ' success, so the other branches leave its visibility as it was.
            If (xf.xMLFile驗證結果 And ResultEnum.沒有文件類型) = ResultEnum.沒有文件類型 Then
                Me.labelDTDErrorDetail.ForeColor = Drawing.Color.Red
                Me.labelDTDErrorDetail.Text = "文件型別未指定,請於XML中加入DocumentType宣告"

            ElseIf (xf.xMLFile驗證結果 And ResultEnum.DTD格式錯誤) = ResultEnum.DTD格式錯誤 Then
                Me.labelDTDErrorDetail.ForeColor = Drawing.Color.Red
                Me.labelDTDErrorDetail.Text = "DTD驗證格式錯誤"
                Me.switchDTDEx(0)
            Else
                Me.labelDTDErrorDetail.Text = "DTD驗證格式正確"
                Me.labelDTDErrorDetail.ForeColor = Drawing.Color.Green
                Me.labelDTDErrorCount.Visible = False
            End If

            ' The 檔案解密錯誤 line is added only when a hash error is also flagged, so a decryption
            ' error by itself adds nothing here. Example: a hash failure plus a decryption failure
            ' with two listed files gives four vbLf-terminated lines: the header, the decryption
            ' line and one line per file.
            If (xf.xMLFile驗證結果 And ResultEnum.檔案雜湊錯誤) = ResultEnum.檔案雜湊錯誤 Then
                Me.labelExtFileHashStatus.Text = "外部檔案雜湊值檢測失敗" & vbLf
                If (xf.xMLFile驗證結果 And ResultEnum.檔案解密錯誤) = ResultEnum.檔案解密錯誤 Then
                    Me.labelExtFileHashStatus.Text &= _
                        "無法讀取外部檔案,最有可能的原因是檔案解密失敗" & vbLf
                End If
                For i As Integer = 0 To xf.雜湊錯誤外部檔案集合.Count - 1
                    Me.labelExtFileHashStatus.Text &= xf.雜湊錯誤外部檔案集合(i) & vbLf
                Next
                Me.labelExtFileHashStatus.ForeColor = Drawing.Color.Red
            Else
                Me.labelExtFileHashStatus.Text = "外部檔案雜湊值檢測成功"
                Me.labelExtFileHashStatus.ForeColor = Drawing.Color.Green
            End If

            ' The missing-file report follows the same pattern: a header line, then one
            ' vbLf-terminated line for each entry in 遺失外部檔案集合.
            If (xf.xMLFile驗證結果 And ResultEnum.檔案遺失) = ResultEnum.檔案遺失 Then
                Me.labelExtFileExistStatus.Text = "外部檔案遺失" & vbLf
                For i As Integer = 0 To xf.遺失外部檔案集合.Count - 1
                    Me.labelExtFileExistStatus.Text &= xf.遺失外部檔案集合(i) & vbLf
                Next
                Me.labelExtFileExistStatus.ForeColor = Drawing.Color.Red
            Else
                Me.labelExtFileExistStatus.Text = "外部檔案存在"
                Me.labelExtFileExistStatus.ForeColor = Drawing.Color.Green
            End If

            ' A format mismatch is shown in DarkOrange rather than red. The external-file tab icon
            ' set later does not test this flag, so a mismatch alone leaves that tab unmarked.
            If (xf.xMLFile驗證結果 And ResultEnum.檔案不符合規定格式) = ResultEnum.檔案不符合規定格式 Then
                Me.labelExtFileFormatStatus.Text = "外部檔案不符合建議檔案格式" & vbLf
                For i As Integer = 0 To xf.不符規定外部檔案集合.Count - 1
                    Me.labelExtFileFormatStatus.Text &= xf.不符規定外部檔案集合(i) & vbLf
                Next
                Me.labelExtFileFormatStatus.ForeColor = Drawing.Color.DarkOrange
            Else
                Me.labelExtFileFormatStatus.Text = "外部檔案符合建議檔案格式"
                Me.labelExtFileFormatStatus.ForeColor = Drawing.Color.Green
            End If


            ' This label is cleared first and filled only when at least one file was decrypted.
            Me.labelExtFileDesStatus.Text = ""
            If xf.檔案解密集合.Count > 0 Then
                Me.labelExtFileDesStatus.Text = "外部檔案檔案解密" & vbLf
                For i As Integer = 0 To xf.檔案解密集合.Count - 1
                    Me.labelExtFileDesStatus.Text &= xf.檔案解密集合(i) & vbLf
                Next
                Me.labelExtFileDesStatus.ForeColor = Drawing.Color.Green
            End If

            ' The order matters. Each check runs before the show method that reads its result, so
            ' the certificate and signature views reflect checks made in this same call.
            showDataResult(xf)

            ' The OCSP check runs at most once per file because of ocspChecked, and only when the
            ' OCSP option is selected.
            If Not xf.ocspChecked Then
                If Me.rbtOCSP_True.Checked Then
                    ' checkOCSP runs synchronously on the UI thread. Update paints the wait
                    ' message before that blocking call. The LostFocus handler is attached only
                    ' while the check runs and is removed right after it.
                    Me.buttonBreak.Visible = False
                    Me.labelMessage1.Text = "OCSP檢查憑證....請稍候"
                    Me.panelMessage.Visible = True
                    AddHandler Me.labelMessage1.LostFocus, AddressOf labelMessage_LostFocus
                    Me.panelMessage.Update()
                    xf.checkOCSP()
                    RemoveHandler Me.labelMessage1.LostFocus, AddressOf labelMessage_LostFocus
                End If
            End If

            showCertResult(xf)

            ' The same once-per-file pattern applies to signature checking, which is gated by
            ' signChecked and the signature option.
            If Not xf.signChecked Then
                If Me.rbtCheckSignature_True.Checked Then
                    Me.buttonBreak.Visible = False
                    Me.labelMessage1.Text = "驗證簽章中....請稍候"
                    Me.panelMessage.Visible = True
                    AddHandler Me.labelMessage1.LostFocus, AddressOf labelMessage_LostFocus
                    Me.panelMessage.Update()
                    xf.checkSignature()
                    RemoveHandler Me.labelMessage1.LostFocus, AddressOf labelMessage_LostFocus
                End If
            End If

            showSignatureResult(xf)

            showDiResult(xf)

            showFileNameResult(xf)

            ' The wait panel is hidden only here, after both optional checks have finished.
            Me.panelMessage.Visible = False

            ' The second argument is True when the tab has a problem. The signature tab is also
            ' marked when signature checking is switched off. The external-file tab counts only
            ' hash errors and missing files. The file-name tab uses 檔名有問題 directly.
            Me.imageTabPage(Me.tabPageDTD, (xf.xMLFile驗證結果 And ResultEnum.DTD格式錯誤) = ResultEnum.DTD格式錯誤 Or (xf.xMLFile驗證結果 And ResultEnum.沒有文件類型) = ResultEnum.沒有文件類型)
            Me.imageTabPage(Me.tabPageData, (xf.xMLFile驗證結果 And ResultEnum.資料驗證錯誤) = ResultEnum.資料驗證錯誤)
            Me.imageTabPage(Me.tabPageCert, (xf.xMLFile驗證結果 And ResultEnum.憑證有誤) = ResultEnum.憑證有誤 Or (xf.xMLFile驗證結果 And ResultEnum.憑證過期) = ResultEnum.憑證過期)
            Me.imageTabPage(Me.tabPageSignature, (xf.xMLFile驗證結果 And ResultEnum.驗簽失敗) = ResultEnum.驗簽失敗 OrElse Me.rbtCheckSignature_True.Checked = False)
            Me.imageTabPage(Me.tabPageExtFile, (xf.xMLFile驗證結果 And ResultEnum.檔案雜湊錯誤) = ResultEnum.檔案雜湊錯誤 Or (xf.xMLFile驗證結果 And ResultEnum.檔案遺失) = ResultEnum.檔案遺失)
            Me.imageTabPage(Me.tabPageDI, (xf.xMLFile驗證結果 And ResultEnum.DI錯誤) = ResultEnum.DI錯誤)
            Me.imageTabPage(Me.tabPageOther, (xf.xMLFile驗證結果 And ResultEnum.輸入錯誤) = ResultEnum.輸入錯誤)
            Me.imageTabPage(Me.tabPageFileName, xf.檔名有問題)

        End If

    End Sub

    ''' <summary>
    ''' Each key in DI錯誤集合 gets one red, read-only, multiline TextBox that is 90 px tall, placed 100
    ''' px below the previous one: Top is 0, 100, 200 and so on. Width comes from panelData, not
    ''' panelDiErr. With no entries, each name in lastDiFileName gets a green label instead, placed
    ''' 40 px apart.
    ''' </summary>
    Private Sub showDiResult(xf As XMLFile)
        Me.panelDiErr.Controls.Clear()

        If xf.DI錯誤集合.Count > 0 Then
            Dim yy As Integer = 0
            For Each diErr In xf.DI錯誤集合
                Dim msg As String = ""
                msg &= String.Join(vbCrLf, diErr.Value.Errs.ToArray())
                ' The schema messages are joined after a vbCrLf, so the text contains that
                ' separator even when one of the two lists is empty.
                msg &= vbCrLf & String.Join(vbCrLf, diErr.Value.SchemaErrs.Select(Function(x) x.Message).ToArray)

                Dim errDiTb As New TextBox
                errDiTb.Top = yy
                errDiTb.Text = diErr.Key & ":" & msg
                errDiTb.Height = 90
                errDiTb.Width = Me.panelData.Width - 10
                ' BackColor is captured and then set again after ReadOnly. Setting BackColor
                ' explicitly keeps the box's normal background instead of the grey a read-only
                ' TextBox takes by default.
                Dim origBackColor As Color = errDiTb.BackColor
                errDiTb.ForeColor = Color.Red
                errDiTb.ScrollBars = ScrollBars.Vertical
                errDiTb.Multiline = True
                errDiTb.WordWrap = True
                errDiTb.ReadOnly = True
                errDiTb.BackColor = origBackColor
                Me.panelDiErr.Controls.Add(errDiTb)
                yy += errDiTb.Height + 10
            Next

        Else
            Dim yy As Integer = 0
            For j = 0 To xf.lastDiFileName.Count - 1
                Dim haha As New Label
                haha.Top = yy
                haha.Text = xf.lastDiFileName(j) & ":文書本文檔驗證無誤"
                haha.Height = 30
                haha.Width = Me.panelData.Width - 10
                haha.ForeColor = Drawing.Color.Green
                Me.panelDiErr.Controls.Add(haha)
                yy += haha.Height + 10
            Next

        End If

    End Sub

    ''' <summary>
    ''' When signature checking is on, a decryption error is reported before a signature failure,
    ''' and the success label is shown only when neither flag is set. When checking is off, only the
    ''' not-checked label appears.
    ''' </summary>
    Private Sub showSignatureResult(ByVal xf As XMLFile)
        Me.panelSignature.Controls.Clear()

        If Me.rbtCheckSignature_True.Checked Then
            If (xf.xMLFile驗證結果 And ResultEnum.檔案解密錯誤) = ResultEnum.檔案解密錯誤 Then
                Dim labelDesError As New Label
                labelDesError.Text = "外部檔案解密失敗,無法驗簽"
                labelDesError.ForeColor = Drawing.Color.Red
                labelDesError.Width = Me.panelData.Width - 10
                labelDesError.Height = 30
                Me.panelSignature.Controls.Add(labelDesError)

            ElseIf (xf.xMLFile驗證結果 And ResultEnum.驗簽失敗) = ResultEnum.驗簽失敗 Then
                '開始顯示所有簽章驗證結果
                Dim yy As Integer = 0
                ' Each signature node gets a label coloured by isValid. Only invalid nodes then
                ' list their references, indented 80 px and 70 px tall.
                For i = 0 To xf.xmlSignatureNodeCollection.Count - 1
                    Dim labelSignatureNodeValid As New Label
                    labelSignatureNodeValid.Top = yy
                    labelSignatureNodeValid.Text = xf.xmlSignatureNodeCollection.Item(i).Message
                    labelSignatureNodeValid.Height = 30
                    labelSignatureNodeValid.Width = Me.panelData.Width - 10
                    labelSignatureNodeValid.ForeColor = If(xf.xmlSignatureNodeCollection.Item(i).isValid, Drawing.Color.Green, _
                        Drawing.Color.Red)
                    Me.panelSignature.Controls.Add(labelSignatureNodeValid)
                    ' Example: a valid node and then an invalid node with two references give Tops
                    ' of 0, 40, 80 and 160, and the next item would start at 240.
                    yy = yy + labelSignatureNodeValid.Height + 10

                    If xf.xmlSignatureNodeCollection.Item(i).isValid = False Then
                        For j = 0 To xf.xmlSignatureNodeCollection.Item(i).xmlSignatureReferenceCollection.Count - 1
                            Dim labelSignatureReferenceValid As New Label
                            labelSignatureReferenceValid.Top = yy
                            labelSignatureReferenceValid.Left = 80
                            labelSignatureReferenceValid.Text = xf.xmlSignatureNodeCollection.Item(i).xmlSignatureReferenceCollection.Item(j).Message
                            labelSignatureReferenceValid.Height = 70
                            labelSignatureReferenceValid.Width = Me.panelData.Width - labelSignatureReferenceValid.Left - 10
                            labelSignatureReferenceValid.ForeColor = If(xf.xmlSignatureNodeCollection.Item(i).xmlSignatureReferenceCollection.Item(j).isValid, _
                                Drawing.Color.Green, _
                                Drawing.Color.Red)
                            Me.panelSignature.Controls.Add(labelSignatureReferenceValid)


                            yy = yy + labelSignatureReferenceValid.Height + 10
                        Next
                    End If
                Next
            Else
                Dim labelSignatureValid As New Label
                labelSignatureValid.Text = "簽章檢驗無誤"

                labelSignatureValid.ForeColor = Drawing.Color.Green
                labelSignatureValid.Width = Me.panelData.Width - 10
                labelSignatureValid.Height = 30
                Me.panelSignature.Controls.Add(labelSignatureValid)
            End If

        Else
            Dim labelSignatureNotCheck As New Label
            labelSignatureNotCheck.Text = "簽章尚未檢測(請於設定勾選[驗簽]執行簽章驗證)"
            labelSignatureNotCheck.ForeColor = Drawing.Color.Red
            labelSignatureNotCheck.Width = Me.panelData.Width - 10
            labelSignatureNotCheck.Height = 30
            Me.panelSignature.Controls.Add(labelSignatureNotCheck)
        End If

    End Sub

    ''' <summary>
    ''' When 資料驗證錯誤 is set, four lists are stacked 40 px apart in order, followed by the
    ''' illegal-symbol warning. These are 違反原則集合, 必要欄位未輸入集合, 必要欄位輸入錯誤集合 and 必要屬性未輸入集合.
    ''' </summary>
    Private Sub showDataResult(ByVal xf As XMLFile)
        Me.panelData.Controls.Clear()

        Dim yy As Integer = 0
        If (xf.xMLFile驗證結果 And ResultEnum.資料驗證錯誤) = ResultEnum.資料驗證錯誤 Then
            For i As Integer = 0 To xf.違反原則集合.Count - 1
                Dim labelViolatesRule As New Label
                labelViolatesRule.Top = yy
                labelViolatesRule.Text = _
                    String.Format("違反原則 {0}", xf.違反原則集合(i))
                labelViolatesRule.Height = 30
                labelViolatesRule.ForeColor = Drawing.Color.Red
                labelViolatesRule.Width = Me.panelData.Width - 10
                Me.panelData.Controls.Add(labelViolatesRule)
                yy += labelViolatesRule.Height + 10
            Next

            For i As Integer = 0 To xf.必要欄位未輸入集合.Count - 1
                Dim labelNotInput As New Label
                labelNotInput.Top = yy
                labelNotInput.Text = _
                    String.Format("{0}  欄位未輸入", xf.必要欄位未輸入集合(i))
                labelNotInput.Height = 30
                labelNotInput.ForeColor = Drawing.Color.Red
                labelNotInput.Width = Me.panelData.Width - 10
                Me.panelData.Controls.Add(labelNotInput)
                yy += labelNotInput.Height + 10
            Next

            For i As Integer = 0 To xf.必要欄位輸入錯誤集合.Count - 1
                Dim labelNotInput As New Label
                labelNotInput.Top = yy
                labelNotInput.Text = _
                    String.Format("{0} ", xf.必要欄位輸入錯誤集合(i))
                labelNotInput.Height = 30
                ' The comparison is made against the formatted text, including the trailing space
                ' added by "{0} ". The two entries it matches are shown in DarkOrange and all
                ' others in red.
                If labelNotInput.Text = "缺少文書本文檔 " Or labelNotInput.Text = "應有最後一版文書本文檔(di) " Then

                    labelNotInput.ForeColor = Drawing.Color.DarkOrange
                Else
                    labelNotInput.ForeColor = Drawing.Color.Red
                End If
                labelNotInput.Width = Me.panelData.Width - 10
                Me.panelData.Controls.Add(labelNotInput)
                yy += labelNotInput.Height + 10

            Next

            For i As Integer = 0 To xf.必要屬性未輸入集合.Count - 1
                Dim labelRequiredAttrNotInput As New Label
                labelRequiredAttrNotInput.Top = yy
                labelRequiredAttrNotInput.Text = _
                    String.Format("屬性值未輸入 {0}", xf.必要屬性未輸入集合(i))
                labelRequiredAttrNotInput.Height = 30
                labelRequiredAttrNotInput.ForeColor = Drawing.Color.Red
                labelRequiredAttrNotInput.Width = Me.panelData.Width - 10
                Me.panelData.Controls.Add(labelRequiredAttrNotInput)
                yy += labelRequiredAttrNotInput.Height + 10

            Next

            If xf.containsIllegalSymbol Then
                Dim labelNotInput As New Label
                labelNotInput.Top = yy
                labelNotInput.Text = String.Format("分類號 不可包含特定符號 ")
                labelNotInput.Height = 30
                labelNotInput.ForeColor = Drawing.Color.DarkOrange
                labelNotInput.Width = Me.panelData.Width - 10
                Me.panelData.Controls.Add(labelNotInput)
                yy += labelNotInput.Height + 10
            End If

        Else
            ' Without the data-error flag, the illegal-symbol warning replaces the success label.
            ' Only when there is no such symbol does the success label appear, and the two special
            ' 必要欄位輸入錯誤集合 entries can still be listed below it.
            If xf.containsIllegalSymbol Then
                Dim labelNotInput As New Label
                labelNotInput.Top = yy
                labelNotInput.Text = String.Format("分類號 不可包含特定符號 ")
                labelNotInput.Height = 30
                labelNotInput.ForeColor = Drawing.Color.DarkOrange
                labelNotInput.Width = Me.panelData.Width - 10
                Me.panelData.Controls.Add(labelNotInput)
                yy += labelNotInput.Height + 10

            Else
                Dim labelDataValid As New Label
                labelDataValid.Text = "資料檢驗無誤"

                labelDataValid.ForeColor = Drawing.Color.Green
                labelDataValid.Width = Me.panelData.Width - 10
                labelDataValid.Height = 30
                Me.panelData.Controls.Add(labelDataValid)

                If xf.必要欄位輸入錯誤集合.Count <> 0 Then
                    For i As Integer = 0 To xf.必要欄位輸入錯誤集合.Count - 1
                        ' The raw entries are compared without the trailing space. Only these two
                        ' entries pass, so the colour test further down always succeeds inside
                        ' this loop.
                        If xf.必要欄位輸入錯誤集合(i) = "缺少文書本文檔" Or xf.必要欄位輸入錯誤集合(i) = "應有最後一版文書本文檔(di)" Then
                            Dim labelNotInput As New Label
                            ' The success label sits at the default Top of 0 without advancing yy.
                            ' The first listed entry therefore starts at 40, and later entries
                            ' follow 40 px apart.
                            If yy = 0 Then yy = labelDataValid.Height + 10
                            labelNotInput.Top = yy
                            labelNotInput.Text = _
                                String.Format("{0} ", xf.必要欄位輸入錯誤集合(i))
                            labelNotInput.Height = 30
                            If labelNotInput.Text = "缺少文書本文檔 " Or labelNotInput.Text = "應有最後一版文書本文檔(di) " Then

                                labelNotInput.ForeColor = Drawing.Color.DarkOrange
                            End If


                            labelNotInput.Width = Me.panelData.Width - 10
                            Me.panelData.Controls.Add(labelNotInput)
                            yy += labelNotInput.Height + 10
                        End If
                    Next
                End If

            End If
        End If

    End Sub



End Class
