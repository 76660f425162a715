' Validates a media package XML file in two stages. The constructor loads the file and hands both
' result lists to a Util helper. IsValidMediaFile clears those lists and runs DTD validation. Only
' when that stage records no entry does it check every Reference and Signature element through
' Util. A failure is recorded as a category in arrNotPassItems and a description in
' arrNotPassDescs, and an exception in either stage ends the check with a False result and its
' message in m_strExceptionMsg.
Imports System.Xml
Imports System.Xml.Schema
Imports System.IO
Imports System.Configuration
Public Class MediaClass
    Dim m_Util As Entity.Util = Nothing
    Dim m_EnveDoc As XmlDocument = Nothing
    Public arrNotPassItems As New ArrayList
    Public arrNotPassDescs As New ArrayList
    Public m_strExceptionMsg As String = ""
    Public m_strMediaFilePath As String
    ''' <summary>
    ''' Throws when the path is blank or the file is missing. XmlResolver is set to Nothing so
    ''' loading does not fetch external resources such as a referenced DTD.
    ''' </summary>
    Public Sub New(ByVal argEnvePath As String)
        m_strMediaFilePath = argEnvePath
        Me.m_Util = New Entity.Util
        m_Util.arrNotPassDescs = arrNotPassDescs
        m_Util.arrNotPassItems = arrNotPassItems

        If m_strMediaFilePath.Trim <> "" AndAlso IO.File.Exists(m_strMediaFilePath) Then
            m_EnveDoc = New XmlDocument
            m_EnveDoc.XmlResolver = Nothing
            m_EnveDoc.Load(argEnvePath)
        Else
            Throw New System.Exception("File not exist[" & argEnvePath & "]")
        End If
    End Sub

    Private Function GetConfig(ByVal argKey As String) As String
        Dim objVal As Object = ConfigurationSettings.AppSettings(argKey)
        If objVal Is Nothing Then
            Return ""
        Else
            Return objVal.ToString
        End If
    End Function

    Private Function IsValidSchema() As Boolean

        ' The DTD folder is the application's startup folder plus DTDS. For example, a startup
        ' path of C:\App and MEDIA_DTD set to m.dtd give the system identifier C:\App\DTDS\m.dtd.
        Dim strDtdDir As String = Application.StartupPath & "\DTDS" '改DTD路徑為call桌面應用程式的安裝路徑+\DTDS
        Dim strMediaDtdName As String = GetConfig("MEDIA_DTD")

        Dim strMsg As String = ""
        If strDtdDir = "" Then
            strMsg += " DTDPath"
        End If
        If strMediaDtdName = "" Then
            strMsg += " MEDIA_DTD"
        End If

        ' A missing MEDIA_DTD setting throws here, and IsValidMediaFile reports it through
        ' m_strExceptionMsg rather than as a validation entry.
        If strMsg <> "" Then
            Throw New Exception("Config " & strMsg & "未正確設定")
        End If

        Dim strMediaDtdPath As String = strDtdDir

        If Not strMediaDtdPath.EndsWith("\") Then
            strMediaDtdPath += "\"
        End If

        strMediaDtdPath += strMediaDtdName

        Dim newDtd As XmlDocumentType = m_EnveDoc.CreateDocumentType("媒體封裝檔", Nothing, strMediaDtdPath, Nothing)

        Dim strCopyFileName As String = GetCopyFileName(m_strMediaFilePath)

        ' Any existing DOCTYPE is removed first because a document holds at most one, and the new
        ' one must precede the root element. The change stays in m_EnveDoc for the later Reference
        ' and Signature checks.
        If Not m_EnveDoc.DocumentType Is Nothing Then
            m_EnveDoc.RemoveChild(m_EnveDoc.DocumentType)
        End If
        m_EnveDoc.InsertBefore(newDtd, m_EnveDoc.DocumentElement)
        ' Validation runs on a saved copy so the reader sees the new DOCTYPE, and the source file
        ' is left unchanged.
        m_EnveDoc.Save(strCopyFileName)


        Dim xtrSig As New XmlTextReader(strCopyFileName)
        Dim xrSigVal As New XmlValidatingReader(xtrSig)
        Try

            xrSigVal.ValidationType = ValidationType.DTD
            AddHandler xrSigVal.ValidationEventHandler, AddressOf Me.ValidationHandler
            ' Reading to the end is what drives validation. Each problem arrives through
            ' ValidationHandler without stopping the loop, while malformed XML throws out of Read.
            Do While (xrSigVal.Read())
            Loop
        Finally
            xrSigVal.Close()
            xtrSig.Close()
            ' Runs even if reading threw, so the copy does not remain in LogPath.
            File.Delete(strCopyFileName)
        End Try
        ' The lists were cleared just before this call, so any entry here came from
        ' ValidationHandler.
        If arrNotPassItems.Count = 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    Private Function GetCopyFileName(ByVal argPath As String) As String
        Dim fi As New System.IO.FileInfo(argPath)
        ' For example, LogPath D:\Log\ and a package at C:\in\p.xml give D:\Log\p.xml. An unset
        ' LogPath gives \p.xml, the root of the current drive.
        Return GetConfig("LogPath").TrimEnd("\"c) & "\" & fi.Name
    End Function

    ''' <summary>
    ''' Messages are matched by leading text, in English and in a Chinese form, so skipping depends
    ''' on the language of the runtime's messages. Every other message adds the fixed category and
    ''' the message text.
    ''' </summary>
    Private Sub ValidationHandler(ByVal sender As Object, ByVal args As System.Xml.Schema.ValidationEventArgs)
        '有時會有unknow 的雜碼導致XML解析出錯，在此排除這些Error訊息
        If args.Message.StartsWith("The content model must be deterministic.") Then
            Exit Sub
        End If

        If args.Message.StartsWith("The element cannot contain text") Then
            Exit Sub
        End If

        If args.Message.StartsWith("項目不可以含有文字或空白字元。內容模型為空白。") Then
            Exit Sub
        End If

        arrNotPassItems.Add("封裝檔格式有誤")
        arrNotPassDescs.Add(args.Message)
    End Sub

    Private Function IsValidMedia() As Boolean


        ' GetElementsByTagName matches the full qualified name, so only elements written exactly
        ' as Reference or Signature are checked.
        Dim nlRef As XmlNodeList = m_EnveDoc.GetElementsByTagName("Reference")
        For iRef As Integer = 0 To nlRef.Count - 1
            ' A non-Nothing result is read as a two-item array: the file name for the category,
            ' then the description.
            Dim strResult As String() = m_Util.ValidRef(nlRef(iRef), m_strMediaFilePath)
            If Not strResult Is Nothing Then
                arrNotPassItems.Add("外部檔案[" & strResult(0) & "]")
                arrNotPassDescs.Add(strResult(1))
            End If
        Next

        Dim nlSig As XmlNodeList = m_EnveDoc.GetElementsByTagName("Signature")
        For iSig As Integer = 0 To nlSig.Count - 1
            ' ValidSig's return value is not read, and only the entries in the lists decide the
            ' result.
            m_Util.ValidSig(nlSig(iSig))
        Next

        If arrNotPassItems.Count = 0 Then
            Return True
        Else
            Return False 'return false if not match
        End If
    End Function

    Public Function IsValidMediaFile() As Boolean
        ' Cleared on each call so VerifyMedia can tell an exception from a plain validation
        ' failure by whether this is empty.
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
