Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Public Module PublicFunctions
    ''' <summary>
    ''' 取得系統日期：argType 0 為日期，1 為日期加時間；argCalendar 0 為西元年，1 為民國年
    ''' </summary>
    Public Function GetSysDateTime(ByVal argType As Integer, ByVal argCalendar As Integer) As String
        Dim now As DateTime = DateTime.Now
        ' The 民國 year is the Gregorian year minus 1911, padded to three digits. With argCalendar 1
        ' the result has 7 digits, or 13 with time; otherwise it has 8 or 14. Any argType other
        ' than 1 gives the date only.
        Dim strYear As String = If(argCalendar = 1, (now.Year - 1911).ToString.PadLeft(3, "0"c), now.Year.ToString)
        Dim strDate As String = strYear & now.ToString("MMdd")
        If argType = 1 Then strDate &= now.ToString("HHmmss")
        Return strDate
    End Function

    ''' <summary>
    ''' 去除字串中的中文（非 ASCII）字元，例如文號中的機關字
    ''' </summary>
    Public Function DeleteChinese(ByVal argStr As String) As String
        ' Nothing gives an empty string. Every character above code point 127 is removed,
        ' including full-width digits and punctuation.
        Return Regex.Replace(If(argStr, ""), "[^\x00-\x7F]", "")
    End Function

    ''' <summary>
    ''' 將資料表依欄位順序存成 CSV 檔
    ''' </summary>
    Public Function SaveFileToCSV(ByVal argPath As String, ByVal argTable As DataTable, ByVal argColumns As DataColumnCollection) As Boolean
        Try
            Dim sb As New StringBuilder
            ' The header and field order follow argColumns, which need not be argTable's own
            ' columns. A column missing from the table is written as an empty field, and any
            ' failure, such as a locked file, returns False.
            sb.AppendLine(String.Join(",", argColumns.Cast(Of DataColumn).Select(Function(c) CSVField(c.ColumnName))))
            For Each dr As DataRow In argTable.Rows
                sb.AppendLine(String.Join(",", argColumns.Cast(Of DataColumn).Select(Function(c) CSVField(If(argTable.Columns.Contains(c.ColumnName), dr(c.ColumnName).ToString, "")))))
            Next
            ' Encoding.UTF8 makes WriteAllText write a byte-order mark first.
            File.WriteAllText(argPath, sb.ToString, Encoding.UTF8)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function CSVField(ByVal argValue As String) As String
        ' Fields containing a comma, quote, CR or LF are wrapped in quotes with inner quotes
        ' doubled, so a"b becomes "a""b".
        If argValue.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
            Return """" & argValue.Replace("""", """""") & """"
        End If
        Return argValue
    End Function

    ''' <summary>
    ''' 是否為正整數
    ''' </summary>
    Public Function CheckNumber(ByVal argStr As String) As Boolean
        Dim n As Integer
        ' Non-numeric, out-of-range, zero and negative text return False. TryParse allows
        ' surrounding whitespace and a leading sign, so " +5 " returns True.
        Return Integer.TryParse(argStr, n) AndAlso n > 0
    End Function

    ''' <summary>
    ''' 以關聯的程式開啟檔案。Mono 的 Process.Start(檔案) 在 Unix 上不會交給 xdg-open(存取被拒)，故在該處直接交給它
    ''' </summary>
    Public Sub OpenDocument(ByVal argPath As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            ' Backslashes become slashes and the path is quoted, so a path with spaces is passed
            ' as one argument.
            Process.Start("xdg-open", """" & argPath.Replace("\", "/") & """")
        Else
            Process.Start(argPath)
        End If
    End Sub
End Module
