Imports System.Xml
Imports System.Xml.Schema
Imports System.Security.Cryptography

Partial Public Class XMLFile
    ''' <summary>
    ''' Shared fields belong to the class, so every XMLFile object reads and writes the same
    ''' hashtable, resolver, settings and rules.
    ''' </summary>
    Public Shared mediaEnveFiles As Hashtable
    Public Shared _xmlResolver As XmlResolver
    Public Shared settings As String()
    Public Shared rules As DataRuleCollection
    ''' <summary>
    ''' Each hash provider is created once, when the class is initialized, and every XMLFile object
    ''' reuses that same instance.
    ''' </summary>
    Private Shared sha1CSP As New SHA1CryptoServiceProvider
    Private Shared sha2CSP As New SHA256CryptoServiceProvider

    ''' <summary>
    ''' These public instance fields start as False and can be set from outside the class.
    ''' </summary>
    Public containsIllegalSymbol As Boolean
    Public 檔名有問題 As Boolean

    ''' <summary>
    ''' Instance fields below start as Nothing, False or zero; only certThatChecked is created along
    ''' with each object.
    ''' </summary>
    Private _fileName As String
    Private _tmpWorkingDirectory As String
    Private _viewPrompt As String
    Private DTD As String
    Private XMLType As String
    Private pincode As String
    Private _useCustomDTD As Boolean
    Private _viewable As Boolean
    Private si As Boolean
    Private ex As Boolean
    Private meta As Boolean
    Private DTDYear As Integer
    Private _exs As ArrayList
    Private _ruleExs As ArrayList
    Private certThatChecked As New ArrayList
    Private _sexs() As XmlSchemaException
    Private _origXmlDocument As XmlDocument
    Private _ReferenceNods As XmlNodeList
    Private _xMLFileTreeNode As XMLFileTreeNode
    Private _crsa() As Cert
    Private _DI錯誤集合 As Dictionary(Of String, DIChecker.DICheckResult)

    ''' <summary>
    ''' These string collections start as Nothing and must be created before anything is added to
    ''' them.
    ''' </summary>
    Private _不符規定外部檔案集合 As stringCollection
    Private _雜湊錯誤外部檔案集合 As stringCollection
    Private _遺失外部檔案集合 As stringCollection
    Private _違反原則集合 As stringCollection
    Private _必要欄位未輸入集合 As stringCollection
    Private _必要欄位輸入錯誤集合 As stringCollection
    Private _必要欄位未輸入集合暫存 As stringCollection
    Private _必要屬性未輸入集合 As stringCollection
    Private _簽章錯誤元素ID集合 As stringCollection
    Private _檔名錯誤集合 As stringCollection
    Private _檔案解密集合 As stringCollection
End Class
