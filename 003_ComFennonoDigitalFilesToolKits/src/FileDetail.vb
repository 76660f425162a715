''' <summary>
''' Describes one file: type, version, document number, name, path, and destruction, keep, creation
''' and document years.
''' </summary>
Public Class FileDetail
    Public Type As String
    Public Version As String
    Public DocNo As String = ""
    Public FileName As String = ""
    Public FilePath As String = ""
    Public DestYear As String = ""
    Public KeepYear As String = "" '20111129 增加保存年限
    Public CreateYear As String = ""
    Public DocYear As String = ""
End Class
