' Accumulates errors for one operation. Each AddErrorMessage call marks the object as errored,
' keeps the latest level and appends to list fields for name, type, code and message. IsRedirect
' becomes True for database or system level errors and then stays True.
Imports Com.Fennono.DigitalFilesToolKits.Entity.EnumModule
Imports Com.Fennono.DigitalFilesToolKits.Entity
Public Class ErrorClass
    Public IsErr As Boolean = False
    Public ErrLevel As String = ""
    Public ErrName As New ArrayList '錯誤名稱
    Public ErrType As New ArrayList '錯誤類別
    Public ErrCode As New ArrayList '錯誤代碼
    Public ErrMessage As New ArrayList '錯誤訊息
    Public Source As String = ""
    Public StackTrace As String = ""
    Public TargetSite As String = ""
    Public IsRedirect As Boolean = False
    ''' <summary>
    ''' IsRedirect is only reconsidered while it is False, so a later application-level error cannot
    ''' clear a redirect set by an earlier database or system error.
    ''' </summary>
    Public Sub AddErrorMessage(ByVal argErrLevel As String, ByVal argErrName As ErrName, ByVal argErrType As String, ByVal argErrCode As String, ByVal argErrMessage As String, ByVal argSessionId As String)
        Me.IsErr = True
        Me.ErrLevel = argErrLevel
        If Not IsRedirect Then
            Select Case argErrLevel
                Case ErrorLevel.DB_ERR, ErrorLevel.SYS_ERR
                    Dim ex As New System.Exception(argErrMessage)
                    Me.IsRedirect = True
                Case Else
                    Me.IsRedirect = False
            End Select
        End If

        Me.ErrName.Add(argErrName)
        Me.ErrType.Add(argErrType)
        Me.ErrCode.Add(argErrCode)
        Me.ErrMessage.Add(argErrMessage)
    End Sub
    ''' <summary>
    ''' Records an exception as a system error with an empty code. It appends only to ErrCode and
    ''' ErrMessage, so index i of those two lists may not match index i of ErrName and ErrType.
    ''' </summary>
    Public Sub AddErrorMessage(ByVal argException As System.Exception, ByVal argSessionId As String)
        Me.IsErr = True
        Me.IsRedirect = True
        Me.ErrLevel = ErrorLevel.SYS_ERR
        Me.ErrCode.Add("")
        Me.ErrMessage.Add(argException.Message)
        Me.Source = argException.Source
        Me.StackTrace = argException.StackTrace
        Me.TargetSite = argException.TargetSite.ToString()
    End Sub
End Class
