' Sets up the detail form when it loads, then runs it either interactively or as a batch job
' driven by command-line arguments. When the form has no owner, Form2_Load fills in empty app
' settings, saves them, and loads the extension list and the file-name rules into shared XMLFile
' state. It then picks Mode 1, 2 or 3, which decides the highlighted menu, the visible panels and
' the banner. CommandLine dispatches on the first argument to the verify, package, report or
' envelope work, after checkCmdParameter and pathVeried have checked the arguments. Every batch
' branch except "1" closes the form when it finishes.
Imports System.IO
Imports Com.FENNONO.JCAF
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports ViewerEx.Viewer
Imports System.Security.Cryptography.Pkcs
Imports Com.Fennono.DigitalFilesToolKits.Entity
Imports System.Xml
Imports System.Configuration
Imports Com.Fennono.DigitalFilesToolKits.Entity.Util
Imports Com.Fennono.DigitalFilesToolKits.Entity.EnumModule
Imports Com.Fennono.DigitalFilesToolKits.DataAcess
Imports Com.Fennono.DigitalFilesToolKits.Func

Partial Public Class frmDetailScreen
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The order matters: settings and rules are loaded first, then Mode is chosen, then the panels
    ''' are laid out for that Mode, and only after that does CommandLine fill the controls the
    ''' layout has just shown.
    ''' </summary>
    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Settings, rules and Mode are set up only when the form has no owner; with an owner this
        ' block is skipped and Mode keeps whatever value it already has.
        If Me.Owner Is Nothing Then

            Dim config As System.Configuration.Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)

            ' Settings(key) returns Nothing for a key that is missing, so reading .Value here
            ' needs the dtdPath, javaPath, rbtOCSP and rbtCheckSignature keys to exist in the
            ' config file.
            If config.AppSettings.Settings("dtdPath").Value = "" Then
                config.AppSettings.Settings("dtdPath").Value = Application.StartupPath + "\DTDS"
            End If

            If config.AppSettings.Settings("javaPath").Value = "" Then
                config.AppSettings.Settings("javaPath").Value = "java"
            End If

            ' Any value other than exactly "False" turns OCSP on, so "false" or an empty value
            ' selects rbtOCSP_True.
            If config.AppSettings.Settings("rbtOCSP").Value = "False" Then
                rbtOCSP_False.Checked = True
            Else
                rbtOCSP_True.Checked = True
            End If

            ' This test is the opposite way round: only an exact "True" turns signature checking
            ' on, and "true" or an empty value selects rbtCheckSignature_False.
            If config.AppSettings.Settings("rbtCheckSignature").Value = "True" Then
                rbtCheckSignature_True.Checked = True
            Else
                rbtCheckSignature_False.Checked = True
            End If

            ' DTDPath always points to the bundled DTDS folder, and CustomDTDPath is set only when
            ' the config names another folder. For example, a config value of D:\dtd gives
            ' CustomDTDPath = D:\dtd while DTDPath stays at the startup folder's DTDS.
            AppSettings.DTDPath = Application.StartupPath + "\DTDS"
            If config.AppSettings.Settings("dtdPath").Value <> Application.StartupPath + "\DTDS" Then
                AppSettings.CustomDTDPath = config.AppSettings.Settings("dtdPath").Value
            End If

            ' Full mode writes every setting, including the defaults filled in above.
            ' RefreshSection then drops the cached appSettings, so later reads through
            ' ConfigurationManager see the saved values.
            config.Save(ConfigurationSaveMode.Full)
            ConfigurationManager.RefreshSection("appSettings")

            ' The resolver is built from the bundled DTDPath and not from CustomDTDPath.
            XMLFile._xmlResolver = New myXmlResolver(AppSettings.DTDPath)

            AppSettings.datasPath = Application.StartupPath + "\Datas"
            DataAcess.configuration.連結方式 = 4
            ' The log database is reached through an OLE DB Jet connection string built on
            ' AppSettings.logdb.
            DataAcess.configuration.連結字串 = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + AppSettings.logdb + ";User ID=Admin;Password="


            '讀取檔案類型設定,放入字串陣列中
            Dim rules_exts As XmlDocument = New XmlDocument
            ' With no resolver, loading the settings file does not fetch any DTD or other external
            ' resource it refers to.
            rules_exts.XmlResolver = Nothing
            rules_exts.Load(AppSettings.settingsFile)
            ' Every 副檔名 element anywhere in the document adds its inner text, in document order,
            ' and duplicates are kept.
            Dim extNodes As XmlNodeList = rules_exts.SelectNodes("//副檔名")

            Dim extsList As New List(Of String)
            For Each node As XmlNode In extNodes
                extsList.Add(node.InnerText)
            Next

            XMLFile.settings = extsList.ToArray()

            '檔名規則載入
            XMLFile.rules = New DataRuleCollection(AppSettings.rulesFile)

            ' Mode 1 is the default here; the command-line check below can replace it.
            Mode = 1
        End If


        If My.Application.CommandLineArgs.Count > 0 Then

            ' "2", "2A", "2B", "2AB" and any other argument that starts with "2" all give Mode 2.
            ' Only an exact "3" gives Mode 3, and "1" leaves Mode as it was.
            If My.Application.CommandLineArgs(0).StartsWith("2") Then
                Mode = 2
            ElseIf My.Application.CommandLineArgs(0) = "3" Then
                Mode = 3
            End If

        End If

        ' Each case sets the same list of panels, with just its own submenu and content panel
        ' shown; a Mode outside 1 to 3 leaves the layout unchanged.
        Select Case Mode
            Case 1
                lblMenu1.BorderStyle = BorderStyle.FixedSingle
                lblMenu2.BorderStyle = BorderStyle.None
                lblMenu3.BorderStyle = BorderStyle.None
                pnlSubMenu1.Visible = True
                pnlSubMenu2.Visible = False
                pnlSubMenu3.Visible = False
                pnlSubMenu4.Visible = False

                pnlSubMenu1_1Content.Visible = True
                pnlSubMenu1_2Content.Visible = False
                pnlSubMenu1_3Content.Visible = False
                pnlSubMenu2_0Content.Visible = False
                pnlSubMenu2_1Content.Visible = False
                pnlSubMenu2_3Content.Visible = False
                pnlSubMenu2_6Content.Visible = False
                pnlSubMenu3_1Content.Visible = False
                pnlSubMenu3_2Content.Visible = False
                pnlSubMenu3_3Content.Visible = False
                pnlSubMenu3_4Content.Visible = False
                PictureBox1.Image = My.Resources.banner_01

                Menu1_Init()

            Case 2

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
                ' Within Mode 2, only "2A" shows content panel 2_0; "2", "2B" and "2AB" show panel
                ' 2_1.
                If My.Application.CommandLineArgs(0) = "2A" Then
                    pnlSubMenu2_0Content.Visible = True
                    pnlSubMenu2_1Content.Visible = False
                Else
                    pnlSubMenu2_0Content.Visible = False
                    pnlSubMenu2_1Content.Visible = True
                End If

                pnlSubMenu2_3Content.Visible = False
                pnlSubMenu2_6Content.Visible = False
                pnlSubMenu3_1Content.Visible = False
                pnlSubMenu3_2Content.Visible = False
                pnlSubMenu3_3Content.Visible = False
                pnlSubMenu3_4Content.Visible = False
                PictureBox1.Image = My.Resources.banner_02

                ' These three set-up calls run before the sub-menu labels are disabled and before
                ' RunningState is reset to None.
                InitDdl()
                SetPdesYearInfo()
                GetEnvironment()

                ' Sub-menu items 2_2 to 2_4 start out disabled in Mode 2.
                lblSubMenu2_2.Enabled = False
                lblSubMenu2_3.Enabled = False
                lblSubMenu2_4.Enabled = False

                RunningState = EnumModule.VerifyState.None

                Menu1_Init()
            Case 3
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
                pnlSubMenu2_6Content.Visible = False
                pnlSubMenu3_1Content.Visible = True
                pnlSubMenu3_2Content.Visible = False
                pnlSubMenu3_3Content.Visible = False
                pnlSubMenu3_4Content.Visible = False
                PictureBox1.Image = My.Resources.banner_03

                ' Mode 3 defaults to the separate metadata layout and to XML, and it sets
                ' MetaDataFileType to match the radio button it has just checked.
                rbtAtt7_Separate.Checked = True
                rbtXML.Checked = True

                MetaDataFileType = EnumModule.MetaDataFileFormat.XML

                lblDefaultStartDate.Visible = False
                txtDefaultStartDate.Visible = False
        End Select


        ' CommandLine runs last, so the controls it fills in already have the layout for their
        ' Mode.
        If My.Application.CommandLineArgs.Count > 0 Then
            CommandLine()
        End If
    End Sub

    ''' <summary>
    ''' Dispatches on the first argument. "2" and "3" check their paths inline with pathVeried; the
    ''' other branches go through checkCmdParameter, which also shows any error message.
    ''' </summary>
    Public Sub CommandLine()
        txtDTDPath.Text = AppSettings.DTDPath
        '驗證
        If My.Application.CommandLineArgs(0) = "1" Then

            rbtOCSP_True.Checked = True
            If checkCmdParameter("1") Then
                ' An exception anywhere in this block is swallowed, so the form stays open, Timer1
                ' is not enabled, and no message is shown.
                Try
                    ' The list file is read as BIG5, with one file or folder path on each line;
                    ' lines that are blank after trimming are skipped.
                    Dim sr As New StreamReader(My.Application.CommandLineArgs(1), System.Text.Encoding.GetEncoding("BIG5"))
                    Dim path As String = sr.ReadLine()

                    ' The file collection, the tree and mediaEnveFiles are cleared first, so only
                    ' the paths in this list end up loaded.
                    _XMLFileCollection.Clear()
                    treeViewFiles.Nodes.Clear()
                    XMLFile.mediaEnveFiles = New Hashtable()

                    Dim isFile As Boolean
                    ' ReadLine returns Nothing at the end of the stream, and that ends the loop.
                    While Not (path Is Nothing)
                        path = path.Trim()

                        If path.Length > 0 Then

                            isFile = True

                            Dim dirName As New FileInfo(path)

                            ' A path with the Directory attribute, whatever other attributes it
                            ' has, goes to checkDirectory. Everything else goes down the file
                            ' branch, and pathVeried drops it there if no such file exists.
                            If (dirName.Attributes And FileAttributes.Directory) = FileAttributes.Directory Then
                                isFile = False
                            End If

                            If isFile Then
                                If pathVeried(path, isFile) Then
                                    checkFile(path)
                                End If
                            Else
                                If pathVeried(path, isFile) Then
                                    checkDirectory(path, treeViewFiles.Nodes)
                                End If
                            End If

                        End If

                        path = sr.ReadLine()
                    End While

                    _break = False

                    ' Follows the first child at every level down to a leaf and selects it; for a
                    ' tree Root > A > a1, a1 is selected.
                    If treeViewFiles.Nodes.Count > 0 Then
                        Dim node As TreeNode = treeViewFiles.Nodes(0)
                        Do While node.Nodes.Count > 0
                            node = node.Nodes(0)
                        Loop

                        treeViewFiles.SelectedNode = node
                    End If

                    ' The result log goes into the folder given in the third argument, with a file
                    ' name built from a fixed prefix and GetNowDateTime(2).
                    logFilePath = My.Application.CommandLineArgs(2) + "/檢測結果" + GetNowDateTime(2) + ".xml"

                    ' Unlike the other branches, this one does not call Close; it enables Timer1
                    ' instead.
                    Timer1.Enabled = True

                Catch ex As Exception
                End Try



            End If

            '封裝
        ElseIf My.Application.CommandLineArgs(0) = "2A" Then

            If checkCmdParameter("2A") Then
                ' With three arguments the paths are arguments 1 and 2; with four, argument 1 is
                ' skipped. For example, "2A in out" and "2A x in out" both set in and out.
                If My.Application.CommandLineArgs.Count = 3 Then
                    txXMLPath.Text = My.Application.CommandLineArgs(1)
                    txXMLPathList.Text = My.Application.CommandLineArgs(2)
                Else
                    txXMLPath.Text = My.Application.CommandLineArgs(2)
                    txXMLPathList.Text = My.Application.CommandLineArgs(3)
                End If
                ' The packaging step runs first, then the path list is written, and then the form
                ' closes, even if nothing was packaged.
                envelopeList()
                createXMLPathList()

                Close()
            End If

        ElseIf My.Application.CommandLineArgs(0) = "2B" Then

            If checkCmdParameter("2B") Then
                Try
                    processReprot()
                Catch ex As Exception
                End Try
                Close()
            End If

        ElseIf My.Application.CommandLineArgs(0) = "2AB" Then

            If checkCmdParameter("2AB") Then
                If My.Application.CommandLineArgs.Count = 3 Then
                    txXMLPath.Text = My.Application.CommandLineArgs(1)
                    txXMLPathList.Text = My.Application.CommandLineArgs(2)
                Else
                    txXMLPath.Text = My.Application.CommandLineArgs(2)
                    txXMLPathList.Text = My.Application.CommandLineArgs(3)
                End If
                Try
                    envelopeList()
                    createXMLPathList()

                    ' In 2AB the report step reads from the list output folder, so rbInPath is
                    ' cleared and txOutPath is set to that folder before processReprot runs.
                    rbInPath.Checked = False
                    txOutPath.Text = txXMLPathList.Text
                    processReprot()

                Catch ex As Exception
                End Try
                Close()
            End If

        ElseIf My.Application.CommandLineArgs(0) = "2" Then
            Try
                ' Both arguments must be existing folders. Or evaluates both tests, and with fewer
                ' than three arguments the index error is caught below and the form closes without
                ' a message.
                If Not pathVeried(My.Application.CommandLineArgs(1), False) Or Not pathVeried(My.Application.CommandLineArgs(2), False) Then
                    MessageBox.Show("資料夾不存在")
                    Me.Close()
                    Return
                End If

                txInPath.Text = My.Application.CommandLineArgs(1)
                txOutPath.Text = My.Application.CommandLineArgs(2)

                If Directory.Exists(txInPath.Text) Then
                    Dim str As String = txNum1.Text
                    processReprot()
                End If

            Catch ex As Exception
            End Try
            Close()

        ElseIf My.Application.CommandLineArgs(0) = "3" Then

            ' Argument 1 must be an existing settings file and argument 2 an existing folder.
            If Not pathVeried(My.Application.CommandLineArgs(1), True) Or Not pathVeried(My.Application.CommandLineArgs(2), False) Then
                MessageBox.Show("檔案或資料夾不存在")
                Me.Close()
                Return
            End If

            Try

                ' OrderedDictionary keeps keys in file order, which the radio and path
                ' dependencies below rely on. The first line for a key wins, so "A>1" followed by
                ' "A>2" keeps 1.
                Dim myTable As New Collections.Specialized.OrderedDictionary
                Dim strTmp As String = My.Application.CommandLineArgs(1)

                If File.Exists(strTmp) Then
                    Using sr1 As New StreamReader(strTmp, Encoding.Default)
                        While sr1.Peek() >= 0
                            Try
                                Dim strText As String
                                Dim strArr As String()

                                strText = sr1.ReadLine()
                                ' Each line is split as key>value. A line with no '>' fails at
                                ' strArr(1) and is skipped by the inner Try, and anything after a
                                ' second '>' is lost: "k>a>b" gives the value "a".
                                strArr = strText.Split(">"c)
                                If myTable.Contains(strArr(0)) = False Then
                                    myTable.Add(strArr(0), strArr(1))
                                End If
                            Catch ex As Exception
                            End Try
                        End While
                    End Using
                End If

                ' These keys depend on each other: the image-list path key reads rbtUserDefined,
                ' and the metadata path keys read rbtAtt7_Separate. Those radios are set by other
                ' keys in this same loop. The keys are applied in file order, so the key that sets
                ' a radio must come before the path key that reads it.
                For Each de As DictionaryEntry In myTable
                    ' Keys are matched against the full label text, and unknown keys are ignored.
                    Select Case de.Key
                        Case "檔案移出機關代碼"
                            txtOrgNo.Text = de.Value
                        Case "檔案移出機關名稱"
                            txtOrgName.Text = de.Value
                        Case "儲存媒體容量大小(MB)"
                            txtVolumeSize.Text = de.Value
                        Case "詮釋資料檔案型式(1：XML；2：CSV)"
                            ' Only "2" selects CSV; any other value falls back to XML.
                            If de.Value.Equals("2") Then
                                rbtCSV.Checked = True
                            Else
                                rbtXML.Checked = True
                            End If
                        Case "原生檔案類型(1：紙本檔案；2：電子檔案)"
                            ' Only "1" selects paper files; any other value selects electronic
                            ' files.
                            If (de.Value.Equals("1")) Then
                                rbPaperFile.Checked = True
                            Else
                                rbElectricFile.Checked = True
                            End If
                        Case "檔案詮釋資料與影像檔對應規則(1：收文號或發文號；2：依檔案；3：使用者自建)"
                            ' Values other than 1, 2 or 3 fall back to the document-number rule,
                            ' just as "1" does.
                            If de.Value.Equals("1") Then
                                rbtDocNo.Checked = True
                            ElseIf de.Value.Equals("2") Then
                                rbtFileNo.Checked = True
                            ElseIf de.Value.Equals("3") Then
                                rbtUserDefined.Checked = True
                            Else
                                rbtDocNo.Checked = True
                            End If
                        Case "使用者自建之對照表檔案(收文號，影像檔路徑)"
                            ' The mapping-table path is stored only when the user-defined rule is
                            ' already checked; otherwise the value is dropped.
                            If rbtUserDefined.Checked Then
                                txtUserDefinedPath.Text = de.Value
                            End If
                        Case "影像檔數量不一致時，是否一倂進行封裝(1：是；2：否)"
                            ' Only "2" turns off packaging when image counts do not match; any
                            ' other value turns it on.
                            If de.Value.Equals("2") Then
                                chkProcessFileCountInconsistent.Checked = False
                            Else
                                chkProcessFileCountInconsistent.Checked = True
                            End If
                        Case "詮釋資料格式(1：檔案目錄彙送格式（附件七或附錄2）(案卷與案件分離)；2：檔案目錄彙送格式（附件七或附錄2）(案卷與案件整合)；3：檔案目錄傳輸格式表（附表三）)"
                            ' An unknown value falls back to the separate case-and-document
                            ' layout.
                            If (de.Value.Equals("1")) Then
                                rbtAtt7_Separate.Checked = True
                            ElseIf (de.Value.Equals("2")) Then
                                rbtAtt7_in_1.Checked = True
                            ElseIf (de.Value.Equals("3")) Then
                                rbtAtt3.Checked = True
                            Else
                                rbtAtt7_Separate.Checked = True
                            End If
                        Case "詮釋資料路徑(案卷)"
                            ' When the layout is not separate, the case metadata path goes to the
                            ' all-in-one box instead.
                            If rbtAtt7_Separate.Checked Then
                                txtMetaDataCasePath.Text = de.Value
                            Else
                                txtMetaDataAllinOnePath.Text = de.Value
                            End If
                        Case "詮釋資料路徑(案件)"
                            ' The document metadata path is used only in the separate layout and
                            ' is ignored otherwise.
                            If rbtAtt7_Separate.Checked Then
                                txtMetaDataDocPath.Text = de.Value
                            End If
                        Case "待封裝電子檔案路徑"
                            txtDigitFilePath.Text = de.Value
                        Case "電子檔案封裝檔產出路徑"
                            txtEnvelopOutputPath.Text = de.Value
                    End Select
                Next

                ' Argument 2 is the log folder and argument 3 the password; with fewer than four
                ' arguments the outer Try catches the index error and the form closes.
                txtLogPath.Text = My.Application.CommandLineArgs(2)

                password = My.Application.CommandLineArgs(3)

                ' An exception from StartEnvelop is swallowed, and the form still closes after it.
                Try
                    StartEnvelop()
                Catch ex As Exception
                End Try

            Catch ex As Exception
            End Try

            Close()

        End If
    End Sub

    ''' <summary>
    ''' Structural errors, such as a wrong argument count or a path that is too long, jump straight
    ''' to PROCESSEND. Existence and format errors are collected so that one message lists them all,
    ''' and True is returned only when the message is empty.
    ''' </summary>
    Private Function checkCmdParameter(ByVal id As String) As Boolean
        Dim wrongMessage As String = ""
        Dim sourceFilePath As String = ""
        Dim targetFolderPath As String = ""

        Dim No1 As Integer = My.Application.CommandLineArgs.Count

        Dim dirName As FileInfo

        Select Case id
            '驗證
            Case "1"
                ' Verify mode needs exactly four arguments: mode, list file, output folder and one
                ' more.
                If Not No1 = 4 Then
                    wrongMessage = wrongMessage + "參數錯誤" + vbLf
                    GoTo PROCESSEND
                End If

                sourceFilePath = My.Application.CommandLineArgs(1)
                targetFolderPath = My.Application.CommandLineArgs(2)
                ' A non-zero result from 是否檔案路徑太長 stops the check at once with its own message.
                If Com.Fennono.DigitalFilesToolKits.Entity.Util.是否檔案路徑太長(sourceFilePath) <> 0 Then
                    wrongMessage += "電子檔案封裝檔路徑過長"
                    GoTo PROCESSEND
                End If
                dirName = New FileInfo(sourceFilePath)

                ' The extension is upper-cased before comparing, so .txt and .TXT both pass.
                If dirName.Extension.ToUpper() <> ".TXT" Then
                    wrongMessage = wrongMessage + "來源檔案格式錯誤" + vbLf
                End If

                If Not pathVeried(sourceFilePath, True) Then
                    wrongMessage = wrongMessage + "來源檔案不存在" + vbLf
                End If


                If Not pathVeried(targetFolderPath, False) Then
                    wrongMessage = wrongMessage + "目的資料夾不存在" + vbLf
                End If


                If Not My.Application.CommandLineArgs(2) = "" Then

                Else
                    wrongMessage = wrongMessage + "是否要關閉介面視窗參數未填寫" + vbLf

                End If

                '封裝
            Case "2A", "2AB"
                ' Accepts three or four arguments; the layout of each is explained in CommandLine.
                If No1 < 3 Or No1 > 4 Then
                    wrongMessage = wrongMessage + "參數錯誤" + vbLf
                    GoTo PROCESSEND
                End If


                If No1 = 3 Then
                    sourceFilePath = My.Application.CommandLineArgs(1)
                    targetFolderPath = My.Application.CommandLineArgs(2)
                Else
                    sourceFilePath = My.Application.CommandLineArgs(2)
                    targetFolderPath = My.Application.CommandLineArgs(3)
                End If

                If Com.Fennono.DigitalFilesToolKits.Entity.Util.是否檔案路徑太長(sourceFilePath) <> 0 Then
                    wrongMessage += "電子檔案封裝檔路徑過長"
                    GoTo PROCESSEND
                End If

                If Not pathVeried(sourceFilePath, False) Then
                    wrongMessage = wrongMessage + "來源資料夾不存在" + vbLf
                End If


                If Not pathVeried(targetFolderPath, False) Then
                    wrongMessage = wrongMessage + "目的資料夾不存在" + vbLf
                End If

            ' Besides checking, this branch also fills txInPath or txInXMLPath and txOutPath, so
            ' the caller can run processReprot straight after it.
            Case "2B"
                If Not No1 = 3 Then
                    wrongMessage = wrongMessage + "參數錯誤" + vbLf
                    GoTo PROCESSEND
                End If

                sourceFilePath = My.Application.CommandLineArgs(1)
                targetFolderPath = My.Application.CommandLineArgs(2)

                Dim FileIsOK As Boolean = True

                If Com.Fennono.DigitalFilesToolKits.Entity.Util.是否檔案路徑太長(sourceFilePath) <> 0 Then
                    wrongMessage += "電子檔案封裝檔路徑過長"
                    GoTo PROCESSEND
                End If

                dirName = New FileInfo(sourceFilePath)
                ' The source can be a folder or a .xml file. FileIsOK records which, so that
                ' pathVeried checks the right kind of path and the error message names it
                ' correctly.
                If (dirName.Attributes And FileAttributes.Directory) = FileAttributes.Directory Then
                    FileIsOK = False
                    txInPath.Text = My.Application.CommandLineArgs(1)
                Else
                    rbInPath.Checked = False
                    txInXMLPath.Text = My.Application.CommandLineArgs(1)
                    If dirName.Extension.ToUpper <> ".XML" Then
                        wrongMessage = wrongMessage + "來源檔案格式錯誤" + vbLf
                    End If
                End If

                txOutPath.Text = My.Application.CommandLineArgs(2)

                If Not pathVeried(sourceFilePath, FileIsOK) Then
                    If FileIsOK Then
                        wrongMessage = wrongMessage + "來源檔案不存在" + vbLf
                    Else
                        wrongMessage = wrongMessage + "來源資料夾不存在" + vbLf
                    End If
                End If

                If Not pathVeried(targetFolderPath, False) Then
                    wrongMessage = wrongMessage + "目的資料夾不存在" + vbLf
                End If
        End Select

