Imports System.IO
Imports System.Xml
Imports Com.Fennono.DigitalFilesToolKits.Entity

''' <summary>
''' A media package (MEDIA_ENVE.XML) with the electronic packages it lists. The package itself is
''' checked as an XMLFile. Its signature references each electronic package (DocNo\DocNoO.XML,
''' relative to its folder) and the volume's MetaData.XML; ElectronicFileEnvelopeCount is the
''' number of electronic packages listed and ElectronicFileEnvelope holds those found on disk, each
''' checked as an XMLFile (TransferEnvelope.CheckedXMLFile). The progress bar steps once per
''' electronic package.
''' </summary>
Public Class MediaEnvelope
    Private _xMLFile驗證結果 As EnumModule.XMLFile驗證結果
    Private _ElectronicFileEnvelope As New List(Of XMLFile)
    Private _ElectronicFileEnvelopeCount As Integer

    Public Sub New(ByVal xmlFullName As String, ByVal pb As ProgressBar)
        _xMLFile驗證結果 = TransferEnvelope.CheckedXMLFile(xmlFullName).xMLFile驗證結果

        Dim dirName As String = Path.GetDirectoryName(xmlFullName)
        Dim doc As New XmlDocument
        doc.XmlResolver = Nothing
        doc.Load(xmlFullName)
        For Each uri As String In TransferEnvelope.EnvelopeReferences(doc)
            If String.Equals(Path.GetFileName(uri.Replace("\"c, "/"c)), "MetaData.XML", StringComparison.OrdinalIgnoreCase) Then Continue For
            _ElectronicFileEnvelopeCount += 1
            Dim envePath As String = TransferEnvelope.ReferencePath(dirName, uri)
            If File.Exists(envePath) Then
                _ElectronicFileEnvelope.Add(TransferEnvelope.CheckedXMLFile(envePath))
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

    Public ReadOnly Property ElectronicFileEnvelope As List(Of XMLFile)
        Get
            Return _ElectronicFileEnvelope
        End Get
    End Property

    Public ReadOnly Property ElectronicFileEnvelopeCount As Integer
        Get
            Return _ElectronicFileEnvelopeCount
        End Get
    End Property
End Class
