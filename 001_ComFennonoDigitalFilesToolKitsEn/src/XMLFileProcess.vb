' Turns XML definitions and records for the 附件四 and 附件七 formats into ADO.NET tables, and writes
' those tables back out as XML. CreateDataSetFromXML reads a definition document whose element
' text supplies column names and builds four tables from it. CreateSupportDT then adds error,
' staging, checked-list and file-list tables to the same DataSet. ReadXmlNode and ReadCSVStrArray
' fill a single DataRow from an XML record or a parsed CSV line by matching column names. The
' Genrate* methods serialize a row either as a string, which SaveToXML can store, or straight to a
' file through an XmlTextWriter, with per-tag helpers choosing each element's shape by tag name.
' Most public methods report failure by returning Nothing, False or an empty string and leave the
' exception message in the shared StrErrorInfo field.
Imports System.IO
Imports System.IO.File
Imports System.Xml
Imports System.Xml.Linq

''' <summary>
''' The only instance state is the last error message, so one instance can serve a whole import or
''' export run, with ErrorInfo read after a failing return.
''' </summary>
Public Class XMLFileProcess
    ''' <summary>
    ''' Overwritten by each caught exception and never cleared on success, so after a later
    ''' successful call it still holds the earlier message.
    ''' </summary>
    Dim StrErrorInfo As String = ""
    ReadOnly Property ErrorInfo() As String
        Get
            Return StrErrorInfo
        End Get
    End Property

    ''' <summary>
    ''' 依據附件四附件七XML檔案內容，新增DataSet。
    ''' </summary>
    ''' <param name="XMLDoc">XDocument</param>
    ''' <returns>DataSet</returns>
    Public Function CreateDataSetFromXML(ByVal XMLDoc As XDocument) As DataSet
        ' All four definition tables must be created and added before CreateSupportDT runs,
        ' because that step looks up 附件七_案卷 and 附件七_案件 by name, clones them and adds columns to
        ' the latter.
        Dim TmpDS As New DataSet
        Try
            Dim dt1 As DataTable = CreateDataTableFromXML(XMLDoc, "附件四", "案卷")
            ' A Nothing table means CreateDataTableFromXML already caught an exception and stored
            ' its message, so the partial DataSet is dropped without overwriting ErrorInfo.
            If dt1 Is Nothing Then Return Nothing
            Dim dt2 As DataTable = CreateDataTableFromXML(XMLDoc, "附件四", "案件")
            If dt2 Is Nothing Then Return Nothing
            Dim dt3 As DataTable = CreateDataTableFromXML(XMLDoc, "附件七", "案卷")
            If dt3 Is Nothing Then Return Nothing
            Dim dt4 As DataTable = CreateDataTableFromXML(XMLDoc, "附件七", "案件")
            If dt4 Is Nothing Then Return Nothing

            TmpDS.Tables.Add(dt1)
            TmpDS.Tables.Add(dt2)
            TmpDS.Tables.Add(dt3)
            TmpDS.Tables.Add(dt4)
            ' A False result likewise carries its own message; on success the DataSet holds eleven
            ' tables, the four definition tables plus seven support tables.
            If Not CreateSupportDT(TmpDS) Then Return Nothing

        Catch ex As Exception
            StrErrorInfo = ex.Message
            Return Nothing
        End Try
        Return TmpDS
    End Function

    ''' <summary>
    '''依據傳入的附件名字產生DateTable
    ''' </summary>
    ''' <param name="XMLDoc">XDocument</param>
    ''' <param name="DtdName">附件名稱</param>
    ''' <param name="NodeName">節點名稱</param>
    ''' <returns>DataTable</returns>
    Private Function CreateDataTableFromXML(ByVal XMLDoc As XDocument, ByVal DtdName As String, ByVal NodeName As String) As DataTable
        ' Finds elements named DtdName anywhere in the document, then elements named NodeName
        ' beneath them, and turns every descendant of those into one string column named after
        ' that descendant's text value.
        Dim TmpDT As New DataTable
        Try
            Dim result = From e1 In XMLDoc.Descendants
                         Where e1.Name = DtdName
            ' If DtdName is absent, the table is still returned, named but with no columns.
            If result.Count > 0 Then
                For Each ae As XElement In (From e1 In result.Descendants
                                            Where e1.Name = NodeName
                                            Select e1).Descendants
                    ' For example, <必要欄位>年度號</必要欄位> under 附件四/案卷 yields a column 年度號 that rejects
                    ' DBNull, while any other element name yields a nullable column; Descendants
                    ' recurses, so an element with children also produces a column named after its
                    ' combined child text.
                    Dim TmpDC As New DataColumn(ae.Value, Type.GetType("System.String"))
                    TmpDC.AllowDBNull = IIf(ae.Name = "必要欄位", False, True)
                    ' A repeated text value makes Columns.Add throw, which is caught below and
                    ' turns the whole result into Nothing.
                    TmpDT.Columns.Add(TmpDC)
                Next
            End If
            ' Names follow the pattern 附件四_案卷, which CreateSupportDT uses to look tables up.
            TmpDT.TableName = DtdName & "_" & NodeName
        Catch ex As Exception
            StrErrorInfo = ex.Message
            Return Nothing
        End Try
        Return TmpDT
    End Function


    ''' <summary>
    ''' 附件四匯出時需附加的DataTable，
    ''' 1.附件七_案卷_錯誤，附件七_案件_錯誤：附件七XML解析錯誤的資料
    ''' 2.附件七_案卷_暫時，附件七_案件_暫時：用來存放本次附件四_匯出成功的案件電子檔案號，
    '''    避免附件四_案件層重複，增加附件七_案件層的資料
    ''' 3.附件四檢核完成：存放已經檢查無誤的案件資料
    ''' </summary>
    Private Function CreateSupportDT(ByRef SrcDS As DataSet) As Boolean
        Dim ErrorDt7_1 As DataTable = New DataTable
        Dim ErrorDt7_2 As DataTable = New DataTable

        Dim TmpDt7_1 As DataTable = New DataTable
        Dim TmpDt7_2 As DataTable = New DataTable

        Dim CheckedDT As DataTable = New DataTable
        Dim MainFileDT As DataTable = New DataTable
        Dim SlaveFileDT As DataTable = New DataTable


        Dim TmpDC As DataColumn
        ' The first five entries are the same number fields that the 附件四 generators join into a
        ' DocNo key.
        Dim Att4Fields As String() = {"年度號", "分類號", "案次號", "卷次號", "目次號", _
                                      "DocNo", "DigitFileFlderPath", "RealDigitFileNumber", _
                                      "PaperDigitFileNumber", "Att4Path"}
        Dim MainFileFields As String() = {"DocNo", "MainFileNumber"}
        Dim SlaveFileFields As String() = {"DocNo", "AttFileName", "AttFileNumber"}
        ' These three columns are appended to the 附件七_案件 definition table itself, not only to its
        ' copies.
        Dim Att7_2IewCaption As String() = {"電子檔案名稱", "電子檔案產生日期", "電子檔案確認日期"}
        Try
            '建立附件七案卷層錯誤清單
            ErrorDt7_1 = SrcDS.Tables("附件七_案卷").Clone

            ' Clone copies only the schema, so the error table starts empty; every column is then
            ' made nullable so rows missing a required field can still be stored here.
            For i As Integer = 0 To ErrorDt7_1.Columns.Count - 1
                ErrorDt7_1.Columns(i).AllowDBNull = True
            Next
            ErrorDt7_1.TableName = "附件七_案卷_錯誤"
            '建立已完成EXPORT案件的資料清單
            TmpDt7_1 = ErrorDt7_1.Clone
            ' Cloning the already relaxed error table gives the staging table the same nullable
            ' schema without repeating the loop.
            TmpDt7_1.TableName = "附件七_案卷_暫時"

            SrcDS.Tables.Add(ErrorDt7_1)
            SrcDS.Tables.Add(TmpDt7_1)

            '建立電子檔案產生/確認日期資料行
            For Each Tmpstr As String In Att7_2IewCaption
                ' This must run before 附件七_案件 is cloned below, so the error and staging copies
                ' include the date columns; if the definition already has a column with one of
                ' these names, Add throws and the method returns False.
                TmpDC = New DataColumn(Tmpstr, Type.GetType("System.String"))
                TmpDC.AllowDBNull = True
                SrcDS.Tables("附件七_案件").Columns.Add(TmpDC)
            Next

            '建立附件七案件層錯誤清單
            ErrorDt7_2 = SrcDS.Tables("附件七_案件").Clone
            ' Same relaxation as for the 案卷 error table, now including the three added date
            ' columns.
            For i As Integer = 0 To ErrorDt7_2.Columns.Count - 1
                ErrorDt7_2.Columns(i).AllowDBNull = True
            Next
            ErrorDt7_2.TableName = "附件七_案件_錯誤"
            '建立已完成EXPORT案件的資料清單
            TmpDt7_2 = ErrorDt7_2.Clone
            TmpDt7_2.TableName = "附件七_案件_暫時"
            SrcDS.Tables.Add(ErrorDt7_2)
            SrcDS.Tables.Add(TmpDt7_2)

            '建立附件檢核完成清單
            For Each TmpStr As String In Att4Fields
                ' The checked list is built from scratch rather than cloned, with every column a
                ' nullable string.
                TmpDC = New DataColumn(TmpStr, Type.GetType("System.String"))
                TmpDC.AllowDBNull = True
                CheckedDT.Columns.Add(TmpDC)
            Next
            CheckedDT.TableName = "附件四檢核完成"
            SrcDS.Tables.Add(CheckedDT)


            '建立主文檔案及附件檔案的資料表
            For Each TmpStr As String In MainFileFields
                ' Both file tables are keyed by DocNo; AttFileName and AttFileNumber are the same
                ' column names the 附件四 generators read from argSlaveFileInfoDT.
                TmpDC = New DataColumn(TmpStr, Type.GetType("System.String"))
                TmpDC.AllowDBNull = True
                MainFileDT.Columns.Add(TmpDC)
            Next
            MainFileDT.TableName = "案件本文檔案"
            SrcDS.Tables.Add(MainFileDT)
            For Each TmpStr As String In SlaveFileFields
                TmpDC = New DataColumn(TmpStr, Type.GetType("System.String"))
                TmpDC.AllowDBNull = True
                SlaveFileDT.Columns.Add(TmpDC)
            Next
            SlaveFileDT.TableName = "案件附件檔案"
            SrcDS.Tables.Add(SlaveFileDT)

        Catch ex As Exception
            ' Tables added before the exception stay in SrcDS, but CreateDataSetFromXML discards
            ' the DataSet on False.
            StrErrorInfo = ex.Message
            Return False
        End Try
        Return True
    End Function


    ''' <summary>
    ''' 讀取附件四XML資料並加入到DataTable中
    ''' </summary>
    ''' <param name="argElements">附件四一個節點的內容</param>
    ''' <param name="argDR">DataRow</param>
    ''' <returns>Boolean</returns>
    Public Function ReadXmlNode(ByVal argElements As XElement, ByRef argDR As DataRow) As Boolean
        ' Each column of the row's table is looked up by name among all descendants of
        ' argElements, and only the first match is used; columns with no matching element keep
        ' whatever value the row already had.
        Dim TableColCount As Integer = argDR.Table.Columns.Count
        Dim argName As String
        Try
            For k As Integer = 0 To TableColCount - 1
                argName = argDR.Table.Columns(k).ColumnName

                Dim result = From e0 In argElements.Descendants
                             Where e0.Name = argName
                             Select e0
                If result.Count > 0 Then
                    ' For 主題 with child elements, the children are serialized with their markup
                    ' and concatenated, e.g. two children give "<a>x</a><b>y</b>", which the 附件四
                    ' writers later handle as markup.
                    If result.ToList.Item(0).HasElements And argName = "主題" Then
                        Dim tmpValue As String = ""
                        For i As Integer = 0 To result.ToList.Item(0).Elements.ToList.Count - 1
                            tmpValue += result.ToList.Item(0).Elements.ToList.Item(i).ToString
                        Next
                        argDR(argName) = tmpValue
                    Else
                        ' A plain element gives its text, and an element with attributes and text
                        ' also gives its text; an element with attributes but no text gives its
                        ' first attribute's value, so <密等 代碼="3"/> stores "3".
                        If result.ToList.Item(0).Attributes.Count = 0 Then
                            argDR(argName) = result.ToList.Item(0).Value
                        ElseIf result.ToList.Item(0).Value <> "" Then
                            argDR(argName) = result.ToList.Item(0).Value.ToString    '若讀取到的節點含有屬性且屬性為NUM
                        ElseIf result.ToList.Item(0).Attributes.Count > 0 Then
                            argDR(argName) = result.ToList.Item(0).Attributes.First.Value    '若讀取到的節點含有屬性且屬性為代碼
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' Columns filled before an exception keep their new values; the row is not rolled
            ' back.
            StrErrorInfo = ex.Message
            Return False
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Returns the first matching descendant's text, or its first attribute value when that text is
    ''' empty; a missing element and an empty value both give an empty string.
    ''' </summary>
    Public Function ReadXmlNodeValue(ByVal argElements As XElement, ByVal argName As String) As String
        Dim tmpSringValue As String = ""
        ' The query is deferred, so it is evaluated inside the Try below even though it is
        ' declared outside it.
        Dim result = From e0 In argElements.Descendants
                     Where e0.Name = argName
                     Select e0
        Try
            If result.Count > 0 Then
                If result.ToList.Item(0).Value <> "" Then
                    tmpSringValue = result.ToList.Item(0).Value.ToString    '若讀取到的節點含有屬性且屬性為NUM
                ElseIf result.Attributes.Count > 0 Then
                    ' Reached when the first match has empty text and any match has attributes; if
                    ' only a later match carries them, First throws and the method returns an
                    ' empty string with ErrorInfo set.
                    tmpSringValue = result.ToList.Item(0).Attributes.First.Value    '若讀取到的節點含有屬性且屬性為代碼
                End If
            End If
        Catch ex As Exception
            StrErrorInfo = ex.Message
            Return ""
        End Try
        Return tmpSringValue
    End Function

    ''' <summary>
    ''' 讀取CSV解析後資料，並加入到DataTable中 
    ''' </summary>
    ''' <param name="Caption">標頭陣列</param>
    ''' <param name="Values">內容陣列</param>
    ''' <param name="argDR">DataRow</param>
    ''' <returns>Boolean</returns>
    Public Function ReadCSVStrArray(ByVal Caption() As String, ByVal Values() As String, ByRef argDR As DataRow) As Boolean
        ' Caption and Values are parallel arrays, so the value at index i belongs to the header at
        ' index i; headers that match no column are ignored.
        Dim TableColCount As Integer = argDR.Table.Columns.Count
        Dim argName As String
        Try
            For k As Integer = 0 To TableColCount - 1
                '搜尋標頭陣列的position
                argName = argDR.Table.Columns(k).ColumnName
                For i As Integer = 0 To Caption.Length - 1
                    If argName = Caption(i) Then
                        ' Single quotes are stripped, e.g. "O'Neil" is stored as "ONeil"; if
                        ' Values is shorter than Caption, reaching a missing index throws and the
                        ' method returns False.
                        argDR(argName) = Values(i).Replace("'", "")
                        ' This only moves on to the next caption, so if a header repeats, the
                        ' later value overwrites the earlier one.
                        Continue For
                    End If
                Next
            Next
        Catch ex As Exception
            StrErrorInfo = ex.Message
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Unlike ReadCSVStrArray, this returns the first matching header's value and keeps single
    ''' quotes; an unknown name yields an empty string.
    ''' </summary>
    Public Function ReadCSVStrArrayValue(ByVal Caption() As String, ByVal Values() As String, ByVal argName As String) As String
        Dim tmpStringvalue As String = ""
        Try
            For i As Integer = 0 To Caption.Length - 1
                If argName = Caption(i) Then
                    tmpStringvalue = Values(i)
                    Exit For
                End If
            Next
        Catch ex As Exception
            StrErrorInfo = ex.Message
            Return ""
        End Try
        Return tmpStringvalue
    End Function

    ''' <summary>
    ''' Builds the whole 附件四 document as one string, with the 案卷 section from argCaseDr and the 案件
    ''' section from argDocDr, each written column by column through CreateAtt4Tag; the string can
    ''' then be stored with SaveToXML.
    ''' </summary>
    Public Function GenrateAtt4XML(ByVal argCaseDr As DataRowView, ByVal argDocDr As DataRow, _
                                   ByVal argCaseCols As DataColumnCollection, ByVal argDocCols As DataColumnCollection,
                                  ByVal argSlaveFileInfoDT As DataTable) As String
        Dim SrcStr As String = "<?xml version=""1.0"" encoding=""utf-8""?>" & vbNewLine & "<!DOCTYPE 電子封裝檔 SYSTEM ""附件四.dtd""[]>" & vbNewLine
        Dim pb As String = ""
        Dim FileNumbers As String = ""

        Try
            SrcStr &= "<ROWSET>" & vbNewLine
            SrcStr &= "<案卷>" & vbNewLine
            ' The 案卷 tags are always written, whether or not argCaseDr is set.
            ' Element text is escaped; 代碼 attribute values are written as given.
            If Not argCaseDr Is Nothing Then
                For Each TmpDc As DataColumn In argCaseCols
                    pb = CreateAtt4Tag(TmpDc.ColumnName, argCaseDr(TmpDc.ColumnName).ToString)
                    ' Empty values give an empty tag string, and a newline is added only for
                    ' non-empty ones, so no blank lines appear.
                    SrcStr += pb & IIf(pb.Length > 0, vbNewLine, "")
                Next
            End If
            SrcStr &= "</案卷>" & vbNewLine
            SrcStr &= "<案件>" & vbNewLine

            If Not argDocDr Is Nothing Then
                For Each TmpDc As DataColumn In argDocCols
                    pb = CreateAtt4Tag(TmpDc.ColumnName, argDocDr(TmpDc.ColumnName).ToString)
                    ' The 附件紀錄 column's own value is discarded, and the tag built above is
                    ' replaced by a block listing every attachment row for this case.
                    If TmpDc.ColumnName = "附件紀錄" Then
                        ' The key is the five number fields joined with no separator, e.g. 105, A,
                        ' 1, 2 and 3 give "105A123", which must equal a DocNo value in
                        ' argSlaveFileInfoDT.
                        FileNumbers = argDocDr("年度號") & argDocDr("分類號") & argDocDr("案次號") & argDocDr("卷次號") & argDocDr("目次號")
                        ' Single quotes are doubled because the RowFilter expression quotes
                        ' strings with them; the filter stays set on the table's DefaultView after
                        ' this method returns.
                        argSlaveFileInfoDT.DefaultView.RowFilter = "DocNo='" & FileNumbers.Replace("'", "''") & "'"
                        pb = vbTab & vbTab & "<附件紀錄>"
                        For i As Integer = 0 To argSlaveFileInfoDT.DefaultView.Count - 1
                            ' File names are escaped, while the count is written as given; every
                            ' attachment is emitted with medium code 1 and unit 頁.
                            pb += vbTab & vbTab & vbTab & "<附件名稱>" & System.Security.SecurityElement.Escape(argSlaveFileInfoDT.DefaultView(i)("AttFileName").ToString) & "</附件名稱>" & vbNewLine
                            pb &= vbTab & vbTab & vbTab & "<媒體型式 代碼=""1"" />" & vbNewLine
                            pb += vbTab & vbTab & vbTab & "<附件數量>" & argSlaveFileInfoDT.DefaultView(i)("AttFileNumber") & "</附件數量>" & vbNewLine
                            pb &= vbTab & vbTab & vbTab & "<附件單位>頁</附件單位>" & vbNewLine
                        Next
                        pb += vbTab & vbTab & "</附件紀錄>"

                    End If
                    SrcStr += pb & IIf(pb.Length > 0, vbNewLine, "")
                Next

            End If

            SrcStr &= "</案件>" & vbNewLine
            SrcStr &= "</ROWSET>"
        Catch ex As Exception
            StrErrorInfo = ex.Message
            Return ""
        End Try
        Return SrcStr
    End Function

    ''' <summary>
    ''' Returns one indented line for a tag, or an empty string when the value is empty, so the
    ''' caller omits the tag entirely.
    ''' </summary>
    Private Function CreateAtt4Tag(ByVal TagName As String, argValue As String) As String
        Dim Cat1 As String = ""
        Dim Cat2 As String = ""
        Dim retStr As String = ""
        '判斷參數是否為空
        If argValue = "" Then Return retStr
        '組成XML檔案格式
        Select Case TagName
            ' Coded fields become an empty element with the value in the 代碼 attribute, e.g. 密等
            ' with "3" gives <密等 代碼="3"/>.
            Case "本別", "密等", "應用限制"
                retStr = vbTab & vbTab & "<" & TagName & " 代碼=""" & argValue & """/>"
            ' Quantity fields always carry NUM="1", with the value as element text.
            Case "計量單位", "數量"
                retStr = vbTab & vbTab & "<" & TagName & " NUM = ""1"">" & System.Security.SecurityElement.Escape(argValue) & "</" & TagName & ">"
            ' The first character is the category and the second the subcategory; categories 1 and
            ' 2 with no subcategory default it to 1. For example, "2" gives <公文類別 代碼="2"/><函類別
            ' 代碼="1"/>, while "Z" alone gives only <公文類別 代碼="Z"/>.
            Case "文別"
                retStr = vbTab & vbTab & "<" & TagName & ">"
                Dim tmpStr As String = argValue
                If tmpStr.Length > 0 Then
                    Cat1 = tmpStr.Substring(0, 1)
                End If
                If tmpStr.Length > 1 Then
                    Cat2 = tmpStr.Substring(1, 1)
                End If
                If Cat1 = "2" And Cat2 = "" Then Cat2 = "1"
                If Cat1 = "1" And Cat2 = "" Then Cat2 = "1"
                If Cat2 <> "" Then
                    retStr += GetCategoryString(Cat1, Cat2)
                Else : retStr += "<公文類別 代碼=""" & Cat1 & """/>"
                End If
                retStr += "</" & TagName & ">"
            Case Else
                ' 主題 may hold markup (see ReadXmlNode), so it is written as given.
                retStr = vbTab & vbTab & "<" & TagName & ">" & If(TagName = "主題", argValue, System.Security.SecurityElement.Escape(argValue)) & "</" & TagName & ">"
        End Select
        Return retStr
    End Function

    ''' <summary>
    ''' Writes the 附件四 document straight to argFileName through an XmlTextWriter, which escapes text
    ''' and attribute values itself; returns True on success, or False with ErrorInfo set.
    ''' </summary>
    Public Function GenrateAtt4XML_99(ByVal argCaseDr As DataRowView, ByVal argDocDr As DataRow, _
                                   ByVal argCaseCols As DataColumnCollection, ByVal argDocCols As DataColumnCollection, _
                                  ByVal argSlaveFileInfoDT As DataTable, ByVal argFileName As String) As Boolean
        Dim SrcStr As String = "<?xml version=""1.0"" encoding=""utf-8""?>" & vbNewLine & _
            "<!DOCTYPE ROWSET SYSTEM ""104_ermeta_utf8.dtd"" >" & vbNewLine
        Dim pb As String = ""
        Dim FileNumbers As String = ""
        Dim xmlWriter As XmlTextWriter = Nothing
        Try
            ' The file is created or overwritten, and Encoding.UTF8 makes the writer emit a byte
            ' order mark.
            xmlWriter = New XmlTextWriter(argFileName, System.Text.Encoding.UTF8)
            With xmlWriter
                .Formatting = System.Xml.Formatting.Indented
                .Indentation = 4
                .WriteStartDocument()
                .WriteDocType("ROWSET", Nothing, "104_erencaps_utf8.dtd", Nothing)
                .WriteStartElement("ROWSET")
                .WriteStartElement("案卷")
                If Not argCaseDr Is Nothing Then
                    For Each TmpDc As DataColumn In argCaseCols
                        CreateAtt4Tag_99(TmpDc.ColumnName, argCaseDr(TmpDc.ColumnName).ToString, xmlWriter)
                    Next
                End If
                .WriteEndElement()

                .WriteStartElement("案件")
                If Not argDocDr Is Nothing Then
                    For Each TmpDc As DataColumn In argDocCols
                        CreateAtt4Tag_99(TmpDc.ColumnName, argDocDr(TmpDc.ColumnName).ToString, xmlWriter)
                        ' The attachment block is written right after the 附件紀錄 column's turn, so
                        ' its position follows the column order of argDocCols.
                        If TmpDc.ColumnName = "附件紀錄" Then
                            ' Same DocNo key and quoted RowFilter as in GenrateAtt4XML.
                            FileNumbers = argDocDr("年度號") & argDocDr("分類號") & argDocDr("案次號") & argDocDr("卷次號") & argDocDr("目次號")
                            argSlaveFileInfoDT.DefaultView.RowFilter = "DocNo='" & FileNumbers.Replace("'", "''") & "'"
                            .WriteStartElement("附件紀錄")
                            For i As Integer = 0 To argSlaveFileInfoDT.DefaultView.Count - 1
                                ' Each attachment writes its name, medium code 1, count and unit
                                ' 頁, in the same order as the string version.
                                .WriteStartElement("附件名稱")
                                .WriteString(argSlaveFileInfoDT.DefaultView(i)("AttFileName"))
                                .WriteEndElement()
                                .WriteStartElement("媒體型式")
                                .WriteAttributeString("代碼", "1")
                                .WriteEndElement()
                                .WriteStartElement("附件數量")
                                .WriteString(argSlaveFileInfoDT.DefaultView(i)("AttFileNumber"))
                                .WriteEndElement()
                                .WriteStartElement("附件單位")
                                .WriteString("頁")
                                .WriteEndElement()
                            Next
                            .WriteEndElement()
                        End If
                    Next
                End If

                .WriteEndElement()
                .WriteEndDocument()
                .Close()
            End With
            Return True
        Catch ex As Exception
            StrErrorInfo = ex.Message
            Return False
        Finally
            ' Close is also called here, so the file handle is released when an exception stops
            ' the writer midway.
            If xmlWriter IsNot Nothing Then xmlWriter.Close()
        End Try
    End Function

    ''' <summary>
    ''' Writes the element for one column directly to xmlText and always returns an empty string; an
    ''' empty value writes nothing.
    ''' </summary>
    Private Function CreateAtt4Tag_99(ByVal TagName As String, argValue As String, ByRef xmlText As XmlTextWriter) As String
        Dim Cat1 As String = ""
        Dim Cat2 As String = ""
        Dim retStr As String = ""
        '判斷參數是否為空
        If argValue = "" Then Return retStr
        '組成XML檔案格式
        Select Case TagName
            ' This version also treats 檔案類別 and 媒體型式 as coded fields.
            Case "本別", "密等", "應用限制", "檔案類別", "媒體型式"
                xmlText.WriteStartElement(TagName)
                xmlText.WriteAttributeString("代碼", argValue)
                xmlText.WriteEndElement()
            Case "計量單位", "數量"

                xmlText.WriteStartElement(TagName)
                xmlText.WriteAttributeString("NUM", "1")
                xmlText.WriteString(argValue)
                xmlText.WriteEndElement()
            ' Document number fields wrap the value in a nested 文字 element, e.g.
            ' <發文字號><文字>value</文字></發文字號>.
            Case "發文字號", "來文字號", "收文字號"
                xmlText.WriteStartElement(TagName)
                xmlText.WriteStartElement("文字")
                xmlText.WriteString(argValue)
                xmlText.WriteEndElement()
                xmlText.WriteEndElement()
            ' Same category split and defaulting as CreateAtt4Tag, with GetCategoryXml writing the
            ' elements.
            Case "文別"
                xmlText.WriteStartElement("文別")
                Dim tmpStr As String = argValue
                If tmpStr.Length > 0 Then
                    Cat1 = tmpStr.Substring(0, 1)
                End If
                If tmpStr.Length > 1 Then
                    Cat2 = tmpStr.Substring(1, 1)
                End If
                If Cat1 = "2" And Cat2 = "" Then Cat2 = "1"
                If Cat1 = "1" And Cat2 = "" Then Cat2 = "1"
                If Cat2 <> "" Then
                    GetCategoryXml(Cat1, Cat2, xmlText)
                Else
                    xmlText.WriteStartElement("公文類別")
                    xmlText.WriteAttributeString("代碼", Cat1)
                    xmlText.WriteEndElement()
                End If
                xmlText.WriteEndElement()
            ' Left empty because GenrateAtt4XML_99 writes the attachment block itself after this
            ' call.
            Case "附件紀錄"
            Case "主題"                    '回覆值含有XML字串，需再萃取
                xmlText.WriteStartElement(TagName)

                Dim doc As XmlDocument
                Dim selectedNodes As XmlNodeList
                Try
                    doc = New XmlDocument()
                    ' With no resolver, parsing does not fetch external DTDs or entities.
                    doc.XmlResolver = Nothing
                    doc.LoadXml(argValue)
                    selectedNodes = doc.DocumentElement.SelectNodes("/*")
                    For i As Int16 = 0 To selectedNodes.Count - 1
                        xmlText.WriteStartElement(selectedNodes(i).Name)
                        xmlText.WriteString(selectedNodes(i).InnerText)
                        xmlText.WriteEndElement()
                    Next
                Catch ex As Exception
                    ' Text that is not a single well-formed root, such as plain text or two
                    ' sibling elements joined by ReadXmlNode, falls back to one 其他 child holding
                    ' the raw value, which the writer escapes.
                    xmlText.WriteStartElement("其他")
                    xmlText.WriteString(argValue)
                    xmlText.WriteEndElement()
                End Try
                xmlText.WriteEndElement()
            Case Else
                xmlText.WriteStartElement(TagName)
                xmlText.WriteString(argValue)
                xmlText.WriteEndElement()
        End Select
        Return retStr
    End Function

    ''' <summary>
    ''' Writes one 附件七 record to argFileName, with argTypeName as both the doctype name and the root
    ''' element; returns " " on success and "" on a caught failure.
    ''' </summary>
    Public Function GenrateAtt7XML_99(ByVal argDr As DataRowView, ByVal argCols As DataColumnCollection,
                                      ByVal argTypeName As String, ByRef argFileName As String) As String
        Dim retStr As String = " "
        Dim pb As String = ""
        ' Created outside the Try, so an error opening argFileName is not caught here and reaches
        ' the caller.
        Dim xmlWriter As New XmlTextWriter(argFileName, System.Text.Encoding.UTF8)
        With xmlWriter
            .Formatting = System.Xml.Formatting.Indented
            .Indentation = 4
            .WriteStartDocument()
            .WriteDocType(argTypeName, Nothing, "104_erencaps_utf8.dtd", Nothing)
            Try
                .WriteStartElement(argTypeName)
                ' When argDr is Nothing, the root is left open here and WriteEndDocument closes
                ' it, giving an empty root element.
                If Not argDr Is Nothing Then
                    For Each TmpDc As DataColumn In argCols
                        pb = CreateAtt7Tag_99(TmpDc.ColumnName, argDr(TmpDc.ColumnName).ToString, xmlWriter)
                    Next
                    .WriteEndElement()
                End If

                .WriteEndDocument()
                .Close()
            Catch ex As Exception
                StrErrorInfo = ex.Message
                ' Closing in the handler releases the file even though the document may be
                ' incomplete.
                .Close()
                Return ""
            End Try
        End With
        Return retStr
    End Function

    ''' <summary>
    ''' Writes one 附件七 column to xmlText; retStr gets a string form only for coded and quantity
    ''' fields, and GenrateAtt7XML_99 does not use it.
    ''' </summary>
    Private Function CreateAtt7Tag_99(ByVal TagName As String, argValue As String, ByRef xmlText As XmlTextWriter) As String
        Dim retStr As String = ""
        '判斷參數是否為空
        If argValue = "" Then Return retStr
        '組成XML檔案格式
        Select Case TagName
            ' Coded fields, including 檔案目錄傳送名稱 and 功能 here, go into a 代碼 attribute.
            Case "檔案目錄傳送名稱", "功能", "本別", "密等", "應用限制", "媒體型式"
                retStr = vbTab & vbTab & "<" & TagName & " 代碼=""" & argValue & """/>"
                xmlText.WriteStartElement(TagName)
                xmlText.WriteAttributeString("代碼", argValue)
                xmlText.WriteEndElement()
            Case "計量單位", "數量"
                retStr = vbTab & vbTab & "<" & TagName & " NUM = ""1"">" & argValue & "" & "</" & TagName & ">"
                xmlText.WriteStartElement(TagName)
                xmlText.WriteAttributeString("NUM", "1")
                xmlText.WriteString(argValue)
                xmlText.WriteEndElement()
            ' 主題 is always wrapped in a single 其他 child as text, with no attempt to parse it as
            ' XML.
            Case "主題"
                xmlText.WriteStartElement(TagName)
                xmlText.WriteStartElement("其他")
                xmlText.WriteString(argValue)
                xmlText.WriteEndElement()
                xmlText.WriteEndElement()
            Case "文別"
                xmlText.WriteStartElement("文別")
                Dim tmpstr As String = argValue
                Dim Cat1 As String = ""
                Dim Cat2 As String = ""
                If tmpstr.Length > 0 Then Cat1 = tmpstr.Substring(0, 1)
                If tmpstr.Length > 1 Then Cat2 = tmpstr.Substring(1, 1)
                ' Unlike the 附件四 writers, category 1 with no subcategory keeps none: "1" writes
                ' only <公文類別 代碼="1"/>, while "2" still becomes category 2 with 函類別 1.
                If Cat1 = "2" And Cat2 = "" Then Cat2 = "1"
                If Cat1 = "1" And Cat2 = "" Then Cat2 = ""
                If Cat2 <> "" Then
                    GetCategoryXml(Cat1, Cat2, xmlText)
                Else
                    xmlText.WriteStartElement("公文類別")
                    xmlText.WriteAttributeString("代碼", Cat1)
                    xmlText.WriteEndElement()
                End If
                xmlText.WriteEndElement()
            ' 附件紀錄 produces no output in a 附件七 record.
            Case "附件紀錄"
            Case Else
                xmlText.WriteStartElement(TagName)
                xmlText.WriteString(argValue)
                xmlText.WriteEndElement()
        End Select
        Return retStr
    End Function

    ''' <summary>
    ''' String counterpart of GenrateAtt7XML_99, with no XML declaration or doctype; the result
    ''' starts with a single space before the root tag, and a Nothing row gives an empty root pair.
    ''' </summary>
    Public Function GenrateAtt7XML(ByVal argDr As DataRowView, ByVal argCols As DataColumnCollection, ByVal argTypeName As String) As String
        Dim retStr As String = " "
        Dim pb As String = ""
        Try

            retStr += "<" & argTypeName & ">" & vbNewLine

            If Not argDr Is Nothing Then
                For Each TmpDc As DataColumn In argCols
                    pb = CreateAtt7Tag(TmpDc.ColumnName, argDr(TmpDc.ColumnName).ToString)
                    retStr += pb & IIf(pb.Length > 0, vbNewLine, "")
                Next
            End If
            retStr += "</" & argTypeName & ">" & vbNewLine
        Catch ex As Exception
            StrErrorInfo = ex.Message
            Return ""
        End Try
        Return retStr
    End Function

    ''' <summary>
    ''' Builds one indented line for a 附件七 column, or an empty string for an empty value.
    ''' </summary>
    Private Function CreateAtt7Tag(ByVal TagName As String, argValue As String) As String
        Dim Cat1 As String = ""
        Dim Cat2 As String = ""
        Dim retStr As String = ""
        '判斷參數是否為空
        If argValue = "" Then Return retStr
        '組成XML檔案格式
        Select Case TagName
            ' Both coded groups produce the same <tag 代碼="value"/> form.
            Case "檔案目錄傳送名稱", "功能"
                retStr = vbTab & vbTab & "<" & TagName & " 代碼=""" & argValue & """/>"
            Case "本別", "密等", "應用限制", "媒體型式"
                retStr = vbTab & vbTab & "<" & TagName & " 代碼=""" & argValue & """/>"
            Case "計量單位", "數量"
                retStr = vbTab & vbTab & "<" & TagName & " NUM = ""1"">" & System.Security.SecurityElement.Escape(argValue) & "" & "</" & TagName & ">"
            ' The 主題 value goes inside 其他 unescaped, so any markup it holds is carried into the
            ' output as elements.
            Case "主題"
                retStr = vbTab & vbTab & "<" & TagName & ">" & vbNewLine
                retStr += vbTab & vbTab & vbTab & "<其他>" & argValue & "</其他>" & vbNewLine
                retStr += vbTab & vbTab & "</" & TagName & ">"
            Case "文別"
                retStr = vbTab & vbTab & "<" & TagName & ">"
                Dim tmpstr As String = argValue
                If tmpstr.Length > 0 Then
                    Cat1 = tmpstr.Substring(0, 1)
                End If
                If tmpstr.Length > 1 Then
                    Cat2 = tmpstr.Substring(1, 1)
                End If
                ' As in CreateAtt7Tag_99, only category 2 defaults its subcategory to 1.
                If Cat1 = "2" And Cat2 = "" Then Cat2 = "1"
                If Cat1 = "1" And Cat2 = "" Then Cat2 = ""
                If Cat2 <> "" Then
                    retStr += GetCategoryString(Cat1, Cat2)
                Else : retStr += "<公文類別 代碼=""" & Cat1 & """/>"
                End If
                retStr += "</" & TagName & ">"
            Case Else
                retStr = vbTab & vbTab & "<" & TagName & ">" & System.Security.SecurityElement.Escape(argValue) & "</" & TagName & ">"
        End Select
        Return retStr
    End Function

    ''' <summary>
    ''' Writes the 公文類別 element and, when there is a subcategory, a second element for it; always
    ''' returns an empty string.
    ''' </summary>
    Private Function GetCategoryXml(ByVal argCode1 As String, argCode2 As String, ByRef xmlText As XmlTextWriter) As String
        ' A blank category with a subcategory is written as category 2, e.g. the value " 3" splits
        ' into " " and "3" and gives 公文類別 2 with 函類別 3.
        If argCode1.Trim = "" AndAlso argCode2.Trim <> "" Then
            xmlText.WriteStartElement("公文類別")
            xmlText.WriteAttributeString("代碼", "2")
            xmlText.WriteEndElement()
            xmlText.WriteStartElement("函類別")
            xmlText.WriteAttributeString("代碼", argCode2)
            xmlText.WriteEndElement()
            Return ""
        ElseIf (argCode2.Trim = "") Then
            ' A blank subcategory writes only the category code.
            xmlText.WriteStartElement("公文類別")
            xmlText.WriteAttributeString("代碼", argCode1)
            xmlText.WriteEndElement()
            Return ""
        End If
        Dim Rstr As String = "<公文類別 代碼=""{0}""/><{1} 代碼=""{2}""/>"
        Dim tmpstr As String = "函類別"
        ' Category Z puts the subcategory in 其它類別 and every other category uses 函類別, e.g. "Z4"
        ' gives 公文類別 Z and 其它類別 4.
        Select Case argCode1
            Case "1", "2"
                tmpstr = "函類別"
            Case "Z"
                tmpstr = "其它類別"
            Case Else
                tmpstr = "函類別"
        End Select
        xmlText.WriteStartElement("公文類別")
        xmlText.WriteAttributeString("代碼", argCode1)
        xmlText.WriteEndElement()
        xmlText.WriteStartElement(tmpstr)
        xmlText.WriteAttributeString("代碼", argCode2)
        xmlText.WriteEndElement()
        Return ""
    End Function

    ''' <summary>
    ''' String form of GetCategoryXml with the same branches, building both elements on one line
    ''' with the codes inserted unescaped.
    ''' </summary>
    Private Function GetCategoryString(ByVal argCode1 As String, argCode2 As String) As String

        If argCode1.Trim = "" AndAlso argCode2.Trim <> "" Then
            Return String.Format("<公文類別 代碼=""2""/><函類別 代碼=""{0}""/>", argCode2)
        ElseIf (argCode2.Trim = "") Then
            Return String.Format("<公文類別 代碼=""{0}""/>", argCode1)
        End If
        Dim Rstr As String = "<公文類別 代碼=""{0}""/><{1} 代碼=""{2}""/>"
        Dim tmpstr As String = "函類別"
        Select Case argCode1
            Case "1", "2"
                tmpstr = "函類別"
            ' Here category Z uses the element name 其他類別, so string and writer output differ in
            ' that name.
            Case "Z"
                tmpstr = "其他類別"
            Case Else
                tmpstr = "函類別"
        End Select
        Return String.Format(Rstr, argCode1, tmpstr, argCode2)
    End Function

    ''' <summary>
    ''' Writes argStr to argFileName as UTF-8 with a byte order mark, replacing any existing file;
    ''' the Using block closes the file even when Write fails.
    ''' </summary>
    Public Function SaveToXML(ByVal argStr As String, ByVal argFileName As String) As Boolean
        Try
            Using xmlWR As New System.IO.StreamWriter(argFileName, False, System.Text.Encoding.UTF8)
                xmlWR.Write(argStr)
            End Using
        Catch ex As Exception
            StrErrorInfo = ex.Message
            Return False
        End Try
        Return True
    End Function

End Class
