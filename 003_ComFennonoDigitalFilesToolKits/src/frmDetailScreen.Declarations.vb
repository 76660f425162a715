' Holds the working state of the detail form. That state covers the chosen card certificate and
' PIN, a connection string, two history tables, lists of documents, file numbers, descriptions and
' validity results, pass and fail counters, and the current verification state. The constructor
' only builds the designer controls. A single handler serves four metadata-format radio buttons.
' It maps the sender's name to a DTD format and hides the default start date. It then shows the
' multi-CSV panel for the separate format or the one-CSV panel for the other three.
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports System.Text.Encoding
Imports System.Security.Cryptography
Imports System.Security.Permissions
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.AccessControl
Imports System.IO.Path
Imports System.Data.SqlClient
Imports System.Math
Imports Com.Fennono.DigitalFilesToolKits.BO
Imports Com.Fennono.DigitalFilesToolKits.Entity
Imports Com.Fennono.DigitalFilesToolKits.DAO
Imports Viewer
Imports PDFView
Imports Com.Fennono.DigitalFilesToolKits.util

Imports System.Xml.Serialization

Partial Public Class frmDetailScreen
    Inherits System.Windows.Forms.Form

    Private WithEvents panelFileNameErr As System.Windows.Forms.Panel
    Private WithEvents Label110 As System.Windows.Forms.Label
    Private WithEvents panelDiErr As System.Windows.Forms.Panel

#Region " Declarations "
    ''' <summary>
    ''' The card certificate and PIN start as empty strings rather than Nothing.
    ''' </summary>
    Dim u_strCardCert As String = ""
    Dim u_strPinCode As String = ""

    Dim userName As String
    Dim constr As String
    Dim nStartY As Integer
    Dim nStartX As Integer

    Dim _currRatio As Integer = 25

    Dim _XMLFileCollection As New Com.Fennono.DigitalFilesToolKits.Entity.XMLFileCollection()

    Public Property Mode As Integer
    Private _toolTip As New ToolTip
    Private cutl As New CertUtil

    Private _break As Boolean = False

    Dim HistoryDT As New xsdHistory
    Dim QueryHistoryDT As New xsdHistory
#End Region

    Private ErrTrace As New ArrayList
    Private arrDocs As New ArrayList
    Private arrFileNos As New ArrayList
    Private arrFiles As New ArrayList
    Private arrItems As New ArrayList
    Private arrDescs As New ArrayList
    Private arrValidity As New ArrayList
    Private arrFileInfo As New ArrayList
    Private arrFileInfoList As New ArrayList
    Private arrFileYear As New ArrayList
    ''' <summary>
    ''' Running tallies of total, passed and failed items, all starting at zero.
    ''' </summary>
    Private nTotal As Integer = 0
    Private nPass As Integer = 0
    Private nNotPass As Integer = 0

    Private u_CalcInfo As New Collections.Specialized.ListDictionary
    Private u_CalcInfoF As New Collections.Specialized.ListDictionary
    Private u_arrYear As New ArrayList
    Private u_arrType1 As New ArrayList
    Private u_arrType2 As New ArrayList
    Private u_arrType3 As New ArrayList
    ''' <summary>
    ''' Starts at the enum member whose value is zero.
    ''' </summary>
    Private RunningState As EnumModule.VerifyState = 0
    Private _exs As New ArrayList
    Private arr6 As New ArrayList

    Private transferEnvelopes As New ArrayList
    Private mdtoolItem As MetaDataBO

    Private isFilePathOver As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The handler branches on the sender's Name, so a control renamed in the designer falls to
    ''' Case Else. The handler does not read Checked, so it runs for a button being cleared as well
    ''' as for one being checked.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtAtt3.CheckedChanged, rbtAtt4.CheckedChanged, rbtAtt7_in_1.CheckedChanged, rbtAtt7_Separate.CheckedChanged
        Select Case CType(sender, RadioButton).Name
            Case "rbtAtt4"
                DTDType = EnumModule.MetaDataDTDFormat.Att4
                lblDefaultStartDate.Visible = False
                txtDefaultStartDate.Visible = False
            Case "rbtAtt7_in_1"
                DTDType = EnumModule.MetaDataDTDFormat.Att7_in_1
                lblDefaultStartDate.Visible = False
                txtDefaultStartDate.Visible = False
            Case "rbtAtt3"
                DTDType = EnumModule.MetaDataDTDFormat.Att3
                lblDefaultStartDate.Visible = False
                txtDefaultStartDate.Visible = False
            ' This case exits early so that the shared panel toggle at the end does not hide the
            ' multi-CSV panel it just showed.
            Case "rbtAtt7_Separate"
                DTDType = EnumModule.MetaDataDTDFormat.Att7_Separate
                pnlMultiCSV.Visible = True
                pnlOneCSV.Visible = False
                lblDefaultStartDate.Visible = False
                txtDefaultStartDate.Visible = False
                Exit Sub
            ' An unrecognised sender leaves the format and every panel unchanged.
            Case Else
                Exit Sub
        End Select
        ' Only the Att4, Att7_in_1 and Att3 cases reach this point, and all three use the
        ' single-CSV panel.
        pnlMultiCSV.Visible = False
        pnlOneCSV.Visible = True
    End Sub

End Class
