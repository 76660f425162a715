' Builds the report tables for the detail screen and tallies per-year statistics for two of them.
' FitToTable gets an empty, typed table from CreateTable. For "Att5" and "Att6" it then walks the
' query rows and passes each count to SetCalcValue, and finally hands the table to SetDataTable.
' SetCalcValue adds counts into per-year-bucket ListDictionary objects in u_CalcInfo, or in
' u_CalcInfoF for rows whose KeepYear is "99". It also records each new key in u_arrType2 or
' u_arrType3. Before FitToTable runs, those collections must already hold a dictionary for every
' year bucket that can occur.
Imports System.Data.SqlClient

Imports Com.Fennono.DigitalFilesToolKits.Utilities
Imports Com.Fennono.DigitalFilesToolKits.DataAccess
Imports Com.Fennono.DigitalFilesToolKits.Entity

Partial Public Class frmDetailScreen
    Inherits System.Windows.Forms.Form

#Region "[Variable]"
    '案件檢查結果

#End Region

#Region "[Method]"
    Private Function GetDocDate() As Boolean
        Return True
        Dim myDataTable As DataTable
        Dim myDataRow As DataRow

    End Function

    ''' <summary>
    ''' Returns a table shaped for Type. Only "Att5" and "Att6" are processed here, and they feed
    ''' the shared counters rather than adding rows to dt directly. Any other Type returns the bare
    ''' schema from CreateTable.
    ''' </summary>
    Private Function FitToTable(ByVal MainTable As DataTable, ByVal Type As String) As DataTable

        ' The schema depends only on Type, so dt has the same columns whether or not MainTable has
        ' rows.
        Dim dt As DataTable = CreateTable(Type)
        Dim str1 As String = ""
        Dim str2 As String = ""
        Dim str3 As String = ""
        Dim str4 As String = ""
        Dim str5 As String = ""
        Dim str6 As String = ""
        Dim str7 As String = ""
        Dim str8 As String = ""
        Dim DestYear As String = ""
        Dim filetype As String = ""
        Dim evetype As String = ""
        Dim ver As String = ""
        Dim forever As String = ""
        Dim ten As String = ""
        Dim seven As String = ""
        Dim five As String = ""
        Dim other As String = ""
        Dim Elen As String = ""
        Dim Olen As String = ""
        Dim Tlen As String = ""
        Dim Plen As String = ""
        Dim Ealg As String = ""
        Dim Oalg As String = ""
        Dim Talg As String = ""
        Dim Palg As String = ""
        Dim Halg As String = ""
        Dim total As String = ""

        ' When MainTable is empty, no case runs and SetDataTable is never called, so the caller
        ' gets the empty schema and the counters are unchanged.
        Dim rowCnt = MainTable.Rows.Count
        Dim ischkdexist As Boolean = False
        Dim dr_presave As DataRow = Nothing
        If rowCnt > 0 Then


            Select Case Type

                ' Each row adds its CNT value to the key "Type｜Version" in the year bucket chosen
                ' from the DestYear column. Example: KeepYear "10", DestYear "115", Type "A",
                ' Version "1.0", CNT 4 leads to SetCalcValue("115", "A｜1.0", "2", 4).
                Case "Att5"
                    For I As Integer = 0 To rowCnt - 1
                        ' These assignments use ToString as Att6 does, so DBNull in KeepYear,
                        ' DestYear, Type or Version becomes an empty string. CNT
                        ' must convert to Integer.
                        DestYear = MainTable.Rows(I)("KeepYear").ToString
                        str2 = MainTable.Rows(I)("DestYear").ToString
                        filetype = MainTable.Rows(I)("Type").ToString
                        ver = MainTable.Rows(I)("Version").ToString
                        '統計數位化檔案格式
                        If filetype <> "" Then
                            ' This is an exact string match, so only "99" sends the count to the
                            ' "2F" accumulator; every other KeepYear, including an empty one, goes
                            ' to "2".
                            If DestYear = "99" Then
                                SetCalcValue(str2, filetype & "｜" & ver, "2F", MainTable.Rows(I)("CNT"))
                            Else
                                SetCalcValue(str2, filetype & "｜" & ver, "2", MainTable.Rows(I)("CNT"))
                            End If
                        End If

                    Next
                    ' Runs once after the loop, even if every row was skipped, and receives the
                    ' same dt this function returns.
                    SetDataTable("Att5", dt)

                ' Unlike Att5, each row here adds exactly 1 per algorithm entry it has, so a row
                ' can add up to five counts under five different keys.
                Case "Att6"
                    Dim ExistGUI As String = ""
                    For II As Integer = 0 To rowCnt - 1
                        str2 = MainTable.Rows(II)("DestYear").ToString '入庫年度
                        DestYear = MainTable.Rows(II)("KeepYear").ToString '保存年度
                        Elen = MainTable.Rows(II)("EnvelomentLen").ToString
                        Olen = MainTable.Rows(II)("OrgSignLen").ToString
                        Tlen = MainTable.Rows(II)("TdesLen").ToString
                        Plen = MainTable.Rows(II)("PerSignLen").ToString
                        Ealg = MainTable.Rows(II)("EnvelomentAlg").ToString
                        Oalg = MainTable.Rows(II)("OrgSignAlog").ToString
                        Talg = MainTable.Rows(II)("TdesAlog").ToString
                        Palg = MainTable.Rows(II)("PerSignAlog").ToString
                        Halg = MainTable.Rows(II)("HashAlog").ToString

                        ' The class is picked once per row, and all five keys from that row go to
                        ' the same accumulator.
                        If DestYear = "99" Then
                            ExistGUI = "3F"
                        Else
                            ExistGUI = "3"
                        End If

                        ' Both the algorithm and the length must be non-empty. For example, Ealg
                        ' "X" with Elen "2048" counts 1 under "數位信封｜X｜2048 bits", while Ealg "X"
                        ' with an empty Elen counts nothing.
                        If Ealg <> "" AndAlso Elen <> "" Then
                            SetCalcValue(str2, "數位信封" & "｜" & Ealg & "｜" & Elen & " bits", ExistGUI, 1)
                        End If

                        If Oalg <> "" AndAlso Olen <> "" Then
                            SetCalcValue(str2, "機關憑證" & "｜" & Oalg & "｜" & Olen & " bits", ExistGUI, 1)
                        End If

                        If Talg <> "" AndAlso Tlen <> "" Then
                            SetCalcValue(str2, "加 密" & "｜" & Talg & "｜" & Tlen & " bits", ExistGUI, 1)
                        End If
                        If Palg <> "" AndAlso Plen <> "" Then
                            SetCalcValue(str2, "個人簽章" & "｜" & Palg & "｜" & Plen & " bits", ExistGUI, 1)
                        End If

                        ' The hash entry has no length, so it only needs Halg, and its key ends in
                        ' "｜－" instead of a bit count.
                        If Halg <> "" Then
                            SetCalcValue(str2, "雜 湊 值" & "｜" & Halg & "｜－", ExistGUI, 1)
                        End If

                    Next
                    ' Like Att5, this runs after the loop whatever the rows held.
                    SetDataTable("Att6", dt)

            End Select

        End If

        Return dt

    End Function

    ''' <summary>
    ''' Returns a new table named Type, with only string columns whose names and order the table's
    ''' consumers rely on. An unrecognised Type gives a named table with no columns.
    ''' </summary>
    Private Function CreateTable(ByVal Type As String) As DataTable

        ' The table name is the Type string itself, for example "Att5".
        Dim dt As New DataTable(Type)

        Select Case Type
            Case "Att1"
                Dim col As New DataColumn
                col.DataType = System.Type.GetType("System.String")
                col.ColumnName = "SIGN_TYPE"
                dt.Columns.Add(col)

                Dim col1 As New DataColumn
                col1.DataType = System.Type.GetType("System.String")
                col1.ColumnName = "ENVE_FORMAT"
                dt.Columns.Add(col1)

                Dim col2 As New DataColumn
                col2.DataType = System.Type.GetType("System.String")
                col2.ColumnName = "ENVE_VER"
                dt.Columns.Add(col2)

                Dim col3 As New DataColumn
                col3.DataType = System.Type.GetType("System.String")
                col3.ColumnName = "CNT"
                dt.Columns.Add(col3)

            ' "Att2" deliberately gets a named table with no columns.
            Case "Att2"

            Case "Att3"
                Dim col As New DataColumn
                col.DataType = System.Type.GetType("System.String")
                col.ColumnName = "NUM"
                dt.Columns.Add(col)

                Dim col1 As New DataColumn
                col1.DataType = System.Type.GetType("System.String")
                col1.ColumnName = "DOC_NO"
                dt.Columns.Add(col1)

                Dim col2 As New DataColumn
                col2.DataType = System.Type.GetType("System.String")
                col2.ColumnName = "FILE_NO"
                dt.Columns.Add(col2)

                Dim col3 As New DataColumn
                col3.DataType = System.Type.GetType("System.String")
                col3.ColumnName = "CHECK_ITEM"
                dt.Columns.Add(col3)

                Dim col4 As New DataColumn
                col4.DataType = System.Type.GetType("System.String")
                col4.ColumnName = "ERROR_DESC"
                dt.Columns.Add(col4)

            Case "Att3Desc"
                Dim col As New DataColumn
                col.DataType = System.Type.GetType("System.String")
                col.ColumnName = "DESC"
                dt.Columns.Add(col)

            Case "Att4"
                Dim col As New DataColumn
                col.DataType = System.Type.GetType("System.String")
                col.ColumnName = "SIGN_TYPE"
                dt.Columns.Add(col)

                Dim col1 As New DataColumn
                col1.DataType = System.Type.GetType("System.String")
                col1.ColumnName = "ENVE_FORMAT"
                dt.Columns.Add(col1)

                Dim col2 As New DataColumn
                col2.DataType = System.Type.GetType("System.String")
                col2.ColumnName = "ENVE_VER"
                dt.Columns.Add(col2)

                Dim col3 As New DataColumn
                col3.DataType = System.Type.GetType("System.String")
                col3.ColumnName = "NUM"
                dt.Columns.Add(col3)

                Dim col4 As New DataColumn
                col4.DataType = System.Type.GetType("System.String")
                col4.ColumnName = "SAM_NUM"
                dt.Columns.Add(col4)

                Dim col5 As New DataColumn
                col5.DataType = System.Type.GetType("System.String")
                col5.ColumnName = "ERROR_NUM"
                dt.Columns.Add(col5)

            ' "Att4Desc", "Att3Desc" and "Att4SamplingList" all share a single DESC column.
            Case "Att4Desc"
                Dim col As New DataColumn
                col.DataType = System.Type.GetType("System.String")
                col.ColumnName = "DESC"
                dt.Columns.Add(col)

            Case "Att4SamplingList"

                Dim col As New DataColumn
                col.DataType = System.Type.GetType("System.String")
                col.ColumnName = "DESC"
                dt.Columns.Add(col)

            ' "Att5" and "Att6" share the same layout: YEAR, DATA1 through DATA5, PAGE and HEADER.
            Case "Att5"

                Dim col As New DataColumn
                col.DataType = System.Type.GetType("System.String")
                col.ColumnName = "YEAR"
                dt.Columns.Add(col)

                Dim col1 As New DataColumn
                col1.DataType = System.Type.GetType("System.String")
                col1.ColumnName = "DATA1"
                dt.Columns.Add(col1)

                Dim col2 As New DataColumn
                col2.DataType = System.Type.GetType("System.String")
                col2.ColumnName = "DATA2"
                dt.Columns.Add(col2)

                Dim col3 As New DataColumn
                col3.DataType = System.Type.GetType("System.String")
                col3.ColumnName = "DATA3"
                dt.Columns.Add(col3)

                Dim col4 As New DataColumn
                col4.DataType = System.Type.GetType("System.String")
                col4.ColumnName = "DATA4"
                dt.Columns.Add(col4)

                Dim col5 As New DataColumn
                col5.DataType = System.Type.GetType("System.String")
                col5.ColumnName = "DATA5"
                dt.Columns.Add(col5)

                Dim col6 As New DataColumn
                col6.DataType = System.Type.GetType("System.String")
                col6.ColumnName = "PAGE"
                dt.Columns.Add(col6)

                Dim col7 As New DataColumn
                col7.DataType = System.Type.GetType("System.String")
                col7.ColumnName = "HEADER"
                dt.Columns.Add(col7)

            Case "Att6"
                Dim col As New DataColumn
                col.DataType = System.Type.GetType("System.String")
                col.ColumnName = "YEAR"
                dt.Columns.Add(col)

                Dim col1 As New DataColumn
                col1.DataType = System.Type.GetType("System.String")
                col1.ColumnName = "DATA1"
                dt.Columns.Add(col1)

                Dim col2 As New DataColumn
                col2.DataType = System.Type.GetType("System.String")
                col2.ColumnName = "DATA2"
                dt.Columns.Add(col2)

                Dim col3 As New DataColumn
                col3.DataType = System.Type.GetType("System.String")
                col3.ColumnName = "DATA3"
                dt.Columns.Add(col3)

                Dim col4 As New DataColumn
                col4.DataType = System.Type.GetType("System.String")
                col4.ColumnName = "DATA4"
                dt.Columns.Add(col4)

                Dim col5 As New DataColumn
                col5.DataType = System.Type.GetType("System.String")
                col5.ColumnName = "DATA5"
                dt.Columns.Add(col5)

                Dim col6 As New DataColumn
                col6.DataType = System.Type.GetType("System.String")
                col6.ColumnName = "PAGE"
                dt.Columns.Add(col6)

                Dim col7 As New DataColumn
                col7.DataType = System.Type.GetType("System.String")
                col7.ColumnName = "HEADER"
                dt.Columns.Add(col7)

            ' All nine "Att7" columns, counts included, are typed as String, so numbers stored
            ' here are text.
            Case "Att7"
                Dim col As New DataColumn
                col.DataType = System.Type.GetType("System.String")
                col.ColumnName = "FILETYPE"
                dt.Columns.Add(col)

                Dim col1 As New DataColumn
                col1.DataType = System.Type.GetType("System.String")
                col1.ColumnName = "EVENTYPE"
                dt.Columns.Add(col1)

                Dim col2 As New DataColumn
                col2.DataType = System.Type.GetType("System.String")
                col2.ColumnName = "VER"
                dt.Columns.Add(col2)

                Dim col3 As New DataColumn
                col3.DataType = System.Type.GetType("System.String")
                col3.ColumnName = "FOREVER"
                dt.Columns.Add(col3)

                Dim col4 As New DataColumn
                col4.DataType = System.Type.GetType("System.String")
                col4.ColumnName = "TEN"
                dt.Columns.Add(col4)

                Dim col5 As New DataColumn
                col5.DataType = System.Type.GetType("System.String")
                col5.ColumnName = "SEVEN"
                dt.Columns.Add(col5)

                Dim col6 As New DataColumn
                col6.DataType = System.Type.GetType("System.String")
                col6.ColumnName = "FIVE"
                dt.Columns.Add(col6)

                Dim col7 As New DataColumn
                col7.DataType = System.Type.GetType("System.String")
                col7.ColumnName = "OTHER"
                dt.Columns.Add(col7)


                Dim col8 As New DataColumn
                col8.DataType = System.Type.GetType("System.String")
                col8.ColumnName = "TOTAL"
                dt.Columns.Add(col8)

            Case "Att8"
                Dim col As New DataColumn
                col.DataType = System.Type.GetType("System.String")
                col.ColumnName = "PLAN_TYPE"
                dt.Columns.Add(col)

                Dim col1 As New DataColumn
                col1.DataType = System.Type.GetType("System.String")
                col1.ColumnName = "PLAN_DATE"
                dt.Columns.Add(col1)

                Dim col2 As New DataColumn
                col2.DataType = System.Type.GetType("System.String")
                col2.ColumnName = "RANGE"
                dt.Columns.Add(col2)

                Dim col3 As New DataColumn
                col3.DataType = System.Type.GetType("System.String")
                col3.ColumnName = "E_CNT"
                dt.Columns.Add(col3)

                Dim col4 As New DataColumn
                col4.DataType = System.Type.GetType("System.String")
                col4.ColumnName = "P_CNT"
                dt.Columns.Add(col4)

                Dim col5 As New DataColumn
                col5.DataType = System.Type.GetType("System.String")
                col5.ColumnName = "PLAN_NO"
                dt.Columns.Add(col5)

                Dim col6 As New DataColumn
                col6.DataType = System.Type.GetType("System.String")
                col6.ColumnName = "REMARK"
                dt.Columns.Add(col6)

        End Select

        ' When Type matches no case, the table is returned with no columns at all.
        Return dt

    End Function


    ''' <summary>
    ''' Adds argAdd to the count for argType in the year bucket derived from argYear. argTypeCls
    ''' picks the accumulator and the seen-key list: "2" uses u_CalcInfo with u_arrType2, "2F" uses
    ''' u_CalcInfoF with u_arrType2, "3" uses u_CalcInfo with u_arrType3, and "3F" uses u_CalcInfoF
    ''' with u_arrType3. Any other argTypeCls changes nothing.
    ''' </summary>
    Private Sub SetCalcValue(ByVal argYear As String, ByVal argType As String, ByVal argTypeCls As String, ByVal argAdd As Integer)

        ' Defines a 12-year window starting at the current year minus 1911. When that value is
        ' 113, FromY is "113" and ToY is "124".
        Dim FromY As String = (Date.Now.Year - 1911).ToString("000")
        Dim ToY As String = ((Date.Now.Year - 1911) + 11).ToString("000")

        Dim argNewY As String = ""
        ' "其他" is passed through as its own bucket and is never compared.
        If argYear = "其他" Then
            argNewY = argYear
        ElseIf argYear.PadLeft(3, "0"c).CompareTo(FromY) < 0 Then
            argNewY = (Integer.Parse(FromY) - 1).ToString("000") & "前"
        ElseIf argYear.PadLeft(3, "0"c).CompareTo(ToY) > 0 Then
            argNewY = (Integer.Parse(ToY) + 1).ToString("000") & "後"
        Else
            ' In-range years keep the original text. Since they compare at or above FromY, they
            ' are normally already three digits.
            argNewY = argYear
        End If
        '数位化
        If argTypeCls = "2" Then
            ' The seen-key list is shared by "2" and "2F". A key first counted under "2" takes
            ' this branch when it later appears under "2F", so the null check below is what stops
            ' a duplicate Add in the other accumulator.
            If u_arrType2.Contains(argType) Then
                ' The bucket must already exist in u_CalcInfo. If it does not, the cast yields
                ' Nothing and the following access throws.
                If CType(u_CalcInfo(argNewY), Specialized.ListDictionary)(argType) IsNot Nothing Then
                    ' The stored value is read back through ToString and Integer.Parse, so it must
                    ' be an integer. For example, a stored 3 plus an argAdd of 4 leaves 7.
                    CType(u_CalcInfo(argNewY), Specialized.ListDictionary)(argType) = Integer.Parse(CType(u_CalcInfo(argNewY), Specialized.ListDictionary)(argType).ToString) + argAdd
                Else
                    CType(u_CalcInfo(argNewY), Specialized.ListDictionary).Add(argType, argAdd)
                End If
            Else
                ' This branch assumes the key is not yet in this bucket, because
                ' ListDictionary.Add throws ArgumentException on a duplicate key. The key is then
                ' recorded so later calls take the increment path.
                CType(u_CalcInfo(argNewY), Specialized.ListDictionary).Add(argType, argAdd)
                u_arrType2.Add(argType)
            End If

        ElseIf argTypeCls = "2F" Then
            ' Same logic as "2", but it writes to u_CalcInfoF, so KeepYear "99" counts stay
            ' separate from the others while sharing one key list.
            If u_arrType2.Contains(argType) Then
                If CType(u_CalcInfoF(argNewY), Specialized.ListDictionary)(argType) IsNot Nothing Then
                    CType(u_CalcInfoF(argNewY), Specialized.ListDictionary)(argType) = Integer.Parse(CType(u_CalcInfoF(argNewY), Specialized.ListDictionary)(argType).ToString) + argAdd
                Else
                    CType(u_CalcInfoF(argNewY), Specialized.ListDictionary).Add(argType, argAdd)
                End If
            Else
                CType(u_CalcInfoF(argNewY), Specialized.ListDictionary).Add(argType, argAdd)
                u_arrType2.Add(argType)
            End If

        ElseIf argTypeCls = "3" Then
            ' Same pattern for the "3" class, which uses u_arrType3, so signature and hash keys
            ' never share a key list with format keys.
            If u_arrType3.Contains(argType) Then
                If CType(u_CalcInfo(argNewY), Specialized.ListDictionary)(argType) IsNot Nothing Then
                    CType(u_CalcInfo(argNewY), Specialized.ListDictionary)(argType) = Integer.Parse(CType(u_CalcInfo(argNewY), Specialized.ListDictionary)(argType).ToString) + argAdd
                Else
                    CType(u_CalcInfo(argNewY), Specialized.ListDictionary).Add(argType, argAdd)
                End If
            Else
                CType(u_CalcInfo(argNewY), Specialized.ListDictionary).Add(argType, argAdd)
                u_arrType3.Add(argType)
            End If
        ElseIf argTypeCls = "3F" Then
            ' Mirrors "3" using u_CalcInfoF. As in "2F", the shared u_arrType3 list means the
            ' existence check keeps this accumulator from getting a duplicate Add.
            If u_arrType3.Contains(argType) Then
                If CType(u_CalcInfoF(argNewY), Specialized.ListDictionary)(argType) IsNot Nothing Then
                    CType(u_CalcInfoF(argNewY), Specialized.ListDictionary)(argType) = Integer.Parse(CType(u_CalcInfoF(argNewY), Specialized.ListDictionary)(argType).ToString) + argAdd
                Else
                    CType(u_CalcInfoF(argNewY), Specialized.ListDictionary).Add(argType, argAdd)
                End If
            Else
                CType(u_CalcInfoF(argNewY), Specialized.ListDictionary).Add(argType, argAdd)
                u_arrType3.Add(argType)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Convenience overload that forwards to the three-argument SetDataTable with Nothing as the
    ''' last argument.
    ''' </summary>
    Private Sub SetDataTable(ByVal Type As String, ByVal dt As DataTable)
        SetDataTable(Type, dt, Nothing)
    End Sub

#End Region

End Class
