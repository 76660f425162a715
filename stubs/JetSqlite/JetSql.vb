' A stand-in for the Jet OLE DB engine (Microsoft.Jet.OLEDB.4.0), written for this project.
' This part turns the Jet SQL the program sends into SQLite SQL. Only what the program's SQL
' uses differs between the two:
' - a #date# literal is a date: it becomes the text 'yyyy-MM-dd HH:mm:ss', the form in which
'   dates are stored, so comparisons and BETWEEN on date columns compare dates;
' - text given to a date column in INSERT ... VALUES is turned into a date, as Jet does, and
'   stored in that form.
' The rest ("?" parameters, INNER JOIN, DISTINCT, LIKE with %, NOT IN, ORDER BY) SQLite takes
' as written.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Friend Module JetSql

    Friend Const DateFormat As String = "yyyy-MM-dd HH:mm:ss"

    Private ReadOnly InsertHead As New Regex("^\s*insert\s+into\s+(\[[^\]]+\]|\w+)\s*\(([^)]*)\)\s*values\s*\(",
                                             RegexOptions.IgnoreCase Or RegexOptions.Singleline)

    Friend Function Translate(sql As String, connection As JetSqliteConnection) As String
        sql = ReplaceDateLiterals(sql)
        Dim m = InsertHead.Match(sql)
        If m.Success Then sql = DateValuesOfInsert(sql, m, connection.DateColumns(Unbracket(m.Groups(1).Value)))
        Return sql
    End Function

    ''' <summary>
    ''' #...# outside string literals. Jet reads these as US (month/day/year) or year/month/day
    ''' dates, which is how the invariant culture reads them; a date that is no US date (such as
    ''' 25/12/2024 from ToShortDateString) Jet reads by the regional settings.
    ''' </summary>
    Private Function ReplaceDateLiterals(sql As String) As String
        If sql.IndexOf("#"c) < 0 Then Return sql
        Dim sb As New StringBuilder
        Dim i As Integer = 0
        While i < sql.Length
            Select Case sql(i)
                Case "'"c
                    Dim j = EndOfText(sql, i)
                    sb.Append(sql, i, j - i)
                    i = j
                Case "#"c
                    Dim j = sql.IndexOf("#"c, i + 1)
                    Dim text = sql.Substring(i + 1, j - i - 1)
                    Dim d As Date
                    If Not Date.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then d = Date.Parse(text, CultureInfo.CurrentCulture)
                    sb.Append("'").Append(d.ToString(DateFormat, CultureInfo.InvariantCulture)).Append("'")
                    i = j + 1
                Case Else
                    sb.Append(sql(i))
                    i += 1
            End Select
        End While
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' The index just past the string literal that starts at start ('' inside it is a quote).
    ''' </summary>
    Private Function EndOfText(sql As String, start As Integer) As Integer
        Dim k As Integer = start + 1
        Do
            k = sql.IndexOf("'"c, k)
            If k < 0 Then Return sql.Length
            If k + 1 < sql.Length AndAlso sql(k + 1) = "'"c Then
                k += 2
            Else
                Return k + 1
            End If
        Loop
    End Function

    ''' <summary>
    ''' In "Insert Into T (a,b,...) Values(x,y,...)" the text literal given to each date column of T
    ''' is read as a date in the current culture (Jet converts text by the regional settings) and
    ''' written in the stored form.
    ''' </summary>
    Private Function DateValuesOfInsert(sql As String, head As Match, dateColumns As List(Of String)) As String
        If dateColumns.Count = 0 Then Return sql
        Dim columns = head.Groups(2).Value.Split(","c)
        Dim valuesStart = head.Index + head.Length
        Dim valuesEnd = sql.LastIndexOf(")"c)
        Dim values As New List(Of String)
        Dim i As Integer = valuesStart
        Dim itemStart As Integer = valuesStart
        While i < valuesEnd
            If sql(i) = "'"c Then
                i = EndOfText(sql, i)
            Else
                If sql(i) = ","c Then
                    values.Add(sql.Substring(itemStart, i - itemStart))
                    itemStart = i + 1
                End If
                i += 1
            End If
        End While
        values.Add(sql.Substring(itemStart, valuesEnd - itemStart))

        For c As Integer = 0 To Math.Min(columns.Length, values.Count) - 1
            Dim v = values(c).Trim()
            Dim column = Unbracket(columns(c).Trim())
            If v.StartsWith("'") AndAlso dateColumns.Exists(Function(n) String.Equals(n, column, StringComparison.OrdinalIgnoreCase)) Then
                Dim d = Date.Parse(v.Substring(1, v.Length - 2).Replace("''", "'"), CultureInfo.CurrentCulture)
                values(c) = "'" & d.ToString(DateFormat, CultureInfo.InvariantCulture) & "'"
            End If
        Next
        Return sql.Substring(0, valuesStart) & String.Join(",", values) & sql.Substring(valuesEnd)
    End Function

    Private Function Unbracket(name As String) As String
        If name.StartsWith("[") AndAlso name.EndsWith("]") Then Return name.Substring(1, name.Length - 2)
        Return name
    End Function
End Module
