''' <summary>
''' Holds one error's code, type and message. SetErrName fills all three from ErrMsgGenClass lookups
''' for the given enum value. Until it is called, the read-only properties return empty strings.
''' GetMsgsValue only forwards to ErrMsgGenClass.
''' </summary>
Public Class ErrMsgClass
    Dim m_strErrCode As String = ""
    Dim m_strErrType As String = ""
    Dim m_strErrMsg As String = ""
    Public Sub New()

    End Sub

    Public Sub SetErrName(ByVal errCode As Entity.EnumModule.ErrName)
        m_strErrCode = ErrMsgGenClass.GetErrCode(errCode)
        m_strErrType = ErrMsgGenClass.GetErrType(errCode)
        m_strErrMsg = ErrMsgGenClass.GetErrMsg(errCode)
    End Sub

    Private Function GetMsgsValue() As String
        Return ErrMsgGenClass.GetMsgsValue()
    End Function

    Public ReadOnly Property ErrCode() As String
        Get
            Return m_strErrCode
        End Get
    End Property
    Public ReadOnly Property ErrType() As String
        Get
            Return m_strErrType
        End Get
    End Property
    Public ReadOnly Property ErrMsg() As String
        Get
            Return m_strErrMsg
        End Get
    End Property

End Class
