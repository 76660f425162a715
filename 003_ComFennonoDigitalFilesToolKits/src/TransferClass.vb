' Validates a transfer package XML file the same way as a media package. The constructor loads the
' file and shares both result lists with a Util helper. DTD validation then runs against the
' TRANSFER_DTD setting with the root name 移轉封裝檔, followed by Reference and Signature checks
' through Util. IsValidMediaFile clears the lists and skips the element checks when DTD validation
' recorded any entry. It turns an exception into a False result with its message in
' m_strExceptionMsg.
Imports System.Xml
Imports System.Xml.Schema
Imports System.IO
Imports System
Imports System.IO.FileStream

Public Class TransferClass
    Dim m_Util As Entity.Util = Nothing
    Dim m_EnveDoc As XmlDocument = Nothing
    Public arrNotPassItems As New ArrayList
    Public arrNotPassDescs As New ArrayList
    Public m_strExceptionMsg As String = ""
    Public m_strTransferFilePath As String
    ''' <summary>
    ''' Throws for a blank or missing path, and external resources are not resolved while loading.
    ''' </summary>
    Public Sub New(ByVal argEnvePath As String)
        m_strTransferFilePath = argEnvePath
        Me.m_Util = New Entity.Util
        m_Util.arrNotPassDescs = arrNotPassDescs
        m_Util.arrNotPassItems = arrNotPassItems

        If m_strTransferFilePath.Trim <> "" AndAlso IO.File.Exists(m_strTransferFilePath) Then
            m_EnveDoc = New XmlDocument
            m_EnveDoc.XmlResolver = Nothing
            m_EnveDoc.Load(argEnvePath)
        Else
            Throw New System.Exception("File not exist[" & argEnvePath & "]")
        End If
    End Sub

    Private Function GetConfig(ByVal argKey As String) As String
        Dim objVal As Object = System.Configuration.ConfigurationSettings.AppSettings(argKey)
        If objVal Is Nothing Then
            Return ""
        Else
            Return objVal.ToString
        End If
    End Function

    Private Function IsValidSchema() As Boolean


        ' The DTD folder comes from the startup folder, not from configuration. For example,
        ' C:\App with TRANSFER_DTD set to t.dtd yields C:\App\DTDS\t.dtd.
        Dim strDtdDir As String = Application.StartupPath & "\DTDS" '改DTD路徑為call桌面應用程式的安裝路徑+\DTDS
        Dim strTransferDtdName As String = GetConfig("TRANSFER_DTD")

        Dim strMsg As String = ""
        If strDtdDir = "" Then
            strMsg += " DTDPath"
        End If
        If strTransferDtdName = "" Then
            strMsg += " TRANSFER_DTD"
        End If

        If strMsg <> "" Then
            Throw New Exception("Config " & strMsg & "未正確設定")
        End If


        Dim strTransferDtdPath As String = strDtdDir
        If Not strTransferDtdPath.EndsWith("\") Then
            strTransferDtdPath += "\"
        End If
        strTransferDtdPath += strTransferDtdName

        Dim newDtd As XmlDocumentType = m_EnveDoc.CreateDocumentType("移轉封裝檔", Nothing, strTransferDtdPath, Nothing)

        ' The validation copy sits beside the source with .XML appended, so C:\in\t.xml is saved
        ' as C:\in\t.xml.XML. That location must be writable, and Save overwrites any file already
        ' there.
        Dim FileScrPath As String = m_strTransferFilePath + ".XML"
        ' Only one DOCTYPE may exist and it must come before the root, so the old one is removed
        ' and the new one is inserted ahead of DocumentElement.
        If Not m_EnveDoc.DocumentType Is Nothing Then
            m_EnveDoc.RemoveChild(m_EnveDoc.DocumentType)
        End If
        m_EnveDoc.InsertBefore(newDtd, m_EnveDoc.DocumentElement)
        m_EnveDoc.Save(FileScrPath)

        Dim xtrSig As New XmlTextReader(FileScrPath)
        Dim xrSigVal As New XmlValidatingReader(xtrSig)

        Try
            xrSigVal.ValidationType = ValidationType.DTD
            AddHandler xrSigVal.ValidationEventHandler, AddressOf Me.ValidationHandler
            ' Read is called to the end only for its validation side effects, and malformed XML
            ' throws here.
            Do While (xrSigVal.Read())
            Loop
        Finally
            xrSigVal.Close()
            xtrSig.Close()
            ' Runs whether or not reading threw, so the copy does not stay beside the
            ' source.
            System.IO.File.Delete(FileScrPath)
        End Try

        If arrNotPassItems.Count = 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Unlike the media check, only two English message prefixes are skipped. Everything else adds
    ''' the fixed category with the message.
    ''' </summary>
    Private Sub ValidationHandler(ByVal sender As Object, ByVal args As System.Xml.Schema.ValidationEventArgs)
        '有時會有unknow 的雜碼導致XML解析出錯，在此排除這些Error訊息
        If args.Message.StartsWith("The content model must be deterministic.") Then
            Exit Sub
        End If

        If args.Message.StartsWith("The element cannot contain text") Then
            Exit Sub
        End If

        arrNotPassItems.Add("封裝檔格式有誤")
        arrNotPassDescs.Add(args.Message)
    End Sub

    Private Function IsValidMedia() As Boolean


        ' Runs the same element checks as MediaClass, but ValidRef receives the transfer file
        ' path. A non-Nothing result supplies the file name and the description.
        Dim nlRef As XmlNodeList = m_EnveDoc.GetElementsByTagName("Reference")
        For iRef As Integer = 0 To nlRef.Count - 1
            Dim strResult As String() = m_Util.ValidRef(nlRef(iRef), m_strTransferFilePath)
            If Not strResult Is Nothing Then
                arrNotPassItems.Add("外部檔案[" & strResult(0) & "]")
                arrNotPassDescs.Add(strResult(1))
            End If
        Next

        Dim nlSig As XmlNodeList = m_EnveDoc.GetElementsByTagName("Signature")
        For iSig As Integer = 0 To nlSig.Count - 1
            m_Util.ValidSig(nlSig(iSig))
        Next

        If arrNotPassItems.Count = 0 Then
            Return True
        Else
            Return False 'return false if not match
        End If
    End Function

    Public Function IsValidMediaFile() As Boolean
        ' Reset on each call so VerifyTransMedia can separate an exception from a validation
        ' failure.
        Me.m_strExceptionMsg = ""

        Try
            arrNotPassItems.Clear()
            arrNotPassDescs.Clear()
            If Not IsValidSchema() Then
                Return False
            End If

            Return IsValidMedia()
        Catch ex As Exception
            Me.m_strExceptionMsg = ex.Message
            Return False
        End Try

    End Function
End Class
