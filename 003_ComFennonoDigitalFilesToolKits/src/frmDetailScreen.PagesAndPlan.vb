' Implements the detail screen's page viewer, its settings tab and the run that builds an
' appraisal plan and report. Page buttons load the next or previous frame of the current page file
' into _currImage, or ask the node's XML file to render it, and then redraw through
' showThumbnailImage. processReprot is the main path: it validates input, scans envelopes into
' EnvelopeDT, filters them by date, writes one DataMate row each, verifies them, samples them and
' writes the report. SetPdesYearInfo rebuilds the year buckets that the later steps fill, so it
' runs again before each of them.
Imports Com.Fennono.DigitalFilesToolKits.Entity

Imports System.Drawing.Design
Imports System.Threading
Imports System.IO
Imports System.Xml
Imports System.Configuration
Imports System.Text
Imports System.Collections.Specialized
Imports Com.Fennono.DigitalFilesToolKits.DataAcess
Imports Com.Fennono.DigitalFilesToolKits.Entity.EnumModule
Imports Com.Fennono.DigitalFilesToolKits.Entity.P7XlibMod
Imports Com.Fennono.DigitalFilesToolKits.DataAcess.CommonDB

Partial Public Class frmDetailScreen
    Inherits System.Windows.Forms.Form

#Region " rate "
    ''' <summary>
    ''' Returns frame pageNumber (0-based) of a multi-frame image as a new single-frame bitmap. It
    ''' selects the frame in the first frame dimension, saves it as BMP to a memory stream and
    ''' reloads it. This also changes the source image's active frame. On success the stream stays
    ''' open, because an image loaded with Image.FromStream needs its stream for as long as the
    ''' image lives. Any failure is rethrown to the caller.
    ''' </summary>
    Public Function GetSpecificPage(ByVal image As Image, ByVal pageNumber As Integer) As Drawing.Image
        Dim oImageFormat As System.Drawing.Imaging.ImageFormat = System.Drawing.Imaging.ImageFormat.Bmp
        Dim m As IO.MemoryStream
        Dim new_img As Drawing.Image = Nothing
        Try
            m = New IO.MemoryStream
            Dim guid As System.Guid = image.FrameDimensionsList(0)
            Dim oFrameDimension As New System.Drawing.Imaging.FrameDimension(guid)

            image.SelectActiveFrame(oFrameDimension, pageNumber)
            image.Save(m, oImageFormat)
            new_img = Image.FromStream(m)
            Return new_img
        Catch ex As Exception
            m.Close()
            new_img.Dispose()
            Throw
        End Try
    End Function

    Private Sub buttonNextPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonNextPage.Click
        ' _currPage is 1-based, so the last page is _currPageCount, and pressing the button there
        ' does nothing.
        If _currPage >= _currPageCount Then Return
        Try
            Dim start_time As DateTime = DateTime.Now
            ' A page node means the page is a frame of an image file on disk. Otherwise the XML
            ' file of the current image node renders the page, after _currPage has been
            ' incremented.
            If Not _currPageNode Is Nothing Then
                Using new_img As Drawing.Image = Drawing.Image.FromFile(_currPageNode.imagePath.Replace("\"c, IO.Path.DirectorySeparatorChar))
                    ' _currPage is 1-based, while frames are 0-based, hence "_currPage - 1". The
                    ' other branch passes the already incremented 1-based value to makeImage.
                    _currPage += 1
                    _currImage = TryCast(GetSpecificPage(new_img, _currPage - 1), Drawing.Bitmap)
                End Using
            Else
                _currImage = _currImageNode.xmlFile.makeImage(_currImageNode, Interlocked.Increment(_currPage))
            End If

        Catch
            ' Any load failure leaves no current image, but the error list below and the redraw
            ' still run.
            _currImage = Nothing
        End Try

        Try
            ' Lists every file that the node could not read, one per line, with a note that the
            ' file may be damaged or the key envelope may have failed to decrypt. Exceptions while
            ' building the message are ignored so that the redraw still happens.
            If _currImageNode.ErrFileCollection.Count > 0 Then
                Dim sb As New System.Text.StringBuilder("檔案:" & vbLf)

                For index As Integer = 0 To _currImageNode.ErrFileCollection.Count - 1
                    sb.Append(_currImageNode.ErrFileCollection(index) & vbLf)
                Next
                sb.Append("無法讀取,可能的原因為檔案錯誤或金鑰信封解密失敗")
                System.Windows.Forms.MessageBox.Show(sb.ToString, "檔案錯誤", MessageBoxButtons.OK)
            End If
        Catch ex As Exception

        End Try

        showThumbnailImage()
    End Sub


    ''' <summary>
    ''' This mirrors buttonNextPage with the bound at page 1. The page number is decremented before
    ''' the frame index _currPage - 1 is taken, so going back from page 3 reads frame 1, which is
    ''' page 2.
    ''' </summary>
    Private Sub buttonPrevPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonPrevPage.Click
        If _currPage <= 1 Then Return
        Try
            If Not _currPageNode Is Nothing Then
                Using new_img As Image = Image.FromFile(_currPageNode.imagePath.Replace("\"c, IO.Path.DirectorySeparatorChar))
                    _currPage -= 1
                    _currImage = TryCast(GetSpecificPage(new_img, _currPage - 1), Bitmap)
                End Using
            Else
                _currImage = _currImageNode.xmlFile.makeImage(_currImageNode, Interlocked.Decrement(_currPage))
            End If
        Catch
            _currImage = Nothing
        End Try

        Try
            If _currImageNode.ErrFileCollection.Count > 0 Then
                Dim sb As New System.Text.StringBuilder("檔案:" & vbLf)

                For index As Integer = 0 To _currImageNode.ErrFileCollection.Count - 1
                    sb.Append(_currImageNode.ErrFileCollection(index) & vbLf)
                Next
                sb.Append("無法讀取,可能的原因為檔案錯誤或金鑰信封解密失敗")
                System.Windows.Forms.MessageBox.Show(sb.ToString)
            End If
        Catch ex As Exception

        End Try

        showThumbnailImage()
    End Sub


    ''' <summary>
    ''' Only a node whose exact type is ImageTreeNode has pasted objects, so subclasses are excluded
    ''' by the GetType comparison. The click position and the zoom as a fraction are passed to the
    ''' lookup; for example, a _currRatio of 50 is passed as 0.5.
    ''' </summary>
    Private Sub picViewer_PicMouseClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picViewer.PicMouseClicked
        If _currImageNode Is Nothing Then Return
        If _currImageNode.GetType.Equals(GetType(ImageTreeNode)) Then

            Dim Ratio As Single = _currRatio / 100.0F

            Dim objPostObject As 貼式物件 = TryCast(_currImageNode, ImageTreeNode).貼式物件集合.取得貼式物件(e.X, e.Y, Ratio)
            '檢視貼式文件

            If Not objPostObject Is Nothing Then
                ' The viewer dialog is modal and is disposed by hand, because ShowDialog does not
                ' dispose the form.
                Dim objfrmPostObjecViewer = New PostObjecViewer(objPostObject)
                objfrmPostObjecViewer.ShowDialog()
                objfrmPostObjecViewer.Dispose()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Uses the same hit test as the click handler. Over a pasted object it shows that object's
    ''' tooltip and a hand cursor. Elsewhere it clears every tooltip and restores the SizeAll
    ''' cursor.
    ''' </summary>
    Private Sub picViewer_PicMouseOver(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal control As System.Windows.Forms.Control) Handles picViewer.PicMouseMove
        If _currImageNode Is Nothing Then Return
        If _currImageNode.GetType.Equals(GetType(ImageTreeNode)) Then

            Dim Ratio As Single = _currRatio / 100.0F

            Dim objPostObject As 貼式物件 = TryCast(_currImageNode, ImageTreeNode).貼式物件集合.取得貼式物件(e.X, e.Y, Ratio)
            '檢視貼式文件

            If Not objPostObject Is Nothing Then
                _toolTip.ShowAlways = True

                _toolTip.SetToolTip(control, objPostObject.tooltip)
                control.Cursor = System.Windows.Forms.Cursors.Hand
            Else
                _toolTip.RemoveAll()
                control.Cursor = System.Windows.Forms.Cursors.SizeAll
            End If
        End If
    End Sub


    Private Sub buttonPageFit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonPageFit.Click
        ' The zoom fits the image height to the viewer minus 10 pixels. Example: a viewer 810 high
        ' and an image 1600 high give 800 * 100 / 1600 = 50. Without a current image nothing
        ' changes.
        If _currImage Is Nothing Then Return
        _currRatio = CInt((picViewer.Height - 10) * 100 / _currImage.Height)
        showThumbnailImage()
    End Sub

    ''' <summary>
    ''' Doubles the fit-to-height zoom. With an 810-pixel viewer and a 1600-pixel image this gives
    ''' 800 * 200 / 1600 = 100, so the page is twice the viewer's usable height.
    ''' </summary>
    Private Sub buttonPageHalf_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonPageHalf.Click
        If _currImage Is Nothing Then Return
        _currRatio = CInt((picViewer.Height - 10) * 200 / _currImage.Height)
        showThumbnailImage()
    End Sub

    ''' <summary>
    ''' Any click in the file tree switches the right side back to the validation result, hiding
    ''' both the image and the PDF viewers.
    ''' </summary>
    Private Sub treeViewFiles_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles treeViewFiles.MouseClick
        panelValidateResult.Visible = True
        panelViewer.Visible = False
        PanelPDFView.Visible = False
    End Sub

    ''' <summary>
    ''' Only resets the controls; nothing is written until btnSaveSettings is pressed.
    ''' </summary>
    Private Sub btnReturnDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReturnDefault.Click
        txtDTDPath.Text = Application.StartupPath & "\DTDS"
        txtJAVAPath.Text = "java"
        rbtOCSP_False.Checked = True
        rbtCheckSignature_True.Checked = True
    End Sub

    Private Sub btnSaveSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveSettings.Click
        If txtDTDPath.Text = "" Or txtJAVAPath.Text = "" Then
            ShowWarnMsg("設定不可為空白")
            Return
        End If

        Dim config As System.Configuration.Configuration
        Try

            ' The in-memory DTD path is updated before the file is written, so it keeps the new
            ' value even if saving fails.
            AppSettings.CustomDTDPath = txtDTDPath.Text
            config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            ' Each key must already exist in the exe's appSettings, because a missing key yields
            ' Nothing and the .Value access throws. The catch then reports that failure as a save
            ' failure.
            config.AppSettings.Settings("dtdPath").Value = txtDTDPath.Text
            config.AppSettings.Settings("javaPath").Value = txtJAVAPath.Text

            If rbtOCSP_True.Checked Then
                config.AppSettings.Settings("rbtOCSP").Value = "True"
            Else
                config.AppSettings.Settings("rbtOCSP").Value = "False"
            End If

            If rbtCheckSignature_True.Checked Then
                config.AppSettings.Settings("rbtCheckSignature").Value = "True"
            Else
                config.AppSettings.Settings("rbtCheckSignature").Value = "False"
            End If

            config.Save(ConfigurationSaveMode.Modified)
            ' Refreshing the section after Save makes later ConfigurationManager.AppSettings reads
            ' return the new values instead of the cached ones.
            ConfigurationManager.RefreshSection("appSettings")

            ShowWarnMsg("儲存成功")

        Catch ex As Exception
            ShowWarnMsg("儲存失敗，原因：" & ex.Message)
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Checks the output folder and the report template before the report is written. An empty path
    ''' returns at once. A folder that cannot be created does not stop the template check, so both
    ''' messages can appear.
    ''' </summary>
    Private Function CheckBeforeShow() As Boolean
        Dim oRtn As Boolean = True
        If txOutPath.Text = "" Then
            ShowWarnMsg("產出路徑不可為空白")
            oRtn = False
            Return oRtn
        Else
            ' Normalises the path to end with exactly one backslash. For example, " D:\out\\ "
            ' becomes "D:\out\".
            txOutPath.Text = txOutPath.Text.Trim().TrimEnd("\") & "\"
            If Not Directory.Exists(txOutPath.Text) Then
                Try
                    Directory.CreateDirectory(txOutPath.Text)
                Catch ex As Exception
                    ShowErrMsg("建立資料夾失敗-" & ex.Message)
                    oRtn = False
                End Try
            End If
        End If

        If Not File.Exists(Application.StartupPath & "\鑑定報告範本.doc") Then
            ShowErrMsg("鑑定報告範本檔不存在")
            oRtn = False
        End If

        Return oRtn
    End Function

    ''' <summary>
    ''' Fills the environment drop-downs from ddlSet.xml in the start-up folder. Each list is
    ''' cleared only after the file is found, so a missing file leaves the old items in place.
    ''' </summary>
    Private Sub InitDdl()

        Dim xmlDoc As New System.Xml.XmlDocument
        Dim lstXn As XmlNodeList
        If Not IO.File.Exists(Application.StartupPath & "\ddlSet.xml") Then
            MsgBox("無法取得下拉選單資料-請確認設定檔是否存在", vbInformation + vbOKOnly)
            Exit Sub
        End If

        ddlAppIis.Items.Clear()
        ddlAppNet.Items.Clear()

        ddlAppOs.Items.Clear()
        ddlDbDataBase.Items.Clear()
        ddlDbOs.Items.Clear()

        xmlDoc.Load(Application.StartupPath & "\ddlSet.xml")

        lstXn = Nothing
        lstXn = xmlDoc.GetElementsByTagName("作業系統")
        If lstXn.Count > 0 Then
            ' An operating-system entry fills both the application and database OS lists. Elements
            ' without a Name attribute are skipped here and in the loops below.
            For Each xn As XmlNode In lstXn
                If Not xn.Attributes("Name") Is Nothing Then
                    ddlAppOs.Items.Add(xn.Attributes("Name").InnerText)
                    ddlDbOs.Items.Add(xn.Attributes("Name").InnerText)
                End If
            Next
        End If

        lstXn = xmlDoc.GetElementsByTagName("IIS版本")
        If lstXn.Count > 0 Then
            For Each xn As XmlNode In lstXn
                If Not xn.Attributes("Name") Is Nothing Then
                    ddlAppIis.Items.Add(xn.Attributes("Name").InnerText)
                End If
            Next
        End If

        lstXn = xmlDoc.GetElementsByTagName("NET版本")
        If lstXn.Count > 0 Then
            For Each xn As XmlNode In lstXn
                If Not xn.Attributes("Name") Is Nothing Then
                    ddlAppNet.Items.Add(xn.Attributes("Name").InnerText)
                End If
            Next
        End If

        lstXn = xmlDoc.GetElementsByTagName("資料庫")
        If lstXn.Count > 0 Then
            For Each xn As XmlNode In lstXn
                If Not xn.Attributes("Name") Is Nothing Then
                    ddlDbDataBase.Items.Add(xn.Attributes("Name").InnerText)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the year keys in u_arrYear and the empty per-year dictionaries in u_CalcInfo and
    ''' u_CalcInfoF. If the current year minus 1911 is 113, the keys are "112前", "113" to "124",
    ''' "125後" and "其他", which makes 15 keys. All three collections are cleared first, so repeated
    ''' calls do not add duplicate keys.
    ''' </summary>
    Private Sub SetPdesYearInfo()
        Dim u_StartYear As String = (DateTime.Now.Year - 1911).ToString("000")
        Dim u_EndYear As String = (DateTime.Now.Year - 1911 + 11).ToString("000")

        Dim u_TmpYear As String

        u_TmpYear = (Integer.Parse(u_StartYear) - 1).ToString("000") & "前"
        u_arrYear.Clear()
        u_CalcInfo.Clear()
        u_CalcInfoF.Clear()
        u_arrYear.Add(u_TmpYear)
        u_CalcInfo.Add(u_TmpYear, New ListDictionary)
        u_CalcInfoF.Add(u_TmpYear, New ListDictionary)

        Dim u_CalcYearCnt As Integer = Integer.Parse(u_EndYear) - Integer.Parse(u_StartYear)

        For u_SY As Integer = 0 To u_CalcYearCnt
            u_TmpYear = (Integer.Parse(u_StartYear) + u_SY).ToString("000")

            u_arrYear.Add(u_TmpYear)

            u_CalcInfo.Add(u_TmpYear, New ListDictionary)
            u_CalcInfoF.Add(u_TmpYear, New ListDictionary)
        Next

        u_TmpYear = (Integer.Parse(u_EndYear) + 1).ToString("000") & "後"
        u_arrYear.Add(u_TmpYear)
        u_CalcInfo.Add(u_TmpYear, New ListDictionary)
        u_CalcInfoF.Add(u_TmpYear, New ListDictionary)

        u_TmpYear = "其他"
        u_arrYear.Add(u_TmpYear)
        u_CalcInfo.Add(u_TmpYear, New ListDictionary)
        u_CalcInfoF.Add(u_TmpYear, New ListDictionary)
    End Sub

    Private Sub btInPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btInPath.Click
        If oFolderBrowser.ShowDialog = DialogResult.OK Then
            txInPath.Text = oFolderBrowser.SelectedPath
        End If
    End Sub

    Private Sub btOutPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btOutPath.Click
        If oFolderBrowser.ShowDialog = DialogResult.OK Then
            txOutPath.Text = oFolderBrowser.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Validates the plan form. Missing input paths and an empty output path return at once; the
    ''' other checks collect their messages and clear the result.
    ''' </summary>
    Private Function CheckBeforeCreate() As Boolean
        Dim oRtn As Boolean = True
        Dim s1 As String = txCrtDateS.Text
        Dim s2 As String = txCrtDateE.Text
        Dim minString As String = GetMinString(s1, s2)
        Dim maxString As String = GetMaxString(s1, s2)

        ' The start box gets GetMinString's result and the end box gets GetMaxString's result, so
        ' both boxes are rewritten before any check.
        txCrtDateS.Text = minString
        txCrtDateE.Text = maxString

        If rbtLimitDate.Checked Then
            ' With a date limit, an error is raised only when both boxes are empty. If only the
            ' start box is empty, the next step copies the end date into it.
            If txCrtDateS.Text = "" AndAlso txCrtDateE.Text = "" Then
                oRtn = False
                ShowWarnMsg("文件產生日期不可為空白!")
            End If
        End If
        If txCrtDateS.Text = "" Then
            txCrtDateS.Text = txCrtDateE.Text
        End If

        If rbInPath.Checked Then
            If txInPath.Text = "" Then
                ShowWarnMsg("待鑑定的電子檔案封裝檔路徑不可為空白")
                oRtn = False
                Return oRtn
            End If
        End If
        If rbInXMLPath.Checked Then
            If txInXMLPath.Text = "" Then
                ShowWarnMsg("待鑑定電子封裝檔路徑清冊不可為空白")
                oRtn = False
                Return oRtn
            End If
        End If
        If txOutPath.Text = "" Then
            ShowWarnMsg("產出路徑不可為空白")
            oRtn = False
            Return oRtn
        Else
            txOutPath.Text = txOutPath.Text.Trim().TrimEnd("\") & "\"
            If Not Directory.Exists(txOutPath.Text) Then
                Try
                    Directory.CreateDirectory(txOutPath.Text)
                Catch ex As Exception
                    ShowErrMsg("建立資料夾失敗-" & ex.Message)
                    oRtn = False
                End Try
            End If
        End If

        If Not File.Exists(Application.StartupPath & "\鑑定報告範本.doc") Then
            ShowErrMsg("鑑定報告範本檔不存在")
            oRtn = False
        End If

        '抽樣比例，筆數
        If rbRtype11.Checked And txNum1.Text = "" Then
            ShowWarnMsg("抽樣比例，筆數不可為空白!")
            oRtn = False
        End If

        '抽樣比例，百分比
        If rbRtype22.Checked And txPercent1.Text = "" Then
            ShowWarnMsg("抽樣比例，百分比不可為空白!")
            oRtn = False
        End If

        Return oRtn
    End Function

    ''' <summary>
    ''' Starts a new run at once when none has been made. After an earlier run, it first asks the
    ''' user to confirm that the appraisal should be redone.
    ''' </summary>
    Private Sub btnCreatePlanNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreatePlanNo.Click
        Dim u_IsCreate As Boolean

        If RunningState = VerifyState.None Then
            u_IsCreate = True
        Else
            If MsgBox("是否重新進行技術鑑定作業？", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                u_IsCreate = True
            Else
                u_IsCreate = False
            End If
        End If

        If u_IsCreate Then
            processReprot()
        End If
    End Sub

    ''' <summary>
    ''' Doubles each single quote so that a value fits inside a quoted SQL literal; for example, a'b
    ''' becomes a''b. Nothing and DBNull become an empty string through Convert.ToString.
    ''' </summary>
    Private Shared Function ToSqlLiteral(ByVal value As Object) As String
        Return Convert.ToString(value).Replace("'", "''")
    End Function

    Public Sub processReprot()
        ' Clears every result of a previous run before the inputs are checked, so that a failed
        ' check also leaves no old plan number or sample.
        SetPdesYearInfo()

        txPlanNo.Text = ""

        u_arrType2.Clear()
        u_arrType3.Clear()

        arrFileInfo.Clear()
        arrFileInfoList.Clear()

        If Not IsNothing(SamplingDT) Then
            SamplingDT.Rows.Clear()
        End If
        SamplingDT = Nothing

        Me.Cursor = Windows.Forms.Cursors.WaitCursor

        If CheckBeforeCreate() Then

            EnvelopeDT = CreateEnvelopeDT()

            panelMessage.Visible = True

            txPlanNo.Text = GetPlanNo()

            ' The LostFocus handler is attached only while envelopes are scanned. It is detached
            ' again after the scan and on each later exit path; detaching an unattached handler
            ' does nothing.
            AddHandler labelMessage1.LostFocus, AddressOf labelMessage_LostFocus

            buttonBreak.Visible = False

            isFilePathOver = False

            If rbInPath.Checked Then
                checkEnvelopeDirectory(txInPath.Text)
            Else
                checkEnvelopeXML(txInXMLPath.Text)
            End If

            _break = False

            RemoveHandler labelMessage1.LostFocus, AddressOf labelMessage_LostFocus '[#W99010101]

            panelMessage.Visible = False

            ' The scan sets isFilePathOver when an envelope path is too long, and the run stops
            ' here before anything is written to the database.
            If isFilePathOver Then
                ShowWarnMsg("電子檔案封裝檔路徑過長")
                Me.Cursor = Windows.Forms.Cursors.Default
                Return
            End If

            GetHistory()

            '檢核日期範圍須在輸入值內
            Dim cnt As Integer = EnvelopeDT.Rows.Count

            '(1)產出文件日期範圍查詢
            If rbtLimitDate.Checked Then
                Dim i_cnt As Integer

                ' Rows are removed from the end toward the start so that RemoveAt does not shift
                ' rows that have not been visited yet.
                For i_cnt = EnvelopeDT.Rows.Count - 1 To 0 Step -1
                    ' CreateDate is compared with the box text, and rows outside the range,
                    ' inclusive at both ends, are dropped.
                    If EnvelopeDT.Rows(i_cnt).Item("CreateDate") < txCrtDateS.Text Or EnvelopeDT.Rows(i_cnt).Item("CreateDate") > txCrtDateE.Text Then
                        EnvelopeDT.Rows.RemoveAt(i_cnt)
                    End If
                Next

            End If


            Dim u_Commstr As String
            Dim u_DocNo As Object
            For u_Index As Integer = 0 To EnvelopeDT.Rows.Count - 1
                u_DocNo = EnvelopeDT.Rows(u_Index).Item("DocNo")
                u_Commstr = "Insert Into DataMate (PlanNo,DocNo,FileNo,FilePath,CreateDate,EnveFileType,KeepYear,CreateYear,DestYear,RunDate,EnveFormatType) Values('{0}','{1}','{2}','{3}','{4}','{5}','{6}','{7}','{8}','{9}','{10}')"

                ' A blank document number is taken from the envelope's file path through
                ' Util.GetDocNo.
                If u_DocNo = "" Then
                    u_DocNo = Util.GetDocNo(EnvelopeDT.Rows(u_Index).Item("FilePath"))
                End If

                ' Each remaining envelope is stored under the new plan number with today's date as
                ' the run date. All other values go through ToSqlLiteral before they are placed
                ' into the quoted statement.
                CommonDB.ExecuteModifyQuery(String.Format(u_Commstr, _
                                                          ToSqlLiteral(txPlanNo.Text), _
                                                          ToSqlLiteral(u_DocNo), _
                                                          ToSqlLiteral(EnvelopeDT.Rows(u_Index).Item("FileNo")), _
                                                          ToSqlLiteral(EnvelopeDT.Rows(u_Index).Item("FilePath")), _
                                                          ToSqlLiteral(EnvelopeDT.Rows(u_Index).Item("CreateDate").ToString), _
                                                          ToSqlLiteral(EnvelopeDT.Rows(u_Index).Item("EnveFileType")), _
                                                          ToSqlLiteral(EnvelopeDT.Rows(u_Index).Item("KeepYear")), _
                                                          ToSqlLiteral(EnvelopeDT.Rows(u_Index).Item("CreateYear")), _
                                                          ToSqlLiteral(EnvelopeDT.Rows(u_Index).Item("DestYear")), _
                                                          Date.Now.ToString("yyyy/MM/dd"), _
                                                          ToSqlLiteral(EnvelopeDT.Rows(u_Index).Item("EnveFormatType"))))
            Next


            Dim u_vEnveLib As VerifyEnveLib

            u_vEnveLib = New VerifyEnveLib

            SetPdesYearInfo()

            ' Sampling and report output happen only when VerifyDocValidation accepts the
            ' envelopes.
            If VerifyDocValidation(EnvelopeDT, u_vEnveLib) Then

                simple()
                lblSubMenu2_3.Enabled = True

                labelMessage1.Text = "產生鑑定報告中"

                PbReport.Visible = True
                ' The progress bar runs over 1 to 10 in single steps for the report stage.
                PbReport.Maximum = 10
                PbReport.Minimum = 1
                PbReport.Step = 1
                PbReport.Value = 1
                panelMessage.Update()

                '產出前置作業檢核
                If CheckBeforeShow() Then

                    Me.Cursor = Windows.Forms.Cursors.WaitCursor


                    ' The history table is saved to HistoryDT.xml before the report is built,
                    ' whether or not the build succeeds.
                    HistoryDT.DT.WriteXml(Application.StartupPath & "\HistoryDT.xml")

                    SetPdesYearInfo()
                    SaveEnvironment()

                    If btCreateReportProc(txOutPath.Text) Then
                        RemoveHandler labelMessage1.LostFocus, AddressOf labelMessage_LostFocus '[#W99010101]

                        panelMessage.Visible = False

                        ' The completion message is shown only when the program was started
                        ' without command-line arguments.
                        If My.Application.CommandLineArgs.Count = 0 Then
                            ShowInfoMsg("產生鑑定報告完成!")

                        End If

                        ' The run counts as finished only when the report was built, which makes
                        ' the next btnCreatePlanNo click ask for confirmation.
                        RunningState = VerifyState.Finished
                    End If

                    Me.Cursor = Windows.Forms.Cursors.Default
                End If

                RemoveHandler labelMessage1.LostFocus, AddressOf labelMessage_LostFocus '[#W99010101]

                PbReport.Visible = False
                panelMessage.Visible = False
            End If
        End If

        Me.Cursor = Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Rebuilds QueryHistoryDT from the grid rows whose check column is ticked. It walks as many
    ''' grid rows as the current table has rows. NUM numbers the kept rows from 1 in order.
    ''' HistoryDate keeps only the text of column 1 before its first space. The two amounts come
    ''' from the text boxes through CIntSafe.
    ''' </summary>
    Private Sub checkQueryHistoryDT()
        Dim list As New List(Of String)
        Dim newQueryHistoryDT As New xsdHistory

        For index As Integer = 0 To QueryHistoryDT.DT.Rows.Count - 1
            If Not IsDBNull(Me.dg2.Item(index, 3)) Then
                Dim booCheck As Boolean = Me.dg2.Item(index, 3)
                If booCheck Then
                    Dim oRow As DataRow
                    oRow = newQueryHistoryDT.DT.NewRow

                    oRow("NUM") = newQueryHistoryDT.DT.Rows.Count + 1
                    oRow("HistoryPlanNo") = Me.dg2.Item(index, 2)
                    Dim tmp As String() = Me.dg2.Item(index, 1).ToString.Split(" ")
                    oRow("HistoryDate") = tmp(0)
                    oRow("HistoryRangeS") = Me.dg2.Item(index, 2)
                    oRow("HistoryRangeE") = Me.dg2.Item(index, 2)
                    oRow("HistoryOnLineAmount") = CIntSafe(Me.txtHistoryOnLineAmount.Text.Trim)
                    oRow("HistoryPaperAmount") = CIntSafe(Me.txtHistoryPaperAmount.Text.Trim)

                    oRow("CHECK") = True
                    newQueryHistoryDT.DT.Rows.Add(oRow)
                End If
            Else
                list.Add(Me.dg2.Item(index, 2))
            End If
        Next

        ' The old table is replaced as a whole, so rows left unticked are dropped.
        QueryHistoryDT = newQueryHistoryDT
    End Sub

#Region "Designer Panel Controls"
#End Region

End Class
