''' <summary>
''' 電子檔案封裝檔在媒體中的檔號與位置
''' </summary>
Public Class ArchiveFileInfo
    ''' <summary>
    ''' Plain data holder with public string fields and no logic, so each value stays Nothing until
    ''' a caller assigns it.
    ''' </summary>
    Public 年度號 As String
    Public 分類號 As String
    Public 案次號 As String
    Public 卷次號 As String
    Public 目次號 As String
    Public 檔案路徑 As String
    Public 電子檔案名稱 As String
End Class
