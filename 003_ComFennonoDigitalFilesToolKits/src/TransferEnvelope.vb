Imports System.Configuration
Imports System.IO
Imports System.Xml
Imports Com.Fennono.DigitalFilesToolKits.Entity

''' <summary>
''' A transfer package (TRANSFER_ENVE.XML) with the media packages it lists. The package itself is
''' checked as an XMLFile; it lies in the first volume and names the media package of every volume
''' as ..\Volume\MEDIA_ENVE.XML, which the XMLFile check reports as 外部檔案不符規定: that flag is left
''' out here, since each media package is found and checked below. Each non-local Reference of
''' its signature names one media package, relative to the transfer package's folder; MediaEnvelopeCount is the
''' number listed and MediaEnvelope holds those found on disk, each checked in turn. The progress
''' bar steps once per media package. OCSP and signature checking follow the exe config keys
''' rbtOCSP and rbtCheckSignature, the switches of the settings screen.
''' </summary>
Public Class TransferEnvelope
    Private _xMLFile驗證結果 As EnumModule.XMLFile驗證結果
    Private _MediaEnvelope As New List(Of MediaEnvelope)
    Private _MediaEnvelopeCount As Integer

    Public Sub New(ByVal xmlFullName As String, ByVal dirName As String, ByVal pb As ProgressBar)
        _xMLFile驗證結果 = CheckedXMLFile(xmlFullName).xMLFile驗證結果 And Not EnumModule.XMLFile驗證結果.外部檔案不符規定

        Dim doc As New XmlDocument
        doc.XmlResolver = Nothing
        doc.Load(xmlFullName)
        For Each uri As String In EnvelopeReferences(doc)
            _MediaEnvelopeCount += 1
            Dim mediaPath As String = ReferencePath(dirName, uri)
            If File.Exists(mediaPath) Then
                _MediaEnvelope.Add(New MediaEnvelope(mediaPath, pb))
                pb.PerformStep()
                Application.DoEvents()
            End If
        Next
    End Sub

    Public ReadOnly Property xMLFile驗證結果 As EnumModule.XMLFile驗證結果
        Get
            Return _xMLFile驗證結果
        End Get
    End Property

    Public ReadOnly Property MediaEnvelope As List(Of MediaEnvelope)
        Get
            Return _MediaEnvelope
        End Get
    End Property

    Public ReadOnly Property MediaEnvelopeCount As Integer
        Get
            Return _MediaEnvelopeCount
        End Get
    End Property

    ''' <summary>
    ''' The URI of every signature Reference that names a file: local references (#SignTime,
    ''' #MediaObjId) are left out.
    ''' </summary>
    Friend Shared Function EnvelopeReferences(ByVal doc As XmlDocument) As List(Of String)
        Dim uris As New List(Of String)
        For Each xn As XmlNode In doc.SelectNodes("//SignedInfo/Reference[@URI]")
            Dim uri As String = xn.Attributes("URI").Value
            If Not uri.StartsWith("#") Then uris.Add(uri)
        Next
        Return uris
    End Function

    ''' <summary>
    ''' A package checked as the main window checks one, with the switches as the settings screen
    ''' last saved them in the exe config, read as at start (F.3): OCSP on unless "False", signature
    ''' checking off unless "True".
    ''' </summary>
    Friend Shared Function CheckedXMLFile(ByVal xmlFullName As String) As XMLFile
        Dim settings As KeyValueConfigurationCollection = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings
        Return New XMLFile(xmlFullName, settings("rbtOCSP").Value <> "False", settings("rbtCheckSignature").Value = "True", "")
    End Function

    ''' <summary>
    ''' A Reference URI (written with \) taken relative to the folder of the package that lists it.
    ''' </summary>
    Friend Shared Function ReferencePath(ByVal dirName As String, ByVal uri As String) As String
        Return Path.GetFullPath(Path.Combine(dirName, uri.Replace("\"c, Path.DirectorySeparatorChar)))
    End Function
End Class
