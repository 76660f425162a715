' Builds the certificate and file-name result panels of the detail screen from an XMLFile, and
' handles the screen's smaller actions. Each certificate in 憑證陣列 becomes a clickable picture and a
' label stacked down panelCert; clicking the picture writes that certificate to tmp.cer and opens
' it. The DTD error buttons keep the current error index as text in labelDTDErrorDetail.Tag. The
' radio handlers clear and re-check whatever is loaded at the tree root. showDi converts a DI file
' to a PDF in the temp folder and shows it in PdfViewer1.
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports System.Threading
Imports Com.Fennono.DigitalFilesToolKits.Entity

Partial Public Class frmDetailScreen
    Inherits System.Windows.Forms.Form

    Private Sub showCertResult(ByVal xf As XMLFile)
        panelCert.Controls.Clear()
        Dim positionTop As Integer = 0

        ' Each certificate gets one picture and one label. positionTop moves down by the image
        ' height plus 40, so with 32-pixel images the rows start at 0, 72, 144.
        For j = 0 To xf.憑證陣列.Length - 1
            Dim lbInfo As New Label()
            ' An altered whitelist stops the loop and leaves one red label, but rows already added
            ' stay in the panel. Left is still 0 here, so the width is the panel width minus 10.
            If xf.憑證陣列(j).Message = "憑證CA信任白名單已被異動，無法檢測" Then
                labelCertHint.Visible = False
                Label110.Visible = False
                lbInfo.ForeColor = Color.Red
                lbInfo.Text = "憑證CA信任白名單已被異動，無法檢測"
                lbInfo.Width = panelCert.Width - lbInfo.Left - 10
                panelCert.Controls.Add(lbInfo)
                Exit For
            End If
            ''預設會有一張pic
            Dim pic As New System.Windows.Forms.PictureBox()
            pic.Top = positionTop
            ''預設用紅叉叉
            pic.Image = Me.imageList2.Images(0)
            pic.Height = pic.Image.Height
            ' pic_Click reads the certificate back from Tag.
            pic.Tag = xf.憑證陣列(j).X509Certificate
            panelCert.Controls.Add(pic)

            positionTop += pic.Image.Height + 40
            ''設定憑證資訊內容
            lbInfo.Left = pic.Left + pic.Width + 10
            lbInfo.Top = pic.Top
            lbInfo.Height = pic.Image.Height + 30

            If xf.憑證陣列(j).X509Certificate Is Nothing Then
                lbInfo.Text = "錯誤的憑證"
            Else
                Try
                    lbInfo.Text = String.Format("發行者 : {0} , 發給 : {1} , 狀態 : {2}", xf.憑證陣列(j).X509Certificate.Issuer, xf.憑證陣列(j).X509Certificate.Subject, xf.憑證陣列(j).憑證狀態.ToString())
                    ' The click handler is attached only when the issuer, subject and status
                    ' formatted without error, so only those pictures open a certificate.
                    AddHandler pic.Click, AddressOf pic_Click
                    pic.Cursor = Cursors.Hand
                Catch ex As Exception
                    lbInfo.Text = "錯誤的憑證"
                End Try
            End If
            Try
                ' Green is set first and the status checks below may turn it red or orange. A
                ' Nothing certificate throws here, and the catch replaces all of the text, not
                ' just this part.
                lbInfo.ForeColor = Color.Green
                ' signTime of 1900/1/1 means no signing time. The check compares the date itself,
                ' whatever the culture's short date pattern.
                lbInfo.Text += " ; 憑證有效期間自" & xf.憑證陣列(j).X509Certificate.NotBefore.ToString() & " 至:" & xf.憑證陣列(j).X509Certificate.NotAfter.ToString() & IIf(xf.憑證陣列(j).signTime.Date = New Date(1900, 1, 1), "", "  簽章時間:" + xf.憑證陣列(j).signTime.ToString())
            Catch ex As Exception
                lbInfo.Text = "錯誤的憑證"
            End Try

            ' An exception in any check below turns the label red but keeps the text built so far.
            Try
                Dim _StracNodeNotAfter As String = xf.憑證陣列(j).X509Certificate.NotAfter
                Dim _StrSignTime As String = xf.憑證陣列(j).signTime
                Dim _StrNodeNotBefore As String = xf.憑證陣列(j).X509Certificate.NotBefore
                If xf.憑證陣列(j).signTime.Date <> New Date(1900, 1, 1) Then
                    ' The "yyyyMMddHHmm" strings are fixed-width digits, so comparing them as
                    ' strings orders times to the minute. For example, NotAfter "202301011200" <
                    ' signTime "202302011200" marks a signature made after expiry.
                    If xf.憑證陣列(j).X509Certificate.NotAfter.ToString("yyyyMMddHHmm") < xf.憑證陣列(j).signTime.ToString("yyyyMMddHHmm") Or xf.憑證陣列(j).X509Certificate.NotBefore.ToString("yyyyMMddHHmm") > xf.憑證陣列(j).signTime.ToString("yyyyMMddHHmm") Then
                        lbInfo.ForeColor = Color.Red
                        ' Adds the out-of-range notice on a new line.
                        lbInfo.Text += IIf(xf.憑證陣列(j).X509Certificate.NotAfter.ToString("yyyyMMddHHmm") < xf.憑證陣列(j).signTime.ToString("yyyyMMddHHmm") Or xf.憑證陣列(j).X509Certificate.NotBefore.ToString("yyyyMMddHHmm") > xf.憑證陣列(j).signTime.ToString("yyyyMMddHHmm") And xf.憑證陣列(j).signTime.ToShortDateString <> "1900/1/1", vbNewLine & "簽章時間不在憑證有效期限內", "")
                    End If
                End If
                Dim isChingGuan As Boolean = False
                ' For a receipt signature node, the Message is appended only when the issuer names
                ' the Ministry of the Interior CA. Otherwise just " ; " is added.
                If xf.憑證陣列(j).SignNode.Name = "檔案管理單位點收簽章" Then
                    If xf.憑證陣列(j).X509Certificate.Issuer.Contains("內政部憑證管理中心") Then
                        isChingGuan = True
                    End If
                    lbInfo.Text += " ; " & IIf(isChingGuan, vbNewLine & xf.憑證陣列(j).Message, "")
                End If

                ' Each check compares Message with a different constant, so at most one of these
                ' blocks runs. Red marks an untrusted CA, and orange marks a re-signed or
                ' custom-whitelisted one.
                If xf.憑證陣列(j).Message = "此點收簽章之機關憑證非信任的機關憑證" Then
                    lbInfo.ForeColor = Color.Red
                    lbInfo.Text += vbNewLine & "此點收簽章之機關憑證非信任的機關憑證"
                End If

                ' A signature whose parent node is 補簽人員 is labelled as a re-signing certificate.
                ' This line is independent of the Message checks.
                If xf.憑證陣列(j).SignNode.ParentNode.Name = "補簽人員" Then
                    lbInfo.Text += vbNewLine & "補簽憑證"
                End If

                If xf.憑證陣列(j).Message = "憑證CA不在信任名單中" Then
                    lbInfo.ForeColor = Color.Red
                    lbInfo.Text += vbNewLine & "憑證CA不在信任名單中"
                End If
                If xf.憑證陣列(j).Message = "此臨時憑證已補簽" Then
                    lbInfo.ForeColor = Color.Orange
                    lbInfo.Text += vbNewLine & "此臨時憑證已補簽"
                End If
                If xf.憑證陣列(j).Message = "此臨時憑證之補簽憑證CA不在信任名單中" Then
                    lbInfo.ForeColor = Color.Red
                    lbInfo.Text += vbNewLine & "此臨時憑證之補簽憑證CA不在信任名單中"
                End If
                If xf.憑證陣列(j).Message = "憑證CA在自訂信任白名單中" Then
                    lbInfo.ForeColor = Color.Orange
                    lbInfo.Text += vbNewLine & "憑證CA在自訂信任白名單中"
                End If
                If xf.憑證陣列(j).Message = "此臨時憑證之補簽憑證CA在自訂信任白名單中" Then
                    lbInfo.ForeColor = Color.Orange
                    lbInfo.Text += vbNewLine & "此臨時憑證之補簽憑證CA在自訂信任白名單中"
                End If
            Catch ex As Exception
                lbInfo.ForeColor = Color.Red

            End Try

            ' The width is set after the label is added. With the right anchor, the label then
            ' stretches with the panel.
            lbInfo.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            panelCert.Controls.Add(lbInfo)
            lbInfo.Width = panelCert.Width - lbInfo.Left - 10
        Next

    End Sub

    Private Sub showFileNameResult(ByVal xf As XMLFile)
        panelFileNameErr.Controls.Clear()
        panelFileNameErr.Visible = True
        Dim positionTop As Integer = 0

        ' Each entry in 檔名錯誤集合 gets one 30-pixel row. An inactive agency code is an orange
        ' warning, and any other entry is a red naming-rule error.
        For Each item As String In xf.檔名錯誤集合
            Dim lb As New Label()
            If item.Contains(" 機關代碼非現存機關代碼") Then
                lb.ForeColor = Color.Orange
                lb.Text = "檔案路徑：" & item
            Else
                lb.ForeColor = Color.Red
                lb.Text = "檔案路徑：" & item & " 不符電子檔案命名原則"
            End If
            lb.Left = 10
            lb.Top = positionTop
            lb.Height = 30
            lb.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            panelFileNameErr.Controls.Add(lb)
            lb.Width = panelFileNameErr.Width - lb.Left - 10
            positionTop += 30
        Next

    End Sub

    Private Sub imageTabPage(ByVal tp As TabPage, ByVal hasErr As Boolean)
        If hasErr Then
            ' Image 1 flags a tab with errors, and image 0 marks it as clean.
            tp.ImageIndex = 1
        Else
            tp.ImageIndex = 0
        End If
    End Sub

    Private Sub buttonDTDNextErr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonDTDNextErr.Click
        ' The current index is stored as text in the Tag. With no Tag it starts at 0, so Next asks
        ' for 1, and a non-numeric Tag makes Integer.Parse throw.
        Dim errIdx As Integer = 0
        If (labelDTDErrorDetail.Tag IsNot Nothing) Then
            errIdx = Integer.Parse(labelDTDErrorDetail.Tag.ToString)
        End If

        ' Increment works on the local copy and passes the new value, so the Tag itself is not
        ' changed here.
        switchDTDEx(Interlocked.Increment(errIdx))

    End Sub

    Private Sub buttonDTDPreErr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonDTDPreErr.Click
        Dim errIdx As Integer = 0
        If (labelDTDErrorDetail.Tag IsNot Nothing) Then
            errIdx = Integer.Parse(labelDTDErrorDetail.Tag.ToString)
        End If
        ' Starting from no Tag, this asks for index -1.
        switchDTDEx(Interlocked.Decrement(errIdx))
    End Sub

    ''' <summary>
    ''' 開啟憑證檔案執行
    ''' </summary>
    Private Sub pic_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Tag holds the certificate that showCertResult stored for this picture.
        Dim temppic As PictureBox = CType(sender, PictureBox)
        Dim tempCERT As X509Certificate = CType(temppic.Tag, X509Certificate)

        ' FileMode.Create overwrites tmp.cer on every click, so only the most recently opened
        ' certificate is kept.
        Dim tempStream As New FileStream(AppSettings.datasPath + "\tmp.cer", FileMode.Create)

        ' Writes the raw encoded certificate bytes, a format the .cer extension opens as a
        ' certificate.
        Dim byteCert As Byte() = tempCERT.GetRawCertData()
        tempStream.Write(byteCert, 0, byteCert.Length)
        ' The stream is closed before opening so the file is complete and no longer held by this
        ' process.
        tempStream.Close()
        OpenDocument(AppSettings.datasPath + "\tmp.cer")
    End Sub

    Private Sub frmDetailScreen_StyleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.StyleChanged
        ' Centres panelMessage. The division gives a Double that rounds when stored as an Integer:
        ' (600 - 201) / 2 = 199.5 becomes 200.
        panelMessage.Top = (Me.Height - panelMessage.Height) / 2
        panelMessage.Left = (Me.Width - panelMessage.Width) / 2
    End Sub

    Private Sub rbtOCSP_True_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Reloads whatever is at the tree root. A DirTreeNode's text is the directory path, which
        ' is rescanned after clearing both the tree and _XMLFileCollection. Any other root is
        ' treated as an XMLFileTreeNode and its file is re-checked.
        If treeViewFiles.Nodes.Count > 0 Then
            ''重載
            If treeViewFiles.Nodes(0).GetType.Equals(GetType(DirTreeNode)) Then
                Dim fpath As String = treeViewFiles.Nodes(0).Text
                treeViewFiles.Nodes.Clear()
                _XMLFileCollection.Clear()
                checkDirectory(fpath, treeViewFiles.Nodes)
            Else
                checkFile(TryCast(treeViewFiles.Nodes(0), XMLFileTreeNode).xmlFile.fileName)
            End If

            ' After reloading, only the first sub-menu panel is left visible.
            pnlSubMenu1_1Content.Visible = True
            pnlSubMenu1_2Content.Visible = False
            pnlSubMenu1_3Content.Visible = False
            pnlSubMenu2_1Content.Visible = False
            pnlSubMenu2_3Content.Visible = False
            pnlSubMenu3_1Content.Visible = False
            pnlSubMenu3_2Content.Visible = False
            pnlSubMenu3_3Content.Visible = False
            pnlSubMenu3_4Content.Visible = False

        End If
    End Sub

    ''' <summary>
    ''' Does the same reload and panel reset as rbtOCSP_True_CheckedChanged.
    ''' </summary>
    Private Sub rbtCheckSignature_True_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If treeViewFiles.Nodes.Count > 0 Then
            ''重載
            If treeViewFiles.Nodes(0).GetType.Equals(GetType(DirTreeNode)) Then
                Dim fpath As String = treeViewFiles.Nodes(0).Text
                treeViewFiles.Nodes.Clear()
                _XMLFileCollection.Clear()
                checkDirectory(fpath, treeViewFiles.Nodes)
            Else
                checkFile(TryCast(treeViewFiles.Nodes(0), XMLFileTreeNode).xmlFile.fileName)
            End If
            pnlSubMenu1_1Content.Visible = True
            pnlSubMenu1_2Content.Visible = False
            pnlSubMenu1_3Content.Visible = False
            pnlSubMenu2_1Content.Visible = False
            pnlSubMenu2_3Content.Visible = False
            pnlSubMenu3_1Content.Visible = False
            pnlSubMenu3_2Content.Visible = False
            pnlSubMenu3_3Content.Visible = False
            pnlSubMenu3_4Content.Visible = False

        End If
    End Sub

    Private Sub openExtFile(ByVal filePath As String)
        Try
            OpenDocument(filePath)
        Catch ex As System.ComponentModel.Win32Exception 'error在沒有關聯的程式來開啟的時候
            Dim aplicationNotAssociated As String = "沒有關聯的應用程式"
            If Not File.Exists(filePath) Then
                aplicationNotAssociated = "檔案不存在"
            End If
            MessageBox.Show("無法開啟檔案，最有可能的原因是" & aplicationNotAssociated, "開啟檔案")

        End Try
    End Sub

    Private Sub showDi(ByVal dtn As DiTreeNode)
        Dim tmpPath As String = System.Environment.GetEnvironmentVariable("temp")
        Dim pdfPath As String = Nothing
        ' The PDF is named <DI base name>_di.pdf in the temp folder. A stale copy is deleted first
        ' so it is regenerated. If the delete fails silently, the old file is reused, because the
        ' conversion runs only when no PDF exists.
        If File.Exists(dtn.diPath) Then
            Try
                If File.Exists(tmpPath & "\" & Path.GetFileNameWithoutExtension(dtn.diPath) & "_di.pdf") Then
                    File.Delete(tmpPath & "\" & Path.GetFileNameWithoutExtension(dtn.diPath) & "_di.pdf")
                End If
            Catch ex As Exception

            End Try
            Dim xd As New XmlDocument
            If Not dtn.diPath.ToLower.EndsWith(".di") Then
                MessageBox.Show("文書本文檔非di檔案")
            Else
                ' With no resolver, loading does not fetch an external DTD. The loaded document is
                ' used only to tell the user when the DTD declaration is missing after a failed
                ' conversion.
                xd.XmlResolver = Nothing
                xd.Load(dtn.diPath)

                pdfPath = tmpPath & "\" & Path.GetFileNameWithoutExtension(dtn.diPath) & "_di.pdf"
                Try

                    If Not File.Exists(pdfPath) Then
                        ' The source and target paths are recorded in these fields before
                        ' converting.
                        cboDateSwitchDiPath = dtn.diPath
                        cboDateSwitchPdfPath = pdfPath
                        DI2PDF(dtn.diPath, pdfPath)
                    End If
                Catch ex As Exception
                    If xd.DocumentType Is Nothing Then
                        MessageBox.Show("文書本文檔缺少DTD宣告")
                    End If
                End Try
            End If
            xd = Nothing

            ' When the extension was not .di, pdfPath is still Nothing and File.Exists returns
            ' False. That path also ends in the JRE message and the offer to open the file
            ' externally.
            If File.Exists(pdfPath) Then
                PdfViewer1.UseXPDF = False
                PdfViewer1.FileName = pdfPath
            Else
                MessageBox.Show("無法順利將電子來文DI檔轉置為PDF，請確認是否有安裝JAVA執行環境(JRE)。")
                If MsgBox("是否要另開啟檔案?", vbYesNo, "提示訊息") = MsgBoxResult.Yes Then
                    openExtFile(dtn.diPath)
                End If
            End If
        Else
            MessageBox.Show("電子來文DI檔不存在，因此無法預覽")
        End If
    End Sub

End Class
