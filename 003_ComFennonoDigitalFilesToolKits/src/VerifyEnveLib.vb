' Provides entry points for three kinds of verification, each returning a RET_VERIFY. VerifyEnve
' runs the XMLFile checks on an envelope and flattens its result collections into two string
' arrays, holding a category and a message for each failure at the same index. VerifyMedia and
' VerifyTransMedia run MediaClass and TransferClass and copy their failure lists across. When the
' check threw instead, they record the exception message in the result's ErrorClass and set
' RtnBool to False.
Imports Com.Fennono.DigitalFilesToolKits.Entity.xmlSignature
Imports System.Security.Cryptography.Xml
Imports System.Xml.Schema

Imports Com.Fennono.DigitalFilesToolKits.Entity.EnumModule

Imports Com.Fennono.DigitalFilesToolKits.Entity

Imports System.Collections.Generic
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Public Class VerifyEnveLib
    Public Sub New()

    End Sub
    ''' <summary>
    ''' The pass flag starts from XMLFile's overall result. RtnBool is not set in this method and
    ''' keeps its default of False.
    ''' </summary>
    Public Function VerifyEnve(ByVal argEnvePath As String, ByVal argStatus As EnumEnveStatus) As RET_VERIFY
        ' The log is written before any result collection is read.
        Dim xmlFile As New XMLFile(argEnvePath, False, True, "")
        frmDetailScreen.writeLog("", xmlFile)
        Dim objRetVerify As New RET_VERIFY
        objRetVerify.bPassVerify = (xmlFile.xMLFile驗證結果 = XMLFile驗證結果.無錯誤)

        ' Categories and messages are added together, so the same index in both lists describes
        ' one failure. The order of the blocks below sets the order of the output.
        Dim NotPassList As New ArrayList
        Dim NotPassListMsg As New ArrayList
        If xmlFile.格式錯誤項目.Count > 0 Then
            For i As Integer = 0 To xmlFile.格式錯誤項目.Count - 1
                NotPassList.Add("格式錯誤")
                NotPassListMsg.Add(xmlFile.格式錯誤項目(i).Message)
            Next
        End If
        If xmlFile.必要欄位未輸入集合.Count > 0 Then
            For i As Integer = 0 To xmlFile.必要欄位未輸入集合.Count - 1
                NotPassList.Add("資料錯誤")
                NotPassListMsg.Add(xmlFile.必要欄位未輸入集合(i) & "欄位未輸入")
            Next
        End If

        If xmlFile.必要欄位輸入錯誤集合.Count > 0 Then
            For i As Integer = 0 To xmlFile.必要欄位輸入錯誤集合.Count - 1
                NotPassList.Add("資料錯誤")
                NotPassListMsg.Add(xmlFile.必要欄位輸入錯誤集合(i))
            Next
        End If

        If xmlFile.違反原則集合.Count > 0 Then
            For i As Integer = 0 To xmlFile.違反原則集合.Count - 1
                NotPassList.Add("資料錯誤")
                NotPassListMsg.Add(xmlFile.違反原則集合(i))
            Next
        End If

        If xmlFile.遺失外部檔案集合.Count > 0 Then
            For i As Integer = 0 To xmlFile.遺失外部檔案集合.Count - 1
                NotPassList.Add("遺失外部檔案")
                NotPassListMsg.Add(xmlFile.遺失外部檔案集合(i))
            Next
        End If

        If xmlFile.簽章錯誤元素ID集合.Count > 0 Then
            For i As Integer = 0 To xmlFile.簽章錯誤元素ID集合.Count - 1
                NotPassList.Add("簽章錯誤")
                NotPassListMsg.Add(xmlFile.簽章錯誤元素ID集合(i))
            Next
        End If

        ' A signature node's reference failures are listed only when the node itself is invalid,
        ' each after the node's own message. For example, an invalid node with two bad references
        ' adds three 驗簽錯誤 entries.
        For j As Integer = 0 To xmlFile.xmlSignatureNodeCollection.Count - 1
            If Not xmlFile.xmlSignatureNodeCollection(j).isValid Then
                NotPassList.Add("驗簽錯誤")
                NotPassListMsg.Add(xmlFile.xmlSignatureNodeCollection(j).Message)
                For k As Integer = 0 To xmlFile.xmlSignatureNodeCollection(j).xmlSignatureReferenceCollection.Count - 1
                    If Not xmlFile.xmlSignatureNodeCollection(j).xmlSignatureReferenceCollection(k).isValid Then
                        NotPassList.Add("驗簽錯誤")
                        NotPassListMsg.Add(xmlFile.xmlSignatureNodeCollection(j).xmlSignatureReferenceCollection(k).Message)
                    End If
                Next
            End If
        Next


        If xmlFile.雜湊錯誤外部檔案集合.Count > 0 Then
            For i As Integer = 0 To xmlFile.雜湊錯誤外部檔案集合.Count - 1
                NotPassList.Add("外部檔案雜湊值錯誤")
                NotPassListMsg.Add(xmlFile.雜湊錯誤外部檔案集合(i))
            Next
        End If

        If xmlFile.DI錯誤集合.Count > 0 Then
            ' Adds one category and one message per schema error and per other
            ' error that each document holds.
            For Each kvp As KeyValuePair(Of String, DIChecker.DICheckResult) In xmlFile.DI錯誤集合
                If kvp.Value.SchemaErrs.Count > 0 Then
                    For i As Integer = 0 To kvp.Value.SchemaErrs.Count - 1
                        NotPassList.Add("文書本文檔錯誤")
                        NotPassListMsg.Add(kvp.Value.SchemaErrs(i).Message)
                    Next
                End If
                If kvp.Value.Errs.Count > 0 Then
                    For i As Integer = 0 To kvp.Value.Errs.Count - 1
                        NotPassList.Add("文書本文檔錯誤")
                        NotPassListMsg.Add(kvp.Value.Errs(i))
                    Next
                End If
            Next
        End If

        If xmlFile.必要屬性未輸入集合.Count > 0 Then
            For i As Integer = 0 To xmlFile.必要屬性未輸入集合.Count - 1
                NotPassList.Add("資料錯誤")
                NotPassListMsg.Add(xmlFile.必要屬性未輸入集合(i))
            Next
        End If
        ' With no entries, Count - 1 is -1, and ReDim to -1 gives empty arrays rather than
        ' Nothing.
        ReDim objRetVerify.arrNotPassList(NotPassList.Count - 1)
        ReDim objRetVerify.arrNotPassListMsg(NotPassListMsg.Count - 1)
        For i As Integer = 0 To NotPassList.Count - 1
            objRetVerify.arrNotPassList(i) = NotPassList(i).ToString
            objRetVerify.arrNotPassListMsg(i) = NotPassListMsg(i).ToString
        Next
        ' A failing overall result with zero collected entries is turned into a pass, but
        ' collected entries never turn a passing result into a failure.
        If Not objRetVerify.bPassVerify Then
            If NotPassList.Count = 0 Then
                objRetVerify.bPassVerify = True
            End If
        End If

        Return objRetVerify
    End Function

    Public Function VerifyMedia(ByVal argMediaEnvePath As String) As RET_VERIFY
        ' A blank or missing path throws from the MediaClass constructor, outside
        ' IsValidMediaFile's Try, so that exception reaches the caller instead of being recorded
        ' here.
        Dim objMedia As New MediaClass(argMediaEnvePath)
        Dim objRetVerify As New RET_VERIFY
        objRetVerify.RtnBool = True
        ' This must run before the exception check because m_strExceptionMsg is only filled during
        ' this call.
        objRetVerify.bPassVerify = objMedia.IsValidMediaFile


        ' An exception sets RtnBool to False and adds an application-level error. Its message,
        ' prefixed with 發生例外:, is passed as the first format argument to the ErrMsg text. On this
        ' path both failure arrays stay Nothing.
        If objMedia.m_strExceptionMsg.Trim <> "" Then
            objRetVerify.RtnBool = False
            Dim objErrMsg As New ErrMsgClass
            objErrMsg.SetErrName(ErrName.UnAllowEmpty)
            objRetVerify.ErrorClass.AddErrorMessage(ErrorLevel.AP_ERR, ErrName.UnAllowEmpty, objErrMsg.ErrType, objErrMsg.ErrCode, String.Format(objErrMsg.ErrMsg, "發生例外:" & objMedia.m_strExceptionMsg), "")

        Else
            ' Each array is sized from its own list, and zero entries give empty arrays. The copy
            ' loop reads arrNotPassDescs using the item count, so both lists must hold the same
            ' number of entries.
            ReDim objRetVerify.arrNotPassList(objMedia.arrNotPassItems.Count - 1)
            ReDim objRetVerify.arrNotPassListMsg(objMedia.arrNotPassDescs.Count - 1)

            For i As Integer = 0 To objMedia.arrNotPassItems.Count - 1
                objRetVerify.arrNotPassList(i) = objMedia.arrNotPassItems(i).ToString
                objRetVerify.arrNotPassListMsg(i) = objMedia.arrNotPassDescs(i).ToString
            Next
        End If
        Return objRetVerify
    End Function
    ''' <summary>
    ''' Follows the same flow as VerifyMedia using TransferClass, and a bad path likewise throws
    ''' from the constructor to the caller.
    ''' </summary>
    Public Function VerifyTransMedia(ByVal argTransferMedia As String) As RET_VERIFY
        Dim objTransMedia As New TransferClass(argTransferMedia)
        Dim objRetVerify As New RET_VERIFY
        objRetVerify.RtnBool = True
        objRetVerify.bPassVerify = objTransMedia.IsValidMediaFile
        If objTransMedia.m_strExceptionMsg.Trim <> "" Then
            objRetVerify.RtnBool = False
            Dim objErrMsg As New ErrMsgClass
            objErrMsg.SetErrName(ErrName.UnAllowEmpty)
            objRetVerify.ErrorClass.AddErrorMessage(ErrorLevel.AP_ERR, ErrName.UnAllowEmpty, objErrMsg.ErrType, objErrMsg.ErrCode, String.Format(objErrMsg.ErrMsg, "發生例外:" & objTransMedia.m_strExceptionMsg), "")

        Else
            ReDim objRetVerify.arrNotPassList(objTransMedia.arrNotPassItems.Count - 1)
            ReDim objRetVerify.arrNotPassListMsg(objTransMedia.arrNotPassDescs.Count - 1)

            For i As Integer = 0 To objTransMedia.arrNotPassItems.Count - 1
                objRetVerify.arrNotPassList(i) = objTransMedia.arrNotPassItems(i).ToString
                objRetVerify.arrNotPassListMsg(i) = objTransMedia.arrNotPassDescs(i).ToString
            Next
        End If
        Return objRetVerify
    End Function

End Class

''' <summary>
''' Result of a verification: bPassVerify is the verdict, and the two arrays hold each failure's
''' category and message at the same index.
''' </summary>
Public Class RET_VERIFY
    Inherits UtyRtnBool

    Public bPassVerify As Boolean
    Public arrNotPassList() As String
    Public arrNotPassListMsg() As String
End Class

''' <summary>
''' Base result carrying RtnBool, which is False unless a method sets it, and an ErrorClass created
''' with each instance for error details.
''' </summary>
Public Class UtyRtnBool
    Public RtnBool As Boolean = False
    Public ErrorClass As New ErrorClass
End Class
