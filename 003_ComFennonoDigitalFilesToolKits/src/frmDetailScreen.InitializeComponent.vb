' Designer part of the main window: creates every control declared in the frmDetailScreen
' partials and lays them out. Event wiring stays with the Handles clauses of the handlers.
Partial Class frmDetailScreen

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally lets the base Form release its handle and child controls even if disposing
        ' the component container throws.
        Try
            ' The image lists and Timer1 are created with Me.components, so they are released
            ' here; controls added to the form are disposed by the base class through its Controls
            ' collection.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.BtnAddNote = New System.Windows.Forms.Button()
        Me.BtnAtt7SavePath = New System.Windows.Forms.Button()
        Me.BtnEnveSelectFolder = New System.Windows.Forms.Button()
        Me.BtnEnveStartCheck = New System.Windows.Forms.Button()
        Me.BtnEnveStopCheck = New System.Windows.Forms.Button()
        Me.BtnMetaDataAllinOnePath = New System.Windows.Forms.Button()
        Me.BtnStartAddNote = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.bnQueryOutPath = New System.Windows.Forms.Button()
        Me.bnQueryReport = New System.Windows.Forms.Button()
        Me.bnXMLPath = New System.Windows.Forms.Button()
        Me.bnXMLPathList = New System.Windows.Forms.Button()
        Me.bnlist = New System.Windows.Forms.Button()
        Me.btInPath = New System.Windows.Forms.Button()
        Me.btInXMLPath = New System.Windows.Forms.Button()
        Me.btOutPath = New System.Windows.Forms.Button()
        Me.btnCAPathSetting = New System.Windows.Forms.Button()
        Me.btnCatAtt7SavePath = New System.Windows.Forms.Button()
        Me.btnCatAtt8SavePath = New System.Windows.Forms.Button()
        Me.btnCatAtt8SourcePath = New System.Windows.Forms.Button()
        Me.btnCatChangeCatNo = New System.Windows.Forms.Button()
        Me.btnCatMetaDataCasePath = New System.Windows.Forms.Button()
        Me.btnCertPath = New System.Windows.Forms.Button()
        Me.btnCheckXML = New System.Windows.Forms.Button()
        Me.btnCreatePlanNo = New System.Windows.Forms.Button()
        Me.btnCreateXMLPathList = New System.Windows.Forms.Button()
        Me.btnDTDPathSetting = New System.Windows.Forms.Button()
        Me.btnDec = New System.Windows.Forms.Button()
        Me.btnDecPathSetting = New System.Windows.Forms.Button()
        Me.btnDigitFilePath = New System.Windows.Forms.Button()
        Me.btnEnvelopOutputPath = New System.Windows.Forms.Button()
        Me.btnHistoryAdd = New System.Windows.Forms.Button()
        Me.btnHistoryDelete = New System.Windows.Forms.Button()
        Me.btnHistoryQuery = New System.Windows.Forms.Button()
        Me.btnHistorySave = New System.Windows.Forms.Button()
        Me.btnJAVAPathSetting = New System.Windows.Forms.Button()
        Me.btnLogPath = New System.Windows.Forms.Button()
        Me.btnMediaPathSetting = New System.Windows.Forms.Button()
        Me.btnMetaDataCasePath = New System.Windows.Forms.Button()
        Me.btnMetaDataDocPath = New System.Windows.Forms.Button()
        Me.btnNoteMetaDataCasePath = New System.Windows.Forms.Button()
        Me.btnOpenCheckXMLFile = New System.Windows.Forms.Button()
        Me.btnRenewCA = New System.Windows.Forms.Button()
        Me.btnReturnDefault = New System.Windows.Forms.Button()
        Me.btnSampling = New System.Windows.Forms.Button()
        Me.btnSaveSettings = New System.Windows.Forms.Button()
        Me.btnStartEnvelop = New System.Windows.Forms.Button()
        Me.btnUserDefinedPath = New System.Windows.Forms.Button()
        Me.btnViewDigitContent = New System.Windows.Forms.Button()
        Me.buttonBreak = New System.Windows.Forms.Button()
        Me.buttonBreak1 = New System.Windows.Forms.Button()
        Me.buttonDTDNextErr = New System.Windows.Forms.Button()
        Me.buttonDTDNextErrDI = New System.Windows.Forms.Button()
        Me.buttonDTDPreErr = New System.Windows.Forms.Button()
        Me.buttonDTDPreErrDI = New System.Windows.Forms.Button()
        Me.buttonFit = New System.Windows.Forms.Button()
        Me.buttonNextPage = New System.Windows.Forms.Button()
        Me.buttonPageFit = New System.Windows.Forms.Button()
        Me.buttonPageHalf = New System.Windows.Forms.Button()
        Me.buttonPrevPage = New System.Windows.Forms.Button()
        Me.chkProcessFileCountInconsistent = New System.Windows.Forms.CheckBox()
        Me.Viewer1 = New Global.Com.Fennono.DigitalFilesToolKits.Viewer()
        Me.picViewer = New Global.Com.Fennono.DigitalFilesToolKits.Viewer()
        Me.CboCatFix = New System.Windows.Forms.ComboBox()
        Me.CboDateSwitch = New System.Windows.Forms.ComboBox()
        Me.CboDateSwitchDI = New System.Windows.Forms.ComboBox()
        Me.CboNoteType = New System.Windows.Forms.ComboBox()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.cmbHistoryItem = New System.Windows.Forms.ComboBox()
        Me.comboBoxRatio = New System.Windows.Forms.ComboBox()
        Me.ddlAppIis = New System.Windows.Forms.ComboBox()
        Me.ddlAppNet = New System.Windows.Forms.ComboBox()
        Me.ddlAppOs = New System.Windows.Forms.ComboBox()
        Me.ddlDbDataBase = New System.Windows.Forms.ComboBox()
        Me.ddlDbOs = New System.Windows.Forms.ComboBox()
        Me.dg1 = New System.Windows.Forms.DataGrid()
        Me.dg2 = New System.Windows.Forms.DataGrid()
        Me.dgSample = New System.Windows.Forms.DataGrid()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.dgvNotes = New System.Windows.Forms.DataGridView()
        Me.dgvXMLPathList = New System.Windows.Forms.DataGridView()
        Me.dtQueryDate = New System.Windows.Forms.DateTimePicker()
        Me.dtQueryDateE = New System.Windows.Forms.DateTimePicker()
        Me.oFolderBrowser = New System.Windows.Forms.FolderBrowserDialog()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3_2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3_3 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3_4 = New System.Windows.Forms.GroupBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.GroupBox10 = New System.Windows.Forms.GroupBox()
        Me.GroupBox11 = New System.Windows.Forms.GroupBox()
        Me.GroupBox12 = New System.Windows.Forms.GroupBox()
        Me.GroupBoxEnve = New System.Windows.Forms.GroupBox()
        Me.GrpBox執行封裝 = New System.Windows.Forms.GroupBox()
        Me.GrpBox系統參數 = New System.Windows.Forms.GroupBox()
        Me.gbSignMethod = New System.Windows.Forms.GroupBox()
        Me.imageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.imageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.Label69 = New System.Windows.Forms.Label()
        Me.Label70 = New System.Windows.Forms.Label()
        Me.Label71 = New System.Windows.Forms.Label()
        Me.Label72 = New System.Windows.Forms.Label()
        Me.Label73 = New System.Windows.Forms.Label()
        Me.Label74 = New System.Windows.Forms.Label()
        Me.Label75 = New System.Windows.Forms.Label()
        Me.Label76 = New System.Windows.Forms.Label()
        Me.Label77 = New System.Windows.Forms.Label()
        Me.Label78 = New System.Windows.Forms.Label()
        Me.Label79 = New System.Windows.Forms.Label()
        Me.Label80 = New System.Windows.Forms.Label()
        Me.Label81 = New System.Windows.Forms.Label()
        Me.Label82 = New System.Windows.Forms.Label()
        Me.Label83 = New System.Windows.Forms.Label()
        Me.Label84 = New System.Windows.Forms.Label()
        Me.Label85 = New System.Windows.Forms.Label()
        Me.Label86 = New System.Windows.Forms.Label()
        Me.Label87 = New System.Windows.Forms.Label()
        Me.Label88 = New System.Windows.Forms.Label()
        Me.Label89 = New System.Windows.Forms.Label()
        Me.Label90 = New System.Windows.Forms.Label()
        Me.Label91 = New System.Windows.Forms.Label()
        Me.Label92 = New System.Windows.Forms.Label()
        Me.Label93 = New System.Windows.Forms.Label()
        Me.Label94 = New System.Windows.Forms.Label()
        Me.Label95 = New System.Windows.Forms.Label()
        Me.Label96 = New System.Windows.Forms.Label()
        Me.Label97 = New System.Windows.Forms.Label()
        Me.Label98 = New System.Windows.Forms.Label()
        Me.Label99 = New System.Windows.Forms.Label()
        Me.Label100 = New System.Windows.Forms.Label()
        Me.Label101 = New System.Windows.Forms.Label()
        Me.Label102 = New System.Windows.Forms.Label()
        Me.Label103 = New System.Windows.Forms.Label()
        Me.Label104 = New System.Windows.Forms.Label()
        Me.Label105 = New System.Windows.Forms.Label()
        Me.Label106 = New System.Windows.Forms.Label()
        Me.Label107 = New System.Windows.Forms.Label()
        Me.Label108 = New System.Windows.Forms.Label()
        Me.Label109 = New System.Windows.Forms.Label()
        Me.Label110 = New System.Windows.Forms.Label()
        Me.Label111 = New System.Windows.Forms.Label()
        Me.Label113 = New System.Windows.Forms.Label()
        Me.Label114 = New System.Windows.Forms.Label()
        Me.Label115 = New System.Windows.Forms.Label()
        Me.LblElectronicEnvelopeCount = New System.Windows.Forms.Label()
        Me.LblExample = New System.Windows.Forms.Label()
        Me.LblMediaEnvelopeCount = New System.Windows.Forms.Label()
        Me.LblTransferEnvelopeCount = New System.Windows.Forms.Label()
        Me.label33 = New System.Windows.Forms.Label()
        Me.label34 = New System.Windows.Forms.Label()
        Me.label36 = New System.Windows.Forms.Label()
        Me.labelCertHint = New System.Windows.Forms.Label()
        Me.labelDTDErrorCount = New System.Windows.Forms.Label()
        Me.labelDTDErrorCountDI = New System.Windows.Forms.Label()
        Me.labelDTDErrorDetail = New System.Windows.Forms.Label()
        Me.labelDTDErrorDetailDI = New System.Windows.Forms.Label()
        Me.labelErrDocument = New System.Windows.Forms.Label()
        Me.labelExtFileDesStatus = New System.Windows.Forms.Label()
        Me.labelExtFileExistStatus = New System.Windows.Forms.Label()
        Me.labelExtFileFormatStatus = New System.Windows.Forms.Label()
        Me.labelExtFileHashStatus = New System.Windows.Forms.Label()
        Me.labelMessage1 = New System.Windows.Forms.Label()
        Me.labelMessage2 = New System.Windows.Forms.Label()
        Me.labelMessage11 = New System.Windows.Forms.Label()
        Me.labelMessage21 = New System.Windows.Forms.Label()
        Me.labelRatio = New System.Windows.Forms.Label()
        Me.lbPassword = New System.Windows.Forms.Label()
        Me.lblAbout = New System.Windows.Forms.Label()
        Me.lblAtt7SavePath1 = New System.Windows.Forms.Label()
        Me.lblAtt7SavePath2 = New System.Windows.Forms.Label()
        Me.lblAtt7SourcePath1 = New System.Windows.Forms.Label()
        Me.lblAtt7SourcePath2 = New System.Windows.Forms.Label()
        Me.lblCat1 = New System.Windows.Forms.Label()
        Me.lblCat2 = New System.Windows.Forms.Label()
        Me.lblCat3 = New System.Windows.Forms.Label()
        Me.lblCat4 = New System.Windows.Forms.Label()
        Me.lblCat5 = New System.Windows.Forms.Label()
        Me.lblCat6 = New System.Windows.Forms.Label()
        Me.lblCat7 = New System.Windows.Forms.Label()
        Me.lblCat8 = New System.Windows.Forms.Label()
        Me.lblCat9 = New System.Windows.Forms.Label()
        Me.lblCat10 = New System.Windows.Forms.Label()
        Me.lblCount = New System.Windows.Forms.Label()
        Me.lblCount1 = New System.Windows.Forms.Label()
        Me.lblCountLabel = New System.Windows.Forms.Label()
        Me.lblCountLabel1 = New System.Windows.Forms.Label()
        Me.lblDefaultStartDate = New System.Windows.Forms.Label()
        Me.lblEnve1 = New System.Windows.Forms.Label()
        Me.lblEnve2 = New System.Windows.Forms.Label()
        Me.lblEnve3 = New System.Windows.Forms.Label()
        Me.lblEnve4 = New System.Windows.Forms.Label()
        Me.lblEnve5 = New System.Windows.Forms.Label()
        Me.lblEnveCheckDone = New System.Windows.Forms.Label()
        Me.lblManual = New System.Windows.Forms.Label()
        Me.lblMenu1 = New System.Windows.Forms.Label()
        Me.lblMenu2 = New System.Windows.Forms.Label()
        Me.lblMenu3 = New System.Windows.Forms.Label()
        Me.lblMenu4 = New System.Windows.Forms.Label()
        Me.lblNoteContent = New System.Windows.Forms.Label()
        Me.lblNoteExample = New System.Windows.Forms.Label()
        Me.lblNoteNote = New System.Windows.Forms.Label()
        Me.lblReturnHome = New System.Windows.Forms.Label()
        Me.lblSubMenu1_1 = New System.Windows.Forms.Label()
        Me.lblSubMenu1_2 = New System.Windows.Forms.Label()
        Me.lblSubMenu1_3 = New System.Windows.Forms.Label()
        Me.lblSubMenu1_4 = New System.Windows.Forms.Label()
        Me.lblSubMenu1_5 = New System.Windows.Forms.Label()
        Me.lblSubMenu1_6 = New System.Windows.Forms.Label()
        Me.lblSubMenu2_0 = New System.Windows.Forms.Label()
        Me.lblSubMenu2_1 = New System.Windows.Forms.Label()
        Me.lblSubMenu2_2 = New System.Windows.Forms.Label()
        Me.lblSubMenu2_3 = New System.Windows.Forms.Label()
        Me.lblSubMenu2_4 = New System.Windows.Forms.Label()
        Me.lblSubMenu2_5 = New System.Windows.Forms.Label()
        Me.lblSubMenu2_6 = New System.Windows.Forms.Label()
        Me.lblSubMenu3_1 = New System.Windows.Forms.Label()
        Me.lblSubMenu3_2 = New System.Windows.Forms.Label()
        Me.lblSubMenu3_3 = New System.Windows.Forms.Label()
        Me.lblSubMenu3_4 = New System.Windows.Forms.Label()
        Me.lblSubMenu3_5 = New System.Windows.Forms.Label()
        Me.lblSubMenu3_6 = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel()
        Me.lbGCALink = New System.Windows.Forms.LinkLabel()
        Me.oFileBrowser = New System.Windows.Forms.OpenFileDialog()
        Me.oOpenFile = New System.Windows.Forms.OpenFileDialog()
        Me.PdfViewer1 = New Global.PDFView.PDFViewer()
        Me.PdfViewer2 = New Global.PDFView.PDFViewer()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.Panel10 = New System.Windows.Forms.Panel()
        Me.Panel11 = New System.Windows.Forms.Panel()
        Me.Panel12 = New System.Windows.Forms.Panel()
        Me.Panel13 = New System.Windows.Forms.Panel()
        Me.Panel14 = New System.Windows.Forms.Panel()
        Me.Panel15 = New System.Windows.Forms.Panel()
        Me.PanelComments = New System.Windows.Forms.Panel()
        Me.PanelPDFView = New System.Windows.Forms.Panel()
        Me.panelCert = New System.Windows.Forms.Panel()
        Me.panelData = New System.Windows.Forms.Panel()
        Me.panelDiErr = New System.Windows.Forms.Panel()
        Me.panelErrDocument = New System.Windows.Forms.Panel()
        Me.panelFileNameErr = New System.Windows.Forms.Panel()
        Me.panelImageControl = New System.Windows.Forms.Panel()
        Me.panelMessage = New System.Windows.Forms.Panel()
        Me.panelMessage1 = New System.Windows.Forms.Panel()
        Me.panelRatio = New System.Windows.Forms.Panel()
        Me.panelSignature = New System.Windows.Forms.Panel()
        Me.panelValidateResult = New System.Windows.Forms.Panel()
        Me.panelViewer = New System.Windows.Forms.Panel()
        Me.pnlMetaDataFileFormat = New System.Windows.Forms.Panel()
        Me.pnlMultiCSV = New System.Windows.Forms.Panel()
        Me.pnlOneCSV = New System.Windows.Forms.Panel()
        Me.pnlOutputPath = New System.Windows.Forms.Panel()
        Me.pnlSubMenu1 = New System.Windows.Forms.Panel()
        Me.pnlSubMenu1_1Content = New System.Windows.Forms.Panel()
        Me.pnlSubMenu1_2Content = New System.Windows.Forms.Panel()
        Me.pnlSubMenu1_3Content = New System.Windows.Forms.Panel()
        Me.pnlSubMenu2 = New System.Windows.Forms.Panel()
        Me.pnlSubMenu2_0Content = New System.Windows.Forms.Panel()
        Me.pnlSubMenu2_1Content = New System.Windows.Forms.Panel()
        Me.pnlSubMenu2_3Content = New System.Windows.Forms.Panel()
        Me.pnlSubMenu2_6Content = New System.Windows.Forms.Panel()
        Me.pnlSubMenu3 = New System.Windows.Forms.Panel()
        Me.pnlSubMenu3_1Content = New System.Windows.Forms.Panel()
        Me.pnlSubMenu3_2Content = New System.Windows.Forms.Panel()
        Me.pnlSubMenu3_3Content = New System.Windows.Forms.Panel()
        Me.pnlSubMenu3_4Content = New System.Windows.Forms.Panel()
        Me.pnlSubMenu4 = New System.Windows.Forms.Panel()
        Me.pnlTopBanner = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.PictureBox7 = New System.Windows.Forms.PictureBox()
        Me.PictureBox8 = New System.Windows.Forms.PictureBox()
        Me.PictureBox9 = New System.Windows.Forms.PictureBox()
        Me.PictureBox10 = New System.Windows.Forms.PictureBox()
        Me.PictureBox11 = New System.Windows.Forms.PictureBox()
        Me.PictureBox12 = New System.Windows.Forms.PictureBox()
        Me.PictureBox13 = New System.Windows.Forms.PictureBox()
        Me.PictureBox14 = New System.Windows.Forms.PictureBox()
        Me.PictureBox15 = New System.Windows.Forms.PictureBox()
        Me.PictureBox16 = New System.Windows.Forms.PictureBox()
        Me.PictureBox17 = New System.Windows.Forms.PictureBox()
        Me.PictureBox18 = New System.Windows.Forms.PictureBox()
        Me.PictureBox19 = New System.Windows.Forms.PictureBox()
        Me.PictureBox23 = New System.Windows.Forms.PictureBox()
        Me.PictureBox26 = New System.Windows.Forms.PictureBox()
        Me.PictureBox28 = New System.Windows.Forms.PictureBox()
        Me.PictureBox29 = New System.Windows.Forms.PictureBox()
        Me.PictureBox30 = New System.Windows.Forms.PictureBox()
        Me.PictureBox31 = New System.Windows.Forms.PictureBox()
        Me.PictureBox32 = New System.Windows.Forms.PictureBox()
        Me.PictureBox33 = New System.Windows.Forms.PictureBox()
        Me.PictureBox34 = New System.Windows.Forms.PictureBox()
        Me.PictureBox35 = New System.Windows.Forms.PictureBox()
        Me.PictureBox36 = New System.Windows.Forms.PictureBox()
        Me.PictureBox37 = New System.Windows.Forms.PictureBox()
        Me.PictureBox39 = New System.Windows.Forms.PictureBox()
        Me.PictureBox40 = New System.Windows.Forms.PictureBox()
        Me.pictureBoxLogo2 = New System.Windows.Forms.PictureBox()
        Me.pictureBoxLogo21 = New System.Windows.Forms.PictureBox()
        Me.printDialog1 = New System.Windows.Forms.PrintDialog()
        Me.PbReport = New System.Windows.Forms.ProgressBar()
        Me.PbReport1 = New System.Windows.Forms.ProgressBar()
        Me.pBarEnve = New System.Windows.Forms.ProgressBar()
        Me.RadioDI = New System.Windows.Forms.RadioButton()
        Me.RadioDM_CO = New System.Windows.Forms.RadioButton()
        Me.rbAll = New System.Windows.Forms.RadioButton()
        Me.rbAll1 = New System.Windows.Forms.RadioButton()
        Me.rbDESSha1 = New System.Windows.Forms.RadioButton()
        Me.rbDESSha256 = New System.Windows.Forms.RadioButton()
        Me.rbDesNo = New System.Windows.Forms.RadioButton()
        Me.rbDesYes = New System.Windows.Forms.RadioButton()
        Me.rbElectricFile = New System.Windows.Forms.RadioButton()
        Me.rbGroup = New System.Windows.Forms.RadioButton()
        Me.rbGroup1 = New System.Windows.Forms.RadioButton()
        Me.rbInPath = New System.Windows.Forms.RadioButton()
        Me.rbInXMLPath = New System.Windows.Forms.RadioButton()
        Me.rbPaperFile = New System.Windows.Forms.RadioButton()
        Me.rbQueryDate = New System.Windows.Forms.RadioButton()
        Me.rbQueryPlanNo = New System.Windows.Forms.RadioButton()
        Me.rbRtype1 = New System.Windows.Forms.RadioButton()
        Me.rbRtype2 = New System.Windows.Forms.RadioButton()
        Me.rbRtype11 = New System.Windows.Forms.RadioButton()
        Me.rbRtype22 = New System.Windows.Forms.RadioButton()
        Me.rbSha1 = New System.Windows.Forms.RadioButton()
        Me.rbSha256 = New System.Windows.Forms.RadioButton()
        Me.rbType1 = New System.Windows.Forms.RadioButton()
        Me.rbType2 = New System.Windows.Forms.RadioButton()
        Me.rbType3 = New System.Windows.Forms.RadioButton()
        Me.rbType11 = New System.Windows.Forms.RadioButton()
        Me.rbType22 = New System.Windows.Forms.RadioButton()
        Me.rbType33 = New System.Windows.Forms.RadioButton()
        Me.rbtAllDate = New System.Windows.Forms.RadioButton()
        Me.rbtAtt3 = New System.Windows.Forms.RadioButton()
        Me.rbtAtt4 = New System.Windows.Forms.RadioButton()
        Me.rbtAtt7_Separate = New System.Windows.Forms.RadioButton()
        Me.rbtAtt7_in_1 = New System.Windows.Forms.RadioButton()
        Me.rbtCSV = New System.Windows.Forms.RadioButton()
        Me.rbtCheckSignature_False = New System.Windows.Forms.RadioButton()
        Me.rbtCheckSignature_True = New System.Windows.Forms.RadioButton()
        Me.rbtDocNo = New System.Windows.Forms.RadioButton()
        Me.rbtFileNo = New System.Windows.Forms.RadioButton()
        Me.rbtLimitDate = New System.Windows.Forms.RadioButton()
        Me.rbtOCSP_False = New System.Windows.Forms.RadioButton()
        Me.rbtOCSP_True = New System.Windows.Forms.RadioButton()
        Me.rbtOpenDirectory = New System.Windows.Forms.RadioButton()
        Me.rbtOpenFile = New System.Windows.Forms.RadioButton()
        Me.rbtUserDefined = New System.Windows.Forms.RadioButton()
        Me.rbtXML = New System.Windows.Forms.RadioButton()
        Me.RichTextBox2 = New System.Windows.Forms.RichTextBox()
        Me.richTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.treeSplitPanel = New System.Windows.Forms.SplitContainer()
        Me.tabControl1 = New System.Windows.Forms.TabControl()
        Me.tabControlValidateResult = New System.Windows.Forms.TabControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.tabPage1 = New System.Windows.Forms.TabPage()
        Me.tabPage2 = New System.Windows.Forms.TabPage()
        Me.tabPageCert = New System.Windows.Forms.TabPage()
        Me.tabPageDI = New System.Windows.Forms.TabPage()
        Me.tabPageDTD = New System.Windows.Forms.TabPage()
        Me.tabPageData = New System.Windows.Forms.TabPage()
        Me.tabPageExtFile = New System.Windows.Forms.TabPage()
        Me.tabPageFileName = New System.Windows.Forms.TabPage()
        Me.tabPageOther = New System.Windows.Forms.TabPage()
        Me.tabPageSignature = New System.Windows.Forms.TabPage()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.TxtCatNoToAdd = New System.Windows.Forms.TextBox()
        Me.TxtEnvePath = New System.Windows.Forms.TextBox()
        Me.txAppCpu = New System.Windows.Forms.TextBox()
        Me.txAppHd = New System.Windows.Forms.TextBox()
        Me.txAppHdAvg = New System.Windows.Forms.TextBox()
        Me.txAppHdTotal = New System.Windows.Forms.TextBox()
        Me.txAppHdUsed = New System.Windows.Forms.TextBox()
        Me.txAppHdWarn = New System.Windows.Forms.TextBox()
        Me.txAppRam = New System.Windows.Forms.TextBox()
        Me.txCdromFormat = New System.Windows.Forms.TextBox()
        Me.txCrtDateE = New System.Windows.Forms.TextBox()
        Me.txCrtDateS = New System.Windows.Forms.TextBox()
        Me.txDbCpu = New System.Windows.Forms.TextBox()
        Me.txDbHd = New System.Windows.Forms.TextBox()
        Me.txDbHdAvg = New System.Windows.Forms.TextBox()
        Me.txDbHdTotal = New System.Windows.Forms.TextBox()
        Me.txDbHdUsed = New System.Windows.Forms.TextBox()
        Me.txDbHdWarn = New System.Windows.Forms.TextBox()
        Me.txDbRam = New System.Windows.Forms.TextBox()
        Me.txDiskFormat = New System.Windows.Forms.TextBox()
        Me.txInPath = New System.Windows.Forms.TextBox()
        Me.txInXMLPath = New System.Windows.Forms.TextBox()
        Me.txNum = New System.Windows.Forms.TextBox()
        Me.txNum1 = New System.Windows.Forms.TextBox()
        Me.txOutPath = New System.Windows.Forms.TextBox()
        Me.txPercent = New System.Windows.Forms.TextBox()
        Me.txPercent1 = New System.Windows.Forms.TextBox()
        Me.txPlanNo = New System.Windows.Forms.TextBox()
        Me.txQueryOutPath = New System.Windows.Forms.TextBox()
        Me.txTypeFormat = New System.Windows.Forms.TextBox()
        Me.txXMLPath = New System.Windows.Forms.TextBox()
        Me.txXMLPathList = New System.Windows.Forms.TextBox()
        Me.txYearE = New System.Windows.Forms.TextBox()
        Me.txYearE1 = New System.Windows.Forms.TextBox()
        Me.txYearS = New System.Windows.Forms.TextBox()
        Me.txYearS1 = New System.Windows.Forms.TextBox()
        Me.txtAtt7SavePath = New System.Windows.Forms.TextBox()
        Me.txtAtt7SourcePath = New System.Windows.Forms.TextBox()
        Me.txtCAPath = New System.Windows.Forms.TextBox()
        Me.txtCatAtt7SavePath = New System.Windows.Forms.TextBox()
        Me.txtCatAtt7SourcePath = New System.Windows.Forms.TextBox()
        Me.txtCatAtt8SavePath = New System.Windows.Forms.TextBox()
        Me.txtCatAtt8SourcePath = New System.Windows.Forms.TextBox()
        Me.txtCert = New System.Windows.Forms.TextBox()
        Me.txtCheckDIPath = New System.Windows.Forms.TextBox()
        Me.txtCheckXMLPath = New System.Windows.Forms.TextBox()
        Me.txtDOrgName = New System.Windows.Forms.TextBox()
        Me.txtDOrgNo = New System.Windows.Forms.TextBox()
        Me.txtDTDPath = New System.Windows.Forms.TextBox()
        Me.txtDecPath = New System.Windows.Forms.TextBox()
        Me.txtDefaultStartDate = New System.Windows.Forms.TextBox()
        Me.txtDigitFilePath = New System.Windows.Forms.TextBox()
        Me.txtEnvelopOutputPath = New System.Windows.Forms.TextBox()
        Me.txtHistoryDate = New System.Windows.Forms.TextBox()
        Me.txtHistoryOnLineAmount = New System.Windows.Forms.TextBox()
        Me.txtHistoryPaperAmount = New System.Windows.Forms.TextBox()
        Me.txtHistoryPlanNo = New System.Windows.Forms.TextBox()
        Me.txtHistoryRangeE = New System.Windows.Forms.TextBox()
        Me.txtHistoryRangeS = New System.Windows.Forms.TextBox()
        Me.txtJAVAPath = New System.Windows.Forms.TextBox()
        Me.txtLogPath = New System.Windows.Forms.TextBox()
        Me.txtMediaPath = New System.Windows.Forms.TextBox()
        Me.txtMetaDataAllinOnePath = New System.Windows.Forms.TextBox()
        Me.txtMetaDataCasePath = New System.Windows.Forms.TextBox()
        Me.txtMetaDataDocPath = New System.Windows.Forms.TextBox()
        Me.txtNoteContent = New System.Windows.Forms.TextBox()
        Me.txtOrgName = New System.Windows.Forms.TextBox()
        Me.txtOrgNo = New System.Windows.Forms.TextBox()
        Me.txtQueryPlanNo = New System.Windows.Forms.TextBox()
        Me.txtUserDefinedPath = New System.Windows.Forms.TextBox()
        Me.txtVolumeSize = New System.Windows.Forms.TextBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.treeViewFiles = New System.Windows.Forms.TreeView()
        Me.treeViewSignSteps = New System.Windows.Forms.TreeView()
        Me.webBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.SuspendLayout()

        Dim menuFont As New System.Drawing.Font(System.Windows.Forms.Control.DefaultFont.FontFamily, 12.0!, System.Drawing.FontStyle.Bold)
        Dim subMenuFont As New System.Drawing.Font(System.Windows.Forms.Control.DefaultFont.FontFamily, 11.0!)
        Dim stepFont As New System.Drawing.Font(System.Windows.Forms.Control.DefaultFont.FontFamily, 9.0!, System.Drawing.FontStyle.Bold)

        'Image lists: imageList1 serves the two tree views and the result tabs (0 passed, 1 failed,
        '2 folder, 3 not yet checked, 4 none, 5 paper page); imageList2 the certificate icons (0).
        Me.imageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imageList1.ImageSize = New System.Drawing.Size(16, 16)
        For i As Integer = 0 To 5
            Me.imageList1.Images.Add(MakeGlyph(i, 16))
        Next
        Me.imageList2.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imageList2.ImageSize = New System.Drawing.Size(32, 32)
        Me.imageList2.Images.Add(MakeGlyph(1, 32))

        Me.Timer1.Interval = 100

        Me.ClientSize = New System.Drawing.Size(1280, 800)

        '---------------------------------------------------------------- top banner
        Place(Me.pnlTopBanner, "pnlTopBanner", Me, Nothing, 0, 0, 1280, 64)
        Me.pnlTopBanner.BackColor = System.Drawing.Color.FromArgb(0, 84, 147)
        Me.pnlTopBanner.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Place(Me.PictureBox1, "PictureBox1", Me.pnlTopBanner, Nothing, 0, 0, 230, 64)
        Me.PictureBox1.SizeMode = PictureBoxSizeMode.Zoom
        Place(Me.PictureBox31, "PictureBox31", Me.pnlTopBanner, Nothing, 236, 20, 24, 24)
        Place(Me.Panel4, "Panel4", Me.pnlTopBanner, Nothing, 265, 10, 610, 44)
        Place(Me.PictureBox32, "PictureBox32", Me.Panel4, Nothing, 0, 10, 24, 24)
        Place(Me.lblMenu1, "lblMenu1", Me.Panel4, "檢測與瀏覽", 26, 4, 120, 36)
        Place(Me.PictureBox33, "PictureBox33", Me.Panel4, Nothing, 152, 10, 24, 24)
        Place(Me.lblMenu2, "lblMenu2", Me.Panel4, "技術鑑定", 178, 4, 120, 36)
        Place(Me.PictureBox34, "PictureBox34", Me.Panel4, Nothing, 304, 10, 24, 24)
        Place(Me.lblMenu3, "lblMenu3", Me.Panel4, "封裝作業", 330, 4, 120, 36)
        Place(Me.PictureBox36, "PictureBox36", Me.Panel4, Nothing, 456, 10, 24, 24)
        Place(Me.lblMenu4, "lblMenu4", Me.Panel4, "工具箱", 482, 4, 120, 36)
        For Each lbl As Label In New Label() {Me.lblMenu1, Me.lblMenu2, Me.lblMenu3, Me.lblMenu4}
            lbl.Font = menuFont
            lbl.ForeColor = System.Drawing.Color.White
            lbl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            lbl.Cursor = Cursors.Hand
        Next
        Me.lblMenu1.BorderStyle = BorderStyle.FixedSingle
        Place(Me.PictureBox35, "PictureBox35", Me.pnlTopBanner, Nothing, 890, 22, 20, 20)
        Place(Me.lblAbout, "lblAbout", Me.pnlTopBanner, "關於", 912, 19, 70, 26)
        Place(Me.PictureBox3, "PictureBox3", Me.pnlTopBanner, Nothing, 990, 22, 20, 20)
        Place(Me.lblManual, "lblManual", Me.pnlTopBanner, "使用說明", 1012, 19, 90, 26)
        Place(Me.lblReturnHome, "lblReturnHome", Me.pnlTopBanner, "離開", 1108, 19, 60, 26)
        Place(Me.lblVersion, "lblVersion", Me.pnlTopBanner, "版本 V4.8.9", 1178, 22, 100, 20)
        For Each lbl As Label In New Label() {Me.lblAbout, Me.lblManual, Me.lblReturnHome, Me.lblVersion}
            lbl.ForeColor = System.Drawing.Color.White
            lbl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            lbl.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Next
        For Each pic As PictureBox In New PictureBox() {Me.PictureBox35, Me.PictureBox3}
            pic.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Next
        Me.lblAbout.Cursor = Cursors.Hand
        Me.lblManual.Cursor = Cursors.Hand
        Me.lblReturnHome.Cursor = Cursors.Hand

        '---------------------------------------------------------------- sub-menu column
        For Each pnl As Panel In New Panel() {Me.pnlSubMenu1, Me.pnlSubMenu2, Me.pnlSubMenu3}
            pnl.BackColor = System.Drawing.Color.FromArgb(225, 236, 247)
            pnl.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
        Next
        Place(Me.pnlSubMenu1, "pnlSubMenu1", Me, Nothing, 0, 64, 200, 736)
        SubMenuItem(Me.lblSubMenu1_1, "lblSubMenu1_1", Me.pnlSubMenu1, "電子封裝檔檢測", 0, Me.Label73, "Label73", subMenuFont)
        SubMenuItem(Me.lblSubMenu1_2, "lblSubMenu1_2", Me.pnlSubMenu1, "文書檔案檢測", 1, Me.Label32, "Label32", subMenuFont)
        SubMenuItem(Me.lblSubMenu1_3, "lblSubMenu1_3", Me.pnlSubMenu1, "檢測統計報表", 2, Me.Label16, "Label16", subMenuFont)
        SubMenuItem(Me.lblSubMenu1_4, "lblSubMenu1_4", Me.pnlSubMenu1, "檢測紀錄", 3, Me.Label19, "Label19", subMenuFont)
        SubMenuItem(Me.lblSubMenu1_5, "lblSubMenu1_5", Me.pnlSubMenu1, "檢測紀錄查詢", 4, Me.Label35, "Label35", subMenuFont)
        SubMenuItem(Me.lblSubMenu1_6, "lblSubMenu1_6", Me.pnlSubMenu1, "系統設定", 5, Nothing, Nothing, subMenuFont)

        Place(Me.pnlSubMenu2, "pnlSubMenu2", Me, Nothing, 0, 64, 200, 736)
        SubMenuItem(Me.lblSubMenu2_0, "lblSubMenu2_0", Me.pnlSubMenu2, "產生待鑑定清冊", 0, Me.Label107, "Label107", subMenuFont)
        SubMenuItem(Me.lblSubMenu2_1, "lblSubMenu2_1", Me.pnlSubMenu2, "匯入清冊檔", 1, Me.Label38, "Label38", subMenuFont)
        SubMenuItem(Me.lblSubMenu2_2, "lblSubMenu2_2", Me.pnlSubMenu2, "有效性檢查", 2, Me.Label40, "Label40", subMenuFont)
        SubMenuItem(Me.lblSubMenu2_3, "lblSubMenu2_3", Me.pnlSubMenu2, "清查抽樣作業", 3, Me.Label42, "Label42", subMenuFont)
        SubMenuItem(Me.lblSubMenu2_4, "lblSubMenu2_4", Me.pnlSubMenu2, "產生鑑定報告", 4, Nothing, Nothing, subMenuFont)
        SubMenuItem(Me.lblSubMenu2_5, "lblSubMenu2_5", Me.pnlSubMenu2, "系統組態設定", 5, Me.Label75, "Label75", subMenuFont)
        SubMenuItem(Me.lblSubMenu2_6, "lblSubMenu2_6", Me.pnlSubMenu2, "執行紀錄查詢", 6, Nothing, Nothing, subMenuFont)
        Me.pnlSubMenu2.Visible = False

        Place(Me.pnlSubMenu3, "pnlSubMenu3", Me, Nothing, 0, 64, 200, 736)
        SubMenuItem(Me.lblSubMenu3_1, "lblSubMenu3_1", Me.pnlSubMenu3, "執行封裝", 0, Me.Label29, "Label29", subMenuFont)
        SubMenuItem(Me.lblSubMenu3_2, "lblSubMenu3_2", Me.pnlSubMenu3, "批次加入附註項", 1, Me.Label28, "Label28", subMenuFont)
        SubMenuItem(Me.lblSubMenu3_3, "lblSubMenu3_3", Me.pnlSubMenu3, "批次修改分類號", 2, Me.Label74, "Label74", subMenuFont)
        SubMenuItem(Me.lblSubMenu3_4, "lblSubMenu3_4", Me.pnlSubMenu3, "移轉(交)封裝檔檢測", 3, Me.Label84, "Label84", subMenuFont)
        SubMenuItem(Me.lblSubMenu3_5, "lblSubMenu3_5", Me.pnlSubMenu3, "檢視紀錄檔", 4, Me.Label12, "Label12", subMenuFont)
        SubMenuItem(Me.lblSubMenu3_6, "lblSubMenu3_6", Me.pnlSubMenu3, "系統設定", 5, Nothing, Nothing, subMenuFont)
        Me.pnlSubMenu3.Visible = False

        '---------------------------------------------------------------- menu 4: toolbox (decrypt)
        Place(Me.pnlSubMenu4, "pnlSubMenu4", Me, Nothing, 0, 64, 1280, 736)
        Me.pnlSubMenu4.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Me.pnlSubMenu4.Visible = False
        Place(Me.GroupBox4, "GroupBox4", Me.pnlSubMenu4, "數位信封解密", 10, 10, 1000, 150)
        PlaceLabel(Me.Label115, "Label115", Me.GroupBox4, "媒體封裝檔", 15, 30, 150)
        Place(Me.PictureBox40, "PictureBox40", Me.GroupBox4, Nothing, 168, 32, 18, 18)
        Place(Me.txtMediaPath, "txtMediaPath", Me.GroupBox4, Nothing, 190, 30, 640, 23)
        Place(Me.btnMediaPathSetting, "btnMediaPathSetting", Me.GroupBox4, "瀏覽...", 840, 28, 90, 27)
        PlaceLabel(Me.Label114, "Label114", Me.GroupBox4, "解密後存放路徑", 15, 65, 150)
        Place(Me.PictureBox29, "PictureBox29", Me.GroupBox4, Nothing, 168, 67, 18, 18)
        Place(Me.txtDecPath, "txtDecPath", Me.GroupBox4, Nothing, 190, 65, 640, 23)
        Place(Me.btnDecPathSetting, "btnDecPathSetting", Me.GroupBox4, "瀏覽...", 840, 63, 90, 27)
        Place(Me.btnDec, "btnDec", Me.GroupBox4, "開始解密", 190, 102, 140, 32)

        '---------------------------------------------------------------- content panels (stacked)
        For Each pnl As Panel In New Panel() {Me.pnlSubMenu1_1Content, Me.pnlSubMenu1_2Content, Me.pnlSubMenu1_3Content,
                                              Me.pnlSubMenu2_0Content, Me.pnlSubMenu2_1Content, Me.pnlSubMenu2_3Content, Me.pnlSubMenu2_6Content,
                                              Me.pnlSubMenu3_1Content, Me.pnlSubMenu3_2Content, Me.pnlSubMenu3_3Content, Me.pnlSubMenu3_4Content}
            pnl.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            pnl.Visible = False
        Next

        '== 1-1 check packaged XML and browse the result
        Place(Me.pnlSubMenu1_1Content, "pnlSubMenu1_1Content", Me, Nothing, 200, 64, 1080, 736)
        Me.pnlSubMenu1_1Content.Visible = True
        Place(Me.GroupBox1, "GroupBox1", Me.pnlSubMenu1_1Content, "電子封裝檔檢測", 5, 3, 760, 62)
        Place(Me.rbtOpenFile, "rbtOpenFile", Me.GroupBox1, "單一檔案", 10, 24, 90, 24)
        Place(Me.rbtOpenDirectory, "rbtOpenDirectory", Me.GroupBox1, "資料夾", 100, 24, 75, 24)
        PlaceLabel(Me.Label15, "Label15", Me.GroupBox1, "檢測路徑", 178, 24, 65)
        Place(Me.PictureBox23, "PictureBox23", Me.GroupBox1, Nothing, 243, 27, 18, 18)
        Place(Me.txtCheckXMLPath, "txtCheckXMLPath", Me.GroupBox1, Nothing, 263, 24, 300, 23)
        Place(Me.btnOpenCheckXMLFile, "btnOpenCheckXMLFile", Me.GroupBox1, "瀏覽...", 568, 22, 80, 27)
        Place(Me.btnCheckXML, "btnCheckXML", Me.GroupBox1, "開始檢測", 652, 22, 100, 27)
        Place(Me.GroupBox2, "GroupBox2", Me.pnlSubMenu1_1Content, "說明", 770, 3, 305, 62)
        Me.GroupBox2.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Place(Me.PictureBox26, "PictureBox26", Me.GroupBox2, Nothing, 8, 26, 18, 18)
        Place(Me.Label17, "Label17", Me.GroupBox2, "檢測完成後，點選左側清單檢視各項檢測結果", 30, 18, 268, 38)

        Place(Me.SplitContainer1, "SplitContainer1", Me.pnlSubMenu1_1Content, Nothing, 5, 70, 1070, 662)
        Me.SplitContainer1.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Me.SplitContainer1.SplitterDistance = 300
        Place(Me.treeSplitPanel, "treeSplitPanel", Me.SplitContainer1.Panel1, Nothing, 0, 0, 300, 662)
        Me.treeSplitPanel.Dock = DockStyle.Fill
        Me.treeSplitPanel.Orientation = Orientation.Horizontal
        Me.treeSplitPanel.SplitterDistance = 400
        Place(Me.treeViewFiles, "treeViewFiles", Me.treeSplitPanel.Panel1, Nothing, 0, 0, 300, 400)
        Me.treeViewFiles.Dock = DockStyle.Fill
        Me.treeViewFiles.HideSelection = False
        Me.treeViewFiles.ImageList = Me.imageList1
        Me.treeViewFiles.ImageIndex = 4
        Me.treeViewFiles.SelectedImageIndex = 4
        Place(Me.treeViewSignSteps, "treeViewSignSteps", Me.treeSplitPanel.Panel2, Nothing, 0, 0, 300, 258)
        Me.treeViewSignSteps.Dock = DockStyle.Fill
        Me.treeViewSignSteps.HideSelection = False
        Me.treeViewSignSteps.ImageList = Me.imageList1
        Me.treeViewSignSteps.ImageIndex = 4
        Me.treeViewSignSteps.SelectedImageIndex = 4

        ' Result panels on the right, one shown at a time: validation result, page viewer, DI as
        ' PDF, comments.
        Place(Me.panelValidateResult, "panelValidateResult", Me.SplitContainer1.Panel2, Nothing, 0, 0, 766, 662)
        Me.panelValidateResult.Dock = DockStyle.Fill
        Place(Me.panelErrDocument, "panelErrDocument", Me.panelValidateResult, Nothing, 0, 0, 766, 662)
        Me.panelErrDocument.Dock = DockStyle.Fill
        Me.panelErrDocument.Visible = False
        Place(Me.webBrowser1, "webBrowser1", Me.panelErrDocument, Nothing, 0, 30, 766, 632)
        Me.webBrowser1.Dock = DockStyle.Fill
        Place(Me.labelErrDocument, "labelErrDocument", Me.panelErrDocument, "", 0, 0, 766, 30)
        Me.labelErrDocument.Dock = DockStyle.Top
        Me.labelErrDocument.ForeColor = System.Drawing.Color.Red
        Me.labelErrDocument.Font = menuFont
        Me.labelErrDocument.TextAlign = System.Drawing.ContentAlignment.MiddleLeft

        Place(Me.tabControlValidateResult, "tabControlValidateResult", Me.panelValidateResult, Nothing, 0, 0, 766, 662)
        Me.tabControlValidateResult.Dock = DockStyle.Fill
        Me.tabControlValidateResult.ImageList = Me.imageList1
        ResultPage(Me.tabPageDTD, "tabPageDTD", "DTD檢測")
        ResultPage(Me.tabPageData, "tabPageData", "資料檢測")
        ResultPage(Me.tabPageExtFile, "tabPageExtFile", "外部檔案檢測")
        ResultPage(Me.tabPageCert, "tabPageCert", "憑證檢測")
        ResultPage(Me.tabPageSignature, "tabPageSignature", "簽章檢測")
        ResultPage(Me.tabPageDI, "tabPageDI", "DI檢測")
        ResultPage(Me.tabPageOther, "tabPageOther", "其他")
        ResultPage(Me.tabPageFileName, "tabPageFileName", "檔名檢測")

        PlaceLabel(Me.labelDTDErrorCount, "labelDTDErrorCount", Me.tabPageDTD, "", 6, 6, 420)
        Place(Me.buttonDTDPreErr, "buttonDTDPreErr", Me.tabPageDTD, "上一個錯誤", 530, 4, 105, 27)
        Place(Me.buttonDTDNextErr, "buttonDTDNextErr", Me.tabPageDTD, "下一個錯誤", 642, 4, 105, 27)
        Me.buttonDTDPreErr.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Me.buttonDTDNextErr.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Place(Me.labelDTDErrorDetail, "labelDTDErrorDetail", Me.tabPageDTD, "", 6, 35, 742, 44)
        Me.labelDTDErrorDetail.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Place(Me.richTextBox1, "richTextBox1", Me.tabPageDTD, "", 6, 84, 742, 544)
        Me.richTextBox1.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Me.richTextBox1.ReadOnly = True
        Me.richTextBox1.BackColor = System.Drawing.SystemColors.Window

        ResultArea(Me.panelData, "panelData", Me.tabPageData, 6)
        Place(Me.labelExtFileHashStatus, "labelExtFileHashStatus", Me.tabPageExtFile, "", 6, 6, 742, 150)
        Place(Me.labelExtFileExistStatus, "labelExtFileExistStatus", Me.tabPageExtFile, "", 6, 162, 742, 150)
        Place(Me.labelExtFileFormatStatus, "labelExtFileFormatStatus", Me.tabPageExtFile, "", 6, 318, 742, 150)
        Place(Me.labelExtFileDesStatus, "labelExtFileDesStatus", Me.tabPageExtFile, "", 6, 474, 742, 150)
        For Each lbl As Label In New Label() {Me.labelExtFileHashStatus, Me.labelExtFileExistStatus, Me.labelExtFileFormatStatus, Me.labelExtFileDesStatus}
            lbl.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Next
        Me.tabPageExtFile.AutoScroll = True
        Place(Me.labelCertHint, "labelCertHint", Me.tabPageCert, "點選憑證圖示可開啟該憑證", 6, 4, 742, 22)
        Place(Me.Label110, "Label110", Me.tabPageCert, "綠色：憑證無誤；紅色：憑證有誤；橘色：自訂信任白名單或臨時憑證已補簽", 6, 26, 742, 22)
        Me.labelCertHint.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Me.Label110.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        ResultArea(Me.panelCert, "panelCert", Me.tabPageCert, 52)
        ResultArea(Me.panelSignature, "panelSignature", Me.tabPageSignature, 6)
        ResultArea(Me.panelDiErr, "panelDiErr", Me.tabPageDI, 6)
        ResultArea(Me.panelFileNameErr, "panelFileNameErr", Me.tabPageFileName, 6)

        ' Page viewer: paging and zoom bar above the page.
        Place(Me.panelViewer, "panelViewer", Me.SplitContainer1.Panel2, Nothing, 0, 0, 766, 662)
        Me.panelViewer.Dock = DockStyle.Fill
        Me.panelViewer.Visible = False
        Place(Me.picViewer, "picViewer", Me.panelViewer, Nothing, 0, 36, 766, 626)
        Me.picViewer.Dock = DockStyle.Fill
        Place(Me.Panel2, "Panel2", Me.panelViewer, Nothing, 0, 0, 766, 36)
        Me.Panel2.Dock = DockStyle.Top
        Place(Me.panelImageControl, "panelImageControl", Me.Panel2, Nothing, 0, 0, 556, 36)
        Me.panelImageControl.Dock = DockStyle.Fill
        Place(Me.buttonPrevPage, "buttonPrevPage", Me.panelImageControl, "上一頁", 4, 4, 80, 27)
        Place(Me.buttonNextPage, "buttonNextPage", Me.panelImageControl, "下一頁", 88, 4, 80, 27)
        Place(Me.buttonPageFit, "buttonPageFit", Me.panelImageControl, "整頁", 172, 4, 80, 27)
        Place(Me.buttonPageHalf, "buttonPageHalf", Me.panelImageControl, "半頁", 256, 4, 80, 27)
        Place(Me.buttonFit, "buttonFit", Me.panelImageControl, "符合寬度", 340, 4, 90, 27)
        Place(Me.panelRatio, "panelRatio", Me.Panel2, Nothing, 556, 0, 210, 36)
        Me.panelRatio.Dock = DockStyle.Right
        PlaceLabel(Me.labelRatio, "labelRatio", Me.panelRatio, "縮放比例", 4, 6, 70)
        Place(Me.comboBoxRatio, "comboBoxRatio", Me.panelRatio, Nothing, 78, 6, 120, 23)
        Me.comboBoxRatio.DropDownStyle = ComboBoxStyle.DropDownList
        Me.comboBoxRatio.Items.AddRange(New Object() {"10%", "25%", "50%", "75%", "100%", "125%", "150%", "200%"})

        ' DI shown as PDF; the date format list makes the converter run again.
        Place(Me.PanelPDFView, "PanelPDFView", Me.SplitContainer1.Panel2, Nothing, 0, 0, 766, 662)
        Me.PanelPDFView.Dock = DockStyle.Fill
        Me.PanelPDFView.Visible = False
        Place(Me.PdfViewer1, "PdfViewer1", Me.PanelPDFView, Nothing, 0, 36, 766, 626)
        Me.PdfViewer1.Dock = DockStyle.Fill
        ' Viewer1, the Button1..5 bar and ComboBox1 are used by no code: created, kept hidden.
        Place(Me.Viewer1, "Viewer1", Me.PanelPDFView, Nothing, 0, 36, 766, 626)
        Me.Viewer1.Dock = DockStyle.Fill
        Me.Viewer1.Visible = False
        Place(Me.Panel9, "Panel9", Me.PanelPDFView, Nothing, 0, 36, 766, 36)
        Me.Panel9.Dock = DockStyle.Top
        Me.Panel9.Visible = False
        Place(Me.Button1, "Button1", Me.Panel9, "上一頁", 4, 4, 80, 27)
        Place(Me.Button2, "Button2", Me.Panel9, "下一頁", 88, 4, 80, 27)
        Place(Me.Button3, "Button3", Me.Panel9, "整頁", 172, 4, 80, 27)
        Place(Me.Button4, "Button4", Me.Panel9, "半頁", 256, 4, 80, 27)
        Place(Me.Button5, "Button5", Me.Panel9, "符合寬度", 340, 4, 90, 27)
        Place(Me.Panel8, "Panel8", Me.PanelPDFView, Nothing, 0, 0, 766, 36)
        Me.Panel8.Dock = DockStyle.Top
        PlaceLabel(Me.Label82, "Label82", Me.Panel8, "日期顯示格式", 4, 6, 100)
        Place(Me.CboDateSwitch, "CboDateSwitch", Me.Panel8, Nothing, 108, 6, 320, 23)
        Me.CboDateSwitch.DropDownStyle = ComboBoxStyle.DropDownList
        Me.CboDateSwitch.Items.AddRange(New Object() {"範例1：110/08/24 14:00:00", "範例2：11008241400", "範例3：110年08月24日 下午2時00分"})
        Place(Me.ComboBox1, "ComboBox1", Me.Panel8, Nothing, 440, 6, 120, 23)
        Me.ComboBox1.Visible = False

        Place(Me.PanelComments, "PanelComments", Me.SplitContainer1.Panel2, Nothing, 0, 0, 766, 662)
        Me.PanelComments.Dock = DockStyle.Fill
        Me.PanelComments.Visible = False
        Place(Me.DataGridView1, "DataGridView1", Me.PanelComments, Nothing, 0, 0, 766, 662)
        Me.DataGridView1.Dock = DockStyle.Fill
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False

        '== 1-2 check one DI / DM / CO document
        Place(Me.pnlSubMenu1_2Content, "pnlSubMenu1_2Content", Me, Nothing, 200, 64, 1080, 736)
        Place(Me.GroupBox11, "GroupBox11", Me.pnlSubMenu1_2Content, "文書檔案檢測", 5, 3, 1070, 62)
        Place(Me.RadioDI, "RadioDI", Me.GroupBox11, "文書本文檔(DI)", 10, 24, 140, 24)
        Place(Me.RadioDM_CO, "RadioDM_CO", Me.GroupBox11, "文書訊息檔(DM)/交換表單(CO)", 150, 24, 240, 24)
        PlaceLabel(Me.Label83, "Label83", Me.GroupBox11, "檢測檔案", 395, 24, 65)
        Place(Me.PictureBox2, "PictureBox2", Me.GroupBox11, Nothing, 460, 27, 18, 18)
        Place(Me.txtCheckDIPath, "txtCheckDIPath", Me.GroupBox11, Nothing, 480, 24, 390, 23)
        Place(Me.Button7, "Button7", Me.GroupBox11, "瀏覽...", 875, 22, 80, 27)
        Place(Me.Button6, "Button6", Me.GroupBox11, "開始檢測", 960, 22, 100, 27)
        Place(Me.SplitContainer2, "SplitContainer2", Me.pnlSubMenu1_2Content, Nothing, 5, 70, 1070, 662)
        Me.SplitContainer2.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Me.SplitContainer2.SplitterDistance = 520
        PlaceLabel(Me.labelDTDErrorCountDI, "labelDTDErrorCountDI", Me.SplitContainer2.Panel1, "", 6, 6, 290)
        Place(Me.buttonDTDPreErrDI, "buttonDTDPreErrDI", Me.SplitContainer2.Panel1, "上一個錯誤", 300, 4, 105, 27)
        Place(Me.buttonDTDNextErrDI, "buttonDTDNextErrDI", Me.SplitContainer2.Panel1, "下一個錯誤", 410, 4, 105, 27)
        Me.buttonDTDPreErrDI.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Me.buttonDTDNextErrDI.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Place(Me.labelDTDErrorDetailDI, "labelDTDErrorDetailDI", Me.SplitContainer2.Panel1, "", 6, 35, 508, 44)
        Me.labelDTDErrorDetailDI.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Place(Me.RichTextBox2, "RichTextBox2", Me.SplitContainer2.Panel1, "", 6, 84, 508, 572)
        Me.RichTextBox2.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Me.RichTextBox2.ReadOnly = True
        Me.RichTextBox2.BackColor = System.Drawing.SystemColors.Window
        Place(Me.PdfViewer2, "PdfViewer2", Me.SplitContainer2.Panel2, Nothing, 0, 0, 546, 662)
        Me.PdfViewer2.Dock = DockStyle.Fill
        Place(Me.CboDateSwitchDI, "CboDateSwitchDI", Me.SplitContainer2.Panel2, Nothing, 6, 6, 320, 23)
        Me.CboDateSwitchDI.DropDownStyle = ComboBoxStyle.DropDownList
        Me.CboDateSwitchDI.Items.AddRange(New Object() {"範例1：110/08/24 14:00:00", "範例2：11008241400", "範例3：110年08月24日 下午2時00分"})
        Me.CboDateSwitchDI.BringToFront()

        '== 1-6 / 3-6 settings
        Place(Me.pnlSubMenu1_3Content, "pnlSubMenu1_3Content", Me, Nothing, 200, 64, 1080, 736)
        Place(Me.GroupBox5, "GroupBox5", Me.pnlSubMenu1_3Content, "檢測設定", 10, 10, 1055, 210)
        PlaceLabel(Me.Label21, "Label21", Me.GroupBox5, "DTD路徑", 15, 28, 140)
        Place(Me.PictureBox28, "PictureBox28", Me.GroupBox5, Nothing, 158, 30, 18, 18)
        Place(Me.txtDTDPath, "txtDTDPath", Me.GroupBox5, Nothing, 180, 28, 660, 23)
        Place(Me.btnDTDPathSetting, "btnDTDPathSetting", Me.GroupBox5, "瀏覽...", 848, 26, 90, 27)
        PlaceLabel(Me.Label111, "Label111", Me.GroupBox5, "JAVA執行檔路徑", 15, 62, 140)
        Place(Me.PictureBox37, "PictureBox37", Me.GroupBox5, Nothing, 158, 64, 18, 18)
        Place(Me.txtJAVAPath, "txtJAVAPath", Me.GroupBox5, Nothing, 180, 62, 660, 23)
        Place(Me.btnJAVAPathSetting, "btnJAVAPathSetting", Me.GroupBox5, "瀏覽...", 848, 60, 90, 27)
        PlaceLabel(Me.Label113, "Label113", Me.GroupBox5, "CA信任白名單", 15, 96, 140)
        Place(Me.PictureBox39, "PictureBox39", Me.GroupBox5, Nothing, 158, 98, 18, 18)
        Place(Me.txtCAPath, "txtCAPath", Me.GroupBox5, Nothing, 180, 96, 660, 23)
        Place(Me.btnCAPathSetting, "btnCAPathSetting", Me.GroupBox5, "瀏覽...", 848, 94, 90, 27)
        Place(Me.btnRenewCA, "btnRenewCA", Me.GroupBox5, "更新白名單", 943, 94, 100, 27)
        PlaceLabel(Me.Label23, "Label23", Me.GroupBox5, "OCSP檢查憑證狀態", 15, 134, 140)
        Place(Me.PictureBox30, "PictureBox30", Me.GroupBox5, Nothing, 158, 136, 18, 18)
        Place(Me.rbtOCSP_True, "rbtOCSP_True", Me.GroupBox5, "是", 180, 134, 60, 23)
        Place(Me.rbtOCSP_False, "rbtOCSP_False", Me.GroupBox5, "否", 245, 134, 60, 23)
        PlaceLabel(Me.Label22, "Label22", Me.GroupBox5, "驗證簽章", 15, 168, 140)
        Place(Me.Panel3, "Panel3", Me.GroupBox5, Nothing, 175, 165, 200, 30)
        Place(Me.rbtCheckSignature_True, "rbtCheckSignature_True", Me.Panel3, "是", 5, 3, 60, 23)
        Place(Me.rbtCheckSignature_False, "rbtCheckSignature_False", Me.Panel3, "否", 70, 3, 60, 23)
        Place(Me.gbSignMethod, "gbSignMethod", Me.pnlSubMenu1_3Content, "封裝簽章與加密演算法", 10, 230, 1055, 100)
        PlaceLabel(Me.Label101, "Label101", Me.gbSignMethod, "簽章雜湊演算法", 15, 28, 140)
        Place(Me.PictureBox10, "PictureBox10", Me.gbSignMethod, Nothing, 158, 30, 18, 18)
        Place(Me.Panel12, "Panel12", Me.gbSignMethod, Nothing, 175, 25, 250, 30)
        Place(Me.rbSha1, "rbSha1", Me.Panel12, "SHA1", 5, 3, 80, 23)
        Place(Me.rbSha256, "rbSha256", Me.Panel12, "SHA256", 90, 3, 90, 23)
        PlaceLabel(Me.Label103, "Label103", Me.gbSignMethod, "加密雜湊演算法", 15, 62, 140)
        Place(Me.PictureBox18, "PictureBox18", Me.gbSignMethod, Nothing, 158, 64, 18, 18)
        Place(Me.Panel13, "Panel13", Me.gbSignMethod, Nothing, 175, 59, 250, 30)
        Place(Me.rbDESSha1, "rbDESSha1", Me.Panel13, "SHA1", 5, 3, 80, 23)
        Place(Me.rbDESSha256, "rbDESSha256", Me.Panel13, "SHA256", 90, 3, 90, 23)
        Place(Me.btnReturnDefault, "btnReturnDefault", Me.pnlSubMenu1_3Content, "回復預設值", 10, 345, 130, 32)
        Place(Me.btnSaveSettings, "btnSaveSettings", Me.pnlSubMenu1_3Content, "儲存設定", 150, 345, 130, 32)

        '== 2-0 list packages to appraise
        Place(Me.pnlSubMenu2_0Content, "pnlSubMenu2_0Content", Me, Nothing, 200, 64, 1080, 736)
        PlaceLabel(Me.Label108, "Label108", Me.pnlSubMenu2_0Content, "待鑑定電子封裝檔路徑", 10, 10, 180)
        Place(Me.txXMLPath, "txXMLPath", Me.pnlSubMenu2_0Content, Nothing, 195, 10, 600, 23)
        Place(Me.bnXMLPath, "bnXMLPath", Me.pnlSubMenu2_0Content, "瀏覽...", 800, 8, 80, 27)
        Place(Me.bnlist, "bnlist", Me.pnlSubMenu2_0Content, "列出封裝檔", 888, 8, 130, 27)
        PlaceLabel(Me.Label69, "Label69", Me.pnlSubMenu2_0Content, "清冊存放路徑", 10, 42, 180)
        Place(Me.txXMLPathList, "txXMLPathList", Me.pnlSubMenu2_0Content, Nothing, 195, 42, 600, 23)
        Place(Me.bnXMLPathList, "bnXMLPathList", Me.pnlSubMenu2_0Content, "瀏覽...", 800, 40, 80, 27)
        Place(Me.btnCreateXMLPathList, "btnCreateXMLPathList", Me.pnlSubMenu2_0Content, "產生清冊", 888, 40, 130, 27)
        PlaceLabel(Me.Label109, "Label109", Me.pnlSubMenu2_0Content, "封裝檔清單（勾選者列入清冊）", 10, 76, 600)
        Place(Me.dgvXMLPathList, "dgvXMLPathList", Me.pnlSubMenu2_0Content, Nothing, 10, 102, 1060, 626)
        Me.dgvXMLPathList.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Me.dgvXMLPathList.AllowUserToAddRows = False

        '== 2-1 import the list and run the appraisal
        Place(Me.pnlSubMenu2_1Content, "pnlSubMenu2_1Content", Me, Nothing, 200, 64, 1080, 736)
        PlaceLabel(Me.Label14, "Label14", Me.pnlSubMenu2_1Content, "鑑定批號", 10, 8, 120)
        Place(Me.txPlanNo, "txPlanNo", Me.pnlSubMenu2_1Content, Nothing, 235, 8, 200, 23)
        Me.txPlanNo.ReadOnly = True
        Place(Me.Panel15, "Panel15", Me.pnlSubMenu2_1Content, Nothing, 5, 36, 1070, 62)
        Place(Me.rbInPath, "rbInPath", Me.Panel15, "待鑑定電子檔案封裝檔路徑", 5, 3, 220, 24)
        Place(Me.txInPath, "txInPath", Me.Panel15, Nothing, 230, 3, 650, 23)
        Place(Me.btInPath, "btInPath", Me.Panel15, "瀏覽...", 885, 1, 80, 27)
        Place(Me.rbInXMLPath, "rbInXMLPath", Me.Panel15, "待鑑定電子封裝檔路徑清冊", 5, 33, 220, 24)
        Place(Me.txInXMLPath, "txInXMLPath", Me.Panel15, Nothing, 230, 33, 650, 23)
        Place(Me.btInXMLPath, "btInXMLPath", Me.Panel15, "瀏覽...", 885, 31, 80, 27)
        PlaceLabel(Me.Label20, "Label20", Me.pnlSubMenu2_1Content, "產出路徑", 10, 102, 200)
        Place(Me.txOutPath, "txOutPath", Me.pnlSubMenu2_1Content, Nothing, 235, 102, 650, 23)
        Place(Me.btOutPath, "btOutPath", Me.pnlSubMenu2_1Content, "瀏覽...", 890, 100, 80, 27)
        PlaceLabel(Me.Label24, "Label24", Me.pnlSubMenu2_1Content, "文件產生日期", 10, 134, 120)
        Place(Me.rbtAllDate, "rbtAllDate", Me.pnlSubMenu2_1Content, "全部", 135, 134, 65, 23)
        Place(Me.rbtLimitDate, "rbtLimitDate", Me.pnlSubMenu2_1Content, "限定範圍", 200, 134, 90, 23)
        Place(Me.txCrtDateS, "txCrtDateS", Me.pnlSubMenu2_1Content, Nothing, 292, 134, 90, 23)
        PlaceLabel(Me.Label66, "Label66", Me.pnlSubMenu2_1Content, "至", 386, 134, 25)
        Place(Me.txCrtDateE, "txCrtDateE", Me.pnlSubMenu2_1Content, Nothing, 412, 134, 90, 23)
        PlaceLabel(Me.lbPassword, "lbPassword", Me.pnlSubMenu2_1Content, "（民國年月日7碼，例：1100824）", 508, 134, 260)
        Place(Me.btnCreatePlanNo, "btnCreatePlanNo", Me.pnlSubMenu2_1Content, "執行技術鑑定", 890, 131, 150, 30)

        Place(Me.tabControl1, "tabControl1", Me.pnlSubMenu2_1Content, Nothing, 5, 168, 1070, 564)
        Me.tabControl1.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Place(Me.tabPage1, "tabPage1", Me.tabControl1, "鑑定環境", 4, 24, 1062, 536)
        Place(Me.tabPage2, "tabPage2", Me.tabControl1, "歷程紀錄", 4, 24, 1062, 536)
        Place(Me.TabPage3, "TabPage3", Me.tabControl1, "抽樣設定", 4, 24, 1062, 536)

        ' Application server
        Place(Me.GroupBox6, "GroupBox6", Me.tabPage1, "應用程式伺服機", 5, 5, 520, 330)
        EnvRow(Me.Label58, "Label58", "作業系統", Me.ddlAppOs, "ddlAppOs", Nothing, Nothing, Nothing, Me.GroupBox6, 0)
        EnvRow(Me.Label57, "Label57", "IIS版本", Me.ddlAppIis, "ddlAppIis", Nothing, Nothing, Nothing, Me.GroupBox6, 1)
        EnvRow(Me.Label56, "Label56", "NET版本", Me.ddlAppNet, "ddlAppNet", Nothing, Nothing, Nothing, Me.GroupBox6, 2)
        EnvRow(Me.Label59, "Label59", "CPU", Me.txAppCpu, "txAppCpu", Nothing, Nothing, Nothing, Me.GroupBox6, 3)
        EnvRow(Me.Label60, "Label60", "主記憶體", Me.txAppRam, "txAppRam", Nothing, Nothing, Nothing, Me.GroupBox6, 4)
        EnvRow(Me.Label55, "Label55", "資料硬碟", Me.txAppHd, "txAppHd", Nothing, Nothing, Nothing, Me.GroupBox6, 5)
        EnvRow(Me.Label54, "Label54", "資料硬碟總容量", Me.txAppHdTotal, "txAppHdTotal", Me.Label46, "Label46", "GB", Me.GroupBox6, 6)
        EnvRow(Me.Label53, "Label53", "資料硬碟已使用量", Me.txAppHdUsed, "txAppHdUsed", Me.Label47, "Label47", "GB", Me.GroupBox6, 7)
        EnvRow(Me.Label52, "Label52", "每月平均成長資料量", Me.txAppHdAvg, "txAppHdAvg", Me.Label48, "Label48", "GB/月", Me.GroupBox6, 8)
        EnvRow(Me.Label51, "Label51", "警戒容量比例", Me.txAppHdWarn, "txAppHdWarn", Me.Label49, "Label49", "%", Me.GroupBox6, 9)
        PlaceLabel(Me.Label50, "Label50", Me.GroupBox6, "下拉選單項目：", 10, 300, 150)
        Place(Me.LinkLabel1, "LinkLabel1", Me.GroupBox6, "維護下拉選單", 165, 304, 150, 20)
        ' Database server
        Place(Me.GroupBox3, "GroupBox3", Me.tabPage1, "資料庫伺服機", 535, 5, 520, 330)
        EnvRow(Me.Label43, "Label43", "作業系統", Me.ddlDbOs, "ddlDbOs", Nothing, Nothing, Nothing, Me.GroupBox3, 0)
        EnvRow(Me.Label41, "Label41", "資料庫", Me.ddlDbDataBase, "ddlDbDataBase", Nothing, Nothing, Nothing, Me.GroupBox3, 1)
        EnvRow(Me.Label44, "Label44", "CPU", Me.txDbCpu, "txDbCpu", Nothing, Nothing, Nothing, Me.GroupBox3, 2)
        EnvRow(Me.Label45, "Label45", "主記憶體", Me.txDbRam, "txDbRam", Nothing, Nothing, Nothing, Me.GroupBox3, 3)
        EnvRow(Me.Label39, "Label39", "資料硬碟", Me.txDbHd, "txDbHd", Nothing, Nothing, Nothing, Me.GroupBox3, 4)
        EnvRow(Me.Label37, "Label37", "資料硬碟總容量", Me.txDbHdTotal, "txDbHdTotal", Me.label36, "label36", "GB", Me.GroupBox3, 5)
        EnvRow(Me.Label31, "Label31", "資料硬碟已使用量", Me.txDbHdUsed, "txDbHdUsed", Me.Label25, "Label25", "GB", Me.GroupBox3, 6)
        EnvRow(Me.Label30, "Label30", "每月平均成長資料量", Me.txDbHdAvg, "txDbHdAvg", Me.label34, "label34", "GB/月", Me.GroupBox3, 7)
        EnvRow(Me.Label27, "Label27", "警戒容量比例", Me.txDbHdWarn, "txDbHdWarn", Me.label33, "label33", "%", Me.GroupBox3, 8)
        PlaceLabel(Me.Label26, "Label26", Me.GroupBox3, "下拉選單項目：", 10, 300, 150)
        Place(Me.LinkLabel2, "LinkLabel2", Me.GroupBox3, "維護下拉選單", 165, 304, 150, 20)
        ' Storage media
        Place(Me.GroupBox7, "GroupBox7", Me.tabPage1, "電子媒體", 5, 340, 1050, 188)
        PlaceLabel(Me.Label63, "Label63", Me.GroupBox7, "磁帶", 10, 18, 330)
        Place(Me.txTypeFormat, "txTypeFormat", Me.GroupBox7, Nothing, 10, 42, 330, 136)
        PlaceLabel(Me.Label62, "Label62", Me.GroupBox7, "光碟", 355, 18, 330)
        Place(Me.txCdromFormat, "txCdromFormat", Me.GroupBox7, Nothing, 355, 42, 330, 136)
        PlaceLabel(Me.Label61, "Label61", Me.GroupBox7, "磁碟", 700, 18, 340)
        Place(Me.txDiskFormat, "txDiskFormat", Me.GroupBox7, Nothing, 700, 42, 340, 136)
        For Each tb As TextBox In New TextBox() {Me.txTypeFormat, Me.txCdromFormat, Me.txDiskFormat}
            tb.Multiline = True
            tb.ScrollBars = ScrollBars.Vertical
        Next

        ' History of earlier runs
        PlaceLabel(Me.Label64, "Label64", Me.tabPage2, "項目", 10, 10, 45)
        Place(Me.cmbHistoryItem, "cmbHistoryItem", Me.tabPage2, Nothing, 55, 10, 190, 23)
        PlaceLabel(Me.Label71, "Label71", Me.tabPage2, "執行批號", 255, 10, 70)
        Place(Me.txtHistoryPlanNo, "txtHistoryPlanNo", Me.tabPage2, Nothing, 325, 10, 160, 23)
        PlaceLabel(Me.Label67, "Label67", Me.tabPage2, "執行日期", 495, 10, 70)
        Place(Me.txtHistoryDate, "txtHistoryDate", Me.tabPage2, Nothing, 565, 10, 100, 23)
        PlaceLabel(Me.Label65, "Label65", Me.tabPage2, "資料範圍", 675, 10, 70)
        Place(Me.txtHistoryRangeS, "txtHistoryRangeS", Me.tabPage2, Nothing, 745, 10, 100, 23)
        Place(Me.txtHistoryRangeE, "txtHistoryRangeE", Me.tabPage2, Nothing, 850, 10, 100, 23)
        PlaceLabel(Me.Label68, "Label68", Me.tabPage2, "線上簽核電子檔案數量", 10, 42, 170)
        Place(Me.txtHistoryOnLineAmount, "txtHistoryOnLineAmount", Me.tabPage2, Nothing, 180, 42, 100, 23)
        PlaceLabel(Me.Label70, "Label70", Me.tabPage2, "紙本掃瞄電子檔案數量", 295, 42, 170)
        Place(Me.txtHistoryPaperAmount, "txtHistoryPaperAmount", Me.tabPage2, Nothing, 465, 42, 100, 23)
        Place(Me.btnHistoryAdd, "btnHistoryAdd", Me.tabPage2, "新增", 590, 40, 80, 27)
        Place(Me.btnHistoryDelete, "btnHistoryDelete", Me.tabPage2, "刪除", 678, 40, 80, 27)
        Place(Me.btnHistorySave, "btnHistorySave", Me.tabPage2, "儲存", 766, 40, 80, 27)
        Place(Me.dg1, "dg1", Me.tabPage2, Nothing, 5, 76, 1050, 452)
        Me.dg1.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Me.dg1.CaptionVisible = False
        ' Sampling conditions read by the appraisal run and by manual sampling (shown with 2-3)
        ' Sampling conditions read by the appraisal run
        Place(Me.GroupBox8, "GroupBox8", Me.pnlSubMenu2_3Content, "抽樣條件", 10, 50, 700, 205)
        PlaceLabel(Me.Label88, "Label88", Me.GroupBox8, "年度範圍", 10, 25, 90)
        Place(Me.txYearS1, "txYearS1", Me.GroupBox8, Nothing, 105, 25, 80, 23)
        PlaceLabel(Me.Label89, "Label89", Me.GroupBox8, "至", 190, 25, 25)
        Place(Me.txYearE1, "txYearE1", Me.GroupBox8, Nothing, 215, 25, 80, 23)
        Place(Me.Panel11, "Panel11", Me.GroupBox8, Nothing, 10, 55, 680, 30)
        PlaceLabel(Me.Label94, "Label94", Me.Panel11, "檔案類型", 0, 3, 90)
        Place(Me.rbType11, "rbType11", Me.Panel11, "電子檔案", 95, 3, 110, 23)
        Place(Me.rbType22, "rbType22", Me.Panel11, "掃描影像檔", 210, 3, 120, 23)
        Place(Me.rbType33, "rbType33", Me.Panel11, "全部", 335, 3, 80, 23)
        Place(Me.Panel7, "Panel7", Me.GroupBox8, Nothing, 10, 88, 680, 30)
        PlaceLabel(Me.Label90, "Label90", Me.Panel7, "抽樣方式", 0, 3, 90)
        Place(Me.rbAll1, "rbAll1", Me.Panel7, "全部一起抽樣", 95, 3, 150, 23)
        Place(Me.rbGroup1, "rbGroup1", Me.Panel7, "依年度分組抽樣", 250, 3, 160, 23)
        Place(Me.Panel10, "Panel10", Me.GroupBox8, Nothing, 10, 121, 680, 62)
        PlaceLabel(Me.Label93, "Label93", Me.Panel10, "抽樣數量", 0, 3, 90)
        Place(Me.rbRtype11, "rbRtype11", Me.Panel10, "筆數", 95, 3, 75, 23)
        Place(Me.txNum1, "txNum1", Me.Panel10, "5", 175, 3, 70, 23)
        PlaceLabel(Me.Label92, "Label92", Me.Panel10, "筆", 250, 3, 30)
        Place(Me.rbRtype22, "rbRtype22", Me.Panel10, "百分比", 95, 34, 75, 23)
        Place(Me.txPercent1, "txPercent1", Me.Panel10, Nothing, 175, 34, 70, 23)
        PlaceLabel(Me.Label91, "Label91", Me.Panel10, "%", 250, 34, 30)
        ' Button8 has no handler: created, kept hidden.
        Place(Me.Button8, "Button8", Me.GroupBox8, "確定", 600, 170, 90, 27)
        Me.Button8.Visible = False

        '== 2-3 sampling
        Place(Me.pnlSubMenu2_3Content, "pnlSubMenu2_3Content", Me, Nothing, 200, 64, 1080, 736)
        Place(Me.btnSampling, "btnSampling", Me.pnlSubMenu2_3Content, "開始抽樣", 10, 10, 120, 30)
        Place(Me.btnViewDigitContent, "btnViewDigitContent", Me.pnlSubMenu2_3Content, "檢視數位內容", 140, 10, 140, 30)
        Me.btnViewDigitContent.Enabled = False
        Place(Me.dgSample, "dgSample", Me.pnlSubMenu2_3Content, Nothing, 10, 260, 1060, 470)
        Me.dgSample.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Me.dgSample.CaptionVisible = False
        Me.dgSample.ReadOnly = True
        ' A second set of sampling conditions that no code reads (both read the conditions above):
        ' created, kept hidden.
        PlaceLabel(Me.Label77, "Label77", Me.pnlSubMenu2_3Content, "年度範圍", 300, 12, 70)
        Place(Me.txYearS, "txYearS", Me.pnlSubMenu2_3Content, Nothing, 370, 12, 60, 23)
        PlaceLabel(Me.Label18, "Label18", Me.pnlSubMenu2_3Content, "至", 432, 12, 20)
        Place(Me.txYearE, "txYearE", Me.pnlSubMenu2_3Content, Nothing, 452, 12, 60, 23)
        Place(Me.Panel1, "Panel1", Me.pnlSubMenu2_3Content, Nothing, 520, 10, 180, 30)
        PlaceLabel(Me.Label76, "Label76", Me.Panel1, "類型", 0, 3, 35)
        Place(Me.rbType1, "rbType1", Me.Panel1, "電子", 35, 3, 45, 23)
        Place(Me.rbType2, "rbType2", Me.Panel1, "影像", 80, 3, 45, 23)
        Place(Me.rbType3, "rbType3", Me.Panel1, "全部", 125, 3, 50, 23)
        Place(Me.Panel5, "Panel5", Me.pnlSubMenu2_3Content, Nothing, 700, 10, 150, 30)
        PlaceLabel(Me.Label78, "Label78", Me.Panel5, "方式", 0, 3, 35)
        Place(Me.rbAll, "rbAll", Me.Panel5, "全部", 35, 3, 50, 23)
        Place(Me.rbGroup, "rbGroup", Me.Panel5, "分年", 88, 3, 55, 23)
        Place(Me.Panel6, "Panel6", Me.pnlSubMenu2_3Content, Nothing, 850, 10, 225, 30)
        PlaceLabel(Me.Label81, "Label81", Me.Panel6, "數量", 0, 3, 35)
        Place(Me.rbRtype1, "rbRtype1", Me.Panel6, "筆", 35, 3, 40, 23)
        Place(Me.txNum, "txNum", Me.Panel6, Nothing, 75, 3, 35, 23)
        PlaceLabel(Me.Label80, "Label80", Me.Panel6, "筆", 110, 3, 15)
        Place(Me.rbRtype2, "rbRtype2", Me.Panel6, "%", 128, 3, 40, 23)
        Place(Me.txPercent, "txPercent", Me.Panel6, Nothing, 168, 3, 35, 23)
        PlaceLabel(Me.Label79, "Label79", Me.Panel6, "%", 205, 3, 18)
        For Each c As Control In New Control() {Me.Label77, Me.txYearS, Me.Label18, Me.txYearE, Me.Panel1, Me.Panel5, Me.Panel6}
            c.Visible = False
        Next

        '== 2-6 query earlier runs and report again
        Place(Me.pnlSubMenu2_6Content, "pnlSubMenu2_6Content", Me, Nothing, 200, 64, 1080, 736)
        Place(Me.GroupBox12, "GroupBox12", Me.pnlSubMenu2_6Content, "查詢條件", 10, 5, 1060, 95)
        Place(Me.rbQueryDate, "rbQueryDate", Me.GroupBox12, "依執行日期", 10, 25, 110, 23)
        Place(Me.dtQueryDate, "dtQueryDate", Me.GroupBox12, Nothing, 125, 25, 150, 23)
        PlaceLabel(Me.Label96, "Label96", Me.GroupBox12, "至", 280, 25, 25)
        Place(Me.dtQueryDateE, "dtQueryDateE", Me.GroupBox12, Nothing, 310, 25, 150, 23)
        Me.dtQueryDate.Format = DateTimePickerFormat.Short
        Me.dtQueryDateE.Format = DateTimePickerFormat.Short
        Place(Me.rbQueryPlanNo, "rbQueryPlanNo", Me.GroupBox12, "依執行批號", 10, 58, 110, 23)
        Place(Me.txtQueryPlanNo, "txtQueryPlanNo", Me.GroupBox12, Nothing, 125, 58, 200, 23)
        Place(Me.btnHistoryQuery, "btnHistoryQuery", Me.GroupBox12, "查詢", 480, 23, 90, 28)
        ' TextBox5 / TextBox6 and their labels are read by no code (the query takes the amounts
        ' from the 歷程紀錄 tab): created, kept hidden.
        PlaceLabel(Me.Label97, "Label97", Me.GroupBox12, "線上簽核電子檔案數量", 600, 25, 170)
        Place(Me.TextBox5, "TextBox5", Me.GroupBox12, Nothing, 775, 25, 90, 23)
        PlaceLabel(Me.Label98, "Label98", Me.GroupBox12, "紙本掃瞄電子檔案數量", 600, 58, 170)
        Place(Me.TextBox6, "TextBox6", Me.GroupBox12, Nothing, 775, 58, 90, 23)
        For Each c As Control In New Control() {Me.Label97, Me.TextBox5, Me.Label98, Me.TextBox6}
            c.Visible = False
        Next
        PlaceLabel(Me.Label99, "Label99", Me.pnlSubMenu2_6Content, "查詢結果（勾選要納入報告的批號）", 10, 106, 600)
        Place(Me.dg2, "dg2", Me.pnlSubMenu2_6Content, Nothing, 10, 132, 1060, 510)
        Me.dg2.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Me.dg2.CaptionVisible = False
        PlaceLabel(Me.Label95, "Label95", Me.pnlSubMenu2_6Content, "技術鑑定報告產生路徑", 10, 652, 170)
        Place(Me.txQueryOutPath, "txQueryOutPath", Me.pnlSubMenu2_6Content, Nothing, 185, 652, 600, 23)
        Place(Me.bnQueryOutPath, "bnQueryOutPath", Me.pnlSubMenu2_6Content, "瀏覽...", 790, 650, 80, 27)
        Place(Me.bnQueryReport, "bnQueryReport", Me.pnlSubMenu2_6Content, "產生鑑定報告", 878, 648, 140, 30)
        PlaceLabel(Me.Label100, "Label100", Me.pnlSubMenu2_6Content, "先查詢並勾選批號，再按「產生鑑定報告」", 10, 686, 600)
        For Each c As Control In New Control() {Me.Label95, Me.txQueryOutPath, Me.bnQueryOutPath, Me.bnQueryReport, Me.Label100}
            c.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        Next

        '== 3-1 packaging
        Place(Me.pnlSubMenu3_1Content, "pnlSubMenu3_1Content", Me, Nothing, 200, 64, 1080, 736)
        Place(Me.GrpBox系統參數, "GrpBox系統參數", Me.pnlSubMenu3_1Content, "系統參數", 5, 3, 1070, 245)
        PlaceLabel(Me.Label1, "Label1", Me.GrpBox系統參數, "檔案移出機關代碼", 10, 22, 125)
        Place(Me.PictureBox11, "PictureBox11", Me.GrpBox系統參數, Nothing, 137, 24, 18, 18)
        Place(Me.txtOrgNo, "txtOrgNo", Me.GrpBox系統參數, Nothing, 158, 22, 150, 23)
        PlaceLabel(Me.Label72, "Label72", Me.GrpBox系統參數, "檔案移出機關名稱", 325, 22, 125)
        Place(Me.txtOrgName, "txtOrgName", Me.GrpBox系統參數, Nothing, 452, 22, 300, 23)
        PlaceLabel(Me.Label2, "Label2", Me.GrpBox系統參數, "儲存媒體容量大小", 770, 22, 125)
        Place(Me.txtVolumeSize, "txtVolumeSize", Me.GrpBox系統參數, Nothing, 897, 22, 100, 23)
        PlaceLabel(Me.Label4, "Label4", Me.GrpBox系統參數, "MB", 1002, 22, 40)
        PlaceLabel(Me.Label104, "Label104", Me.GrpBox系統參數, "檔案移入機關代碼", 10, 52, 125)
        Place(Me.txtDOrgNo, "txtDOrgNo", Me.GrpBox系統參數, Nothing, 158, 52, 150, 23)
        PlaceLabel(Me.Label5, "Label5", Me.GrpBox系統參數, "檔案移入機關名稱", 325, 52, 125)
        Place(Me.txtDOrgName, "txtDOrgName", Me.GrpBox系統參數, Nothing, 452, 52, 300, 23)
        Place(Me.GroupBox9, "GroupBox9", Me.GrpBox系統參數, "原生檔案類型", 10, 80, 300, 50)
        Place(Me.rbPaperFile, "rbPaperFile", Me.GroupBox9, "紙本檔案", 10, 20, 100, 23)
        Place(Me.rbElectricFile, "rbElectricFile", Me.GroupBox9, "電子檔案", 120, 20, 100, 23)
        Place(Me.chkProcessFileCountInconsistent, "chkProcessFileCountInconsistent", Me.GrpBox系統參數, "影像檔數量不一致時，仍一併進行封裝", 325, 100, 420, 23)
        Place(Me.GroupBox10, "GroupBox10", Me.GrpBox系統參數, "檔案詮釋資料與影像檔對應規則", 10, 135, 1050, 55)
        Place(Me.rbtDocNo, "rbtDocNo", Me.GroupBox10, "收文號或發文號", 10, 22, 140, 23)
        Place(Me.rbtFileNo, "rbtFileNo", Me.GroupBox10, "依檔案", 155, 22, 90, 23)
        Place(Me.rbtUserDefined, "rbtUserDefined", Me.GroupBox10, "使用者自建對照表", 250, 22, 150, 23)
        Place(Me.txtUserDefinedPath, "txtUserDefinedPath", Me.GroupBox10, Nothing, 405, 22, 380, 23)
        Place(Me.btnUserDefinedPath, "btnUserDefinedPath", Me.GroupBox10, "瀏覽...", 790, 20, 80, 27)
        PlaceLabel(Me.Label105, "Label105", Me.GroupBox10, "（收文號,影像檔路徑）", 875, 22, 170)
        Place(Me.Panel14, "Panel14", Me.GrpBox系統參數, Nothing, 10, 200, 1050, 34)
        PlaceLabel(Me.Label102, "Label102", Me.Panel14, "是否加密", 0, 5, 70)
        Place(Me.rbDesYes, "rbDesYes", Me.Panel14, "是", 75, 5, 50, 23)
        Place(Me.rbDesNo, "rbDesNo", Me.Panel14, "否", 130, 5, 50, 23)
        PlaceLabel(Me.Label106, "Label106", Me.Panel14, "機關憑證公鑰(CER檔)路徑", 195, 5, 185)
        Place(Me.txtCert, "txtCert", Me.Panel14, Nothing, 385, 5, 400, 23)
        Place(Me.btnCertPath, "btnCertPath", Me.Panel14, "瀏覽...", 790, 3, 80, 27)
        Place(Me.lbGCALink, "lbGCALink", Me.Panel14, "GCA憑證查詢", 880, 8, 150, 20)

        Place(Me.GrpBox執行封裝, "GrpBox執行封裝", Me.pnlSubMenu3_1Content, "執行封裝", 5, 253, 1070, 330)
        PlaceLabel(Me.Label11, "Label11", Me.GrpBox執行封裝, "詮釋資料檔案型式", 10, 22, 130)
        Place(Me.pnlMetaDataFileFormat, "pnlMetaDataFileFormat", Me.GrpBox執行封裝, Nothing, 158, 18, 200, 30)
        Place(Me.rbtXML, "rbtXML", Me.pnlMetaDataFileFormat, "XML", 2, 4, 70, 23)
        Place(Me.rbtCSV, "rbtCSV", Me.pnlMetaDataFileFormat, "CSV", 80, 4, 70, 23)
        PlaceLabel(Me.Label6, "Label6", Me.GrpBox執行封裝, "詮釋資料格式", 10, 52, 125)
        Place(Me.PictureBox12, "PictureBox12", Me.GrpBox執行封裝, Nothing, 137, 54, 18, 18)
        Place(Me.rbtAtt7_Separate, "rbtAtt7_Separate", Me.GrpBox執行封裝, "檔案目錄彙送格式(案卷與案件分離)", 160, 52, 300, 23)
        Place(Me.rbtAtt7_in_1, "rbtAtt7_in_1", Me.GrpBox執行封裝, "檔案目錄彙送格式(案卷與案件整合)", 470, 52, 300, 23)
        Place(Me.rbtAtt3, "rbtAtt3", Me.GrpBox執行封裝, "檔案目錄傳輸格式表(附表三)", 160, 78, 300, 23)
        Place(Me.rbtAtt4, "rbtAtt4", Me.GrpBox執行封裝, "電子檔案詮釋資料(附件四)", 470, 78, 300, 23)
        PlaceLabel(Me.lblDefaultStartDate, "lblDefaultStartDate", Me.GrpBox執行封裝, "預設起始日期", 790, 52, 100)
        Place(Me.txtDefaultStartDate, "txtDefaultStartDate", Me.GrpBox執行封裝, Nothing, 895, 52, 120, 23)
        Me.lblDefaultStartDate.Visible = False
        Me.txtDefaultStartDate.Visible = False
        Place(Me.pnlMultiCSV, "pnlMultiCSV", Me.GrpBox執行封裝, Nothing, 10, 108, 1050, 62)
        PlaceLabel(Me.Label10, "Label10", Me.pnlMultiCSV, "詮釋資料路徑(案卷)", 0, 2, 170)
        Place(Me.PictureBox16, "PictureBox16", Me.pnlMultiCSV, Nothing, 172, 4, 18, 18)
        Place(Me.txtMetaDataCasePath, "txtMetaDataCasePath", Me.pnlMultiCSV, Nothing, 195, 2, 620, 23)
        Place(Me.btnMetaDataCasePath, "btnMetaDataCasePath", Me.pnlMultiCSV, "瀏覽...", 820, 0, 80, 27)
        PlaceLabel(Me.Label13, "Label13", Me.pnlMultiCSV, "詮釋資料路徑(案件)", 0, 33, 170)
        Place(Me.PictureBox19, "PictureBox19", Me.pnlMultiCSV, Nothing, 172, 35, 18, 18)
        Place(Me.txtMetaDataDocPath, "txtMetaDataDocPath", Me.pnlMultiCSV, Nothing, 195, 33, 620, 23)
        Place(Me.btnMetaDataDocPath, "btnMetaDataDocPath", Me.pnlMultiCSV, "瀏覽...", 820, 31, 80, 27)
        Place(Me.pnlOneCSV, "pnlOneCSV", Me.GrpBox執行封裝, Nothing, 10, 108, 1050, 62)
        Me.pnlOneCSV.Visible = False
        PlaceLabel(Me.Label7, "Label7", Me.pnlOneCSV, "詮釋資料路徑", 0, 2, 170)
        Place(Me.PictureBox13, "PictureBox13", Me.pnlOneCSV, Nothing, 172, 4, 18, 18)
        Place(Me.txtMetaDataAllinOnePath, "txtMetaDataAllinOnePath", Me.pnlOneCSV, Nothing, 195, 2, 620, 23)
        Place(Me.BtnMetaDataAllinOnePath, "BtnMetaDataAllinOnePath", Me.pnlOneCSV, "瀏覽...", 820, 0, 80, 27)
        Place(Me.pnlOutputPath, "pnlOutputPath", Me.GrpBox執行封裝, Nothing, 10, 175, 1050, 145)
        PlaceLabel(Me.Label8, "Label8", Me.pnlOutputPath, "待封裝電子檔案路徑", 0, 2, 170)
        Place(Me.PictureBox17, "PictureBox17", Me.pnlOutputPath, Nothing, 172, 4, 18, 18)
        Place(Me.txtDigitFilePath, "txtDigitFilePath", Me.pnlOutputPath, Nothing, 195, 2, 620, 23)
        Place(Me.btnDigitFilePath, "btnDigitFilePath", Me.pnlOutputPath, "瀏覽...", 820, 0, 80, 27)
        PlaceLabel(Me.Label9, "Label9", Me.pnlOutputPath, "電子檔案封裝檔產出路徑", 0, 33, 170)
        Place(Me.PictureBox15, "PictureBox15", Me.pnlOutputPath, Nothing, 172, 35, 18, 18)
        Place(Me.txtEnvelopOutputPath, "txtEnvelopOutputPath", Me.pnlOutputPath, Nothing, 195, 33, 620, 23)
        Place(Me.btnEnvelopOutputPath, "btnEnvelopOutputPath", Me.pnlOutputPath, "瀏覽...", 820, 31, 80, 27)
        PlaceLabel(Me.Label3, "Label3", Me.pnlOutputPath, "紀錄檔路徑", 0, 64, 170)
        Place(Me.PictureBox14, "PictureBox14", Me.pnlOutputPath, Nothing, 172, 66, 18, 18)
        Place(Me.txtLogPath, "txtLogPath", Me.pnlOutputPath, Nothing, 195, 64, 620, 23)
        Place(Me.btnLogPath, "btnLogPath", Me.pnlOutputPath, "瀏覽...", 820, 62, 80, 27)
        Place(Me.btnStartEnvelop, "btnStartEnvelop", Me.pnlOutputPath, "執行封裝", 195, 100, 140, 32)

        '== 3-2 batch notes
        Place(Me.pnlSubMenu3_2Content, "pnlSubMenu3_2Content", Me, Nothing, 200, 64, 1080, 736)
        Place(Me.GroupBox3_2, "GroupBox3_2", Me.pnlSubMenu3_2Content, "批次加入附註項", 10, 10, 1055, 520)
        Place(Me.lblAtt7SourcePath1, "lblAtt7SourcePath1", Me.GroupBox3_2, "步驟一：選擇來源檔案目錄", 15, 25, 400, 20)
        PlaceLabel(Me.lblAtt7SourcePath2, "lblAtt7SourcePath2", Me.GroupBox3_2, "來源檔案目錄", 15, 52, 110)
        Place(Me.PictureBox5, "PictureBox5", Me.GroupBox3_2, Nothing, 128, 54, 18, 18)
        Place(Me.txtAtt7SourcePath, "txtAtt7SourcePath", Me.GroupBox3_2, Nothing, 150, 52, 600, 23)
        Place(Me.btnNoteMetaDataCasePath, "btnNoteMetaDataCasePath", Me.GroupBox3_2, "瀏 覽", 758, 50, 80, 27)
        Place(Me.lblNoteContent, "lblNoteContent", Me.GroupBox3_2, "步驟二：填寫附註項內容", 15, 95, 400, 20)
        PlaceLabel(Me.Label87, "Label87", Me.GroupBox3_2, "附註項類別：", 15, 122, 110)
        Place(Me.CboNoteType, "CboNoteType", Me.GroupBox3_2, Nothing, 150, 122, 227, 23)
        Me.CboNoteType.DropDownStyle = ComboBoxStyle.DropDownList
        Me.CboNoteType.Items.AddRange(New Object() {"檔案徵集註", "典藏歷史註"})
        PlaceLabel(Me.Label86, "Label86", Me.GroupBox3_2, "附註項內容：", 15, 154, 110)
        Place(Me.txtNoteContent, "txtNoteContent", Me.GroupBox3_2, Nothing, 150, 154, 450, 23)
        PlaceLabel(Me.lblNoteExample, "lblNoteExample", Me.GroupBox3_2, "例─徵集數量：100", 610, 154, 200)
        Place(Me.BtnAddNote, "BtnAddNote", Me.GroupBox3_2, "新增", 820, 152, 80, 27)
        PlaceLabel(Me.Label85, "Label85", Me.GroupBox3_2, "附註項：", 15, 186, 110)
        PlaceLabel(Me.lblNoteNote, "lblNoteNote", Me.GroupBox3_2, "※選取列按鍵盤DEL鍵刪除", 150, 186, 300)
        Place(Me.dgvNotes, "dgvNotes", Me.GroupBox3_2, Nothing, 15, 212, 885, 180)
        Me.dgvNotes.AllowUserToAddRows = False
        Me.dgvNotes.ReadOnly = True
        Place(Me.lblAtt7SavePath1, "lblAtt7SavePath1", Me.GroupBox3_2, "步驟三：儲存修改後檔案目錄", 15, 405, 400, 20)
        PlaceLabel(Me.lblAtt7SavePath2, "lblAtt7SavePath2", Me.GroupBox3_2, "另存檔案目錄", 15, 432, 110)
        Place(Me.PictureBox4, "PictureBox4", Me.GroupBox3_2, Nothing, 128, 434, 18, 18)
        Place(Me.txtAtt7SavePath, "txtAtt7SavePath", Me.GroupBox3_2, Nothing, 150, 432, 600, 23)
        Place(Me.BtnAtt7SavePath, "BtnAtt7SavePath", Me.GroupBox3_2, "瀏 覽", 758, 430, 80, 27)
        Place(Me.BtnStartAddNote, "BtnStartAddNote", Me.GroupBox3_2, "加入附註項", 150, 472, 130, 32)

        '== 3-3 batch change of 分類號
        Place(Me.pnlSubMenu3_3Content, "pnlSubMenu3_3Content", Me, Nothing, 200, 64, 1080, 736)
        Place(Me.GroupBox3_3, "GroupBox3_3", Me.pnlSubMenu3_3Content, "批次修改分類號", 10, 10, 1055, 415)
        Place(Me.lblCat1, "lblCat1", Me.GroupBox3_3, "步驟一：選擇來源檔案目錄/分類表", 15, 25, 400, 20)
        PlaceLabel(Me.lblCat2, "lblCat2", Me.GroupBox3_3, "來源檔案目錄", 15, 52, 110)
        Place(Me.PictureBox9, "PictureBox9", Me.GroupBox3_3, Nothing, 128, 54, 18, 18)
        Place(Me.txtCatAtt7SourcePath, "txtCatAtt7SourcePath", Me.GroupBox3_3, Nothing, 150, 52, 600, 23)
        Place(Me.btnCatMetaDataCasePath, "btnCatMetaDataCasePath", Me.GroupBox3_3, "瀏 覽", 758, 50, 80, 27)
        PlaceLabel(Me.lblCat3, "lblCat3", Me.GroupBox3_3, "來源分類表", 15, 84, 110)
        Place(Me.PictureBox7, "PictureBox7", Me.GroupBox3_3, Nothing, 128, 86, 18, 18)
        Place(Me.txtCatAtt8SourcePath, "txtCatAtt8SourcePath", Me.GroupBox3_3, Nothing, 150, 84, 600, 23)
        Place(Me.btnCatAtt8SourcePath, "btnCatAtt8SourcePath", Me.GroupBox3_3, "瀏 覽", 758, 82, 80, 27)
        Place(Me.lblCat4, "lblCat4", Me.GroupBox3_3, "步驟二：修改分類號", 15, 124, 400, 20)
        PlaceLabel(Me.lblCat5, "lblCat5", Me.GroupBox3_3, "附加分類號位於", 15, 151, 120)
        Place(Me.CboCatFix, "CboCatFix", Me.GroupBox3_3, Nothing, 150, 151, 200, 23)
        Me.CboCatFix.Items.AddRange(New Object() {"原分類號前", "原分類號後"})
        PlaceLabel(Me.lblCat6, "lblCat6", Me.GroupBox3_3, "附加分類號內容", 15, 183, 120)
        Place(Me.TxtCatNoToAdd, "TxtCatNoToAdd", Me.GroupBox3_3, Nothing, 150, 183, 200, 23)
        PlaceLabel(Me.lblCat7, "lblCat7", Me.GroupBox3_3, "合併範例：", 15, 215, 120)
        PlaceLabel(Me.LblExample, "LblExample", Me.GroupBox3_3, "", 150, 215, 500)
        Place(Me.lblCat8, "lblCat8", Me.GroupBox3_3, "步驟三：儲存修改後檔案目錄/分類表", 15, 255, 400, 20)
        PlaceLabel(Me.lblCat9, "lblCat9", Me.GroupBox3_3, "另存檔案目錄", 15, 282, 110)
        Place(Me.PictureBox8, "PictureBox8", Me.GroupBox3_3, Nothing, 128, 284, 18, 18)
        Place(Me.txtCatAtt7SavePath, "txtCatAtt7SavePath", Me.GroupBox3_3, Nothing, 150, 282, 600, 23)
        Place(Me.btnCatAtt7SavePath, "btnCatAtt7SavePath", Me.GroupBox3_3, "瀏 覽", 758, 280, 80, 27)
        PlaceLabel(Me.lblCat10, "lblCat10", Me.GroupBox3_3, "另存分類表", 15, 314, 110)
        Place(Me.PictureBox6, "PictureBox6", Me.GroupBox3_3, Nothing, 128, 316, 18, 18)
        Place(Me.txtCatAtt8SavePath, "txtCatAtt8SavePath", Me.GroupBox3_3, Nothing, 150, 314, 600, 23)
        Place(Me.btnCatAtt8SavePath, "btnCatAtt8SavePath", Me.GroupBox3_3, "瀏 覽", 758, 312, 80, 27)
        Place(Me.btnCatChangeCatNo, "btnCatChangeCatNo", Me.GroupBox3_3, "修改分類號", 150, 360, 130, 32)

        '== 3-4 verify transfer packages in a folder
        Place(Me.pnlSubMenu3_4Content, "pnlSubMenu3_4Content", Me, Nothing, 200, 64, 1080, 736)
        Place(Me.GroupBox3_4, "GroupBox3_4", Me.pnlSubMenu3_4Content, "移轉(交)封裝檔檢測", 10, 10, 1055, 290)
        Place(Me.lblEnve1, "lblEnve1", Me.GroupBox3_4, "請選擇待檢測移轉(交)封裝檔所在路徑", 15, 25, 400, 20)
        Place(Me.TxtEnvePath, "TxtEnvePath", Me.GroupBox3_4, Nothing, 15, 52, 640, 23)
        Place(Me.BtnEnveSelectFolder, "BtnEnveSelectFolder", Me.GroupBox3_4, "瀏　　覽", 663, 50, 90, 27)
        Place(Me.BtnEnveStartCheck, "BtnEnveStartCheck", Me.GroupBox3_4, "開始檢測", 760, 50, 100, 27)
        Place(Me.BtnEnveStopCheck, "BtnEnveStopCheck", Me.GroupBox3_4, "停止檢測", 867, 50, 100, 27)
        Me.BtnEnveStopCheck.Enabled = False
        PlaceLabel(Me.lblEnve5, "lblEnve5", Me.GroupBox3_4, "檢測進度", 15, 88, 100)
        Place(Me.pBarEnve, "pBarEnve", Me.GroupBox3_4, Nothing, 120, 88, 740, 23)
        PlaceLabel(Me.lblEnveCheckDone, "lblEnveCheckDone", Me.GroupBox3_4, "檢測完成", 870, 88, 120)
        Me.lblEnveCheckDone.ForeColor = System.Drawing.Color.Blue
        Me.lblEnveCheckDone.Visible = False
        Place(Me.GroupBoxEnve, "GroupBoxEnve", Me.GroupBox3_4, "待檢測封裝檔詳細資訊", 15, 125, 1020, 130)
        PlaceLabel(Me.lblEnve2, "lblEnve2", Me.GroupBoxEnve, "待檢測移轉(交)封裝檔數量：", 15, 25, 220)
        PlaceLabel(Me.LblTransferEnvelopeCount, "LblTransferEnvelopeCount", Me.GroupBoxEnve, "", 240, 25, 600)
        PlaceLabel(Me.lblEnve3, "lblEnve3", Me.GroupBoxEnve, "待檢測媒體封裝檔數量：", 15, 57, 220)
        PlaceLabel(Me.LblMediaEnvelopeCount, "LblMediaEnvelopeCount", Me.GroupBoxEnve, "", 240, 57, 600)
        PlaceLabel(Me.lblEnve4, "lblEnve4", Me.GroupBoxEnve, "待檢測電子檔案封裝檔數量：", 15, 89, 220)
        PlaceLabel(Me.LblElectronicEnvelopeCount, "LblElectronicEnvelopeCount", Me.GroupBoxEnve, "", 240, 89, 600)

        For Each lbl As Label In New Label() {Me.lblAtt7SourcePath1, Me.lblNoteContent, Me.lblAtt7SavePath1, Me.lblCat1, Me.lblCat4, Me.lblCat8, Me.lblEnve1}
            lbl.Font = stepFont
        Next

        '---------------------------------------------------------------- progress panels
        ' panelMessage: shown over the window during long runs; EnvelopProcess finds labelMessage1
        ' in it by name. panelMessage1: the same for the decrypt tool.
        MessagePanel(Me.panelMessage, "panelMessage", Me.pictureBoxLogo2, "pictureBoxLogo2", Me.labelMessage1, "labelMessage1",
                     Me.labelMessage2, "labelMessage2", Me.lblCountLabel, "lblCountLabel", Me.lblCount, "lblCount",
                     Me.PbReport, "PbReport", Me.buttonBreak, "buttonBreak")
        MessagePanel(Me.panelMessage1, "panelMessage1", Me.pictureBoxLogo21, "pictureBoxLogo21", Me.labelMessage11, "labelMessage11",
                     Me.labelMessage21, "labelMessage21", Me.lblCountLabel1, "lblCountLabel1", Me.lblCount1, "lblCount1",
                     Me.PbReport1, "PbReport1", Me.buttonBreak1, "buttonBreak1")

        '---------------------------------------------------------------- starting choices
        Me.rbtOpenFile.Checked = True
        Me.RadioDI.Checked = True
        Me.rbSha256.Checked = True
        Me.rbDESSha256.Checked = True
        Me.rbInPath.Checked = True
        Me.rbtAllDate.Checked = True
        Me.rbType33.Checked = True
        Me.rbAll1.Checked = True
        Me.rbRtype11.Checked = True
        Me.rbQueryDate.Checked = True
        Me.rbtXML.Checked = True
        Me.rbtAtt7_Separate.Checked = True
        Me.rbElectricFile.Checked = True
        Me.rbtDocNo.Checked = True
        Me.chkProcessFileCountInconsistent.Checked = True
        Me.rbDesNo.Checked = True

        '---------------------------------------------------------------- form
        Me.Name = "frmDetailScreen"
        Me.Text = "電子封裝檔工具箱"
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    ''' <summary>
    ''' Names the control, sets its text (Nothing leaves it), its bounds, and adds it to parent.
    ''' </summary>
    Private Sub Place(ByVal c As Control, ByVal name As String, ByVal parent As Control, ByVal text As String,
                      ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer)
        ' Name is set explicitly because these controls are built in code, and any lookup by name,
        ' such as finding labelMessage1 inside panelMessage, depends on this value.
        c.Name = name
        ' Nothing keeps the control's default text, while "" clears it, so labels like
        ' labelErrDocument start blank.
        If text IsNot Nothing Then c.Text = text
        ' SetBounds is relative to the parent's client area, so (6, 35) inside tabPageDTD is
        ' measured from that tab page, not from the form.
        c.SetBounds(x, y, w, h)
        ' Anchor values set later in InitializeComponent measure their edge distances from the
        ' bounds given here.
        parent.Controls.Add(c)
    End Sub

    ''' <summary>
    ''' A one-line caption, vertically centred on a text box placed at the same y.
    ''' </summary>
    Private Sub PlaceLabel(ByVal l As Label, ByVal name As String, ByVal parent As Control, ByVal text As String,
                           ByVal x As Integer, ByVal y As Integer, ByVal w As Integer)
        ' The height is fixed at 23, the same as the text boxes, so MiddleLeft alignment centres
        ' the caption on an input placed at the same y.
        Place(l, name, parent, text, x, y, w, 23)
        l.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    End Sub

    ''' <summary>
    ''' One entry of a sub-menu column (index from the top), with a thin separator line below it.
    ''' </summary>
    Private Sub SubMenuItem(ByVal item As Label, ByVal name As String, ByVal parent As Panel, ByVal text As String, ByVal index As Integer,
                            ByVal separator As Label, ByVal separatorName As String, ByVal font As System.Drawing.Font)
        ' Entries are 46 pixels apart from y 15, e.g. index 0 at y 15, index 2 at y 107, index 6
        ' at y 291.
        Dim y As Integer = 15 + index * 46
        Place(item, name, parent, text, 10, y, 180, 36)
        item.Font = font
        item.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        item.Cursor = Cursors.Hand
        ' Entries given Nothing as separator, such as lblSubMenu1_6, get no line below them.
        If separator IsNot Nothing Then
            ' The 1-pixel line sits at y + 40, 4 pixels below the 36-pixel item and 6 above where
            ' the next item starts at y + 46.
            Place(separator, separatorName, parent, "", 10, y + 40, 180, 1)
            separator.BackColor = System.Drawing.Color.Silver
        End If
    End Sub

    ''' <summary>
    ''' A result tab page of tabControlValidateResult.
    ''' </summary>
    Private Sub ResultPage(ByVal page As TabPage, ByVal name As String, ByVal text As String)
        ' Each page starts with image 3, the grey dot drawn by MakeGlyph; this works because
        ' tabControlValidateResult.ImageList is set to imageList1 before the pages are added.
        Place(page, name, Me.tabControlValidateResult, text, 4, 26, 758, 632)
        page.ImageIndex = 3
    End Sub

    ''' <summary>
    ''' A scrolling panel that fills a result tab page from top on; the code adds the rows.
    ''' </summary>
    Private Sub ResultArea(ByVal area As Panel, ByVal name As String, ByVal page As TabPage, ByVal top As Integer)
        ' The height is 626 - top, so every area ends at y 626: top 52 for panelCert gives 574,
        ' top 6 gives 620.
        Place(area, name, page, Nothing, 6, top, 742, 626 - top)
        area.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        area.AutoScroll = True
    End Sub

    ''' <summary>
    ''' One row (index from the top) of a server group of the appraisal environment: caption,
    ''' input and an optional unit.
    ''' </summary>
    Private Sub EnvRow(ByVal caption As Label, ByVal captionName As String, ByVal captionText As String, ByVal input As Control, ByVal inputName As String,
                       ByVal unit As Label, ByVal unitName As String, ByVal unitText As String, ByVal box As GroupBox, ByVal index As Integer)
        ' Rows are 28 pixels apart from y 22, so row 9, the last in GroupBox6, lands at y 274,
        ' above the caption at y 300.
        Dim y As Integer = 22 + index * 28
        PlaceLabel(caption, captionName, box, captionText, 10, y, 150)
        Place(input, inputName, box, Nothing, 165, y, 250, 23)
        ' The caption spans x 10 to 160, the input x 165 to 415, and the unit starts at x 420.
        If unit IsNot Nothing Then PlaceLabel(unit, unitName, box, unitText, 420, y, 90)
    End Sub

    ''' <summary>
    ''' A progress panel centred over the window, hidden until a long run shows it. The count
    ''' caption and count, the progress bar and the break button are shown by the code as needed.
    ''' </summary>
    Private Sub MessagePanel(ByVal pnl As Panel, ByVal name As String, ByVal logo As PictureBox, ByVal logoName As String,
                             ByVal message1 As Label, ByVal message1Name As String, ByVal message2 As Label, ByVal message2Name As String,
                             ByVal countCaption As Label, ByVal countCaptionName As String, ByVal count As Label, ByVal countName As String,
                             ByVal bar As ProgressBar, ByVal barName As String, ByVal breakButton As Button, ByVal breakName As String)
        ' (360, 315) centres a 560 by 170 box in the 1280 by 800 client area: (1280 - 560) / 2 =
        ' 360 and (800 - 170) / 2 = 315.
        Place(pnl, name, Me, Nothing, 360, 315, 560, 170)
        pnl.BorderStyle = BorderStyle.FixedSingle
        pnl.BackColor = System.Drawing.Color.White
        ' The panel stays hidden until a run shows it, as VerifyDocValidation does by setting
        ' panelMessage.Visible.
        pnl.Visible = False
        Place(logo, logoName, pnl, Nothing, 10, 10, 48, 48)
        logo.SizeMode = PictureBoxSizeMode.Zoom
        Place(message1, message1Name, pnl, "處理中，請稍候...", 70, 10, 480, 40)
        Place(message2, message2Name, pnl, "", 70, 52, 480, 36)
        PlaceLabel(countCaption, countCaptionName, pnl, "已處理檔案數：", 70, 90, 110)
        PlaceLabel(count, countName, pnl, "0", 180, 90, 100)
        countCaption.Visible = False
        count.Visible = False
        Place(bar, barName, pnl, Nothing, 70, 125, 380, 22)
        bar.Visible = False
        Place(breakButton, breakName, pnl, "中斷", 460, 122, 90, 28)
        ' BringToFront moves the panel to the top of the form's z-order, above the content panels
        ' added earlier, so it covers them when shown.
        pnl.BringToFront()
    End Sub

    ''' <summary>
    ''' The small pictures of the image lists (the designer's image stream is not in the
    ''' repository): 0 passed (green tick), 1 failed (red cross), 2 folder, 3 not yet checked (grey
    ''' dot), 4 none, 5 paper page.
    ''' </summary>
    Private Shared Function MakeGlyph(ByVal kind As Integer, ByVal size As Integer) As System.Drawing.Bitmap
        ' A new bitmap starts fully transparent, so kind 4, which matches no case, comes back as a
        ' blank image.
        Dim bmp As New System.Drawing.Bitmap(size, size)
        ' Every coordinate is a fraction of s, so one shape scales between the 16-pixel and the
        ' 32-pixel list.
        Dim s As Single = size
        ' Using disposes only the Graphics; the bitmap itself is returned to the caller.
        Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
            Select Case kind
                Case 0
                    ' A pen width of s / 7 gives about 2.3 pixels at size 16 and about 4.6 at size
                    ' 32.
                    Using p As New System.Drawing.Pen(System.Drawing.Color.Green, s / 7)
                        g.DrawLines(p, New System.Drawing.PointF() {New System.Drawing.PointF(s * 0.18F, s * 0.55F), New System.Drawing.PointF(s * 0.42F, s * 0.8F), New System.Drawing.PointF(s * 0.85F, s * 0.22F)})
                    End Using
                Case 1
                    Using p As New System.Drawing.Pen(System.Drawing.Color.Red, s / 7)
                        g.DrawLine(p, s * 0.2F, s * 0.2F, s * 0.8F, s * 0.8F)
                        g.DrawLine(p, s * 0.8F, s * 0.2F, s * 0.2F, s * 0.8F)
                    End Using
                Case 2
                    g.FillRectangle(System.Drawing.Brushes.Goldenrod, s * 0.1F, s * 0.3F, s * 0.8F, s * 0.55F)
                    g.FillRectangle(System.Drawing.Brushes.Goldenrod, s * 0.1F, s * 0.2F, s * 0.35F, s * 0.15F)
                Case 3
                    g.FillEllipse(System.Drawing.Brushes.Silver, s * 0.25F, s * 0.25F, s * 0.5F, s * 0.5F)
                Case 5
                    g.FillRectangle(System.Drawing.Brushes.White, s * 0.2F, s * 0.1F, s * 0.6F, s * 0.8F)
                    g.DrawRectangle(System.Drawing.Pens.Gray, s * 0.2F, s * 0.1F, s * 0.6F, s * 0.8F)
            End Select
        End Using
        Return bmp
    End Function

End Class