' Every branch ends up here, whether by GoTo or by falling through.
PROCESSEND:
        If Not wrongMessage = "" Then
            ' TrimEnd removes the line feed left after the last message.
            MessageBox.Show(wrongMessage.TrimEnd(vbLf))
            Return False
        End If


        Return True
    End Function

    ''' <summary>
    ''' When flag is True the path must be an existing file; when it is False, an existing
    ''' directory. An exception or a missing path gives False.
    ''' </summary>
    Private Function pathVeried(ByVal path As String, ByVal flag As Boolean) As Boolean
        Try
            If flag Then

                If System.IO.File.Exists(path) Then
                    Return True
                End If
            Else
                If System.IO.Directory.Exists(path) Then
                    Return True
                End If
            End If
        Catch ex As Exception
            Return False
        End Try

        Return False
    End Function


    ''' <summary>
    ''' The about box opens modally, so this form waits until it is closed.
    ''' </summary>
    Private Sub lblAbout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblAbout.Click
        Dim frm As New frmAbount

        frm.ShowDialog()

    End Sub

    ''' <summary>
    ''' Repeats the Mode 1 layout from Form2_Load, so changes to that layout need to be made in both
    ''' places.
    ''' </summary>
    Private Sub lblMenu1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lblMenu1.Click
        lblMenu1.BorderStyle = BorderStyle.FixedSingle
        lblMenu2.BorderStyle = BorderStyle.None
        lblMenu3.BorderStyle = BorderStyle.None
        pnlSubMenu1.Visible = True
        pnlSubMenu2.Visible = False
        pnlSubMenu3.Visible = False
        pnlSubMenu4.Visible = False

        pnlSubMenu1_1Content.Visible = True
        pnlSubMenu1_2Content.Visible = False
        pnlSubMenu1_3Content.Visible = False
        pnlSubMenu2_0Content.Visible = False
        pnlSubMenu2_1Content.Visible = False
        pnlSubMenu2_3Content.Visible = False
        pnlSubMenu2_6Content.Visible = False
        pnlSubMenu3_1Content.Visible = False
        pnlSubMenu3_2Content.Visible = False
        pnlSubMenu3_3Content.Visible = False
        pnlSubMenu3_4Content.Visible = False

        PictureBox1.Image = My.Resources.banner_01

        Menu1_Init()
    End Sub

    '驗證模式的初始化,第一次點擊以及回到第一步時呼叫
    Private Sub Menu1_Init()
        ' AddHandler adds a new subscription each time it runs, so every call to Menu1_Init
        ' attaches these two handlers once more.
        Cert.certUtil = cutl

        AddHandler rbtOCSP_True.CheckedChanged, AddressOf rbtOCSP_True_CheckedChanged

        AddHandler rbtCheckSignature_True.CheckedChanged, AddressOf rbtCheckSignature_True_CheckedChanged

        ' When there are no signing steps yet, the splitter distance is set to the container's
        ' full height and the method returns.
        If treeViewSignSteps.Nodes.Count = 0 Then
            treeSplitPanel.SplitterDistance = treeSplitPanel.Height
            Return
        End If
    End Sub


End Class
