' Declares the controls and working state of a Windows Forms form marked as designer generated, as
' one part of a partial class, so every field here is visible to all other parts of the same
' class. The controls are Friend WithEvents fields: any method of the class that names one in a
' Handles clause is attached to that control's events when the field is assigned, and assigning a
' new control moves the attachment to it. No field has an initializer, so reference fields start
' as Nothing and value fields start at zero until other code in the class assigns them.
Imports System.Type
Imports System.Data.OleDb
Imports System.Security
Imports System.Security.Permissions
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Threading
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports Microsoft.VisualBasic.FileIO
Imports Newtonsoft
Imports Newtonsoft.Json
Imports System.Xml.Schema
Imports Com.Fennono.DigitalFilesToolKits.Entity.EnumModule
Imports System.Drawing.Printing
Imports Com.Fennono.DigitalFilesToolKits.DataAccess
Imports Com.Fennono.DigitalFilesToolKits.Entity
Imports Common
Imports System.Net.Mail
Imports Microsoft.Reporting.WinForms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmDetailScreen
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Handles clauses can only name WithEvents fields, so renaming or deleting one of these breaks
    ''' every handler that refers to it.
    ''' </summary>
    Friend WithEvents txtVolumeSize As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtOrgNo As System.Windows.Forms.TextBox
    Friend WithEvents PictureBox11 As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' The identifier mixes Latin and CJK characters, which Visual Basic allows; any code that
    ''' refers to it must use the same characters exactly.
    ''' </summary>
    Friend WithEvents GrpBox執行封裝 As System.Windows.Forms.GroupBox
    Friend WithEvents rbtAtt3 As System.Windows.Forms.RadioButton
    Friend WithEvents rbtAtt7_Separate As System.Windows.Forms.RadioButton
    Friend WithEvents rbtAtt7_in_1 As System.Windows.Forms.RadioButton
    Friend WithEvents rbtAtt4 As System.Windows.Forms.RadioButton
    Friend WithEvents PictureBox12 As System.Windows.Forms.PictureBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents pnlMultiCSV As System.Windows.Forms.Panel
    Friend WithEvents PictureBox19 As System.Windows.Forms.PictureBox
    Friend WithEvents txtMetaDataDocPath As System.Windows.Forms.TextBox
    Friend WithEvents btnMetaDataDocPath As System.Windows.Forms.Button
    Friend WithEvents PictureBox16 As System.Windows.Forms.PictureBox
    Friend WithEvents txtMetaDataCasePath As System.Windows.Forms.TextBox
    Friend WithEvents btnMetaDataCasePath As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents pnlOneCSV As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents PictureBox13 As System.Windows.Forms.PictureBox
    Friend WithEvents txtMetaDataAllinOnePath As System.Windows.Forms.TextBox
    Friend WithEvents BtnMetaDataAllinOnePath As System.Windows.Forms.Button
    Friend WithEvents pnlOutputPath As System.Windows.Forms.Panel
    Friend WithEvents PictureBox17 As System.Windows.Forms.PictureBox
    Friend WithEvents txtDigitFilePath As System.Windows.Forms.TextBox
    Friend WithEvents btnStartEnvelop As System.Windows.Forms.Button
    Friend WithEvents PictureBox15 As System.Windows.Forms.PictureBox
    Friend WithEvents txtEnvelopOutputPath As System.Windows.Forms.TextBox
    Friend WithEvents btnDigitFilePath As System.Windows.Forms.Button
    Friend WithEvents btnEnvelopOutputPath As System.Windows.Forms.Button
    Friend WithEvents PictureBox14 As System.Windows.Forms.PictureBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtLogPath As System.Windows.Forms.TextBox
    Friend WithEvents btnLogPath As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents pnlSubMenu3_1Content As System.Windows.Forms.Panel
    Friend WithEvents tabPageFileName As System.Windows.Forms.TabPage
    Friend WithEvents tabPageDI As System.Windows.Forms.TabPage
    Friend WithEvents CboDateSwitchDI As System.Windows.Forms.ComboBox
    Friend WithEvents CboDateSwitch As System.Windows.Forms.ComboBox
    Friend WithEvents lblCount As System.Windows.Forms.Label
    Friend WithEvents lblCountLabel As System.Windows.Forms.Label
    Friend WithEvents lblCount1 As System.Windows.Forms.Label
    Friend WithEvents lblCountLabel1 As System.Windows.Forms.Label

#Region "Parameters"

    ''' <summary>
    ''' Enum fields with no initializer hold the underlying value zero, whether or not the enum
    ''' defines a member for zero, until they are assigned.
    ''' </summary>
    Dim MetaDataFileType As Entity.EnumModule.MetaDataFileFormat
    Dim MappingRule As Entity.EnumModule.DigitFileFolderMappingRule
    Dim DTDType As Entity.EnumModule.MetaDataDTDFormat
    ''' <summary>
    ''' HybridDictionary keeps a small list-based store and switches to a hash table as entries
    ''' grow; the field is Nothing until an instance is created, so it must be created before any
    ''' lookup or add.
    ''' </summary>
    Dim UserDefined_MappingResult As System.Collections.Specialized.HybridDictionary

    Private log As Entity.WriteLogFile

    ''' <summary>
    ''' These path and setting strings start as Nothing rather than empty, so a check with
    ''' String.IsNullOrEmpty covers both the unset and the blank case.
    ''' </summary>
    Dim strDigitFilePath As String
    Dim strEnvelopOutputPath As String
    Dim strVolumeSize As String
    Dim strLogPath As String
    Dim strMetaDataAllinOnePath As String
    Dim strMetaDataCasePath As String
    Dim strMetaDataDocPath As String
    Dim strOrgNo As String
    Dim strOrgName As String
    Dim strUserDefinedPath As String
    Dim strCerPath As String

    Private _currImage As Image
    ''' <summary>
    ''' The page index starts at zero until assigned.
    ''' </summary>
    Private _currPage As Integer
    Private _currImageNode As BaseImageTreeNode

    ''' <summary>
    ''' Each DataTable and DataSet field is Nothing until built or assigned, so code reading rows or
    ''' columns needs it to be set first.
    ''' </summary>
    Dim EnvelopeDT As DataTable

    Dim SamplingDT As DataTable

    Dim XMLPathListDT As DataTable

    Dim m_Ds As DataSet

    Private strDefaultStartDate As String

    Private printWaterMark As System.Drawing.Bitmap

    Private notes As DataTable

    Private logFilePath As String

    Private textData As String
    Private textCert As String
    Private textSig As String

    Private password As String

    ''' <summary>
    ''' Starts as Nothing, so any signing or key access through this field needs a certificate
    ''' assigned first.
    ''' </summary>
    Private card As System.Security.Cryptography.X509Certificates.X509Certificate2

    Private _currPageNode As PageTreeNode

    Private test As Bitmap

    ''' <summary>
    ''' Both path strings start as Nothing until assigned, like the other string fields.
    ''' </summary>
    Private cboDateSwitchDiPath As String

    Private cboDateSwitchPdfPath As String

#End Region

End Class
