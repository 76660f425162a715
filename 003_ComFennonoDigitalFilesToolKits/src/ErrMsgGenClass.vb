' Keeps a fixed table of message rows and looks rows up by an ErrName enum value used directly as
' the row index. Each row holds a type letter (E, M or W), a three-digit code and a text that may
' contain String.Format placeholders. GetNameValue and GetMsgsValue build script text for a
' browser page. The first declares script variables that map selected ErrName member names to
' their integers. The second lists every message text as quoted, comma-separated strings in table
' order, so a script array indexed by those integers finds the matching text.
Imports Com.Fennono.DigitalFilesToolKits.Entity.EnumModule

Friend Class ErrMsgGenClass
    Private Const ScriptArrayName As String = "msgArray"
    'Header 說明：|  xxx.xxx(函式名稱) |                                                |
    '            |   Line(產生錯誤行數)   |   ErrorNumber (原錯誤數字)                       |
    '            |   Description         |訊息說明                                         |
    '/////////////////////////////////////////////////////////////////////////////////////////
    '//ErrMsgFormat Parameter : 錯誤類別,錯誤代碼,錯誤訊息, 需格式化的參數..(0..N個)
    '////////////////////////////////////////////////////////////////////////////////////////
    '若要新增警示或錯誤訊息，必須依照ErrName.vb的枚舉形態，順序的對應訊息代號，否則會錯誤。
    '/////////////////////////////////////////////////////////////////////////////////////////

    Private Shared ErrMsgArr(,) As String = {{"E", "000", "{0}不可為空白"}, _
                                             {"E", "102", "{0}{1}資料格式不正確。"}, _
                                             {"E", "103", "{0}資料格式不正確。"}, _
                                             {"E", "106", "{0}{1}格式不正確。" & vbLf & "{2}"}, _
                                             {"E", "104", "登入逾時。請重新登錄"}, _
                                             {"E", "105", "登入逾時。取得使用者登錄資料錯誤"}, _
                                             {"E", "110", "{0}{1}資料不存在。" & vbLf & "{2}"}, _
                                             {"E", "999", "{0}"}, _
                                              {"M", "001", "無符合條件資料。"}, _
                                              {"M", "002", "您無權限執行本程式。"}, _
                                              {"M", "003", "取得{0}作業失敗。" & vbLf & "請稍後再試。"}, _
                                             {"M", "999", "{0}"}, _
                                              {"M", "101", "存檔完成"}, _
                                              {"M", "102", "確定要放棄嗎? " & vbLf & "選擇’確定’本次異動資料將會遺失。"}, _
                                              {"M", "103", "確定刪除{0}此筆資料?" & vbLf & "刪除徵資料將會遺失。"}, _
                                              {"M", "104", "您輸入的資料已存在。" & vbLf & "確定要存檔嗎?"}, _
                                              {"M", "105", "您要刪除的資料不存在。刪除失敗。"}, _
                                              {"M", "106", "刪除完成。"}, _
                                              {"M", "107", "資料已輸出至印表機。"}, _
                                              {"M", "300", "資料統計完成!!"}, _
                                              {"W", "100", "{0}代碼:{0}有其他資料使用中，不允許刪除"}}

    ''' <summary>
    ''' The enum's integer value is the first array index, so the row order must follow ErrName's
    ''' declaration order. For example, a value of 1 reads the row {"E","102",...} and returns "E".
    ''' A value outside 0 to the row count minus one throws IndexOutOfRangeException.
    ''' </summary>
    Public Shared Function GetErrType(ByVal argCode As ErrName) As String
        Return ErrMsgArr(argCode, 0)
    End Function

    ''' <summary>
    ''' Uses the same row lookup as GetErrType but returns the code column; for example, a value of
    ''' 2 gives "103".
    ''' </summary>
    Public Shared Function GetErrCode(ByVal argCode As ErrName) As String
        Return ErrMsgArr(argCode, 1)
    End Function
    'Error Message
    Public Shared Function GetErrMsg(ByVal argCode As ErrName) As String
        ' Returns the raw template with placeholders such as {0} and {1} left unfilled for the
        ' caller to format.
        Return ErrMsgArr(argCode, 2)
    End Function

    'Values to iDevfJS 
    Public Shared Function GetNameValue() As String
        ' Each line appends " var Name=Number;" using the enum member's name and its integer
        ' value, so page script can refer to codes by name. Only the members listed here are
        ' exposed.
        Dim strScript As String = "<SCRIPT>"
        strScript += " var " & ErrName.NoData.ToString & "=" & CInt(ErrName.NoData).ToString & ";"
        strScript += " var " & ErrName.遺失外部檔案.ToString & "=" & CInt(ErrName.遺失外部檔案).ToString & ";"
        strScript += " var " & ErrName.UnAllowEmpty.ToString & "=" & CInt(ErrName.UnAllowEmpty).ToString & ";"

        strScript += " var " & ErrName.簽章資料未正確.ToString & "=" & CInt(ErrName.簽章資料未正確).ToString & ";"
        strScript += " var " & ErrName.文書資料未正確.ToString & "=" & CInt(ErrName.文書資料未正確).ToString & ";"
        strScript += " var " & ErrName.外部檔案資料未正確.ToString & "=" & CInt(ErrName.外部檔案資料未正確).ToString & ";"
        strScript += " var " & ErrName.雜湊值資料未正確.ToString & "=" & CInt(ErrName.雜湊值資料未正確).ToString & ";"
        strScript += " var " & ErrName.雜湊值資料未計算.ToString & "=" & CInt(ErrName.雜湊值資料未計算).ToString & ";"
        strScript += " var " & ErrName.XML值未ENCODING.ToString & "=" & CInt(ErrName.XML值未ENCODING).ToString & ";"

        strScript += " var " & ErrName.InFormatErr1.ToString & "=" & CInt(ErrName.InFormatErr1).ToString & ";"

        strScript += " var " & ErrName.驗章失敗.ToString & "=" & CInt(ErrName.驗章失敗).ToString & ";"
        strScript += " var " & ErrName.時間戳得TOKEN資料不正確.ToString & "=" & CInt(ErrName.時間戳得TOKEN資料不正確).ToString & ";"
        strScript += " var " & ErrName.UnAllowEmpty.ToString & "=" & CInt(ErrName.UnAllowEmpty).ToString & ";"

        strScript += " var " & ErrName.系統無此功能.ToString & "=" & CInt(ErrName.系統無此功能).ToString & ";"
        strScript += " var " & ErrName.TimeOut2.ToString & "=" & CInt(ErrName.TimeOut2).ToString & ";"

        strScript += "</Script>"
        Return strScript
    End Function


    '連動Class JS Function
    Public Shared Function GetMsgsValue() As String
        Dim sErrMsg As String = ""
        ' The first row is written without a leading comma and the loop adds a comma before each
        ' later row, giving "a","b","c". An empty table yields an empty string.
        If ErrMsgArr.GetLength(0) > 0 Then
            ' Line feeds become the two characters \n so each text stays on one line inside a
            ' script string literal. For example, the M 003 text becomes one quoted string with \n
            ' between its two sentences.
            sErrMsg = """" & ErrMsgArr(0, 2).Replace(vbLf, "\n") & """"
        End If
        For iMsg As Integer = 1 To ErrMsgArr.GetLength(0) - 1
            sErrMsg += ",""" & ErrMsgArr(iMsg, 2).Replace(vbLf, "\n") & """"
        Next
        Return sErrMsg
    End Function

    Public Shared Function GetArrayName() As String
        Return ScriptArrayName
    End Function
End Class
