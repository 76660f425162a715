' Shared helpers: message boxes with fixed captions, trimmed string min/max, INI settings files
' created under a given folder, a persistent plan-number counter, sorted distinct random indexes,
' compact date/time stamps and a tolerant integer conversion. GetPlanNo is the only routine that
' both reads and writes an INI file. It calls CreateSettingFile when PlanNO.ini is missing beside
' the executable, then relies on the Startup section and the ClearYear and ClearNo keys that
' method writes.
Imports IniFile
Imports System.IO

Public Module Module1
#Region "訊息"
    ''' <summary>
    ''' Each message helper shows a blocking box with a single OK button; the helpers differ only in
    ''' caption and icon.
    ''' </summary>
    Public Sub ShowWarnMsg(ByVal Msg As String)
        MessageBox.Show(Msg, "警告", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub
    Public Sub ShowErrMsg(ByVal Msg As String)
        MessageBox.Show(Msg, "錯誤", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
    Public Sub ShowInfoMsg(ByVal Msg As String)
        MessageBox.Show(Msg, "訊息", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
#End Region

#Region "取得較小字串"
    ''' <summary>
    ''' Both arguments are trimmed before the culture-sensitive CompareTo, so the returned text is
    ''' trimmed; when they compare equal, s2 is returned. Passing Nothing throws on Trim.
    ''' </summary>
    Public Function GetMinString(ByVal s1 As String, ByVal s2 As String) As String
        s1 = s1.Trim
        s2 = s2.Trim
        If s1.CompareTo(s2) < 0 Then
            Return s1
        Else
            Return s2
        End If
    End Function
#End Region

#Region "取得較大字串"

    ''' <summary>
    ''' Mirrors GetMinString with the branches swapped; on equal input, the trimmed s1 is returned.
    ''' </summary>
    Public Function GetMaxString(ByVal s1 As String, ByVal s2 As String) As String
        s1 = s1.Trim
        s2 = s2.Trim
        If s1.CompareTo(s2) < 0 Then
            Return s2
        Else
            Return s1
        End If
    End Function
#End Region

#Region "產生計畫編號"
    ''' <summary>
    ''' Each call advances and saves the counter, so a number is used up even if the caller discards
    ''' it.
    ''' </summary>
    Public Function GetPlanNo() As String
        Dim PlanNoFile As String = "PlanNO.ini"
        Dim PlanNoFileKeys As ArrayList = New ArrayList
        Dim tKey As KEY
        Dim tYear As String = ""
        Dim tNo As Integer
        Try
            If Not File.Exists(Application.StartupPath & "\" & PlanNoFile) Then
                CreateSettingFile(Application.StartupPath)
            End If
            Dim ini As IniFile.IniFile = New IniFile.IniFile(Application.StartupPath & "\" & PlanNoFile, False)
            PlanNoFileKeys = ini.GetKeys("Startup")
            For Each tKey In PlanNoFileKeys
                Select Case tKey.Name
                    Case "ClearYear"
                        tYear = tKey.Value
                    Case "ClearNo"
                        ' An empty ClearNo reads as 0; a non-numeric value makes the implicit
                        ' conversion throw, and the Catch turns that into an empty result.
                        tNo = IIf((tKey.Value <> ""), tKey.Value, 0)
                End Select
            Next
            ' The year part is today's year minus 1911, left-padded to three digits. If it differs
            ' from the stored ClearYear, including the empty value a fresh file holds, the counter
            ' restarts at 1; otherwise it is incremented.
            If tYear <> (Today.Year - 1911).ToString.PadLeft(3, "0") Then
                tYear = (Today.Year - 1911).ToString.PadLeft(3, "0")
                tNo = 1
            Else
                tNo += 1
            End If
            ini.ChangeValue("ClearYear", "Startup", tYear)
            ini.ChangeValue("ClearNo", "Startup", CStr(tNo))
            ini.Save(Application.StartupPath & "\" & PlanNoFile)
            ' Example: year 2024 gives "113" and counter 7 gives "00007", so the result is
            ' "11300007". PadLeft never truncates, so counters above 99999 make the string longer.
            GetPlanNo = tYear & tNo.ToString.PadLeft(5, "0")
        Catch ex As Exception
            MsgBox(ex.Message)
            ' Any failure shows a message box and yields an empty string, which callers must treat
            ' as no plan number.
            GetPlanNo = ""
        End Try
    End Function
    ''' <summary>
    ''' Seeds PlanNO.ini with an empty ClearYear and a ClearNo of 0, so the first GetPlanNo call
    ''' starts the counter at 1.
    ''' </summary>
    Public Sub CreateSettingFile(ByVal Path As String)
        Dim tFile As String = "PlanNO.ini"
        Try
            If Directory.Exists(Path) = False Then
                Directory.CreateDirectory(Path)
            End If
            Dim ini As IniFile.IniFile = New IniFile.IniFile(Path & "\" & tFile, True)
            ini.AddSection("Startup", False)
            ini.AddKey("ClearYear", "", "Startup", False, Nothing)
            ini.AddKey("ClearNo", "0", "Startup", False, Nothing)
            ini.Save(Path & "\" & tFile)
        Catch ex As Exception
            ' Errors only produce a message box; the caller is not told whether the file was
            ' written.
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Writes History.ini with sample-selection defaults: sampleAll, EnveElecFile and
    ''' sampleAmountType set to "True", sampleAmount set to "5" and the rest empty.
    ''' CreateCommandlineHistory writes a file of the same name with a different key set.
    ''' </summary>
    Public Sub CreateGetCommandlineSample(ByVal Path As String)
        Dim File As String = "History.ini"
        Try
            If Directory.Exists(Path) = False Then
                Directory.CreateDirectory(Path)
            End If
            Dim ini As IniFile.IniFile = New IniFile.IniFile(Path & "\" & File, True)
            ini.AddSection("Startup", False)
            ini.AddKey("txYearS1", "", "Startup", False, Nothing)
            ini.AddKey("txYearE1", "", "Startup", False, Nothing)
            ini.AddKey("sampleAll", "True", "Startup", False, Nothing)
            ini.AddKey("sampleYear", "", "Startup", False, Nothing)
            ini.AddKey("EnveElecFile", "True", "Startup", False, Nothing)
            ini.AddKey("EnveElecPhoto", "", "Startup", False, Nothing)
            ini.AddKey("EnveElecAll", "", "Startup", False, Nothing)
            ini.AddKey("sampleAmountType", "True", "Startup", False, Nothing)
            ini.AddKey("sampleAmount", "5", "Startup", False, Nothing)
            ini.AddKey("samplePercentageType", "", "Startup", False, Nothing)
            ini.AddKey("samplePercentage", "", "Startup", False, Nothing)
            ini.Save(Path & "\" & File)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    Public Sub CreateCommandlineHistory(ByVal Path As String)
        Dim File As String = "History.ini"
        Try
            If Directory.Exists(Path) = False Then
                Directory.CreateDirectory(Path)
            End If
            Dim ini As IniFile.IniFile = New IniFile.IniFile(Path & "\" & File, True)
            ini.AddSection("Startup", False)
            ini.AddKey("HistoryItem", "", "Startup", False, Nothing)
            ini.AddKey("HistoryPlanNo", "", "Startup", False, Nothing)
            ini.AddKey("HistoryDate", "", "Startup", False, Nothing)
            ini.AddKey("HistoryRangeS", "", "Startup", False, Nothing)
            ini.AddKey("HistoryRangeE", "", "Startup", False, Nothing)
            ini.AddKey("HistoryOnLineAmount", "", "Startup", False, Nothing)
            ini.AddKey("HistoryPaperAmount", "", "Startup", False, Nothing)
            ini.Save(Path & "\" & File)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Writes Environment.ini with ten App, nine DB and three Store keys, all empty.
    ''' </summary>
    Public Sub CreateEnvironmentFile(ByVal Path As String)
        Dim File As String = "Environment.ini"
        Try
            If Directory.Exists(Path) = False Then
                Directory.CreateDirectory(Path)
            End If
            Dim ini As IniFile.IniFile = New IniFile.IniFile(Path & "\" & File, True)
            ini.AddSection("Startup", False)
            ini.AddKey("App1", "", "Startup", False, Nothing)
            ini.AddKey("App2", "", "Startup", False, Nothing)
            ini.AddKey("App3", "", "Startup", False, Nothing)
            ini.AddKey("App4", "", "Startup", False, Nothing)
            ini.AddKey("App5", "", "Startup", False, Nothing)
            ini.AddKey("App6", "", "Startup", False, Nothing)
            ini.AddKey("App7", "", "Startup", False, Nothing)
            ini.AddKey("App8", "", "Startup", False, Nothing)
            ini.AddKey("App9", "", "Startup", False, Nothing)
            ini.AddKey("App10", "", "Startup", False, Nothing)
            ini.AddKey("DB1", "", "Startup", False, Nothing)
            ini.AddKey("DB2", "", "Startup", False, Nothing)
            ini.AddKey("DB3", "", "Startup", False, Nothing)
            ini.AddKey("DB4", "", "Startup", False, Nothing)
            ini.AddKey("DB5", "", "Startup", False, Nothing)
            ini.AddKey("DB6", "", "Startup", False, Nothing)
            ini.AddKey("DB7", "", "Startup", False, Nothing)
            ini.AddKey("DB8", "", "Startup", False, Nothing)
            ini.AddKey("DB9", "", "Startup", False, Nothing)
            ini.AddKey("Store1", "", "Startup", False, Nothing)
            ini.AddKey("Store2", "", "Startup", False, Nothing)
            ini.AddKey("Store3", "", "Startup", False, Nothing)
            ini.Save(Path & "\" & File)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
#End Region

#Region "取得亂數"
    ''' <summary>
    ''' Returns Count distinct integers from 0 to Max-1 in ascending order, using a partial
    ''' Fisher-Yates draw. Count must not exceed Max, because once the pool is empty r.Next receives
    ''' a negative bound and throws. A Count of 0 yields an empty array.
    ''' </summary>
    Public Function GetRandom(ByVal Max As Integer, ByVal Count As Integer) As Integer()
        ' The seed is the time of day as HHmmssfff, at most 235959999, which fits an Integer; two
        ' calls within the same millisecond produce the same draw.
        Dim Seed As Integer = Integer.Parse(DateTime.Now.ToString("HHmmssfff"))
        Dim Result(Count - 1) As Integer
        Dim OriginalList(Max - 1) As Integer
        Dim tMaxValue As Integer = Max
        Dim RandomIndex As Integer = 0
        Dim ORGList As ArrayList = New ArrayList
        Dim r As Random = New Random(Seed)
        For i As Integer = 0 To Max - 1
            OriginalList(i) = i
        Next
        For j As Integer = 0 To Count - 1
            ' Draw from the first tMaxValue unused slots, then move the last unused value into the
            ' drawn slot so no value repeats. Example: with Max 5 and Count 2, a first draw at
            ' index 1 records 1 and leaves the pool 0,4,2,3. A second draw at index 3 records 3,
            ' giving {1,3}.
            RandomIndex = r.Next(tMaxValue)
            ORGList.Add(OriginalList(RandomIndex))
            tMaxValue -= 1
            OriginalList(RandomIndex) = OriginalList(tMaxValue)
        Next
        ORGList.Sort()
        For j As Integer = 0 To Count - 1
            Result(j) = Integer.Parse(ORGList(j).ToString)
        Next
        GetRandom = Result
    End Function

#End Region

#Region "取得時間字串"
    ''' <summary>
    ''' argType 1 gives HHmmss, 2 gives the date followed by the time, and any other value gives
    ''' only the date. The date uses the year minus 1911 padded to three digits, so 2024-03-05
    ''' 14:07:09 with argType 2 gives "1130305140709".
    ''' </summary>
    Public Function GetNowDateTime(ByVal argType As Integer) As String
        ' Now is read once, so the date and time parts come from the same instant.
        Dim tNow As DateTime = System.DateTime.Now
        Dim tyear As String = ""
        Dim tmonth As String = ""
        Dim tDay As String = ""
        Dim thh As String = ""
        Dim tmm As String = ""
        Dim tss As String = ""
        Dim rResult As String = ""
        tyear = (tNow.Year - 1911).ToString()
        If tyear.Length = 1 Then tyear = "00" & tyear Else If tyear.Length = 2 Then tyear = "0" & tyear
        tmonth = tNow.Month.ToString()
        If tmonth.Length = 1 Then tmonth = "0" & tmonth
        tDay = tNow.Day.ToString()
        If tDay.Length = 1 Then tDay = "0" & tDay
        Dim rDate As String = tyear & tmonth & tDay
        thh = tNow.Hour.ToString()
        If thh.Length = 1 Then thh = "0" & thh
        tmm = tNow.Minute.ToString()
        If tmm.Length = 1 Then tmm = "0" & tmm
        tss = tNow.Second.ToString()
        If tss.Length = 1 Then tss = "0" & tss
        Dim rTime As String = thh & tmm & tss
        Select Case argType
            Case 1
                rResult = rTime
            Case 2
                rResult = rDate & rTime
            Case 0
                rResult = rDate
            Case Else
                rResult = rDate
        End Select
        GetNowDateTime = rResult
    End Function
#End Region

#Region "CInt"
    ''' <summary>
    ''' Returns 0 whenever CInt throws, for example on non-numeric text or an out-of-range value, so
    ''' a 0 result doesn't distinguish failure from a real zero.
    ''' </summary>
    Public Function CIntSafe(ByVal obj As Object) As Integer
        Try
            Return CInt(obj)
        Catch ex As Exception
            Return 0
        End Try
    End Function
#End Region

End Module
