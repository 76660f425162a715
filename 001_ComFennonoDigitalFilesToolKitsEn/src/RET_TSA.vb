''' <summary>
''' 時戳查詢結果
''' </summary>
Public Class RET_TSA
    ''' <summary>
    ''' Plain result holder whose public fields are all set by the caller, so each string stays
    ''' Nothing until assigned.
    ''' </summary>
    Public m_bSuccess As Boolean
    Public m_strTSA As String
    Public m_strHashAlgorithm As String
    Public m_strHashedMessage As String
    Public m_strVersion As String
    Public m_strSerialNumber As String
    Public m_strGenTime As String
    Public m_strAccuracy As String
End Class
