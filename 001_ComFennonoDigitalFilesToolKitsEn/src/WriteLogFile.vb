Imports System.IO
Imports System.Text

''' <summary>
''' 封裝作業紀錄檔，寫在指定的紀錄檔路徑下
''' </summary>
Public Class WriteLogFile
    Private ReadOnly _logFileName As String

    Public Sub New(ByVal logPath As String)
        ' The name carries the construction time to the second, so two instances created within
        ' the same second write to one file.
        _logFileName = Path.Combine(logPath, "封裝紀錄_" & DateTime.Now.ToString("yyyyMMddHHmmss") & ".log")
    End Sub

    Public ReadOnly Property LogFileName As String
        Get
            Return _logFileName
        End Get
    End Property

    '加上時間的紀錄
    Public Sub AddLog(ByVal message As String)
        WriteLog(DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & message)
    End Sub

    '原文寫入的紀錄
    Public Sub WriteLog(ByVal message As String)
        ' Each call opens, appends to and closes the file, and the first call creates it. A
        ' missing folder makes the call throw.
        File.AppendAllText(_logFileName, message & Environment.NewLine, Encoding.UTF8)
    End Sub
End Class
